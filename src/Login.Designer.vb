<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Login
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Login))
        Me.sbStatus = New System.Windows.Forms.StatusStrip()
        Me._sbStatus_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label78 = New System.Windows.Forms.Label()
        Me.ComboBox12 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.CheckBox18 = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.sbStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'sbStatus
        '
        Me.sbStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.sbStatus.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.sbStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sbStatus_Panel1})
        Me.sbStatus.Location = New System.Drawing.Point(0, 219)
        Me.sbStatus.Name = "sbStatus"
        Me.sbStatus.Padding = New System.Windows.Forms.Padding(1, 0, 19, 0)
        Me.sbStatus.Size = New System.Drawing.Size(455, 22)
        Me.sbStatus.TabIndex = 23
        Me.sbStatus.Text = "Contoso Ltd. 2008 - 2012"
        '
        '_sbStatus_Panel1
        '
        Me._sbStatus_Panel1.AutoSize = False
        Me._sbStatus_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._sbStatus_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sbStatus_Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._sbStatus_Panel1.ForeColor = System.Drawing.Color.DarkOliveGreen
        Me._sbStatus_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._sbStatus_Panel1.Name = "_sbStatus_Panel1"
        Me._sbStatus_Panel1.Size = New System.Drawing.Size(435, 22)
        Me._sbStatus_Panel1.Spring = True
        Me._sbStatus_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label78
        '
        Me.Label78.AutoSize = True
        Me.Label78.Font = New System.Drawing.Font("Constantia", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label78.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label78.Location = New System.Drawing.Point(60, 20)
        Me.Label78.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(49, 18)
        Me.Label78.TabIndex = 177
        Me.Label78.Text = "Login"
        '
        'ComboBox12
        '
        Me.ComboBox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox12.FormattingEnabled = True
        Me.ComboBox12.Location = New System.Drawing.Point(64, 43)
        Me.ComboBox12.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox12.Name = "ComboBox12"
        Me.ComboBox12.Size = New System.Drawing.Size(325, 26)
        Me.ComboBox12.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Constantia", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label1.Location = New System.Drawing.Point(60, 86)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 18)
        Me.Label1.TabIndex = 179
        Me.Label1.Text = "Password"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(64, 110)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox1.Size = New System.Drawing.Size(325, 24)
        Me.TextBox1.TabIndex = 2
        '
        'Button25
        '
        Me.Button25.BackColor = System.Drawing.Color.RoyalBlue
        Me.Button25.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button25.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button25.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Button25.Location = New System.Drawing.Point(63, 150)
        Me.Button25.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(109, 47)
        Me.Button25.TabIndex = 181
        Me.Button25.TabStop = False
        Me.Button25.Text = "Sign in"
        Me.Button25.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button25.UseVisualStyleBackColor = False
        '
        'CheckBox18
        '
        Me.CheckBox18.AutoSize = True
        Me.CheckBox18.Font = New System.Drawing.Font("Constantia", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox18.ForeColor = System.Drawing.Color.SlateGray
        Me.CheckBox18.Location = New System.Drawing.Point(215, 14)
        Me.CheckBox18.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CheckBox18.Name = "CheckBox18"
        Me.CheckBox18.Size = New System.Drawing.Size(134, 22)
        Me.CheckBox18.TabIndex = 182
        Me.CheckBox18.TabStop = False
        Me.CheckBox18.Text = "Remember Me"
        Me.CheckBox18.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Firebrick
        Me.Label8.Location = New System.Drawing.Point(233, 174)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(154, 20)
        Me.Label8.TabIndex = 183
        Me.Label8.Text = "Invalid password."
        Me.Label8.Visible = False
        '
        'Login
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 241)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CheckBox18)
        Me.Controls.Add(Me.Button25)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBox12)
        Me.Controls.Add(Me.Label78)
        Me.Controls.Add(Me.sbStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Login"
        Me.sbStatus.ResumeLayout(False)
        Me.sbStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents sbStatus As System.Windows.Forms.StatusStrip
    Public WithEvents _sbStatus_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents ComboBox12 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents CheckBox18 As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
