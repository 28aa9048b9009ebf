Imports System.IO

Public Class Main

    ''' <summary>
    ''' The member screen's text fields and the TBL_MEMBERS / TBL_MEMBERS_SM column each one shows,
    ''' the inverse of AddTrack's and UpdateTrack's map. The dates are shown separately.
    ''' </summary>
    Private Function FieldMap() As Object(,)
        Return New Object(,) {{TextBox40, "AUX_ID"}, {txtLname, "LNAME"}, {txtFname, "FNAME"}, {ComboBox10, "MEMBER_AUTH"},
            {TextBox24, "MI"}, {ComboBox7, "GENDER"}, {TextBox8, "ADDRESS1"}, {TextBox9, "ADDRESS2"}, {TextBox10, "CITY"},
            {TextBox11, "STATE"}, {TextBox12, "ZIP"}, {TextBox23, "HOME_PHONE"}, {TextBox25, "ALT_PHONE"}, {TextBox27, "WORK_PHONE"},
            {TextBox29, "WORK_EXT"}, {TextBox28, "EMER_CONTACT"}, {ComboBox8, "CLASS"}, {TextBox26, "EMAIL"}, {TextBox7, "COMPANY_NAME"},
            {RichTextBox1, "NOTES"}, {TextBox3, "DRIVERS_LICENSE"}, {TextBox4, "SOCIAL_SECURITY"}, {TextBox19, "CAR_MAKE"},
            {TextBox18, "CAR_MODEL"}, {TextBox17, "CAR_YEAR"}, {TextBox16, "CAR_COLOR"}, {TextBox20, "CAR_LICENSE"}, {ComboBox3, "CUSTOM_1"},
            {ComboBox4, "CUSTOM_2"}, {TextBox5, "BOX_1"}, {TextBox6, "BOX_2"}, {ComboBox5, "LIST_1"}, {ComboBox6, "LIST_2"},
            {ComboBox29, "COUNTRY"}, {TextBox63, "RELID"}, {TextBox43, "PASS_NO"}, {MaskedTextBox5, "SUSPEND_B"},
            {MaskedTextBox6, "SUSPEND_E"}, {ComboBox48, "LIST_3"}, {ComboBox47, "LIST_4"}}
    End Function

    ''' <summary>
    ''' Sets the main window going after a successful sign-in: upgrades an old database, loads the
    ''' captions and lists, applies this workstation's permissions and empties the member screen.
    ''' </summary>
    Public Sub StartLoad()
        If Not CheckDB("TBL_ASSIGN_PG", "LOGIN") Then UpdateDB()
        RetrieveLabelsAndValues(Me)
        RetrieveCustomLabelsAndValues(Me)
        RetrieveCustomNamesAndValuesA(Me)
        RetrieveCustomNamesAndValuesV(Me)
        RetrieveCustomNamesAndValues(Me)
        GetDefaultE(Me)
        ClearTrack()
        AdjustTabDisplay(Me)
        If Not (dall Or dreports) Then TabControl1.TabPages.Remove(TabPage2)
        If Not (dall Or dimpexp) Then
            TabControl1.TabPages.Remove(TabPage3)
            TabControl1.TabPages.Remove(TabPage4)
        End If
        If Not (dall Or dadmin) Then TabControl1.TabPages.Remove(TabPage5)
    End Sub

    ''' <summary>
    ''' Login starts the main window with StartLoad when it already exists; the first time, it is
    ''' started here as it loads.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        StartLoad()
    End Sub

    ''' <summary>
    ''' Empties the member screen for a new member and puts the workstation defaults back.
    ''' </summary>
    Public Sub ClearTrack()
        Dim map As Object(,) = FieldMap()
        For i As Integer = 0 To map.GetUpperBound(0)
            CType(map(i, 0), Control).Text = ""
        Next
        txtDob.Text = ""
        txtID.Text = ""
        txtID.Tag = ""
        Label12.Text = ""
        profileCount = 0
        ShowPhotos(Nothing, Nothing)
        MaskedTextBox3.Text = Date.Now.ToString("MM/dd/yyyy")
        MaskedTextBox2.Text = "12/31/2099"
        PopulateDefaultsForTrackScreen(Me)
        visitid = ""
        Label300.Text = ""
        Button9.Visible = True
        Button56.Visible = False
    End Sub

    ''' <summary>
    ''' The member search: by the name, birth date, address and family fields, or, when those are
    ''' empty, by the card number (or a member number typed there or in the member number box).
    ''' </summary>
    Public Sub Button16_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button16.Click
        Dim dob As String = If(txtDob.Text.Trim = "/  /", "", txtDob.Text.Trim)
        Dim table As DataTable
        If (txtLname.Text & txtFname.Text & dob & TextBox8.Text & TextBox63.Text).Trim.Length > 0 Then
            table = SearchTrack(txtLname.Text.Trim, txtFname.Text.Trim, dob, TextBox8.Text.Trim, TextBox63.Text.Trim)
        Else
            Dim key As String = If(TextBox40.Text.Trim.Length > 0, TextBox40.Text.Trim, txtID.Text.Trim)
            table = If(IsNumericID(key), SearchTrackById(key), SearchTrackByAuxId(key))
        End If
        LoadProfiles(table)
        If profileCount = 0 Then
            ClearTrack()
            ErrorStatusLabel.Text = "No member found."
        Else
            ErrorStatusLabel.Text = profileCount & " member(s) found."
        End If
    End Sub

    ''' <summary>
    ''' Caches one Profile per result row (0-based) and shows the first.
    ''' </summary>
    Private Sub LoadProfiles(ByVal table As DataTable)
        profileCount = 0
        Scrollresults = 1
        If table Is Nothing Then Exit Sub
        For Each row As DataRow In table.Rows
            Dim p As New Profile()
            p.Row = row
            p.Image1 = TryCast(row("PHOTO_1"), Byte())
            p.Image2 = TryCast(row("PHOTO_2"), Byte())
            profilearray(profileCount) = p
            profileCount += 1
        Next
        If profileCount > 0 Then ShowProfile(0)
    End Sub

    ''' <summary>
    ''' Fills the member screen from the cached profile i and refreshes its check-in state.
    ''' </summary>
    Private Sub ShowProfile(ByVal i As Integer)
        Dim row As DataRow = profilearray(i).Row
        Dim map As Object(,) = FieldMap()
        For k As Integer = 0 To map.GetUpperBound(0)
            CType(map(k, 0), Control).Text = If(row.Table.Columns.Contains(map(k, 1)), row(map(k, 1)).ToString.Trim, "")
        Next
        txtDob.Text = DateText(row("DOB"))
        MaskedTextBox3.Text = DateText(row("ENROLL_DATE"))
        MaskedTextBox2.Text = DateText(row("EXP_DATE"))
        txtID.Text = row("MEMBER_ID").ToString
        txtID.Tag = row("RELID").ToString.Trim
        Label12.Text = "(" & (i + 1) & " of " & profileCount & ")"
        ShowPhotos(profilearray(i).Image1, profilearray(i).Image2)
        Button9.Visible = True
        Button56.Visible = False
        PopulateCheckinInfoA(txtID.Text.Trim, Me)
        DetermineCheckinoutStatusA(Me)
    End Sub

    Private Shared Function DateText(ByVal value As Object) As String
        If IsDBNull(value) OrElse value.ToString.Trim.Length = 0 Then Return ""
        Return Convert.ToDateTime(value).ToString("MM/dd/yyyy")
    End Function

    ''' <summary>
    ''' PHOTO_1 goes to imgClient2 (imgClient with the No_Photo placeholder when there is none),
    ''' PHOTO_2 to PictureBox2.
    ''' </summary>
    Private Sub ShowPhotos(ByVal photo1 As Byte(), ByVal photo2 As Byte())
        imgClient.Image = My.Resources.No_Photo
        imgClient2.Image = If(photo1 Is Nothing OrElse photo1.Length = 0, Nothing, Image.FromStream(New MemoryStream(photo1)))
        imgClient2.Visible = imgClient2.Image IsNot Nothing
        imgClient.Visible = Not imgClient2.Visible
        PictureBox2.Image = If(photo2 Is Nothing OrElse photo2.Length = 0, Nothing, Image.FromStream(New MemoryStream(photo2)))
        Label92.Visible = PictureBox2.Image Is Nothing
    End Sub

    Private Sub Button301_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button301.Click, Button302.Click
        If profileCount = 0 Then Exit Sub
        Dim i As Integer = CInt(Label12.Text.TrimStart("(").Split(" ")(0)) - 1
        i = If(sender Is Button301, Math.Max(i - 1, 0), Math.Min(i + 1, profileCount - 1))
        ShowProfile(i)
    End Sub

    Private Sub Button303_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button303.Click
        ClearTrack()
        ErrorStatusLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Adds the member on the screen; the new member is then shown as the only result.
    ''' </summary>
    Private Sub Button304_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button304.Click
        If AddTrack(Me) Then
            LoadProfiles(SearchTrackById(txtID.Text.Trim))
            ErrorStatusLabel.Text = "Member added."
        Else
            ErrorStatusLabel.Text = "The member could not be added."
        End If
    End Sub

    ''' <summary>
    ''' Saves the member on the screen and reloads its cached row.
    ''' </summary>
    Private Sub Button305_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button305.Click
        If profileCount > 0 AndAlso UpdateTrack(Me) Then
            Dim i As Integer = CInt(Label12.Text.TrimStart("(").Split(" ")(0)) - 1
            Dim table As DataTable = SearchTrackById(txtID.Text.Trim)
            If table IsNot Nothing Then
                profilearray(i).Row = table.Rows(0)
                profilearray(i).Image1 = TryCast(table.Rows(0)("PHOTO_1"), Byte())
                profilearray(i).Image2 = TryCast(table.Rows(0)("PHOTO_2"), Byte())
            End If
            ErrorStatusLabel.Text = "Member saved."
        Else
            ErrorStatusLabel.Text = "The member could not be saved."
        End If
    End Sub

End Class
