<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ErrorStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.DL_BZ_TIMER = New System.Windows.Forms.Timer(Me.components)
        Me.Label400 = New System.Windows.Forms.Label()
        Me.txtLname = New System.Windows.Forms.TextBox()
        Me.Label401 = New System.Windows.Forms.Label()
        Me.txtFname = New System.Windows.Forms.TextBox()
        Me.Label402 = New System.Windows.Forms.Label()
        Me.TextBox24 = New System.Windows.Forms.TextBox()
        Me.Label403 = New System.Windows.Forms.Label()
        Me.txtDob = New System.Windows.Forms.MaskedTextBox()
        Me.Label404 = New System.Windows.Forms.Label()
        Me.TextBox40 = New System.Windows.Forms.TextBox()
        Me.Label405 = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.Label406 = New System.Windows.Forms.Label()
        Me.TextBox63 = New System.Windows.Forms.TextBox()
        Me.Label407 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button301 = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Button302 = New System.Windows.Forms.Button()
        Me.Button303 = New System.Windows.Forms.Button()
        Me.Button304 = New System.Windows.Forms.Button()
        Me.Button305 = New System.Windows.Forms.Button()
        Me.Button338 = New System.Windows.Forms.Button()
        Me.Button339 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label408 = New System.Windows.Forms.Label()
        Me.ComboBox10 = New System.Windows.Forms.ComboBox()
        Me.Label409 = New System.Windows.Forms.Label()
        Me.ComboBox7 = New System.Windows.Forms.ComboBox()
        Me.Label410 = New System.Windows.Forms.Label()
        Me.ComboBox8 = New System.Windows.Forms.ComboBox()
        Me.Label411 = New System.Windows.Forms.Label()
        Me.MaskedTextBox3 = New System.Windows.Forms.MaskedTextBox()
        Me.Label412 = New System.Windows.Forms.Label()
        Me.MaskedTextBox2 = New System.Windows.Forms.MaskedTextBox()
        Me.Label413 = New System.Windows.Forms.Label()
        Me.ComboBox35 = New System.Windows.Forms.ComboBox()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.GroupBox21 = New System.Windows.Forms.GroupBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.imgClient = New System.Windows.Forms.PictureBox()
        Me.imgClient2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ComboBox12 = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button56 = New System.Windows.Forms.Button()
        Me.Label414 = New System.Windows.Forms.Label()
        Me.TextBox301 = New System.Windows.Forms.TextBox()
        Me.Button306 = New System.Windows.Forms.Button()
        Me.Label300 = New System.Windows.Forms.Label()
        Me.Label302 = New System.Windows.Forms.Label()
        Me.Label415 = New System.Windows.Forms.Label()
        Me.ComboBox49 = New System.Windows.Forms.ComboBox()
        Me.Label416 = New System.Windows.Forms.Label()
        Me.ComboBox50 = New System.Windows.Forms.ComboBox()
        Me.Label417 = New System.Windows.Forms.Label()
        Me.DateTimePicker8 = New System.Windows.Forms.DateTimePicker()
        Me.Label418 = New System.Windows.Forms.Label()
        Me.TextBox62 = New System.Windows.Forms.TextBox()
        Me.CheckBox51 = New System.Windows.Forms.CheckBox()
        Me.Label167 = New System.Windows.Forms.Label()
        Me.Button309 = New System.Windows.Forms.Button()
        Me.ListBox301 = New System.Windows.Forms.ListBox()
        Me.Button310 = New System.Windows.Forms.Button()
        Me.ListBox5 = New System.Windows.Forms.ListBox()
        Me.Label303 = New System.Windows.Forms.Label()
        Me.Label149 = New System.Windows.Forms.Label()
        Me.Button307 = New System.Windows.Forms.Button()
        Me.Button308 = New System.Windows.Forms.Button()
        Me.Label419 = New System.Windows.Forms.Label()
        Me.ComboBox21 = New System.Windows.Forms.ComboBox()
        Me.Label301 = New System.Windows.Forms.Label()
        Me.Label420 = New System.Windows.Forms.Label()
        Me.ComboBox32 = New System.Windows.Forms.ComboBox()
        Me.Label421 = New System.Windows.Forms.Label()
        Me.ComboBox14 = New System.Windows.Forms.ComboBox()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.ComboBox31 = New System.Windows.Forms.ComboBox()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.ComboBox30 = New System.Windows.Forms.ComboBox()
        Me.Label422 = New System.Windows.Forms.Label()
        Me.ComboBox38 = New System.Windows.Forms.ComboBox()
        Me.Label423 = New System.Windows.Forms.Label()
        Me.ComboBox46 = New System.Windows.Forms.ComboBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.ComboBox6 = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label202 = New System.Windows.Forms.Label()
        Me.ComboBox48 = New System.Windows.Forms.ComboBox()
        Me.Label203 = New System.Windows.Forms.Label()
        Me.ComboBox47 = New System.Windows.Forms.ComboBox()
        Me.Label424 = New System.Windows.Forms.Label()
        Me.TextBox43 = New System.Windows.Forms.TextBox()
        Me.Label425 = New System.Windows.Forms.Label()
        Me.MaskedTextBox5 = New System.Windows.Forms.MaskedTextBox()
        Me.Label426 = New System.Windows.Forms.Label()
        Me.MaskedTextBox6 = New System.Windows.Forms.MaskedTextBox()
        Me.Label427 = New System.Windows.Forms.Label()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Label428 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label429 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label430 = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label431 = New System.Windows.Forms.Label()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.Label432 = New System.Windows.Forms.Label()
        Me.ComboBox29 = New System.Windows.Forms.ComboBox()
        Me.Label433 = New System.Windows.Forms.Label()
        Me.TextBox23 = New System.Windows.Forms.TextBox()
        Me.Label434 = New System.Windows.Forms.Label()
        Me.TextBox25 = New System.Windows.Forms.TextBox()
        Me.Label435 = New System.Windows.Forms.Label()
        Me.TextBox27 = New System.Windows.Forms.TextBox()
        Me.Label436 = New System.Windows.Forms.Label()
        Me.TextBox29 = New System.Windows.Forms.TextBox()
        Me.Label437 = New System.Windows.Forms.Label()
        Me.TextBox26 = New System.Windows.Forms.TextBox()
        Me.Label438 = New System.Windows.Forms.Label()
        Me.TextBox28 = New System.Windows.Forms.TextBox()
        Me.Label439 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label440 = New System.Windows.Forms.Label()
        Me.TextBox19 = New System.Windows.Forms.TextBox()
        Me.Label441 = New System.Windows.Forms.Label()
        Me.TextBox18 = New System.Windows.Forms.TextBox()
        Me.Label442 = New System.Windows.Forms.Label()
        Me.TextBox17 = New System.Windows.Forms.TextBox()
        Me.Label443 = New System.Windows.Forms.Label()
        Me.TextBox16 = New System.Windows.Forms.TextBox()
        Me.Label444 = New System.Windows.Forms.Label()
        Me.TextBox20 = New System.Windows.Forms.TextBox()
        Me.Label445 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label446 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label447 = New System.Windows.Forms.Label()
        Me.TextBox65 = New System.Windows.Forms.TextBox()
        Me.Label448 = New System.Windows.Forms.Label()
        Me.TextBox67 = New System.Windows.Forms.TextBox()
        Me.Label449 = New System.Windows.Forms.Label()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.Label450 = New System.Windows.Forms.Label()
        Me.MaskedTextBox7 = New System.Windows.Forms.MaskedTextBox()
        Me.Label451 = New System.Windows.Forms.Label()
        Me.MaskedTextBox4 = New System.Windows.Forms.MaskedTextBox()
        Me.Label452 = New System.Windows.Forms.Label()
        Me.TextBox71 = New System.Windows.Forms.TextBox()
        Me.Label453 = New System.Windows.Forms.Label()
        Me.TextBox64 = New System.Windows.Forms.TextBox()
        Me.Label454 = New System.Windows.Forms.Label()
        Me.ComboBox37 = New System.Windows.Forms.ComboBox()
        Me.Label455 = New System.Windows.Forms.Label()
        Me.TextBox116 = New System.Windows.Forms.TextBox()
        Me.Label456 = New System.Windows.Forms.Label()
        Me.DateTimePicker7 = New System.Windows.Forms.DateTimePicker()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Button311 = New System.Windows.Forms.Button()
        Me.ListBox302 = New System.Windows.Forms.ListBox()
        Me.Button312 = New System.Windows.Forms.Button()
        Me.Button313 = New System.Windows.Forms.Button()
        Me.Button314 = New System.Windows.Forms.Button()
        Me.Button315 = New System.Windows.Forms.Button()
        Me.Label457 = New System.Windows.Forms.Label()
        Me.ComboBox56 = New System.Windows.Forms.ComboBox()
        Me.Label458 = New System.Windows.Forms.Label()
        Me.ComboBox70 = New System.Windows.Forms.ComboBox()
        Me.Label459 = New System.Windows.Forms.Label()
        Me.ComboBox24 = New System.Windows.Forms.ComboBox()
        Me.Label460 = New System.Windows.Forms.Label()
        Me.ComboBox79 = New System.Windows.Forms.ComboBox()
        Me.Label461 = New System.Windows.Forms.Label()
        Me.ComboBox68 = New System.Windows.Forms.ComboBox()
        Me.Label269 = New System.Windows.Forms.Label()
        Me.ComboBox76 = New System.Windows.Forms.ComboBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.ComboBox23 = New System.Windows.Forms.ComboBox()
        Me.Label462 = New System.Windows.Forms.Label()
        Me.ComboBox22 = New System.Windows.Forms.ComboBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.ComboBox27 = New System.Windows.Forms.ComboBox()
        Me.Label261 = New System.Windows.Forms.Label()
        Me.ComboBox28 = New System.Windows.Forms.ComboBox()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.ComboBox54 = New System.Windows.Forms.ComboBox()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.ComboBox72 = New System.Windows.Forms.ComboBox()
        Me.Label463 = New System.Windows.Forms.Label()
        Me.ComboBox59 = New System.Windows.Forms.ComboBox()
        Me.Label464 = New System.Windows.Forms.Label()
        Me.ComboBox69 = New System.Windows.Forms.ComboBox()
        Me.Label465 = New System.Windows.Forms.Label()
        Me.DateTimePicker301 = New System.Windows.Forms.DateTimePicker()
        Me.Label466 = New System.Windows.Forms.Label()
        Me.DateTimePicker302 = New System.Windows.Forms.DateTimePicker()
        Me.Button323 = New System.Windows.Forms.Button()
        Me.Label467 = New System.Windows.Forms.Label()
        Me.TextBox305 = New System.Windows.Forms.TextBox()
        Me.Label468 = New System.Windows.Forms.Label()
        Me.TextBox306 = New System.Windows.Forms.TextBox()
        Me.Button324 = New System.Windows.Forms.Button()
        Me.Button325 = New System.Windows.Forms.Button()
        Me.Button326 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.Label469 = New System.Windows.Forms.Label()
        Me.TextBox302 = New System.Windows.Forms.TextBox()
        Me.Button316 = New System.Windows.Forms.Button()
        Me.Button317 = New System.Windows.Forms.Button()
        Me.Label470 = New System.Windows.Forms.Label()
        Me.ListBox303 = New System.Windows.Forms.ListBox()
        Me.Label471 = New System.Windows.Forms.Label()
        Me.ListBox304 = New System.Windows.Forms.ListBox()
        Me.Button318 = New System.Windows.Forms.Button()
        Me.Label472 = New System.Windows.Forms.Label()
        Me.TextBox303 = New System.Windows.Forms.TextBox()
        Me.Button319 = New System.Windows.Forms.Button()
        Me.Label473 = New System.Windows.Forms.Label()
        Me.ListBox305 = New System.Windows.Forms.ListBox()
        Me.Button320 = New System.Windows.Forms.Button()
        Me.Button340 = New System.Windows.Forms.Button()
        Me.Label474 = New System.Windows.Forms.Label()
        Me.ListBox306 = New System.Windows.Forms.ListBox()
        Me.Label475 = New System.Windows.Forms.Label()
        Me.TextBox304 = New System.Windows.Forms.TextBox()
        Me.Button321 = New System.Windows.Forms.Button()
        Me.Button322 = New System.Windows.Forms.Button()
        Me.Label476 = New System.Windows.Forms.Label()
        Me.ComboBox301 = New System.Windows.Forms.ComboBox()
        Me.Label477 = New System.Windows.Forms.Label()
        Me.TextBox37 = New System.Windows.Forms.TextBox()
        Me.Label478 = New System.Windows.Forms.Label()
        Me.TextBox39 = New System.Windows.Forms.TextBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox17 = New System.Windows.Forms.CheckBox()
        Me.Button327 = New System.Windows.Forms.Button()
        Me.Label479 = New System.Windows.Forms.Label()
        Me.TextBox73 = New System.Windows.Forms.TextBox()
        Me.Label480 = New System.Windows.Forms.Label()
        Me.TextBox75 = New System.Windows.Forms.TextBox()
        Me.Label481 = New System.Windows.Forms.Label()
        Me.TextBox87 = New System.Windows.Forms.TextBox()
        Me.Label482 = New System.Windows.Forms.Label()
        Me.TextBox79 = New System.Windows.Forms.TextBox()
        Me.Label483 = New System.Windows.Forms.Label()
        Me.TextBox78 = New System.Windows.Forms.TextBox()
        Me.Label484 = New System.Windows.Forms.Label()
        Me.TextBox86 = New System.Windows.Forms.TextBox()
        Me.Label485 = New System.Windows.Forms.Label()
        Me.TextBox89 = New System.Windows.Forms.TextBox()
        Me.Label486 = New System.Windows.Forms.Label()
        Me.TextBox88 = New System.Windows.Forms.TextBox()
        Me.Button329 = New System.Windows.Forms.Button()
        Me.Label487 = New System.Windows.Forms.Label()
        Me.ComboBox302 = New System.Windows.Forms.ComboBox()
        Me.ListBox307 = New System.Windows.Forms.ListBox()
        Me.Label488 = New System.Windows.Forms.Label()
        Me.TextBox307 = New System.Windows.Forms.TextBox()
        Me.Button330 = New System.Windows.Forms.Button()
        Me.Button331 = New System.Windows.Forms.Button()
        Me.Button332 = New System.Windows.Forms.Button()
        Me.Button333 = New System.Windows.Forms.Button()
        Me.Button334 = New System.Windows.Forms.Button()
        Me.Label489 = New System.Windows.Forms.Label()
        Me.TextBox308 = New System.Windows.Forms.TextBox()
        Me.Label490 = New System.Windows.Forms.Label()
        Me.TextBox309 = New System.Windows.Forms.TextBox()
        Me.CheckBox301 = New System.Windows.Forms.CheckBox()
        Me.Label491 = New System.Windows.Forms.Label()
        Me.TextBox310 = New System.Windows.Forms.TextBox()
        Me.Label492 = New System.Windows.Forms.Label()
        Me.TextBox311 = New System.Windows.Forms.TextBox()
        Me.Button335 = New System.Windows.Forms.Button()
        Me.Button336 = New System.Windows.Forms.Button()
        Me.Label493 = New System.Windows.Forms.Label()
        Me.TextBox312 = New System.Windows.Forms.TextBox()
        Me.Button337 = New System.Windows.Forms.Button()
        Me.Label304 = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.GroupBox20.SuspendLayout()
        Me.GroupBox21.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ErrorStatusLabel})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ErrorStatusLabel
        '
        Me.ErrorStatusLabel.Name = "ErrorStatusLabel"
        Me.ErrorStatusLabel.Text = "Ready"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage1, Me.TabPage2, Me.TabPage3, Me.TabPage4, Me.TabPage5})
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TabPage1
        '
        Me.TabPage1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label400, Me.txtLname, Me.Label401, Me.txtFname, Me.Label402, Me.TextBox24, Me.Label403, Me.txtDob, Me.Label404, Me.TextBox40, Me.Label405, Me.txtID, Me.Label406, Me.TextBox63, Me.Label407, Me.TextBox8, Me.Button16, Me.Button301, Me.Label12, Me.Button302, Me.Button303, Me.Button304, Me.Button305, Me.Button338, Me.Button339, Me.Label8, Me.Label408, Me.ComboBox10, Me.Label409, Me.ComboBox7, Me.Label410, Me.ComboBox8, Me.Label411, Me.MaskedTextBox3, Me.Label412, Me.MaskedTextBox2, Me.Label413, Me.ComboBox35, Me.GroupBox17, Me.GroupBox18, Me.GroupBox19, Me.GroupBox20, Me.GroupBox21, Me.TabControl2, Me.imgClient, Me.imgClient2, Me.PictureBox2, Me.Label92})
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Members"
        Me.TabPage1.AutoScroll = True
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label459, Me.ComboBox24, Me.Label460, Me.ComboBox79, Me.Label461, Me.ComboBox68, Me.Label269, Me.ComboBox76, Me.Label110, Me.ComboBox23, Me.Label462, Me.ComboBox22, Me.Label117, Me.ComboBox27, Me.Label261, Me.ComboBox28, Me.Label189, Me.ComboBox54, Me.Label185, Me.ComboBox72, Me.Label463, Me.ComboBox59, Me.Label464, Me.ComboBox69, Me.Label465, Me.DateTimePicker301, Me.Label466, Me.DateTimePicker302, Me.Button323, Me.Label467, Me.TextBox305, Me.Label468, Me.TextBox306, Me.Button324, Me.Button325, Me.Button326, Me.ListView1})
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Reports"
        Me.TabPage2.AutoScroll = True
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label469, Me.TextBox302, Me.Button316, Me.Button317, Me.Label470, Me.ListBox303, Me.Label471, Me.ListBox304, Me.Button318, Me.Label472, Me.TextBox303, Me.Button319})
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Import"
        Me.TabPage3.AutoScroll = True
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label473, Me.ListBox305, Me.Button320, Me.Button340, Me.Label474, Me.ListBox306, Me.Label475, Me.TextBox304, Me.Button321, Me.Button322})
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Export"
        Me.TabPage4.AutoScroll = True
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label476, Me.ComboBox301, Me.Label477, Me.TextBox37, Me.Label478, Me.TextBox39, Me.CheckBox8, Me.CheckBox9, Me.CheckBox10, Me.CheckBox17, Me.Button327, Me.Label479, Me.TextBox73, Me.Label480, Me.TextBox75, Me.Label481, Me.TextBox87, Me.Label482, Me.TextBox79, Me.Label483, Me.TextBox78, Me.Label484, Me.TextBox86, Me.Label485, Me.TextBox89, Me.Label486, Me.TextBox88, Me.Button329, Me.Label487, Me.ComboBox302, Me.ListBox307, Me.Label488, Me.TextBox307, Me.Button330, Me.Button331, Me.Button332, Me.Button333, Me.Button334, Me.Label489, Me.TextBox308, Me.Label490, Me.TextBox309, Me.CheckBox301, Me.Label491, Me.TextBox310, Me.Label492, Me.TextBox311, Me.Button335, Me.Button336, Me.Label493, Me.TextBox312, Me.Button337, Me.Label304})
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Text = "Administration"
        Me.TabPage5.AutoScroll = True
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'DL_BZ_TIMER
        '
        Me.DL_BZ_TIMER.Interval = 1000
        '
        'Label400
        '
        Me.Label400.Location = New System.Drawing.Point(8, 8)
        Me.Label400.Name = "Label400"
        Me.Label400.Size = New System.Drawing.Size(95, 20)
        Me.Label400.AutoSize = False
        Me.Label400.Text = "Last name"
        '
        'txtLname
        '
        Me.txtLname.Location = New System.Drawing.Point(105, 8)
        Me.txtLname.Name = "txtLname"
        Me.txtLname.Size = New System.Drawing.Size(120, 20)
        '
        'Label401
        '
        Me.Label401.Location = New System.Drawing.Point(237, 8)
        Me.Label401.Name = "Label401"
        Me.Label401.Size = New System.Drawing.Size(95, 20)
        Me.Label401.AutoSize = False
        Me.Label401.Text = "First name"
        '
        'txtFname
        '
        Me.txtFname.Location = New System.Drawing.Point(334, 8)
        Me.txtFname.Name = "txtFname"
        Me.txtFname.Size = New System.Drawing.Size(120, 20)
        '
        'Label402
        '
        Me.Label402.Location = New System.Drawing.Point(466, 8)
        Me.Label402.Name = "Label402"
        Me.Label402.Size = New System.Drawing.Size(95, 20)
        Me.Label402.AutoSize = False
        Me.Label402.Text = "MI"
        '
        'TextBox24
        '
        Me.TextBox24.Location = New System.Drawing.Point(563, 8)
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Size = New System.Drawing.Size(30, 20)
        '
        'Label403
        '
        Me.Label403.Location = New System.Drawing.Point(8, 34)
        Me.Label403.Name = "Label403"
        Me.Label403.Size = New System.Drawing.Size(95, 20)
        Me.Label403.AutoSize = False
        Me.Label403.Text = "Birth date"
        '
        'txtDob
        '
        Me.txtDob.Location = New System.Drawing.Point(105, 34)
        Me.txtDob.Name = "txtDob"
        Me.txtDob.Size = New System.Drawing.Size(80, 20)
        Me.txtDob.Mask = "00/00/0000"
        '
        'Label404
        '
        Me.Label404.Location = New System.Drawing.Point(8, 62)
        Me.Label404.Name = "Label404"
        Me.Label404.Size = New System.Drawing.Size(95, 20)
        Me.Label404.AutoSize = False
        Me.Label404.Text = "Card no."
        '
        'TextBox40
        '
        Me.TextBox40.Location = New System.Drawing.Point(105, 62)
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.Size = New System.Drawing.Size(120, 20)
        '
        'Label405
        '
        Me.Label405.Location = New System.Drawing.Point(237, 62)
        Me.Label405.Name = "Label405"
        Me.Label405.Size = New System.Drawing.Size(95, 20)
        Me.Label405.AutoSize = False
        Me.Label405.Text = "Member no."
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(334, 62)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(120, 20)
        '
        'Label406
        '
        Me.Label406.Location = New System.Drawing.Point(466, 62)
        Me.Label406.Name = "Label406"
        Me.Label406.Size = New System.Drawing.Size(95, 20)
        Me.Label406.AutoSize = False
        Me.Label406.Text = "Family (RelID)"
        '
        'TextBox63
        '
        Me.TextBox63.Location = New System.Drawing.Point(563, 62)
        Me.TextBox63.Name = "TextBox63"
        Me.TextBox63.Size = New System.Drawing.Size(120, 20)
        '
        'Label407
        '
        Me.Label407.Location = New System.Drawing.Point(8, 88)
        Me.Label407.Name = "Label407"
        Me.Label407.Size = New System.Drawing.Size(95, 20)
        Me.Label407.AutoSize = False
        Me.Label407.Text = "Address"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(105, 88)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(150, 20)
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(8, 116)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(90, 24)
        Me.Button16.Text = "Find"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button301
        '
        Me.Button301.Location = New System.Drawing.Point(110, 116)
        Me.Button301.Name = "Button301"
        Me.Button301.Size = New System.Drawing.Size(30, 24)
        Me.Button301.Text = "<"
        Me.Button301.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(152, 116)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(120, 20)
        Me.Label12.AutoSize = True
        '
        'Button302
        '
        Me.Button302.Location = New System.Drawing.Point(284, 116)
        Me.Button302.Name = "Button302"
        Me.Button302.Size = New System.Drawing.Size(30, 24)
        Me.Button302.Text = ">"
        Me.Button302.UseVisualStyleBackColor = True
        '
        'Button303
        '
        Me.Button303.Location = New System.Drawing.Point(326, 116)
        Me.Button303.Name = "Button303"
        Me.Button303.Size = New System.Drawing.Size(90, 24)
        Me.Button303.Text = "New"
        Me.Button303.UseVisualStyleBackColor = True
        '
        'Button304
        '
        Me.Button304.Location = New System.Drawing.Point(428, 116)
        Me.Button304.Name = "Button304"
        Me.Button304.Size = New System.Drawing.Size(90, 24)
        Me.Button304.Text = "Add"
        Me.Button304.UseVisualStyleBackColor = True
        '
        'Button305
        '
        Me.Button305.Location = New System.Drawing.Point(530, 116)
        Me.Button305.Name = "Button305"
        Me.Button305.Size = New System.Drawing.Size(90, 24)
        Me.Button305.Text = "Save"
        Me.Button305.UseVisualStyleBackColor = True
        '
        'Button338
        '
        Me.Button338.Location = New System.Drawing.Point(8, 146)
        Me.Button338.Name = "Button338"
        Me.Button338.Size = New System.Drawing.Size(90, 24)
        Me.Button338.Text = "Scan"
        Me.Button338.UseVisualStyleBackColor = True
        '
        'Button339
        '
        Me.Button339.Location = New System.Drawing.Point(110, 146)
        Me.Button339.Name = "Button339"
        Me.Button339.Size = New System.Drawing.Size(90, 24)
        Me.Button339.Text = "Scan image"
        Me.Button339.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(212, 146)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 20)
        Me.Label8.AutoSize = True
        Me.Label8.Visible = False
        '
        'Label408
        '
        Me.Label408.Location = New System.Drawing.Point(8, 178)
        Me.Label408.Name = "Label408"
        Me.Label408.Size = New System.Drawing.Size(95, 20)
        Me.Label408.AutoSize = False
        Me.Label408.Text = "Status"
        '
        'ComboBox10
        '
        Me.ComboBox10.Location = New System.Drawing.Point(105, 178)
        Me.ComboBox10.Name = "ComboBox10"
        Me.ComboBox10.Size = New System.Drawing.Size(120, 21)
        '
        'Label409
        '
        Me.Label409.Location = New System.Drawing.Point(237, 178)
        Me.Label409.Name = "Label409"
        Me.Label409.Size = New System.Drawing.Size(95, 20)
        Me.Label409.AutoSize = False
        Me.Label409.Text = "Gender"
        '
        'ComboBox7
        '
        Me.ComboBox7.Location = New System.Drawing.Point(334, 178)
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.Size = New System.Drawing.Size(120, 21)
        '
        'Label410
        '
        Me.Label410.Location = New System.Drawing.Point(466, 178)
        Me.Label410.Name = "Label410"
        Me.Label410.Size = New System.Drawing.Size(95, 20)
        Me.Label410.AutoSize = False
        Me.Label410.Text = "Class"
        '
        'ComboBox8
        '
        Me.ComboBox8.Location = New System.Drawing.Point(563, 178)
        Me.ComboBox8.Name = "ComboBox8"
        Me.ComboBox8.Size = New System.Drawing.Size(120, 21)
        '
        'Label411
        '
        Me.Label411.Location = New System.Drawing.Point(8, 207)
        Me.Label411.Name = "Label411"
        Me.Label411.Size = New System.Drawing.Size(95, 20)
        Me.Label411.AutoSize = False
        Me.Label411.Text = "Enrolled"
        '
        'MaskedTextBox3
        '
        Me.MaskedTextBox3.Location = New System.Drawing.Point(105, 207)
        Me.MaskedTextBox3.Name = "MaskedTextBox3"
        Me.MaskedTextBox3.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox3.Mask = "00/00/0000"
        '
        'Label412
        '
        Me.Label412.Location = New System.Drawing.Point(197, 207)
        Me.Label412.Name = "Label412"
        Me.Label412.Size = New System.Drawing.Size(95, 20)
        Me.Label412.AutoSize = False
        Me.Label412.Text = "Expires"
        '
        'MaskedTextBox2
        '
        Me.MaskedTextBox2.Location = New System.Drawing.Point(294, 207)
        Me.MaskedTextBox2.Name = "MaskedTextBox2"
        Me.MaskedTextBox2.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox2.Mask = "00/00/0000"
        '
        'Label413
        '
        Me.Label413.Location = New System.Drawing.Point(386, 207)
        Me.Label413.Name = "Label413"
        Me.Label413.Size = New System.Drawing.Size(95, 20)
        Me.Label413.AutoSize = False
        Me.Label413.Text = "Tracking"
        '
        'ComboBox35
        '
        Me.ComboBox35.Location = New System.Drawing.Point(483, 207)
        Me.ComboBox35.Name = "ComboBox35"
        Me.ComboBox35.Size = New System.Drawing.Size(120, 21)
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label23, Me.ComboBox3, Me.Label24, Me.ComboBox4, Me.Button9, Me.Button56, Me.Label414, Me.TextBox301, Me.Button306, Me.Label300, Me.Label302})
        Me.GroupBox17.Location = New System.Drawing.Point(8, 236)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(300, 250)
        Me.GroupBox17.Text = "Attendance/Activity"
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label415, Me.ComboBox49, Me.Label416, Me.ComboBox50, Me.Label417, Me.DateTimePicker8, Me.Label418, Me.TextBox62, Me.CheckBox51, Me.Label167, Me.Button309, Me.ListBox301, Me.Button310})
        Me.GroupBox18.Location = New System.Drawing.Point(320, 236)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Size = New System.Drawing.Size(300, 300)
        Me.GroupBox18.Text = "Violation"
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.AddRange(New System.Windows.Forms.Control() {Me.ListBox5, Me.Label303, Me.Label149, Me.Button307, Me.Button308, Me.Label419, Me.ComboBox21})
        Me.GroupBox19.Location = New System.Drawing.Point(8, 542)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(300, 250)
        Me.GroupBox19.Text = "Event/Course"
        '
        'GroupBox20
        '
        Me.GroupBox20.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label301})
        Me.GroupBox20.Location = New System.Drawing.Point(320, 542)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New System.Drawing.Size(300, 190)
        Me.GroupBox20.Text = "Points"
        '
        'GroupBox21
        '
        Me.GroupBox21.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label420, Me.ComboBox32, Me.Label421, Me.ComboBox14, Me.Label141, Me.ComboBox31, Me.Label140, Me.ComboBox30, Me.Label422, Me.ComboBox38, Me.Label423, Me.ComboBox46})
        Me.GroupBox21.Location = New System.Drawing.Point(8, 798)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New System.Drawing.Size(300, 190)
        Me.GroupBox21.Text = "Search"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage6, Me.TabPage7, Me.TabPage8, Me.TabPage9, Me.TabPage10, Me.TabPage11, Me.TabPage12, Me.TabPage13})
        Me.TabControl2.Location = New System.Drawing.Point(8, 996)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.Size = New System.Drawing.Size(960, 230)
        '
        'imgClient
        '
        Me.imgClient.Location = New System.Drawing.Point(700, 8)
        Me.imgClient.Name = "imgClient"
        Me.imgClient.Size = New System.Drawing.Size(120, 140)
        Me.imgClient.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgClient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'imgClient2
        '
        Me.imgClient2.Location = New System.Drawing.Point(700, 8)
        Me.imgClient2.Name = "imgClient2"
        Me.imgClient2.Size = New System.Drawing.Size(120, 140)
        Me.imgClient2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgClient2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgClient2.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(830, 8)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(120, 140)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'Label92
        '
        Me.Label92.Location = New System.Drawing.Point(830, 152)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(120, 20)
        Me.Label92.AutoSize = True
        Me.Label92.Text = "No card image"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(95, 20)
        Me.Label9.AutoSize = False
        Me.Label9.Text = "Custom 1"
        '
        'ComboBox12
        '
        Me.ComboBox12.Location = New System.Drawing.Point(105, 22)
        Me.ComboBox12.Name = "ComboBox12"
        Me.ComboBox12.Size = New System.Drawing.Size(120, 21)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 49)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 20)
        Me.Label7.AutoSize = False
        Me.Label7.Text = "Custom 2"
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(105, 49)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(120, 21)
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(8, 76)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(90, 24)
        Me.Button9.Text = "Check in"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button56
        '
        Me.Button56.Location = New System.Drawing.Point(110, 76)
        Me.Button56.Name = "Button56"
        Me.Button56.Size = New System.Drawing.Size(90, 24)
        Me.Button56.Visible = False
        Me.Button56.Text = "Check out"
        Me.Button56.UseVisualStyleBackColor = True
        '
        'Label414
        '
        Me.Label414.Location = New System.Drawing.Point(8, 106)
        Me.Label414.Name = "Label414"
        Me.Label414.Size = New System.Drawing.Size(95, 20)
        Me.Label414.AutoSize = False
        Me.Label414.Text = "Visit note"
        '
        'TextBox301
        '
        Me.TextBox301.Location = New System.Drawing.Point(105, 106)
        Me.TextBox301.Name = "TextBox301"
        Me.TextBox301.Size = New System.Drawing.Size(120, 20)
        '
        'Button306
        '
        Me.Button306.Location = New System.Drawing.Point(8, 132)
        Me.Button306.Name = "Button306"
        Me.Button306.Size = New System.Drawing.Size(130, 24)
        Me.Button306.Text = "Check out everyone"
        Me.Button306.UseVisualStyleBackColor = True
        '
        'Label300
        '
        Me.Label300.Location = New System.Drawing.Point(8, 200)
        Me.Label300.Name = "Label300"
        Me.Label300.Size = New System.Drawing.Size(285, 34)
        Me.Label300.AutoSize = False
        '
        'Label302
        '
        Me.Label302.Location = New System.Drawing.Point(8, 160)
        Me.Label302.Name = "Label302"
        Me.Label302.Size = New System.Drawing.Size(285, 34)
        Me.Label302.AutoSize = False
        '
        'Label415
        '
        Me.Label415.Location = New System.Drawing.Point(8, 22)
        Me.Label415.Name = "Label415"
        Me.Label415.Size = New System.Drawing.Size(95, 20)
        Me.Label415.AutoSize = False
        Me.Label415.Text = "Violation"
        '
        'ComboBox49
        '
        Me.ComboBox49.Location = New System.Drawing.Point(105, 22)
        Me.ComboBox49.Name = "ComboBox49"
        Me.ComboBox49.Size = New System.Drawing.Size(120, 21)
        '
        'Label416
        '
        Me.Label416.Location = New System.Drawing.Point(8, 49)
        Me.Label416.Name = "Label416"
        Me.Label416.Size = New System.Drawing.Size(95, 20)
        Me.Label416.AutoSize = False
        Me.Label416.Text = "Assignment"
        '
        'ComboBox50
        '
        Me.ComboBox50.Location = New System.Drawing.Point(105, 49)
        Me.ComboBox50.Name = "ComboBox50"
        Me.ComboBox50.Size = New System.Drawing.Size(120, 21)
        '
        'Label417
        '
        Me.Label417.Location = New System.Drawing.Point(8, 76)
        Me.Label417.Name = "Label417"
        Me.Label417.Size = New System.Drawing.Size(95, 20)
        Me.Label417.AutoSize = False
        Me.Label417.Text = "When"
        '
        'DateTimePicker8
        '
        Me.DateTimePicker8.Location = New System.Drawing.Point(105, 76)
        Me.DateTimePicker8.Name = "DateTimePicker8"
        Me.DateTimePicker8.Size = New System.Drawing.Size(160, 20)
        Me.DateTimePicker8.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker8.CustomFormat = "MM/dd/yyyy hh:mm tt"
        '
        'Label418
        '
        Me.Label418.Location = New System.Drawing.Point(8, 102)
        Me.Label418.Name = "Label418"
        Me.Label418.Size = New System.Drawing.Size(95, 20)
        Me.Label418.AutoSize = False
        Me.Label418.Text = "Note"
        '
        'TextBox62
        '
        Me.TextBox62.Location = New System.Drawing.Point(105, 102)
        Me.TextBox62.Name = "TextBox62"
        Me.TextBox62.Size = New System.Drawing.Size(120, 20)
        '
        'CheckBox51
        '
        Me.CheckBox51.Location = New System.Drawing.Point(8, 128)
        Me.CheckBox51.Name = "CheckBox51"
        Me.CheckBox51.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox51.Text = "Excused"
        '
        'Label167
        '
        Me.Label167.Location = New System.Drawing.Point(130, 128)
        Me.Label167.Name = "Label167"
        Me.Label167.Size = New System.Drawing.Size(120, 20)
        Me.Label167.AutoSize = True
        Me.Label167.Text = "Count: 0"
        '
        'Button309
        '
        Me.Button309.Location = New System.Drawing.Point(8, 154)
        Me.Button309.Name = "Button309"
        Me.Button309.Size = New System.Drawing.Size(90, 24)
        Me.Button309.Text = "Record"
        Me.Button309.UseVisualStyleBackColor = True
        '
        'ListBox301
        '
        Me.ListBox301.Location = New System.Drawing.Point(8, 184)
        Me.ListBox301.Name = "ListBox301"
        Me.ListBox301.Size = New System.Drawing.Size(280, 40)
        '
        'Button310
        '
        Me.Button310.Location = New System.Drawing.Point(8, 230)
        Me.Button310.Name = "Button310"
        Me.Button310.Size = New System.Drawing.Size(90, 24)
        Me.Button310.Text = "Delete"
        Me.Button310.UseVisualStyleBackColor = True
        '
        'ListBox5
        '
        Me.ListBox5.Location = New System.Drawing.Point(8, 22)
        Me.ListBox5.Name = "ListBox5"
        Me.ListBox5.Size = New System.Drawing.Size(280, 80)
        '
        'Label303
        '
        Me.Label303.Location = New System.Drawing.Point(8, 108)
        Me.Label303.Name = "Label303"
        Me.Label303.Size = New System.Drawing.Size(120, 20)
        Me.Label303.AutoSize = True
        '
        'Label149
        '
        Me.Label149.Location = New System.Drawing.Point(140, 108)
        Me.Label149.Name = "Label149"
        Me.Label149.Size = New System.Drawing.Size(120, 20)
        Me.Label149.AutoSize = True
        '
        'Button307
        '
        Me.Button307.Location = New System.Drawing.Point(8, 134)
        Me.Button307.Name = "Button307"
        Me.Button307.Size = New System.Drawing.Size(90, 24)
        Me.Button307.Text = "Check in"
        Me.Button307.UseVisualStyleBackColor = True
        '
        'Button308
        '
        Me.Button308.Location = New System.Drawing.Point(110, 134)
        Me.Button308.Name = "Button308"
        Me.Button308.Size = New System.Drawing.Size(90, 24)
        Me.Button308.Text = "Check out"
        Me.Button308.UseVisualStyleBackColor = True
        '
        'Label419
        '
        Me.Label419.Location = New System.Drawing.Point(8, 164)
        Me.Label419.Name = "Label419"
        Me.Label419.Size = New System.Drawing.Size(95, 20)
        Me.Label419.AutoSize = False
        Me.Label419.Text = "Type"
        '
        'ComboBox21
        '
        Me.ComboBox21.Location = New System.Drawing.Point(105, 164)
        Me.ComboBox21.Name = "ComboBox21"
        Me.ComboBox21.Size = New System.Drawing.Size(120, 21)
        '
        'Label301
        '
        Me.Label301.Location = New System.Drawing.Point(8, 22)
        Me.Label301.Name = "Label301"
        Me.Label301.Size = New System.Drawing.Size(120, 20)
        Me.Label301.AutoSize = True
        '
        'Label420
        '
        Me.Label420.Location = New System.Drawing.Point(8, 22)
        Me.Label420.Name = "Label420"
        Me.Label420.Size = New System.Drawing.Size(95, 20)
        Me.Label420.AutoSize = False
        Me.Label420.Text = "Violation type"
        '
        'ComboBox32
        '
        Me.ComboBox32.Location = New System.Drawing.Point(105, 22)
        Me.ComboBox32.Name = "ComboBox32"
        Me.ComboBox32.Size = New System.Drawing.Size(120, 21)
        '
        'Label421
        '
        Me.Label421.Location = New System.Drawing.Point(8, 49)
        Me.Label421.Name = "Label421"
        Me.Label421.Size = New System.Drawing.Size(95, 20)
        Me.Label421.AutoSize = False
        Me.Label421.Text = "Class"
        '
        'ComboBox14
        '
        Me.ComboBox14.Location = New System.Drawing.Point(105, 49)
        Me.ComboBox14.Name = "ComboBox14"
        Me.ComboBox14.Size = New System.Drawing.Size(120, 21)
        '
        'Label141
        '
        Me.Label141.Location = New System.Drawing.Point(8, 76)
        Me.Label141.Name = "Label141"
        Me.Label141.Size = New System.Drawing.Size(95, 20)
        Me.Label141.AutoSize = False
        Me.Label141.Text = "Misc List 1"
        '
        'ComboBox31
        '
        Me.ComboBox31.Location = New System.Drawing.Point(105, 76)
        Me.ComboBox31.Name = "ComboBox31"
        Me.ComboBox31.Size = New System.Drawing.Size(120, 21)
        '
        'Label140
        '
        Me.Label140.Location = New System.Drawing.Point(8, 103)
        Me.Label140.Name = "Label140"
        Me.Label140.Size = New System.Drawing.Size(95, 20)
        Me.Label140.AutoSize = False
        Me.Label140.Text = "Misc List 2"
        '
        'ComboBox30
        '
        Me.ComboBox30.Location = New System.Drawing.Point(105, 103)
        Me.ComboBox30.Name = "ComboBox30"
        Me.ComboBox30.Size = New System.Drawing.Size(120, 21)
        '
        'Label422
        '
        Me.Label422.Location = New System.Drawing.Point(8, 130)
        Me.Label422.Name = "Label422"
        Me.Label422.Size = New System.Drawing.Size(95, 20)
        Me.Label422.AutoSize = False
        Me.Label422.Text = "Pass type"
        '
        'ComboBox38
        '
        Me.ComboBox38.Location = New System.Drawing.Point(105, 130)
        Me.ComboBox38.Name = "ComboBox38"
        Me.ComboBox38.Size = New System.Drawing.Size(120, 21)
        '
        'Label423
        '
        Me.Label423.Location = New System.Drawing.Point(8, 157)
        Me.Label423.Name = "Label423"
        Me.Label423.Size = New System.Drawing.Size(95, 20)
        Me.Label423.AutoSize = False
        Me.Label423.Text = "Pass origin"
        '
        'ComboBox46
        '
        Me.ComboBox46.Location = New System.Drawing.Point(105, 157)
        Me.ComboBox46.Name = "ComboBox46"
        Me.ComboBox46.Size = New System.Drawing.Size(120, 21)
        '
        'TabPage6
        '
        Me.TabPage6.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label36, Me.ComboBox5, Me.Label35, Me.ComboBox6, Me.Label37, Me.TextBox5, Me.Label34, Me.TextBox6, Me.Label202, Me.ComboBox48, Me.Label203, Me.ComboBox47, Me.Label424, Me.TextBox43, Me.Label425, Me.MaskedTextBox5, Me.Label426, Me.MaskedTextBox6, Me.Label427, Me.RichTextBox1})
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Text = "Member"
        Me.TabPage6.AutoScroll = True
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label428, Me.TextBox9, Me.Label429, Me.TextBox10, Me.Label430, Me.TextBox11, Me.Label431, Me.TextBox12, Me.Label432, Me.ComboBox29, Me.Label433, Me.TextBox23, Me.Label434, Me.TextBox25, Me.Label435, Me.TextBox27, Me.Label436, Me.TextBox29, Me.Label437, Me.TextBox26, Me.Label438, Me.TextBox28, Me.Label439, Me.TextBox7})
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Text = "CONTACT"
        Me.TabPage7.AutoScroll = True
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label440, Me.TextBox19, Me.Label441, Me.TextBox18, Me.Label442, Me.TextBox17, Me.Label443, Me.TextBox16, Me.Label444, Me.TextBox20})
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Text = "VEHICLE"
        Me.TabPage8.AutoScroll = True
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'TabPage9
        '
        Me.TabPage9.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label445, Me.TextBox3, Me.Label446, Me.TextBox4})
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Text = "MISC"
        Me.TabPage9.AutoScroll = True
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'TabPage10
        '
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Text = "OTHER"
        Me.TabPage10.AutoScroll = True
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'TabPage11
        '
        Me.TabPage11.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label447, Me.TextBox65, Me.Label448, Me.TextBox67, Me.Label449, Me.TextBox14, Me.Label450, Me.MaskedTextBox7, Me.Label451, Me.MaskedTextBox4, Me.Label452, Me.TextBox71, Me.Label453, Me.TextBox64, Me.Label454, Me.ComboBox37, Me.Label455, Me.TextBox116, Me.Label456, Me.DateTimePicker7, Me.PictureBox4, Me.Button311, Me.ListBox302, Me.Button312, Me.Button313, Me.Button314, Me.Button315})
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Text = "FAMILY"
        Me.TabPage11.AutoScroll = True
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'TabPage12
        '
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Text = "SCHEDULE"
        Me.TabPage12.AutoScroll = True
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'TabPage13
        '
        Me.TabPage13.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label457, Me.ComboBox56, Me.Label458, Me.ComboBox70})
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Text = "PASSES"
        Me.TabPage13.AutoScroll = True
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(8, 22)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(95, 20)
        Me.Label23.AutoSize = False
        Me.Label23.Text = "Custom 1"
        '
        'ComboBox3
        '
        Me.ComboBox3.Location = New System.Drawing.Point(105, 22)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(120, 21)
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(8, 49)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(95, 20)
        Me.Label24.AutoSize = False
        Me.Label24.Text = "Custom 2"
        '
        'ComboBox4
        '
        Me.ComboBox4.Location = New System.Drawing.Point(105, 49)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(120, 21)
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(466, 8)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(95, 20)
        Me.Label36.AutoSize = False
        Me.Label36.Text = "List 1"
        '
        'ComboBox5
        '
        Me.ComboBox5.Location = New System.Drawing.Point(563, 8)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(120, 21)
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(695, 8)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(95, 20)
        Me.Label35.AutoSize = False
        Me.Label35.Text = "List 2"
        '
        'ComboBox6
        '
        Me.ComboBox6.Location = New System.Drawing.Point(792, 8)
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.Size = New System.Drawing.Size(120, 21)
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(8, 35)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(95, 20)
        Me.Label37.AutoSize = False
        Me.Label37.Text = "Box 1"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(105, 35)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(120, 20)
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(237, 35)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(95, 20)
        Me.Label34.AutoSize = False
        Me.Label34.Text = "Box 2"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(334, 35)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(120, 20)
        '
        'Label202
        '
        Me.Label202.Location = New System.Drawing.Point(466, 35)
        Me.Label202.Name = "Label202"
        Me.Label202.Size = New System.Drawing.Size(95, 20)
        Me.Label202.AutoSize = False
        Me.Label202.Text = "List 3"
        '
        'ComboBox48
        '
        Me.ComboBox48.Location = New System.Drawing.Point(563, 35)
        Me.ComboBox48.Name = "ComboBox48"
        Me.ComboBox48.Size = New System.Drawing.Size(120, 21)
        '
        'Label203
        '
        Me.Label203.Location = New System.Drawing.Point(695, 35)
        Me.Label203.Name = "Label203"
        Me.Label203.Size = New System.Drawing.Size(95, 20)
        Me.Label203.AutoSize = False
        Me.Label203.Text = "List 4"
        '
        'ComboBox47
        '
        Me.ComboBox47.Location = New System.Drawing.Point(792, 35)
        Me.ComboBox47.Name = "ComboBox47"
        Me.ComboBox47.Size = New System.Drawing.Size(120, 21)
        '
        'Label424
        '
        Me.Label424.Location = New System.Drawing.Point(8, 62)
        Me.Label424.Name = "Label424"
        Me.Label424.Size = New System.Drawing.Size(95, 20)
        Me.Label424.AutoSize = False
        Me.Label424.Text = "Pass no."
        '
        'TextBox43
        '
        Me.TextBox43.Location = New System.Drawing.Point(105, 62)
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Size = New System.Drawing.Size(120, 20)
        '
        'Label425
        '
        Me.Label425.Location = New System.Drawing.Point(237, 62)
        Me.Label425.Name = "Label425"
        Me.Label425.Size = New System.Drawing.Size(95, 20)
        Me.Label425.AutoSize = False
        Me.Label425.Text = "Suspended from"
        '
        'MaskedTextBox5
        '
        Me.MaskedTextBox5.Location = New System.Drawing.Point(334, 62)
        Me.MaskedTextBox5.Name = "MaskedTextBox5"
        Me.MaskedTextBox5.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox5.Mask = "00/00/0000"
        '
        'Label426
        '
        Me.Label426.Location = New System.Drawing.Point(426, 62)
        Me.Label426.Name = "Label426"
        Me.Label426.Size = New System.Drawing.Size(95, 20)
        Me.Label426.AutoSize = False
        Me.Label426.Text = "Suspended to"
        '
        'MaskedTextBox6
        '
        Me.MaskedTextBox6.Location = New System.Drawing.Point(523, 62)
        Me.MaskedTextBox6.Name = "MaskedTextBox6"
        Me.MaskedTextBox6.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox6.Mask = "00/00/0000"
        '
        'Label427
        '
        Me.Label427.Location = New System.Drawing.Point(8, 90)
        Me.Label427.Name = "Label427"
        Me.Label427.Size = New System.Drawing.Size(95, 20)
        Me.Label427.AutoSize = False
        Me.Label427.Text = "Notes"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(105, 90)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(400, 60)
        '
        'Label428
        '
        Me.Label428.Location = New System.Drawing.Point(8, 8)
        Me.Label428.Name = "Label428"
        Me.Label428.Size = New System.Drawing.Size(95, 20)
        Me.Label428.AutoSize = False
        Me.Label428.Text = "Address 2"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(105, 8)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(120, 20)
        '
        'Label429
        '
        Me.Label429.Location = New System.Drawing.Point(237, 8)
        Me.Label429.Name = "Label429"
        Me.Label429.Size = New System.Drawing.Size(95, 20)
        Me.Label429.AutoSize = False
        Me.Label429.Text = "City"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(334, 8)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(120, 20)
        '
        'Label430
        '
        Me.Label430.Location = New System.Drawing.Point(466, 8)
        Me.Label430.Name = "Label430"
        Me.Label430.Size = New System.Drawing.Size(95, 20)
        Me.Label430.AutoSize = False
        Me.Label430.Text = "State"
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(563, 8)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(120, 20)
        '
        'Label431
        '
        Me.Label431.Location = New System.Drawing.Point(695, 8)
        Me.Label431.Name = "Label431"
        Me.Label431.Size = New System.Drawing.Size(95, 20)
        Me.Label431.AutoSize = False
        Me.Label431.Text = "Zip"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(792, 8)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(120, 20)
        '
        'Label432
        '
        Me.Label432.Location = New System.Drawing.Point(8, 34)
        Me.Label432.Name = "Label432"
        Me.Label432.Size = New System.Drawing.Size(95, 20)
        Me.Label432.AutoSize = False
        Me.Label432.Text = "Country"
        '
        'ComboBox29
        '
        Me.ComboBox29.Location = New System.Drawing.Point(105, 34)
        Me.ComboBox29.Name = "ComboBox29"
        Me.ComboBox29.Size = New System.Drawing.Size(120, 21)
        '
        'Label433
        '
        Me.Label433.Location = New System.Drawing.Point(237, 34)
        Me.Label433.Name = "Label433"
        Me.Label433.Size = New System.Drawing.Size(95, 20)
        Me.Label433.AutoSize = False
        Me.Label433.Text = "Home phone"
        '
        'TextBox23
        '
        Me.TextBox23.Location = New System.Drawing.Point(334, 34)
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Size = New System.Drawing.Size(120, 20)
        '
        'Label434
        '
        Me.Label434.Location = New System.Drawing.Point(466, 34)
        Me.Label434.Name = "Label434"
        Me.Label434.Size = New System.Drawing.Size(95, 20)
        Me.Label434.AutoSize = False
        Me.Label434.Text = "Alt. phone"
        '
        'TextBox25
        '
        Me.TextBox25.Location = New System.Drawing.Point(563, 34)
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.Size = New System.Drawing.Size(120, 20)
        '
        'Label435
        '
        Me.Label435.Location = New System.Drawing.Point(695, 34)
        Me.Label435.Name = "Label435"
        Me.Label435.Size = New System.Drawing.Size(95, 20)
        Me.Label435.AutoSize = False
        Me.Label435.Text = "Work phone"
        '
        'TextBox27
        '
        Me.TextBox27.Location = New System.Drawing.Point(792, 34)
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Size = New System.Drawing.Size(120, 20)
        '
        'Label436
        '
        Me.Label436.Location = New System.Drawing.Point(8, 61)
        Me.Label436.Name = "Label436"
        Me.Label436.Size = New System.Drawing.Size(95, 20)
        Me.Label436.AutoSize = False
        Me.Label436.Text = "Work ext."
        '
        'TextBox29
        '
        Me.TextBox29.Location = New System.Drawing.Point(105, 61)
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Size = New System.Drawing.Size(120, 20)
        '
        'Label437
        '
        Me.Label437.Location = New System.Drawing.Point(237, 61)
        Me.Label437.Name = "Label437"
        Me.Label437.Size = New System.Drawing.Size(95, 20)
        Me.Label437.AutoSize = False
        Me.Label437.Text = "E-mail"
        '
        'TextBox26
        '
        Me.TextBox26.Location = New System.Drawing.Point(334, 61)
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Size = New System.Drawing.Size(120, 20)
        '
        'Label438
        '
        Me.Label438.Location = New System.Drawing.Point(466, 61)
        Me.Label438.Name = "Label438"
        Me.Label438.Size = New System.Drawing.Size(95, 20)
        Me.Label438.AutoSize = False
        Me.Label438.Text = "Emergency"
        '
        'TextBox28
        '
        Me.TextBox28.Location = New System.Drawing.Point(563, 61)
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Size = New System.Drawing.Size(120, 20)
        '
        'Label439
        '
        Me.Label439.Location = New System.Drawing.Point(695, 61)
        Me.Label439.Name = "Label439"
        Me.Label439.Size = New System.Drawing.Size(95, 20)
        Me.Label439.AutoSize = False
        Me.Label439.Text = "Company"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(792, 61)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(120, 20)
        '
        'Label440
        '
        Me.Label440.Location = New System.Drawing.Point(8, 8)
        Me.Label440.Name = "Label440"
        Me.Label440.Size = New System.Drawing.Size(95, 20)
        Me.Label440.AutoSize = False
        Me.Label440.Text = "Make"
        '
        'TextBox19
        '
        Me.TextBox19.Location = New System.Drawing.Point(105, 8)
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Size = New System.Drawing.Size(120, 20)
        '
        'Label441
        '
        Me.Label441.Location = New System.Drawing.Point(237, 8)
        Me.Label441.Name = "Label441"
        Me.Label441.Size = New System.Drawing.Size(95, 20)
        Me.Label441.AutoSize = False
        Me.Label441.Text = "Model"
        '
        'TextBox18
        '
        Me.TextBox18.Location = New System.Drawing.Point(334, 8)
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Size = New System.Drawing.Size(120, 20)
        '
        'Label442
        '
        Me.Label442.Location = New System.Drawing.Point(466, 8)
        Me.Label442.Name = "Label442"
        Me.Label442.Size = New System.Drawing.Size(95, 20)
        Me.Label442.AutoSize = False
        Me.Label442.Text = "Year"
        '
        'TextBox17
        '
        Me.TextBox17.Location = New System.Drawing.Point(563, 8)
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Size = New System.Drawing.Size(120, 20)
        '
        'Label443
        '
        Me.Label443.Location = New System.Drawing.Point(695, 8)
        Me.Label443.Name = "Label443"
        Me.Label443.Size = New System.Drawing.Size(95, 20)
        Me.Label443.AutoSize = False
        Me.Label443.Text = "Color"
        '
        'TextBox16
        '
        Me.TextBox16.Location = New System.Drawing.Point(792, 8)
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Size = New System.Drawing.Size(120, 20)
        '
        'Label444
        '
        Me.Label444.Location = New System.Drawing.Point(8, 34)
        Me.Label444.Name = "Label444"
        Me.Label444.Size = New System.Drawing.Size(95, 20)
        Me.Label444.AutoSize = False
        Me.Label444.Text = "Plate"
        '
        'TextBox20
        '
        Me.TextBox20.Location = New System.Drawing.Point(105, 34)
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Size = New System.Drawing.Size(120, 20)
        '
        'Label445
        '
        Me.Label445.Location = New System.Drawing.Point(8, 8)
        Me.Label445.Name = "Label445"
        Me.Label445.Size = New System.Drawing.Size(95, 20)
        Me.Label445.AutoSize = False
        Me.Label445.Text = "Driver's license"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(105, 8)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(120, 20)
        '
        'Label446
        '
        Me.Label446.Location = New System.Drawing.Point(237, 8)
        Me.Label446.Name = "Label446"
        Me.Label446.Size = New System.Drawing.Size(95, 20)
        Me.Label446.AutoSize = False
        Me.Label446.Text = "Social security"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(334, 8)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(120, 20)
        '
        'Label447
        '
        Me.Label447.Location = New System.Drawing.Point(8, 8)
        Me.Label447.Name = "Label447"
        Me.Label447.Size = New System.Drawing.Size(95, 20)
        Me.Label447.AutoSize = False
        Me.Label447.Text = "Last name"
        '
        'TextBox65
        '
        Me.TextBox65.Location = New System.Drawing.Point(105, 8)
        Me.TextBox65.Name = "TextBox65"
        Me.TextBox65.Size = New System.Drawing.Size(120, 20)
        '
        'Label448
        '
        Me.Label448.Location = New System.Drawing.Point(237, 8)
        Me.Label448.Name = "Label448"
        Me.Label448.Size = New System.Drawing.Size(95, 20)
        Me.Label448.AutoSize = False
        Me.Label448.Text = "First name"
        '
        'TextBox67
        '
        Me.TextBox67.Location = New System.Drawing.Point(334, 8)
        Me.TextBox67.Name = "TextBox67"
        Me.TextBox67.Size = New System.Drawing.Size(120, 20)
        '
        'Label449
        '
        Me.Label449.Location = New System.Drawing.Point(466, 8)
        Me.Label449.Name = "Label449"
        Me.Label449.Size = New System.Drawing.Size(95, 20)
        Me.Label449.AutoSize = False
        Me.Label449.Text = "MI"
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(563, 8)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(30, 20)
        '
        'Label450
        '
        Me.Label450.Location = New System.Drawing.Point(605, 8)
        Me.Label450.Name = "Label450"
        Me.Label450.Size = New System.Drawing.Size(95, 20)
        Me.Label450.AutoSize = False
        Me.Label450.Text = "Birth date"
        '
        'MaskedTextBox7
        '
        Me.MaskedTextBox7.Location = New System.Drawing.Point(702, 8)
        Me.MaskedTextBox7.Name = "MaskedTextBox7"
        Me.MaskedTextBox7.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox7.Mask = "00/00/0000"
        '
        'Label451
        '
        Me.Label451.Location = New System.Drawing.Point(794, 8)
        Me.Label451.Name = "Label451"
        Me.Label451.Size = New System.Drawing.Size(95, 20)
        Me.Label451.AutoSize = False
        Me.Label451.Text = "Phone"
        '
        'MaskedTextBox4
        '
        Me.MaskedTextBox4.Location = New System.Drawing.Point(8, 34)
        Me.MaskedTextBox4.Name = "MaskedTextBox4"
        Me.MaskedTextBox4.Size = New System.Drawing.Size(80, 20)
        Me.MaskedTextBox4.Mask = "(999) 000-0000"
        '
        'Label452
        '
        Me.Label452.Location = New System.Drawing.Point(100, 34)
        Me.Label452.Name = "Label452"
        Me.Label452.Size = New System.Drawing.Size(95, 20)
        Me.Label452.AutoSize = False
        Me.Label452.Text = "E-mail"
        '
        'TextBox71
        '
        Me.TextBox71.Location = New System.Drawing.Point(197, 34)
        Me.TextBox71.Name = "TextBox71"
        Me.TextBox71.Size = New System.Drawing.Size(120, 20)
        '
        'Label453
        '
        Me.Label453.Location = New System.Drawing.Point(329, 34)
        Me.Label453.Name = "Label453"
        Me.Label453.Size = New System.Drawing.Size(95, 20)
        Me.Label453.AutoSize = False
        Me.Label453.Text = "Notes"
        '
        'TextBox64
        '
        Me.TextBox64.Location = New System.Drawing.Point(426, 34)
        Me.TextBox64.Name = "TextBox64"
        Me.TextBox64.Size = New System.Drawing.Size(120, 20)
        '
        'Label454
        '
        Me.Label454.Location = New System.Drawing.Point(558, 34)
        Me.Label454.Name = "Label454"
        Me.Label454.Size = New System.Drawing.Size(95, 20)
        Me.Label454.AutoSize = False
        Me.Label454.Text = "Status"
        '
        'ComboBox37
        '
        Me.ComboBox37.Location = New System.Drawing.Point(655, 34)
        Me.ComboBox37.Name = "ComboBox37"
        Me.ComboBox37.Size = New System.Drawing.Size(120, 21)
        '
        'Label455
        '
        Me.Label455.Location = New System.Drawing.Point(787, 34)
        Me.Label455.Name = "Label455"
        Me.Label455.Size = New System.Drawing.Size(95, 20)
        Me.Label455.AutoSize = False
        Me.Label455.Text = "Card no."
        '
        'TextBox116
        '
        Me.TextBox116.Location = New System.Drawing.Point(8, 61)
        Me.TextBox116.Name = "TextBox116"
        Me.TextBox116.Size = New System.Drawing.Size(120, 20)
        '
        'Label456
        '
        Me.Label456.Location = New System.Drawing.Point(140, 61)
        Me.Label456.Name = "Label456"
        Me.Label456.Size = New System.Drawing.Size(95, 20)
        Me.Label456.AutoSize = False
        Me.Label456.Text = "Family expiry"
        '
        'DateTimePicker7
        '
        Me.DateTimePicker7.Location = New System.Drawing.Point(237, 61)
        Me.DateTimePicker7.Name = "DateTimePicker7"
        Me.DateTimePicker7.Size = New System.Drawing.Size(160, 20)
        Me.DateTimePicker7.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker7.CustomFormat = "MM/dd/yyyy hh:mm tt"
        '
        'PictureBox4
        '
        Me.PictureBox4.Location = New System.Drawing.Point(409, 61)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(120, 140)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox4.Visible = False
        '
        'Button311
        '
        Me.Button311.Location = New System.Drawing.Point(541, 61)
        Me.Button311.Name = "Button311"
        Me.Button311.Size = New System.Drawing.Size(110, 24)
        Me.Button311.Text = "Add to family"
        Me.Button311.UseVisualStyleBackColor = True
        '
        'ListBox302
        '
        Me.ListBox302.Location = New System.Drawing.Point(8, 209)
        Me.ListBox302.Name = "ListBox302"
        Me.ListBox302.Size = New System.Drawing.Size(300, 80)
        '
        'Button312
        '
        Me.Button312.Location = New System.Drawing.Point(320, 209)
        Me.Button312.Name = "Button312"
        Me.Button312.Size = New System.Drawing.Size(90, 24)
        Me.Button312.Text = "Check in"
        Me.Button312.UseVisualStyleBackColor = True
        '
        'Button313
        '
        Me.Button313.Location = New System.Drawing.Point(422, 209)
        Me.Button313.Name = "Button313"
        Me.Button313.Size = New System.Drawing.Size(100, 24)
        Me.Button313.Text = "Set expiry"
        Me.Button313.UseVisualStyleBackColor = True
        '
        'Button314
        '
        Me.Button314.Location = New System.Drawing.Point(534, 209)
        Me.Button314.Name = "Button314"
        Me.Button314.Size = New System.Drawing.Size(100, 24)
        Me.Button314.Text = "Deactivate"
        Me.Button314.UseVisualStyleBackColor = True
        '
        'Button315
        '
        Me.Button315.Location = New System.Drawing.Point(646, 209)
        Me.Button315.Name = "Button315"
        Me.Button315.Size = New System.Drawing.Size(100, 24)
        Me.Button315.Text = "Delete family"
        Me.Button315.UseVisualStyleBackColor = True
        '
        'Label457
        '
        Me.Label457.Location = New System.Drawing.Point(8, 8)
        Me.Label457.Name = "Label457"
        Me.Label457.Size = New System.Drawing.Size(95, 20)
        Me.Label457.AutoSize = False
        Me.Label457.Text = "Pass"
        '
        'ComboBox56
        '
        Me.ComboBox56.Location = New System.Drawing.Point(105, 8)
        Me.ComboBox56.Name = "ComboBox56"
        Me.ComboBox56.Size = New System.Drawing.Size(200, 21)
        '
        'Label458
        '
        Me.Label458.Location = New System.Drawing.Point(317, 8)
        Me.Label458.Name = "Label458"
        Me.Label458.Size = New System.Drawing.Size(95, 20)
        Me.Label458.AutoSize = False
        Me.Label458.Text = "Guests"
        '
        'ComboBox70
        '
        Me.ComboBox70.Location = New System.Drawing.Point(414, 8)
        Me.ComboBox70.Name = "ComboBox70"
        Me.ComboBox70.Size = New System.Drawing.Size(50, 21)
        '
        'Label459
        '
        Me.Label459.Location = New System.Drawing.Point(8, 8)
        Me.Label459.Name = "Label459"
        Me.Label459.Size = New System.Drawing.Size(95, 20)
        Me.Label459.AutoSize = False
        Me.Label459.Text = "Type"
        '
        'ComboBox24
        '
        Me.ComboBox24.Location = New System.Drawing.Point(105, 8)
        Me.ComboBox24.Name = "ComboBox24"
        Me.ComboBox24.Size = New System.Drawing.Size(120, 21)
        '
        'Label460
        '
        Me.Label460.Location = New System.Drawing.Point(237, 8)
        Me.Label460.Name = "Label460"
        Me.Label460.Size = New System.Drawing.Size(95, 20)
        Me.Label460.AutoSize = False
        Me.Label460.Text = "Violation"
        '
        'ComboBox79
        '
        Me.ComboBox79.Location = New System.Drawing.Point(334, 8)
        Me.ComboBox79.Name = "ComboBox79"
        Me.ComboBox79.Size = New System.Drawing.Size(120, 21)
        '
        'Label461
        '
        Me.Label461.Location = New System.Drawing.Point(466, 8)
        Me.Label461.Name = "Label461"
        Me.Label461.Size = New System.Drawing.Size(95, 20)
        Me.Label461.AutoSize = False
        Me.Label461.Text = "Department"
        '
        'ComboBox68
        '
        Me.ComboBox68.Location = New System.Drawing.Point(563, 8)
        Me.ComboBox68.Name = "ComboBox68"
        Me.ComboBox68.Size = New System.Drawing.Size(120, 21)
        '
        'Label269
        '
        Me.Label269.Location = New System.Drawing.Point(695, 8)
        Me.Label269.Name = "Label269"
        Me.Label269.Size = New System.Drawing.Size(95, 20)
        Me.Label269.AutoSize = False
        Me.Label269.Text = "Custom 1"
        '
        'ComboBox76
        '
        Me.ComboBox76.Location = New System.Drawing.Point(792, 8)
        Me.ComboBox76.Name = "ComboBox76"
        Me.ComboBox76.Size = New System.Drawing.Size(120, 21)
        '
        'Label110
        '
        Me.Label110.Location = New System.Drawing.Point(8, 35)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(95, 20)
        Me.Label110.AutoSize = False
        Me.Label110.Text = "Custom 2"
        '
        'ComboBox23
        '
        Me.ComboBox23.Location = New System.Drawing.Point(105, 35)
        Me.ComboBox23.Name = "ComboBox23"
        Me.ComboBox23.Size = New System.Drawing.Size(120, 21)
        '
        'Label462
        '
        Me.Label462.Location = New System.Drawing.Point(237, 35)
        Me.Label462.Name = "Label462"
        Me.Label462.Size = New System.Drawing.Size(95, 20)
        Me.Label462.AutoSize = False
        Me.Label462.Text = "Class"
        '
        'ComboBox22
        '
        Me.ComboBox22.Location = New System.Drawing.Point(334, 35)
        Me.ComboBox22.Name = "ComboBox22"
        Me.ComboBox22.Size = New System.Drawing.Size(120, 21)
        '
        'Label117
        '
        Me.Label117.Location = New System.Drawing.Point(466, 35)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(95, 20)
        Me.Label117.AutoSize = False
        Me.Label117.Text = "List 1"
        '
        'ComboBox27
        '
        Me.ComboBox27.Location = New System.Drawing.Point(563, 35)
        Me.ComboBox27.Name = "ComboBox27"
        Me.ComboBox27.Size = New System.Drawing.Size(120, 21)
        '
        'Label261
        '
        Me.Label261.Location = New System.Drawing.Point(695, 35)
        Me.Label261.Name = "Label261"
        Me.Label261.Size = New System.Drawing.Size(95, 20)
        Me.Label261.AutoSize = False
        Me.Label261.Text = "List 2"
        '
        'ComboBox28
        '
        Me.ComboBox28.Location = New System.Drawing.Point(792, 35)
        Me.ComboBox28.Name = "ComboBox28"
        Me.ComboBox28.Size = New System.Drawing.Size(120, 21)
        '
        'Label189
        '
        Me.Label189.Location = New System.Drawing.Point(8, 62)
        Me.Label189.Name = "Label189"
        Me.Label189.Size = New System.Drawing.Size(95, 20)
        Me.Label189.AutoSize = False
        Me.Label189.Text = "List 3"
        '
        'ComboBox54
        '
        Me.ComboBox54.Location = New System.Drawing.Point(105, 62)
        Me.ComboBox54.Name = "ComboBox54"
        Me.ComboBox54.Size = New System.Drawing.Size(120, 21)
        '
        'Label185
        '
        Me.Label185.Location = New System.Drawing.Point(237, 62)
        Me.Label185.Name = "Label185"
        Me.Label185.Size = New System.Drawing.Size(95, 20)
        Me.Label185.AutoSize = False
        Me.Label185.Text = "List 4"
        '
        'ComboBox72
        '
        Me.ComboBox72.Location = New System.Drawing.Point(334, 62)
        Me.ComboBox72.Name = "ComboBox72"
        Me.ComboBox72.Size = New System.Drawing.Size(120, 21)
        '
        'Label463
        '
        Me.Label463.Location = New System.Drawing.Point(466, 62)
        Me.Label463.Name = "Label463"
        Me.Label463.Size = New System.Drawing.Size(95, 20)
        Me.Label463.AutoSize = False
        Me.Label463.Text = "Pass type"
        '
        'ComboBox59
        '
        Me.ComboBox59.Location = New System.Drawing.Point(563, 62)
        Me.ComboBox59.Name = "ComboBox59"
        Me.ComboBox59.Size = New System.Drawing.Size(120, 21)
        '
        'Label464
        '
        Me.Label464.Location = New System.Drawing.Point(695, 62)
        Me.Label464.Name = "Label464"
        Me.Label464.Size = New System.Drawing.Size(95, 20)
        Me.Label464.AutoSize = False
        Me.Label464.Text = "Pass origin"
        '
        'ComboBox69
        '
        Me.ComboBox69.Location = New System.Drawing.Point(792, 62)
        Me.ComboBox69.Name = "ComboBox69"
        Me.ComboBox69.Size = New System.Drawing.Size(120, 21)
        '
        'Label465
        '
        Me.Label465.Location = New System.Drawing.Point(8, 89)
        Me.Label465.Name = "Label465"
        Me.Label465.Size = New System.Drawing.Size(95, 20)
        Me.Label465.AutoSize = False
        Me.Label465.Text = "From"
        '
        'DateTimePicker301
        '
        Me.DateTimePicker301.Location = New System.Drawing.Point(105, 89)
        Me.DateTimePicker301.Name = "DateTimePicker301"
        Me.DateTimePicker301.Size = New System.Drawing.Size(160, 20)
        Me.DateTimePicker301.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker301.CustomFormat = "MM/dd/yyyy hh:mm tt"
        '
        'Label466
        '
        Me.Label466.Location = New System.Drawing.Point(277, 89)
        Me.Label466.Name = "Label466"
        Me.Label466.Size = New System.Drawing.Size(95, 20)
        Me.Label466.AutoSize = False
        Me.Label466.Text = "To"
        '
        'DateTimePicker302
        '
        Me.DateTimePicker302.Location = New System.Drawing.Point(374, 89)
        Me.DateTimePicker302.Name = "DateTimePicker302"
        Me.DateTimePicker302.Size = New System.Drawing.Size(160, 20)
        Me.DateTimePicker302.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker302.CustomFormat = "MM/dd/yyyy hh:mm tt"
        '
        'Button323
        '
        Me.Button323.Location = New System.Drawing.Point(546, 89)
        Me.Button323.Name = "Button323"
        Me.Button323.Size = New System.Drawing.Size(90, 24)
        Me.Button323.Text = "Run"
        Me.Button323.UseVisualStyleBackColor = True
        '
        'Label467
        '
        Me.Label467.Location = New System.Drawing.Point(8, 121)
        Me.Label467.Name = "Label467"
        Me.Label467.Size = New System.Drawing.Size(95, 20)
        Me.Label467.AutoSize = False
        Me.Label467.Text = "Title"
        '
        'TextBox305
        '
        Me.TextBox305.Location = New System.Drawing.Point(105, 121)
        Me.TextBox305.Name = "TextBox305"
        Me.TextBox305.Size = New System.Drawing.Size(200, 20)
        '
        'Label468
        '
        Me.Label468.Location = New System.Drawing.Point(317, 121)
        Me.Label468.Name = "Label468"
        Me.Label468.Size = New System.Drawing.Size(95, 20)
        Me.Label468.AutoSize = False
        Me.Label468.Text = "File"
        '
        'TextBox306
        '
        Me.TextBox306.Location = New System.Drawing.Point(414, 121)
        Me.TextBox306.Name = "TextBox306"
        Me.TextBox306.Size = New System.Drawing.Size(300, 20)
        '
        'Button324
        '
        Me.Button324.Location = New System.Drawing.Point(726, 121)
        Me.Button324.Name = "Button324"
        Me.Button324.Size = New System.Drawing.Size(90, 24)
        Me.Button324.Text = "Browse..."
        Me.Button324.UseVisualStyleBackColor = True
        '
        'Button325
        '
        Me.Button325.Location = New System.Drawing.Point(828, 121)
        Me.Button325.Name = "Button325"
        Me.Button325.Size = New System.Drawing.Size(90, 24)
        Me.Button325.Text = "Save CSV"
        Me.Button325.UseVisualStyleBackColor = True
        '
        'Button326
        '
        Me.Button326.Location = New System.Drawing.Point(8, 151)
        Me.Button326.Name = "Button326"
        Me.Button326.Size = New System.Drawing.Size(90, 24)
        Me.Button326.Text = "Save PDF"
        Me.Button326.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(8, 183)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(960, 380)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        '
        'Label469
        '
        Me.Label469.Location = New System.Drawing.Point(8, 8)
        Me.Label469.Name = "Label469"
        Me.Label469.Size = New System.Drawing.Size(95, 20)
        Me.Label469.AutoSize = False
        Me.Label469.Text = "CSV file"
        '
        'TextBox302
        '
        Me.TextBox302.Location = New System.Drawing.Point(105, 8)
        Me.TextBox302.Name = "TextBox302"
        Me.TextBox302.Size = New System.Drawing.Size(400, 20)
        '
        'Button316
        '
        Me.Button316.Location = New System.Drawing.Point(517, 8)
        Me.Button316.Name = "Button316"
        Me.Button316.Size = New System.Drawing.Size(90, 24)
        Me.Button316.Text = "Browse..."
        Me.Button316.UseVisualStyleBackColor = True
        '
        'Button317
        '
        Me.Button317.Location = New System.Drawing.Point(619, 8)
        Me.Button317.Name = "Button317"
        Me.Button317.Size = New System.Drawing.Size(90, 24)
        Me.Button317.Text = "Read"
        Me.Button317.UseVisualStyleBackColor = True
        '
        'Label470
        '
        Me.Label470.Location = New System.Drawing.Point(8, 40)
        Me.Label470.Name = "Label470"
        Me.Label470.Size = New System.Drawing.Size(95, 20)
        Me.Label470.AutoSize = False
        Me.Label470.Text = "Member fields"
        '
        'ListBox303
        '
        Me.ListBox303.Location = New System.Drawing.Point(105, 40)
        Me.ListBox303.Name = "ListBox303"
        Me.ListBox303.Size = New System.Drawing.Size(250, 300)
        '
        'Label471
        '
        Me.Label471.Location = New System.Drawing.Point(367, 40)
        Me.Label471.Name = "Label471"
        Me.Label471.Size = New System.Drawing.Size(95, 20)
        Me.Label471.AutoSize = False
        Me.Label471.Text = "CSV columns"
        '
        'ListBox304
        '
        Me.ListBox304.Location = New System.Drawing.Point(464, 40)
        Me.ListBox304.Name = "ListBox304"
        Me.ListBox304.Size = New System.Drawing.Size(250, 300)
        '
        'Button318
        '
        Me.Button318.Location = New System.Drawing.Point(726, 40)
        Me.Button318.Name = "Button318"
        Me.Button318.Size = New System.Drawing.Size(90, 24)
        Me.Button318.Text = "Link"
        Me.Button318.UseVisualStyleBackColor = True
        '
        'Label472
        '
        Me.Label472.Location = New System.Drawing.Point(8, 348)
        Me.Label472.Name = "Label472"
        Me.Label472.Size = New System.Drawing.Size(95, 20)
        Me.Label472.AutoSize = False
        Me.Label472.Text = "Link map"
        '
        'TextBox303
        '
        Me.TextBox303.Location = New System.Drawing.Point(105, 348)
        Me.TextBox303.Name = "TextBox303"
        Me.TextBox303.Size = New System.Drawing.Size(500, 20)
        '
        'Button319
        '
        Me.Button319.Location = New System.Drawing.Point(617, 348)
        Me.Button319.Name = "Button319"
        Me.Button319.Size = New System.Drawing.Size(90, 24)
        Me.Button319.Text = "Import"
        Me.Button319.UseVisualStyleBackColor = True
        '
        'Label473
        '
        Me.Label473.Location = New System.Drawing.Point(8, 8)
        Me.Label473.Name = "Label473"
        Me.Label473.Size = New System.Drawing.Size(95, 20)
        Me.Label473.AutoSize = False
        Me.Label473.Text = "Member fields"
        '
        'ListBox305
        '
        Me.ListBox305.Location = New System.Drawing.Point(105, 8)
        Me.ListBox305.Name = "ListBox305"
        Me.ListBox305.Size = New System.Drawing.Size(250, 300)
        Me.ListBox305.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'Button320
        '
        Me.Button320.Location = New System.Drawing.Point(367, 8)
        Me.Button320.Name = "Button320"
        Me.Button320.Size = New System.Drawing.Size(90, 24)
        Me.Button320.Text = "Add >"
        Me.Button320.UseVisualStyleBackColor = True
        '
        'Button340
        '
        Me.Button340.Location = New System.Drawing.Point(367, 38)
        Me.Button340.Name = "Button340"
        Me.Button340.Size = New System.Drawing.Size(90, 24)
        Me.Button340.Text = "Clear"
        Me.Button340.UseVisualStyleBackColor = True
        '
        'Label474
        '
        Me.Label474.Location = New System.Drawing.Point(469, 8)
        Me.Label474.Name = "Label474"
        Me.Label474.Size = New System.Drawing.Size(95, 20)
        Me.Label474.AutoSize = False
        Me.Label474.Text = "Export"
        '
        'ListBox306
        '
        Me.ListBox306.Location = New System.Drawing.Point(566, 8)
        Me.ListBox306.Name = "ListBox306"
        Me.ListBox306.Size = New System.Drawing.Size(250, 300)
        '
        'Label475
        '
        Me.Label475.Location = New System.Drawing.Point(8, 316)
        Me.Label475.Name = "Label475"
        Me.Label475.Size = New System.Drawing.Size(95, 20)
        Me.Label475.AutoSize = False
        Me.Label475.Text = "Folder"
        '
        'TextBox304
        '
        Me.TextBox304.Location = New System.Drawing.Point(105, 316)
        Me.TextBox304.Name = "TextBox304"
        Me.TextBox304.Size = New System.Drawing.Size(400, 20)
        '
        'Button321
        '
        Me.Button321.Location = New System.Drawing.Point(517, 316)
        Me.Button321.Name = "Button321"
        Me.Button321.Size = New System.Drawing.Size(90, 24)
        Me.Button321.Text = "Browse..."
        Me.Button321.UseVisualStyleBackColor = True
        '
        'Button322
        '
        Me.Button322.Location = New System.Drawing.Point(619, 316)
        Me.Button322.Name = "Button322"
        Me.Button322.Size = New System.Drawing.Size(90, 24)
        Me.Button322.Text = "Export"
        Me.Button322.UseVisualStyleBackColor = True
        '
        'Label476
        '
        Me.Label476.Location = New System.Drawing.Point(8, 8)
        Me.Label476.Name = "Label476"
        Me.Label476.Size = New System.Drawing.Size(95, 20)
        Me.Label476.AutoSize = False
        Me.Label476.Text = "Choose"
        '
        'ComboBox301
        '
        Me.ComboBox301.Location = New System.Drawing.Point(105, 8)
        Me.ComboBox301.Name = "ComboBox301"
        Me.ComboBox301.Size = New System.Drawing.Size(120, 21)
        '
        'Label477
        '
        Me.Label477.Location = New System.Drawing.Point(237, 8)
        Me.Label477.Name = "Label477"
        Me.Label477.Size = New System.Drawing.Size(95, 20)
        Me.Label477.AutoSize = False
        Me.Label477.Text = "Workstation"
        '
        'TextBox37
        '
        Me.TextBox37.Location = New System.Drawing.Point(334, 8)
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.Size = New System.Drawing.Size(120, 20)
        '
        'Label478
        '
        Me.Label478.Location = New System.Drawing.Point(466, 8)
        Me.Label478.Name = "Label478"
        Me.Label478.Size = New System.Drawing.Size(95, 20)
        Me.Label478.AutoSize = False
        Me.Label478.Text = "Password"
        '
        'TextBox39
        '
        Me.TextBox39.Location = New System.Drawing.Point(563, 8)
        Me.TextBox39.Name = "TextBox39"
        Me.TextBox39.Size = New System.Drawing.Size(120, 20)
        '
        'CheckBox8
        '
        Me.CheckBox8.Location = New System.Drawing.Point(695, 8)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox8.Text = "All"
        '
        'CheckBox9
        '
        Me.CheckBox9.Location = New System.Drawing.Point(817, 8)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox9.Text = "Administration"
        '
        'CheckBox10
        '
        Me.CheckBox10.Location = New System.Drawing.Point(8, 35)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox10.Text = "Reports"
        '
        'CheckBox17
        '
        Me.CheckBox17.Location = New System.Drawing.Point(130, 35)
        Me.CheckBox17.Name = "CheckBox17"
        Me.CheckBox17.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox17.Text = "Import/Export"
        '
        'Button327
        '
        Me.Button327.Location = New System.Drawing.Point(252, 35)
        Me.Button327.Name = "Button327"
        Me.Button327.Size = New System.Drawing.Size(120, 24)
        Me.Button327.Text = "Save workstation"
        Me.Button327.UseVisualStyleBackColor = True
        '
        'Label479
        '
        Me.Label479.Location = New System.Drawing.Point(8, 67)
        Me.Label479.Name = "Label479"
        Me.Label479.Size = New System.Drawing.Size(95, 20)
        Me.Label479.AutoSize = False
        Me.Label479.Text = "Custom 1 caption"
        '
        'TextBox73
        '
        Me.TextBox73.Location = New System.Drawing.Point(105, 67)
        Me.TextBox73.Name = "TextBox73"
        Me.TextBox73.Size = New System.Drawing.Size(120, 20)
        '
        'Label480
        '
        Me.Label480.Location = New System.Drawing.Point(237, 67)
        Me.Label480.Name = "Label480"
        Me.Label480.Size = New System.Drawing.Size(95, 20)
        Me.Label480.AutoSize = False
        Me.Label480.Text = "Custom 2 caption"
        '
        'TextBox75
        '
        Me.TextBox75.Location = New System.Drawing.Point(334, 67)
        Me.TextBox75.Name = "TextBox75"
        Me.TextBox75.Size = New System.Drawing.Size(120, 20)
        '
        'Label481
        '
        Me.Label481.Location = New System.Drawing.Point(8, 95)
        Me.Label481.Name = "Label481"
        Me.Label481.Size = New System.Drawing.Size(95, 20)
        Me.Label481.AutoSize = False
        Me.Label481.Text = "Box 1 caption"
        '
        'TextBox87
        '
        Me.TextBox87.Location = New System.Drawing.Point(105, 95)
        Me.TextBox87.Name = "TextBox87"
        Me.TextBox87.Size = New System.Drawing.Size(120, 20)
        '
        'Label482
        '
        Me.Label482.Location = New System.Drawing.Point(237, 95)
        Me.Label482.Name = "Label482"
        Me.Label482.Size = New System.Drawing.Size(95, 20)
        Me.Label482.AutoSize = False
        Me.Label482.Text = "List 1 caption"
        '
        'TextBox79
        '
        Me.TextBox79.Location = New System.Drawing.Point(334, 95)
        Me.TextBox79.Name = "TextBox79"
        Me.TextBox79.Size = New System.Drawing.Size(120, 20)
        '
        'Label483
        '
        Me.Label483.Location = New System.Drawing.Point(466, 95)
        Me.Label483.Name = "Label483"
        Me.Label483.Size = New System.Drawing.Size(95, 20)
        Me.Label483.AutoSize = False
        Me.Label483.Text = "List 2 caption"
        '
        'TextBox78
        '
        Me.TextBox78.Location = New System.Drawing.Point(563, 95)
        Me.TextBox78.Name = "TextBox78"
        Me.TextBox78.Size = New System.Drawing.Size(120, 20)
        '
        'Label484
        '
        Me.Label484.Location = New System.Drawing.Point(8, 123)
        Me.Label484.Name = "Label484"
        Me.Label484.Size = New System.Drawing.Size(95, 20)
        Me.Label484.AutoSize = False
        Me.Label484.Text = "Box 2 caption"
        '
        'TextBox86
        '
        Me.TextBox86.Location = New System.Drawing.Point(105, 123)
        Me.TextBox86.Name = "TextBox86"
        Me.TextBox86.Size = New System.Drawing.Size(120, 20)
        '
        'Label485
        '
        Me.Label485.Location = New System.Drawing.Point(237, 123)
        Me.Label485.Name = "Label485"
        Me.Label485.Size = New System.Drawing.Size(95, 20)
        Me.Label485.AutoSize = False
        Me.Label485.Text = "List 3 caption"
        '
        'TextBox89
        '
        Me.TextBox89.Location = New System.Drawing.Point(334, 123)
        Me.TextBox89.Name = "TextBox89"
        Me.TextBox89.Size = New System.Drawing.Size(120, 20)
        '
        'Label486
        '
        Me.Label486.Location = New System.Drawing.Point(466, 123)
        Me.Label486.Name = "Label486"
        Me.Label486.Size = New System.Drawing.Size(95, 20)
        Me.Label486.AutoSize = False
        Me.Label486.Text = "List 4 caption"
        '
        'TextBox88
        '
        Me.TextBox88.Location = New System.Drawing.Point(563, 123)
        Me.TextBox88.Name = "TextBox88"
        Me.TextBox88.Size = New System.Drawing.Size(120, 20)
        '
        'Button329
        '
        Me.Button329.Location = New System.Drawing.Point(695, 123)
        Me.Button329.Name = "Button329"
        Me.Button329.Size = New System.Drawing.Size(110, 24)
        Me.Button329.Text = "Save captions"
        Me.Button329.UseVisualStyleBackColor = True
        '
        'Label487
        '
        Me.Label487.Location = New System.Drawing.Point(8, 155)
        Me.Label487.Name = "Label487"
        Me.Label487.Size = New System.Drawing.Size(95, 20)
        Me.Label487.AutoSize = False
        Me.Label487.Text = "List"
        '
        'ComboBox302
        '
        Me.ComboBox302.Location = New System.Drawing.Point(105, 155)
        Me.ComboBox302.Name = "ComboBox302"
        Me.ComboBox302.Size = New System.Drawing.Size(150, 21)
        '
        'ListBox307
        '
        Me.ListBox307.Location = New System.Drawing.Point(267, 155)
        Me.ListBox307.Name = "ListBox307"
        Me.ListBox307.Size = New System.Drawing.Size(200, 80)
        '
        'Label488
        '
        Me.Label488.Location = New System.Drawing.Point(479, 155)
        Me.Label488.Name = "Label488"
        Me.Label488.Size = New System.Drawing.Size(95, 20)
        Me.Label488.AutoSize = False
        Me.Label488.Text = "New value"
        '
        'TextBox307
        '
        Me.TextBox307.Location = New System.Drawing.Point(576, 155)
        Me.TextBox307.Name = "TextBox307"
        Me.TextBox307.Size = New System.Drawing.Size(120, 20)
        '
        'Button330
        '
        Me.Button330.Location = New System.Drawing.Point(708, 155)
        Me.Button330.Name = "Button330"
        Me.Button330.Size = New System.Drawing.Size(90, 24)
        Me.Button330.Text = "Add value"
        Me.Button330.UseVisualStyleBackColor = True
        '
        'Button331
        '
        Me.Button331.Location = New System.Drawing.Point(8, 243)
        Me.Button331.Name = "Button331"
        Me.Button331.Size = New System.Drawing.Size(120, 24)
        Me.Button331.Text = "Close old visits"
        Me.Button331.UseVisualStyleBackColor = True
        '
        'Button332
        '
        Me.Button332.Location = New System.Drawing.Point(140, 243)
        Me.Button332.Name = "Button332"
        Me.Button332.Size = New System.Drawing.Size(120, 24)
        Me.Button332.Text = "Correct status"
        Me.Button332.UseVisualStyleBackColor = True
        '
        'Button333
        '
        Me.Button333.Location = New System.Drawing.Point(272, 243)
        Me.Button333.Name = "Button333"
        Me.Button333.Size = New System.Drawing.Size(120, 24)
        Me.Button333.Text = "Delete violations"
        Me.Button333.UseVisualStyleBackColor = True
        '
        'Button334
        '
        Me.Button334.Location = New System.Drawing.Point(404, 243)
        Me.Button334.Name = "Button334"
        Me.Button334.Size = New System.Drawing.Size(120, 24)
        Me.Button334.Text = "Reset passes"
        Me.Button334.UseVisualStyleBackColor = True
        '
        'Label489
        '
        Me.Label489.Location = New System.Drawing.Point(8, 275)
        Me.Label489.Name = "Label489"
        Me.Label489.Size = New System.Drawing.Size(95, 20)
        Me.Label489.AutoSize = False
        Me.Label489.Text = "SQL Server"
        '
        'TextBox308
        '
        Me.TextBox308.Location = New System.Drawing.Point(105, 275)
        Me.TextBox308.Name = "TextBox308"
        Me.TextBox308.Size = New System.Drawing.Size(120, 20)
        '
        'Label490
        '
        Me.Label490.Location = New System.Drawing.Point(237, 275)
        Me.Label490.Name = "Label490"
        Me.Label490.Size = New System.Drawing.Size(95, 20)
        Me.Label490.AutoSize = False
        Me.Label490.Text = "Database"
        '
        'TextBox309
        '
        Me.TextBox309.Location = New System.Drawing.Point(334, 275)
        Me.TextBox309.Name = "TextBox309"
        Me.TextBox309.Size = New System.Drawing.Size(120, 20)
        '
        'CheckBox301
        '
        Me.CheckBox301.Location = New System.Drawing.Point(466, 275)
        Me.CheckBox301.Name = "CheckBox301"
        Me.CheckBox301.Size = New System.Drawing.Size(110, 20)
        Me.CheckBox301.Text = "Windows login"
        '
        'Label491
        '
        Me.Label491.Location = New System.Drawing.Point(588, 275)
        Me.Label491.Name = "Label491"
        Me.Label491.Size = New System.Drawing.Size(95, 20)
        Me.Label491.AutoSize = False
        Me.Label491.Text = "User"
        '
        'TextBox310
        '
        Me.TextBox310.Location = New System.Drawing.Point(685, 275)
        Me.TextBox310.Name = "TextBox310"
        Me.TextBox310.Size = New System.Drawing.Size(120, 20)
        '
        'Label492
        '
        Me.Label492.Location = New System.Drawing.Point(817, 275)
        Me.Label492.Name = "Label492"
        Me.Label492.Size = New System.Drawing.Size(95, 20)
        Me.Label492.AutoSize = False
        Me.Label492.Text = "Password"
        '
        'TextBox311
        '
        Me.TextBox311.Location = New System.Drawing.Point(8, 301)
        Me.TextBox311.Name = "TextBox311"
        Me.TextBox311.Size = New System.Drawing.Size(120, 20)
        Me.TextBox311.UseSystemPasswordChar = True
        '
        'Button335
        '
        Me.Button335.Location = New System.Drawing.Point(140, 301)
        Me.Button335.Name = "Button335"
        Me.Button335.Size = New System.Drawing.Size(90, 24)
        Me.Button335.Text = "Test"
        Me.Button335.UseVisualStyleBackColor = True
        '
        'Button336
        '
        Me.Button336.Location = New System.Drawing.Point(242, 301)
        Me.Button336.Name = "Button336"
        Me.Button336.Size = New System.Drawing.Size(110, 24)
        Me.Button336.Text = "Save settings"
        Me.Button336.UseVisualStyleBackColor = True
        '
        'Label493
        '
        Me.Label493.Location = New System.Drawing.Point(8, 333)
        Me.Label493.Name = "Label493"
        Me.Label493.Size = New System.Drawing.Size(95, 20)
        Me.Label493.AutoSize = False
        Me.Label493.Text = "Activation key"
        '
        'TextBox312
        '
        Me.TextBox312.Location = New System.Drawing.Point(105, 333)
        Me.TextBox312.Name = "TextBox312"
        Me.TextBox312.Size = New System.Drawing.Size(200, 20)
        '
        'Button337
        '
        Me.Button337.Location = New System.Drawing.Point(317, 333)
        Me.Button337.Name = "Button337"
        Me.Button337.Size = New System.Drawing.Size(110, 24)
        Me.Button337.Text = "Check licence"
        Me.Button337.UseVisualStyleBackColor = True
        '
        'Label304
        '
        Me.Label304.Location = New System.Drawing.Point(439, 333)
        Me.Label304.Name = "Label304"
        Me.Label304.Size = New System.Drawing.Size(120, 20)
        Me.Label304.AutoSize = True
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 720)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.StatusStrip1, Me.TabControl1})
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BrasaVio"
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.GroupBox21.ResumeLayout(False)
        Me.GroupBox20.ResumeLayout(False)
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox18.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ErrorStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents DL_BZ_TIMER As System.Windows.Forms.Timer
    Friend WithEvents Label400 As System.Windows.Forms.Label
    Friend WithEvents txtLname As System.Windows.Forms.TextBox
    Friend WithEvents Label401 As System.Windows.Forms.Label
    Friend WithEvents txtFname As System.Windows.Forms.TextBox
    Friend WithEvents Label402 As System.Windows.Forms.Label
    Friend WithEvents TextBox24 As System.Windows.Forms.TextBox
    Friend WithEvents Label403 As System.Windows.Forms.Label
    Friend WithEvents txtDob As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label404 As System.Windows.Forms.Label
    Friend WithEvents TextBox40 As System.Windows.Forms.TextBox
    Friend WithEvents Label405 As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents Label406 As System.Windows.Forms.Label
    Friend WithEvents TextBox63 As System.Windows.Forms.TextBox
    Friend WithEvents Label407 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button301 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button302 As System.Windows.Forms.Button
    Friend WithEvents Button303 As System.Windows.Forms.Button
    Friend WithEvents Button304 As System.Windows.Forms.Button
    Friend WithEvents Button305 As System.Windows.Forms.Button
    Friend WithEvents Button338 As System.Windows.Forms.Button
    Friend WithEvents Button339 As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label408 As System.Windows.Forms.Label
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents Label409 As System.Windows.Forms.Label
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents Label410 As System.Windows.Forms.Label
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents Label411 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox3 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label412 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox2 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label413 As System.Windows.Forms.Label
    Friend WithEvents ComboBox35 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox19 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox20 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox21 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents imgClient As System.Windows.Forms.PictureBox
    Friend WithEvents imgClient2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label92 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ComboBox12 As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button56 As System.Windows.Forms.Button
    Friend WithEvents Label414 As System.Windows.Forms.Label
    Friend WithEvents TextBox301 As System.Windows.Forms.TextBox
    Friend WithEvents Button306 As System.Windows.Forms.Button
    Friend WithEvents Label300 As System.Windows.Forms.Label
    Friend WithEvents Label302 As System.Windows.Forms.Label
    Friend WithEvents Label415 As System.Windows.Forms.Label
    Friend WithEvents ComboBox49 As System.Windows.Forms.ComboBox
    Friend WithEvents Label416 As System.Windows.Forms.Label
    Friend WithEvents ComboBox50 As System.Windows.Forms.ComboBox
    Friend WithEvents Label417 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker8 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label418 As System.Windows.Forms.Label
    Friend WithEvents TextBox62 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox51 As System.Windows.Forms.CheckBox
    Friend WithEvents Label167 As System.Windows.Forms.Label
    Friend WithEvents Button309 As System.Windows.Forms.Button
    Friend WithEvents ListBox301 As System.Windows.Forms.ListBox
    Friend WithEvents Button310 As System.Windows.Forms.Button
    Friend WithEvents ListBox5 As System.Windows.Forms.ListBox
    Friend WithEvents Label303 As System.Windows.Forms.Label
    Friend WithEvents Label149 As System.Windows.Forms.Label
    Friend WithEvents Button307 As System.Windows.Forms.Button
    Friend WithEvents Button308 As System.Windows.Forms.Button
    Friend WithEvents Label419 As System.Windows.Forms.Label
    Friend WithEvents ComboBox21 As System.Windows.Forms.ComboBox
    Friend WithEvents Label301 As System.Windows.Forms.Label
    Friend WithEvents Label420 As System.Windows.Forms.Label
    Friend WithEvents ComboBox32 As System.Windows.Forms.ComboBox
    Friend WithEvents Label421 As System.Windows.Forms.Label
    Friend WithEvents ComboBox14 As System.Windows.Forms.ComboBox
    Friend WithEvents Label141 As System.Windows.Forms.Label
    Friend WithEvents ComboBox31 As System.Windows.Forms.ComboBox
    Friend WithEvents Label140 As System.Windows.Forms.Label
    Friend WithEvents ComboBox30 As System.Windows.Forms.ComboBox
    Friend WithEvents Label422 As System.Windows.Forms.Label
    Friend WithEvents ComboBox38 As System.Windows.Forms.ComboBox
    Friend WithEvents Label423 As System.Windows.Forms.Label
    Friend WithEvents ComboBox46 As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage12 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage13 As System.Windows.Forms.TabPage
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label202 As System.Windows.Forms.Label
    Friend WithEvents ComboBox48 As System.Windows.Forms.ComboBox
    Friend WithEvents Label203 As System.Windows.Forms.Label
    Friend WithEvents ComboBox47 As System.Windows.Forms.ComboBox
    Friend WithEvents Label424 As System.Windows.Forms.Label
    Friend WithEvents TextBox43 As System.Windows.Forms.TextBox
    Friend WithEvents Label425 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox5 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label426 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox6 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label427 As System.Windows.Forms.Label
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label428 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label429 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label430 As System.Windows.Forms.Label
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label431 As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Label432 As System.Windows.Forms.Label
    Friend WithEvents ComboBox29 As System.Windows.Forms.ComboBox
    Friend WithEvents Label433 As System.Windows.Forms.Label
    Friend WithEvents TextBox23 As System.Windows.Forms.TextBox
    Friend WithEvents Label434 As System.Windows.Forms.Label
    Friend WithEvents TextBox25 As System.Windows.Forms.TextBox
    Friend WithEvents Label435 As System.Windows.Forms.Label
    Friend WithEvents TextBox27 As System.Windows.Forms.TextBox
    Friend WithEvents Label436 As System.Windows.Forms.Label
    Friend WithEvents TextBox29 As System.Windows.Forms.TextBox
    Friend WithEvents Label437 As System.Windows.Forms.Label
    Friend WithEvents TextBox26 As System.Windows.Forms.TextBox
    Friend WithEvents Label438 As System.Windows.Forms.Label
    Friend WithEvents TextBox28 As System.Windows.Forms.TextBox
    Friend WithEvents Label439 As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label440 As System.Windows.Forms.Label
    Friend WithEvents TextBox19 As System.Windows.Forms.TextBox
    Friend WithEvents Label441 As System.Windows.Forms.Label
    Friend WithEvents TextBox18 As System.Windows.Forms.TextBox
    Friend WithEvents Label442 As System.Windows.Forms.Label
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents Label443 As System.Windows.Forms.Label
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Label444 As System.Windows.Forms.Label
    Friend WithEvents TextBox20 As System.Windows.Forms.TextBox
    Friend WithEvents Label445 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label446 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label447 As System.Windows.Forms.Label
    Friend WithEvents TextBox65 As System.Windows.Forms.TextBox
    Friend WithEvents Label448 As System.Windows.Forms.Label
    Friend WithEvents TextBox67 As System.Windows.Forms.TextBox
    Friend WithEvents Label449 As System.Windows.Forms.Label
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents Label450 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox7 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label451 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox4 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label452 As System.Windows.Forms.Label
    Friend WithEvents TextBox71 As System.Windows.Forms.TextBox
    Friend WithEvents Label453 As System.Windows.Forms.Label
    Friend WithEvents TextBox64 As System.Windows.Forms.TextBox
    Friend WithEvents Label454 As System.Windows.Forms.Label
    Friend WithEvents ComboBox37 As System.Windows.Forms.ComboBox
    Friend WithEvents Label455 As System.Windows.Forms.Label
    Friend WithEvents TextBox116 As System.Windows.Forms.TextBox
    Friend WithEvents Label456 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker7 As System.Windows.Forms.DateTimePicker
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Button311 As System.Windows.Forms.Button
    Friend WithEvents ListBox302 As System.Windows.Forms.ListBox
    Friend WithEvents Button312 As System.Windows.Forms.Button
    Friend WithEvents Button313 As System.Windows.Forms.Button
    Friend WithEvents Button314 As System.Windows.Forms.Button
    Friend WithEvents Button315 As System.Windows.Forms.Button
    Friend WithEvents Label457 As System.Windows.Forms.Label
    Friend WithEvents ComboBox56 As System.Windows.Forms.ComboBox
    Friend WithEvents Label458 As System.Windows.Forms.Label
    Friend WithEvents ComboBox70 As System.Windows.Forms.ComboBox
    Friend WithEvents Label459 As System.Windows.Forms.Label
    Friend WithEvents ComboBox24 As System.Windows.Forms.ComboBox
    Friend WithEvents Label460 As System.Windows.Forms.Label
    Friend WithEvents ComboBox79 As System.Windows.Forms.ComboBox
    Friend WithEvents Label461 As System.Windows.Forms.Label
    Friend WithEvents ComboBox68 As System.Windows.Forms.ComboBox
    Friend WithEvents Label269 As System.Windows.Forms.Label
    Friend WithEvents ComboBox76 As System.Windows.Forms.ComboBox
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents ComboBox23 As System.Windows.Forms.ComboBox
    Friend WithEvents Label462 As System.Windows.Forms.Label
    Friend WithEvents ComboBox22 As System.Windows.Forms.ComboBox
    Friend WithEvents Label117 As System.Windows.Forms.Label
    Friend WithEvents ComboBox27 As System.Windows.Forms.ComboBox
    Friend WithEvents Label261 As System.Windows.Forms.Label
    Friend WithEvents ComboBox28 As System.Windows.Forms.ComboBox
    Friend WithEvents Label189 As System.Windows.Forms.Label
    Friend WithEvents ComboBox54 As System.Windows.Forms.ComboBox
    Friend WithEvents Label185 As System.Windows.Forms.Label
    Friend WithEvents ComboBox72 As System.Windows.Forms.ComboBox
    Friend WithEvents Label463 As System.Windows.Forms.Label
    Friend WithEvents ComboBox59 As System.Windows.Forms.ComboBox
    Friend WithEvents Label464 As System.Windows.Forms.Label
    Friend WithEvents ComboBox69 As System.Windows.Forms.ComboBox
    Friend WithEvents Label465 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker301 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label466 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker302 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Button323 As System.Windows.Forms.Button
    Friend WithEvents Label467 As System.Windows.Forms.Label
    Friend WithEvents TextBox305 As System.Windows.Forms.TextBox
    Friend WithEvents Label468 As System.Windows.Forms.Label
    Friend WithEvents TextBox306 As System.Windows.Forms.TextBox
    Friend WithEvents Button324 As System.Windows.Forms.Button
    Friend WithEvents Button325 As System.Windows.Forms.Button
    Friend WithEvents Button326 As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Label469 As System.Windows.Forms.Label
    Friend WithEvents TextBox302 As System.Windows.Forms.TextBox
    Friend WithEvents Button316 As System.Windows.Forms.Button
    Friend WithEvents Button317 As System.Windows.Forms.Button
    Friend WithEvents Label470 As System.Windows.Forms.Label
    Friend WithEvents ListBox303 As System.Windows.Forms.ListBox
    Friend WithEvents Label471 As System.Windows.Forms.Label
    Friend WithEvents ListBox304 As System.Windows.Forms.ListBox
    Friend WithEvents Button318 As System.Windows.Forms.Button
    Friend WithEvents Label472 As System.Windows.Forms.Label
    Friend WithEvents TextBox303 As System.Windows.Forms.TextBox
    Friend WithEvents Button319 As System.Windows.Forms.Button
    Friend WithEvents Label473 As System.Windows.Forms.Label
    Friend WithEvents ListBox305 As System.Windows.Forms.ListBox
    Friend WithEvents Button320 As System.Windows.Forms.Button
    Friend WithEvents Button340 As System.Windows.Forms.Button
    Friend WithEvents Label474 As System.Windows.Forms.Label
    Friend WithEvents ListBox306 As System.Windows.Forms.ListBox
    Friend WithEvents Label475 As System.Windows.Forms.Label
    Friend WithEvents TextBox304 As System.Windows.Forms.TextBox
    Friend WithEvents Button321 As System.Windows.Forms.Button
    Friend WithEvents Button322 As System.Windows.Forms.Button
    Friend WithEvents Label476 As System.Windows.Forms.Label
    Friend WithEvents ComboBox301 As System.Windows.Forms.ComboBox
    Friend WithEvents Label477 As System.Windows.Forms.Label
    Friend WithEvents TextBox37 As System.Windows.Forms.TextBox
    Friend WithEvents Label478 As System.Windows.Forms.Label
    Friend WithEvents TextBox39 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox17 As System.Windows.Forms.CheckBox
    Friend WithEvents Button327 As System.Windows.Forms.Button
    Friend WithEvents Label479 As System.Windows.Forms.Label
    Friend WithEvents TextBox73 As System.Windows.Forms.TextBox
    Friend WithEvents Label480 As System.Windows.Forms.Label
    Friend WithEvents TextBox75 As System.Windows.Forms.TextBox
    Friend WithEvents Label481 As System.Windows.Forms.Label
    Friend WithEvents TextBox87 As System.Windows.Forms.TextBox
    Friend WithEvents Label482 As System.Windows.Forms.Label
    Friend WithEvents TextBox79 As System.Windows.Forms.TextBox
    Friend WithEvents Label483 As System.Windows.Forms.Label
    Friend WithEvents TextBox78 As System.Windows.Forms.TextBox
    Friend WithEvents Label484 As System.Windows.Forms.Label
    Friend WithEvents TextBox86 As System.Windows.Forms.TextBox
    Friend WithEvents Label485 As System.Windows.Forms.Label
    Friend WithEvents TextBox89 As System.Windows.Forms.TextBox
    Friend WithEvents Label486 As System.Windows.Forms.Label
    Friend WithEvents TextBox88 As System.Windows.Forms.TextBox
    Friend WithEvents Button329 As System.Windows.Forms.Button
    Friend WithEvents Label487 As System.Windows.Forms.Label
    Friend WithEvents ComboBox302 As System.Windows.Forms.ComboBox
    Friend WithEvents ListBox307 As System.Windows.Forms.ListBox
    Friend WithEvents Label488 As System.Windows.Forms.Label
    Friend WithEvents TextBox307 As System.Windows.Forms.TextBox
    Friend WithEvents Button330 As System.Windows.Forms.Button
    Friend WithEvents Button331 As System.Windows.Forms.Button
    Friend WithEvents Button332 As System.Windows.Forms.Button
    Friend WithEvents Button333 As System.Windows.Forms.Button
    Friend WithEvents Button334 As System.Windows.Forms.Button
    Friend WithEvents Label489 As System.Windows.Forms.Label
    Friend WithEvents TextBox308 As System.Windows.Forms.TextBox
    Friend WithEvents Label490 As System.Windows.Forms.Label
    Friend WithEvents TextBox309 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox301 As System.Windows.Forms.CheckBox
    Friend WithEvents Label491 As System.Windows.Forms.Label
    Friend WithEvents TextBox310 As System.Windows.Forms.TextBox
    Friend WithEvents Label492 As System.Windows.Forms.Label
    Friend WithEvents TextBox311 As System.Windows.Forms.TextBox
    Friend WithEvents Button335 As System.Windows.Forms.Button
    Friend WithEvents Button336 As System.Windows.Forms.Button
    Friend WithEvents Label493 As System.Windows.Forms.Label
    Friend WithEvents TextBox312 As System.Windows.Forms.TextBox
    Friend WithEvents Button337 As System.Windows.Forms.Button
    Friend WithEvents Label304 As System.Windows.Forms.Label
End Class
