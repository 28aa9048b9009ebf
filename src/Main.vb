Imports System.IO

Public Class Main

    ''' <summary>
    ''' The member screen's text fields and the TBL_MEMBERS / TBL_MEMBERS_SM column each one shows,
    ''' the inverse of AddTrack's and UpdateTrack's map. The dates are shown separately.
    ''' </summary>
    Private Function FieldMap() As Object(,)
        ' Each row pairs a control with the column it shows. ClearTrack blanks every control
        ' listed here and ShowProfile fills them, so a row added here is both cleared and shown
        ' with no other change. A new array is built on every call, so callers may iterate it
        ' freely.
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
        ' When CheckDB reports that TBL_ASSIGN_PG lacks LOGIN, UpdateDB runs before the caption
        ' and list loads below read the database.
        If Not CheckDB("TBL_ASSIGN_PG", "LOGIN") Then UpdateDB()
        ' The lists are loaded before ClearTrack, whose PopulateDefaultsForTrackScreen call sets
        ' the workstation defaults into those same controls.
        LoadCaptionsAndLists()
        ClearTrack()
        AdjustTabDisplay(Me)
        StartScanner()
        ' The permission flags are shared state. dall grants every page, and each other flag keeps
        ' only its own page. A page removed here is not added back by this method.
        If Not (dall Or dreports) Then TabControl1.TabPages.Remove(TabPage2)
        ' One flag, dimpexp, governs both the import page and the export page.
        If Not (dall Or dimpexp) Then
            TabControl1.TabPages.Remove(TabPage3)
            TabControl1.TabPages.Remove(TabPage4)
        End If
        If Not (dall Or dadmin) Then TabControl1.TabPages.Remove(TabPage5)
    End Sub

    ''' <summary>
    ''' Loads the member screen's captions and drop-down lists from the database.
    ''' </summary>
    Private Sub LoadCaptionsAndLists()
        RetrieveLabelsAndValues(Me)
        RetrieveCustomLabelsAndValues(Me)
        ' ComboBox21 is emptied before the retrieve calls refill the lists, because this method
        ' runs again after captions or list values are saved.
        ComboBox21.Items.Clear()
        RetrieveCustomNamesAndValuesA(Me)
        RetrieveCustomNamesAndValuesV(Me)
        RetrieveCustomNamesAndValues(Me)
        GetDefaultE(Me)
        ' ComboBox49 gets a snapshot of ComboBox32's items once the retrieves have filled
        ' ComboBox32. Cast(Of Object).ToArray turns the item collection into the array that
        ' AddRange takes. Button309 sends ComboBox49's text with the violation notice.
        ComboBox49.Items.Clear()
        ComboBox49.Items.AddRange(ComboBox32.Items.Cast(Of Object).ToArray())
    End Sub

    ''' <summary>
    ''' Login starts the main window with StartLoad when it already exists; the first time, it is
    ''' started here as it loads.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Load fires only on the first Show, so later sign-ins must call StartLoad themselves.
        StartLoad()
    End Sub

    ''' <summary>
    ''' Closing the main window ends the program, with Login, the hidden application main form.
    ''' </summary>
    Private Sub Main_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Application.Exit ends the message loop, so the hidden Login form does not keep the
        ' process running after this window closes.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Empties the member screen for a new member and puts the workstation defaults back.
    ''' </summary>
    Public Sub ClearTrack()
        ' CType to Control covers every kind of control in the map (TextBox, ComboBox,
        ' MaskedTextBox, RichTextBox), since each has a Text property.
        Dim map As Object(,) = FieldMap()
        For i As Integer = 0 To map.GetUpperBound(0)
            CType(map(i, 0), Control).Text = ""
        Next
        ' These fields are outside FieldMap. txtID.Tag holds the family key (RELID) that the
        ' family buttons read, and Label12 holds the "(i of n)" position.
        txtDob.Text = ""
        txtID.Text = ""
        txtID.Tag = ""
        Label12.Text = ""
        ' A count of zero makes the previous and next buttons do nothing, and Save skips the cache
        ' update.
        profileCount = 0
        ' With no photos, the placeholder is shown and the second picture's label appears.
        ShowPhotos(Nothing, Nothing)
        ' Enrollment defaults to today and expiry to 12/31/2099. PopulateDefaultsForTrackScreen
        ' runs afterwards, so any default it sets wins.
        MaskedTextBox3.Text = Date.Now.ToString("MM/dd/yyyy")
        MaskedTextBox2.Text = "12/31/2099"
        PopulateDefaultsForTrackScreen(Me)
        ' visitid is cleared so Button56 cannot check out the previous member's visit.
        visitid = ""
        Label300.Text = ""
        Label300.Tag = ""
        Label301.Text = ""
        Label302.Text = ""
        Label303.Text = ""
        ListBox5.Items.Clear()
        ListBox301.Items.Clear()
        ListBox302.Items.Clear()
        ComboBox56.Items.Clear()
        ComboBox56.Text = ""
        ComboBox70.Text = ""
        TextBox301.Text = ""
        ' The violation time, the event count and the button pair return to their no-member state.
        ' Check-in is shown and check-out hidden until RefreshCheckin finds an open visit. With
        ' evcsCount at zero, Button307's default-event loop matches nothing.
        DateTimePicker8.Value = Date.Now
        Label167.Text = "Count: 0"
        evcsCount = 0
        Button9.Visible = True
        Button56.Visible = False
    End Sub

    ''' <summary>
    ''' The member search: by the name (in the form AddTrack stores it), birth date, address and
    ''' family fields, or, when those are empty, by the card number, or by the member number box.
    ''' </summary>
    Public Sub Button16_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button16.Click
        ' An empty masked date box reads "  /  /", which trims to "/  /". That value is treated as
        ' no birth date, so the empty mask alone does not start a name search.
        Dim dob As String = If(txtDob.Text.Trim = "/  /", "", txtDob.Text.Trim)
        Dim table As DataTable
        If (txtLname.Text & txtFname.Text & dob & TextBox8.Text & TextBox63.Text).Trim.Length > 0 Then
            table = SearchTrack(txtLname.Text.Trim.Replace("'", " "), txtFname.Text.Trim.Replace("'", " "), dob, TextBox8.Text.Trim, TextBox63.Text.Trim)
        ElseIf TextBox40.Text.Trim.Length > 0 Then
            table = SearchTrackByAuxId(TextBox40.Text.Trim)
        Else
            ' IsNumericID decides how the member number box is read. For example, "1042" is looked
            ' up as a member ID, while "A1042" is tried as a card number.
            table = If(IsNumericID(txtID.Text.Trim), SearchTrackById(txtID.Text.Trim), SearchTrackByAuxId(txtID.Text.Trim))
        End If
        ' LoadProfiles sets profileCount. When nothing matched, ClearTrack empties the screen,
        ' which also resets the count.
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
        ' The count is reset before the null check, so a search that returns no table leaves an
        ' empty cache rather than the previous results.
        profileCount = 0
        Scrollresults = 1
        If table Is Nothing Then Exit Sub
        ' Rows are stored in result order at indexes 0 to profileCount - 1. Each profile keeps a
        ' reference to the table's DataRow. TryCast gives Nothing for a DBNull photo, and
        ' ShowPhotos then shows the no-photo state.
        For Each row As DataRow In table.Rows
            Dim p As New Profile()
            p.Row = row
            p.Image1 = TryCast(row("PHOTO_1"), Byte())
            p.Image2 = TryCast(row("PHOTO_2"), Byte())
            profilearray(profileCount) = p
            profileCount += 1
        Next
        ' Index 0 is the first result; Label12 shows it to the user as position 1.
        If profileCount > 0 Then ShowProfile(0)
    End Sub

    ''' <summary>
    ''' Fills the member screen from the cached profile i and refreshes its check-in state.
    ''' </summary>
    Private Sub ShowProfile(ByVal i As Integer)
        ' i must be below profileCount, because entries past the count are not set by the current
        ' search.
        Dim row As DataRow = profilearray(i).Row
        Dim map As Object(,) = FieldMap()
        For k As Integer = 0 To map.GetUpperBound(0)
            ' A column the result table lacks gives an empty text instead of an error. DBNull
            ' becomes "" through ToString, and every value is trimmed.
            CType(map(k, 0), Control).Text = If(row.Table.Columns.Contains(map(k, 1)), row(map(k, 1)).ToString.Trim, "")
        Next
        ' The dates go through DateText, so a null date leaves the masked box empty and a real
        ' date fits the MM/dd/yyyy mask.
        txtDob.Text = DateText(row("DOB"))
        MaskedTextBox3.Text = DateText(row("ENROLL_DATE"))
        MaskedTextBox2.Text = DateText(row("EXP_DATE"))
        txtID.Text = row("MEMBER_ID").ToString
        ' RELID is kept in txtID.Tag as well as in TextBox63. The family buttons and lists read
        ' the Tag, so editing TextBox63 does not change which family they act on.
        txtID.Tag = row("RELID").ToString.Trim
        ' This produces text such as "(2 of 5)". Button301 and Button305 parse the number after
        ' "(" back out of it, so the format must stay "(n of m)".
        Label12.Text = "(" & (i + 1) & " of " & profileCount & ")"
        ShowPhotos(profilearray(i).Image1, profilearray(i).Image2)
        ' The pass, guest count and note are cleared so the previous member's entries are not used
        ' in this member's check-in.
        ComboBox56.Text = ""
        ComboBox70.Text = ""
        TextBox301.Text = ""
        RefreshCheckin()
    End Sub

    ''' <summary>
    ''' Shows the member's check-in state: the latest activity visit (an open one shows Check out,
    ''' closed by its workstation rule once due, with the rule's time shown), the points, the events
    ''' and the violations; the violation time starts at now.
    ''' </summary>
    Private Sub RefreshCheckin()
        ' PopulateCheckinInfoA fills Label300 and its Tag. A non-empty Tag marks an open activity
        ' visit, which shows Check out in place of Check in.
        PopulateCheckinInfoA(txtID.Text.Trim, Me)
        Button56.Visible = CStr(Label300.Tag).Length > 0
        Button9.Visible = Not Button56.Visible
        ' The rule's time is read only while a visit is open, and before
        ' DetermineCheckinoutStatusA runs. A non-empty result is then reported as the time the
        ' workstation's rule checked the member out.
        Dim due As String = If(Button56.Visible, GetCheckinoutStatus(CStr(Label300.Tag)), "")
        DetermineCheckinoutStatusA(Me)
        Label302.Text = If(due.Length > 0, "Checked out by the workstation's rule at " & due & ".", "")
        ' The violation time restarts at now on every refresh, including after a violation is
        ' recorded.
        DateTimePicker8.Value = Date.Now
        Label301.Text = "Points: " & GetMPoint(txtID.Text.Trim)
        PopulateEventList(txtID.Text.Trim, Me)
        ' The next-date label is cleared because PopulateEventList refills the list, which drops
        ' any selection.
        Label303.Text = ""
        PopulateViolationList(txtID.Text.Trim, ListBox301, Me)
        ' The family list is keyed by RELID from txtID.Tag, not by member ID.
        PopulateFamilyList(CStr(txtID.Tag), ListBox302)
        ' The pass list is emptied before RetrievePassList refills it for this member and family
        ' key.
        ComboBox56.Items.Clear()
        RetrievePassList(txtID.Text.Trim, Me, CStr(txtID.Tag))
    End Sub

    ''' <summary>
    ''' Records a violation for the shown member (an assignment also schedules its Detention event)
    ''' and sends the notice when this workstation asks for it.
    ''' </summary>
    Private Sub Button309_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button309.Click
        ' Nothing is recorded without a member number on screen.
        If txtID.Text.Trim.Length = 0 Then Exit Sub
        If AddMemberViolation(Me) Then
            ErrorStatusLabel.Text = "Violation recorded."
            ' The notice needs both the NOTIFY_V workstation flag and an email address in
            ' TextBox26, the EMAIL field. It carries the violation type from ComboBox49 along with
            ' the screen's other violation fields and Label167's count text.
            If IsNotifySet("NOTIFY_V") AndAlso TextBox26.Text.Trim.Length > 0 Then SendVEmail(TextBox26.Text.Trim, txtFname.Text, txtLname.Text, ComboBox49.Text, ComboBox50.Text, TextBox62.Text, Label167.Text, Me)
        Else
            ErrorStatusLabel.Text = "The violation could not be recorded."
        End If
        ' The screen is refreshed after success or failure, so the violation list always shows
        ' what the database holds.
        RefreshCheckin()
    End Sub

    Private Sub Button310_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button310.Click
        If ListBox301.SelectedIndex < 0 Then Exit Sub
        ' A violation line begins with its VISIT_IN value, followed by " - ". The part before the
        ' first " - " is the key DeleteEntryV needs; for example, "X - Y" gives "X".
        Dim visitIn As String = ListBox301.SelectedItem.ToString.Split(New String() {" - "}, StringSplitOptions.None)(0)
        ErrorStatusLabel.Text = If(DeleteEntryV(txtID.Text.Trim, visitIn), "Violation deleted.", "The violation could not be deleted.")
        RefreshCheckin()
    End Sub

    ''' <summary>
    ''' Adds the family fields as a member of the shown member's family.
    ''' </summary>
    Private Sub Button311_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button311.Click
        If txtID.Text.Trim.Length = 0 Then Exit Sub
        ' The family list is refreshed whether or not the add succeeded.
        ErrorStatusLabel.Text = If(AddFamily(Me), "Family member added.", "The family member could not be added.")
        PopulateFamilyList(CStr(txtID.Tag), ListBox302)
    End Sub

    Private Sub ListBox302_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox302.SelectedIndexChanged
        ' The first space-separated word of the chosen family line is kept in TextBox14.Tag.
        ' Button312 requires a selection, so this has run before a family check-in.
        If ListBox302.SelectedIndex >= 0 Then TextBox14.Tag = ListBox302.SelectedItem.ToString.Split(" "c)(0)
    End Sub

    Private Sub Button312_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button312.Click
        If ListBox302.SelectedIndex < 0 Then Exit Sub
        ' oNotes is shared state that carries the visit note into the check-in routine, so it must
        ' be set before each check-in call.
        oNotes = TextBox301.Text
        ErrorStatusLabel.Text = If(FamilyCheckIn(Me), "Family member checked in.", "Check-in failed.")
    End Sub

    Private Sub Button313_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button313.Click
        ' With no family key, AndAlso skips UpdateFamilyPass and the "no change" message is shown.
        ErrorStatusLabel.Text = If(CStr(txtID.Tag).Length > 0 AndAlso UpdateFamilyPass(Me, CStr(txtID.Tag)), "The family's expiry date is set.", "No family member was changed.")
    End Sub

    Private Sub Button314_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button314.Click
        ErrorStatusLabel.Text = If(CStr(txtID.Tag).Length > 0 AndAlso DeactivateFam(CStr(txtID.Tag)), "The family is deactivated.", "No family member was changed.")
    End Sub

    Private Sub Button315_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button315.Click
        ' After the family is deleted the shown member may no longer exist, so the screen is
        ' cleared.
        If CStr(txtID.Tag).Length > 0 AndAlso DeleteFamily(CStr(txtID.Tag)) Then
            ClearTrack()
            ErrorStatusLabel.Text = "The family is deleted."
        Else
            ErrorStatusLabel.Text = "No family member was deleted."
        End If
    End Sub

    ''' <summary>
    ''' Choosing a pass shows the guest visits left on it.
    ''' </summary>
    Private Sub ComboBox56_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox56.SelectedIndexChanged
        ' RetrievePRecord fills the shared ap (visits left) and pu (visits used). Button9 also
        ' reads these values.
        If ComboBox56.SelectedIndex >= 0 AndAlso RetrievePRecord(Me) Then ErrorStatusLabel.Text = "Guest visits left: " & ap & " (used " & pu & ")."
    End Sub

    ''' <summary>
    ''' Activity check-in: the visit note goes with it, guests on a pass are counted against the
    ''' pass's guest visits (refused when fewer are left), the chosen custom values' points are added
    ''' to the member's, and the notice is sent when this workstation asks for it.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button9.Click
        If txtID.Text.Trim.Length = 0 Then Exit Sub
        ' Guests count only when a pass is chosen. Val reads the leading number and gives 0 for
        ' text without one, so "2" gives 2 and an empty box gives 0.
        Dim guests As Integer = If(ComboBox56.Text.Trim.Length > 0, CInt(Val(ComboBox70.Text)), 0)
        ' The check-in is refused when the pass record cannot be read or more guests are asked for
        ' than remain. For example, with ap = 2, three guests are refused and two are allowed.
        ' Nothing has been written at this point.
        If guests > 0 AndAlso Not (RetrievePRecord(Me) AndAlso guests <= ap) Then
            ErrorStatusLabel.Text = "No guest visits remaining for this pass."
            Exit Sub
        End If
        oNotes = TextBox301.Text
        If CheckinA(Me) Then
            Dim id As String = txtID.Text.Trim
            ' The new used count is pu from the RetrievePRecord call above, plus the guests. For
            ' example, pu = 1 and 2 guests store 3. That call only ran when guests > 0, which is
            ' the same condition used here.
            If guests > 0 Then UsePassGuests(Me, pu + guests)
            ' A missing TBL_MEMBERS_SM row is created. The argument is the inside of a quoted
            ' value list: the card number with its quotes doubled, the unquoted member ID, then
            ' five empty values where Button304 puts the pass number, the suspension dates and
            ' lists 3 and 4.
            If Not QuerySubTrack(id) Then AddSubTrack(TextBox40.Text.Trim.Replace("'", "''") & "'," & id & ",'','','','','")
            ' The new points are the current points plus the point value of each chosen custom
            ' value. Val treats blanks as 0, so 10 current points with custom 1 worth 5 and no
            ' custom 2 store "15".
            Dim saved As Boolean = UpdateMPoint(id, CStr(Val(GetMPoint(id)) + Val(GetPoint("TBL_CUSTOM_1", ComboBox3.Text)) + Val(GetPoint("TBL_CUSTOM_2", ComboBox4.Text))))
            ErrorStatusLabel.Text = If(saved, "Checked in.", "Checked in, but the points could not be saved.")
            If IsNotifySet("NOTIFY_A") AndAlso TextBox26.Text.Trim.Length > 0 Then SendEmail(TextBox26.Text.Trim, txtFname.Text, txtLname.Text, Me)
        Else
            ErrorStatusLabel.Text = "Check-in failed."
        End If
        ' The note, pass and guest count are cleared whether the check-in succeeded or failed.
        TextBox301.Text = ""
        ComboBox56.Text = ""
        ComboBox70.Text = ""
        RefreshCheckin()
    End Sub

    Private Sub Button56_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button56.Click
        ' The open visit is identified by the shared visitid, which ClearTrack resets.
        ErrorStatusLabel.Text = If(CheckoutA(visitid, Me), "Checked out.", "Check-out failed.")
        RefreshCheckin()
    End Sub

    Private Sub Button306_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button306.Click
        ErrorStatusLabel.Text = If(CheckOutEveryone(), "Everyone has been checked out.", "Nobody was checked out.")
        ' The check-in state is refreshed only when a member is on screen, because RefreshCheckin
        ' works from txtID.
        If txtID.Text.Trim.Length > 0 Then RefreshCheckin()
    End Sub

    Private Sub ListBox5_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox5.SelectedIndexChanged
        Dim i As Integer = ListBox5.SelectedIndex
        If i < 0 Then Exit Sub
        ' The list index doubles as the index into evcsarray. When ComputeNextDay gives nothing,
        ' the event's own DateVal is shown.
        Dim nextDay As String = ComputeNextDay(i)
        Label303.Text = "Next: " & If(nextDay.Length > 0, nextDay, evcsarray(i).DateVal)
    End Sub

    ''' <summary>
    ''' Event check-in: the selected event, or the workstation's default event (Label149) when none is
    ''' selected; one open event visit at a time, on a day the event runs.
    ''' </summary>
    Private Sub Button307_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button307.Click
        If txtID.Text.Trim.Length = 0 Then Exit Sub
        ' With no event selected, the text after the first colon of Label149 is compared, ignoring
        ' case, with each event's "type - description". For example, a label ending ": Yoga -
        ' Morning" selects the "Yoga - Morning" row. If several rows match, the last one stays
        ' selected.
        If ListBox5.SelectedIndex < 0 AndAlso Label149.Text.Contains(":") Then
            For i As Integer = 0 To evcsCount - 1
                If String.Compare(evcsarray(i).TypeVal & " - " & evcsarray(i).Descr, Label149.Text.Split(":"c)(1).Trim, True) = 0 Then ListBox5.SelectedIndex = i
            Next
        End If
        ' An open event visit refuses first. Otherwise IsValidDateorDay gives a refusal text, and
        ' an empty string means the check-in may go ahead.
        Dim already As String = IsAlreadyIn(txtID.Text.Trim)
        Dim refusal As String = If(already.Length > 0, "Already checked in to " & already & ".", IsValidDateorDay(ListBox5.SelectedIndex))
        If refusal.Length > 0 Then
            ErrorStatusLabel.Text = refusal
            Exit Sub
        End If
        ' The event name is read before CheckinE, so both the status line and the notice use the
        ' event that was checked in to.
        Dim eventName As String = ListBox5.Items(ListBox5.SelectedIndex).ToString
        ' CheckDefaultCheckin is evaluated before this check-in is written. When it returns that
        ' fixed value, the status line adds a note naming Label149's event.
        Dim noDefault As Boolean = CheckDefaultCheckin(Me) = "ABCDEF"
        oNotes = TextBox301.Text
        If CheckinE(Me) Then
            ' The note is cleared only on success, so a failed check-in keeps what was typed.
            TextBox301.Text = ""
            ErrorStatusLabel.Text = "Checked in to " & eventName & "." & If(noDefault, " No visit yet to the " & Label149.Text & " event.", "")
            If IsNotifySet("NOTIFY_E") AndAlso TextBox26.Text.Trim.Length > 0 Then SendAEEmail(TextBox26.Text.Trim, txtFname.Text, txtLname.Text, eventName, Me)
        Else
            ErrorStatusLabel.Text = "Check-in failed."
        End If
    End Sub

    Private Sub Button308_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button308.Click
        ' OpenEventVisit gives the open event visit's key, or an empty string when none is open.
        Dim visit As String = OpenEventVisit(txtID.Text.Trim)
        If visit.Length = 0 Then
            ErrorStatusLabel.Text = "Not checked in to an event."
        Else
            ErrorStatusLabel.Text = If(CheckoutE(visit, Me), "Checked out of the event.", "Check-out failed.")
        End If
    End Sub

    Private Shared Function DateText(ByVal value As Object) As String
        ' DBNull and blank values give "" so the masked box stays empty. Anything else goes
        ' through Convert.ToDateTime and comes out as MM/dd/yyyy.
        If IsDBNull(value) OrElse value.ToString.Trim.Length = 0 Then Return ""
        Return Convert.ToDateTime(value).ToString("MM/dd/yyyy")
    End Function

    ''' <summary>
    ''' PHOTO_1 goes to imgClient2 (imgClient with the No_Photo placeholder when there is none),
    ''' PHOTO_2 to PictureBox2.
    ''' </summary>
    Private Sub ShowPhotos(ByVal photo1 As Byte(), ByVal photo2 As Byte())
        ' imgClient always holds the placeholder, and exactly one of imgClient and imgClient2 is
        ' visible. An Image from FromStream needs its stream open for as long as it is used, so
        ' these MemoryStreams must not be disposed here.
        imgClient.Image = My.Resources.No_Photo
        imgClient2.Image = If(photo1 Is Nothing OrElse photo1.Length = 0, Nothing, Image.FromStream(New MemoryStream(photo1)))
        imgClient2.Visible = imgClient2.Image IsNot Nothing
        imgClient.Visible = Not imgClient2.Visible
        PictureBox2.Image = If(photo2 Is Nothing OrElse photo2.Length = 0, Nothing, Image.FromStream(New MemoryStream(photo2)))
        ' Label92 shows in place of a missing second photo.
        Label92.Visible = PictureBox2.Image Is Nothing
    End Sub

    Private Sub Button301_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button301.Click, Button302.Click
        If profileCount = 0 Then Exit Sub
        ' The position is parsed back from Label12: "(2 of 5)" becomes "2 of 5", then "2", so i =
        ' 1. Previous is clamped at 0 and next at profileCount - 1, so the buttons stop at either
        ' end and do not wrap.
        Dim i As Integer = CInt(Label12.Text.TrimStart("(").Split(" ")(0)) - 1
        i = If(sender Is Button301, Math.Max(i - 1, 0), Math.Min(i + 1, profileCount - 1))
        ShowProfile(i)
    End Sub

    Private Sub Button303_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button303.Click
        ' The status line is cleared as well as the screen.
        ClearTrack()
        ErrorStatusLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Adds the member on the screen with its TBL_MEMBERS_SM part, as Save stores it; the new
    ''' member is then shown as the only result.
    ''' </summary>
    Private Sub Button304_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button304.Click
        ' txtID is read after AddTrack, so the new member ID must be on screen once AddTrack
        ' succeeds. The TBL_MEMBERS_SM part follows, and the reload by ID leaves a cache holding
        ' that one member.
        If AddTrack(Me) Then
            AddSubTrack(TextBox40.Text.Trim.Replace("'", "''") & "'," & txtID.Text.Trim & ",'" & TextBox43.Text.Trim.Replace("'", "''") & "','" & MaskedTextBox5.Text.Trim.Replace("'", "''") & "','" &
                MaskedTextBox6.Text.Trim.Replace("'", "''") & "','" & ComboBox48.Text.Trim.Replace("'", "''") & "','" & ComboBox47.Text.Trim.Replace("'", "''"))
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
        If txtID.Text.Trim.Length > 0 AndAlso UpdateTrack(Me) Then
            ' The cache position is taken from Label12 before the search, so the refreshed row
            ' replaces the profile that was being edited. With an empty cache it defaults to 0,
            ' and no cache entry is touched.
            Dim i As Integer = If(profileCount > 0, CInt(Label12.Text.TrimStart("(").Split(" ")(0)) - 1, 0)
            Dim table As DataTable = SearchTrackById(txtID.Text.Trim)
            If table IsNot Nothing AndAlso profileCount > 0 Then
                ' Only the cache is replaced, with the row and both photos re-read. The screen
                ' keeps what the user typed.
                profilearray(i).Row = table.Rows(0)
                profilearray(i).Image1 = TryCast(table.Rows(0)("PHOTO_1"), Byte())
                profilearray(i).Image2 = TryCast(table.Rows(0)("PHOTO_2"), Byte())
            End If
            ErrorStatusLabel.Text = "Member saved."
        Else
            ErrorStatusLabel.Text = "The member could not be saved."
        End If
    End Sub

    ''' <summary>
    ''' Opening the report screen loads its captions and filter lists; the export screen lists the
    ''' member columns.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' These loads run every time the tab is selected, so the report lists and the
        ' administration fields are re-read on each visit.
        If TabControl1.SelectedTab Is TabPage2 Then RetrieveReportLabelsAndValues(Me)
        If TabControl1.SelectedTab Is TabPage5 Then LoadAdministration()
        If TabControl1.SelectedTab Is TabPage4 Then
            ' The export column list is emptied first so that PopulateExportFields does not append
            ' duplicates.
            ListBox305.Items.Clear()
            PopulateExportFields(ListBox305)
        End If
    End Sub

    ''' <summary>
    ''' The report's query: the visits of the type chosen (activity, events and departments, or
    ''' violations) between the two dates, with their members, narrowed by every filter that is set.
    ''' Its values go into values, as @p0, @p1, ...
    ''' </summary>
    Private Function ReportQuery(ByVal values As List(Of Object)) As String
        ' The dsvr setting, passed through Transform just as Button336 stored it, supplies the
        ' bracketed catalog name that prefixes every table in the query.
        Dim db As String = "[" & Transform(My.Settings.dsvr, "123") & "].[dbo]."
        ' The history table is chosen in this order. A violation type in ComboBox79 picks the
        ' violation history. Otherwise a type ending in "[E]" or "[C]" picks the event history, so
        ' "Yoga [E]" reads TBL_VISIT_HISTORY_E. Anything else reads the activity history.
        Dim kind As String = ComboBox24.Text.Trim
        Dim sql As String
        If ComboBox79.Text.Trim.Length > 0 Then
            sql = "SELECT M.MEMBER_ID,M.LNAME,M.FNAME,V.V_TYPE,V.V_ASSIGN,V.V_EXCUSED,V.VISIT_IN,V.VISIT_NOTE FROM " & db & "[TBL_VISIT_HISTORY_V] V"
        ElseIf kind.EndsWith("[E]") OrElse kind.EndsWith("[C]") Then
            sql = "SELECT M.MEMBER_ID,M.LNAME,M.FNAME,V.TYPE_VAL,V.ASSIGN_VAL,V.VISIT_IN,V.VISIT_OUT,V.VISIT_NOTE FROM " & db & "[TBL_VISIT_HISTORY_E] V"
        Else
            sql = "SELECT M.MEMBER_ID,M.LNAME,M.FNAME,V.CUSTOM_1,V.CUSTOM_2,V.PASS,V.GUESTS,V.VISIT_IN,V.VISIT_OUT,V.VISIT_NOTE FROM " & db & "[TBL_VISIT_HISTORY_A] V"
        End If
        ' Members are inner-joined, so visits with no member row are dropped. TBL_MEMBERS_SM is
        ' left-joined, so members without that row still appear unless a list 3 or 4 filter is
        ' set. Casting VISIT_IN to DATE makes both end days count in full.
        sql &= " INNER JOIN " & db & "[TBL_MEMBERS] M ON V.MEMBER_ID=M.MEMBER_ID LEFT JOIN " & db & "[TBL_MEMBERS_SM] S ON S.MEMBER_ID=M.MEMBER_ID" &
            " WHERE CAST(V.VISIT_IN AS DATE) >= @p0 AND CAST(V.VISIT_IN AS DATE) <= @p1"
        values.Add(DateTimePicker301.Value.Date)
        values.Add(DateTimePicker302.Value.Date)
        ' Each row is a filter control and the column it narrows. A filter that is set adds
        ' "column=@pN", where N is the number of values already held. For example, with the two
        ' dates in place, the first filter set becomes @p2 and the next @p3, so names and
        ' positions always agree.
        Dim filters As Object(,) = {{ComboBox76, "M.CUSTOM_1"}, {ComboBox23, "M.CUSTOM_2"}, {ComboBox22, "M.CLASS"}, {ComboBox27, "M.LIST_1"},
            {ComboBox28, "M.LIST_2"}, {ComboBox54, "S.LIST_3"}, {ComboBox72, "S.LIST_4"}, {ComboBox79, "V.V_TYPE"}}
        For i As Integer = 0 To filters.GetUpperBound(0)
            Dim value As String = CType(filters(i, 0), ComboBox).Text.Trim
            If value.Length > 0 Then
                sql &= " AND " & CStr(filters(i, 1)) & "=@p" & values.Count
                values.Add(value)
            End If
        Next
        ' A chosen type matches TYPE_VAL either in full or with its last three characters removed.
        ' For example, "Yoga [E]" matches "Yoga [E]" or "Yoga " (with its trailing space).
        If ComboBox79.Text.Trim.Length = 0 AndAlso kind.Length > 0 Then
            sql &= " AND (V.TYPE_VAL=@p" & values.Count & " OR V.TYPE_VAL=@p" & (values.Count + 1) & ")"
            values.Add(kind)
            values.Add(kind.Substring(0, kind.Length - 3))
        ElseIf ComboBox79.Text.Trim.Length = 0 Then
            If ComboBox59.Text.Trim = "None" Then
                sql &= " AND (V.PASS IS NULL OR V.PASS='')"
            ElseIf ComboBox59.Text.Trim.Length > 0 Then
                sql &= " AND V.PASS LIKE @p" & values.Count
                values.Add(ComboBox59.Text.Trim & " - %")
            End If
            If ComboBox69.Text.Trim.Length > 0 Then
                sql &= " AND V.PASS LIKE @p" & values.Count
                values.Add("% - %" & ComboBox69.Text.Trim & "%")
            End If
        End If
        ' Rows come back in VISIT_ID order.
        Return sql & " ORDER BY V.VISIT_ID"
    End Function

    Private Sub Button323_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button323.Click
        Dim values As New List(Of Object)
        ' Arguments are evaluated left to right, so ReportQuery has filled values before ToArray
        ' copies them in @p0, @p1, ... order.
        Dim table As DataTable = PopulateReport(ReportQuery(values), Me, values.ToArray())
        If table IsNot Nothing Then
            ' Each result column becomes a ListView column 110 pixels wide. Each cell is the
            ' value's ToString, so DBNull shows as empty.
            For Each column As DataColumn In table.Columns
                ListView1.Columns.Add(column.ColumnName, 110)
            Next
            For Each row As DataRow In table.Rows
                ListView1.Items.Add(New ListViewItem(row.ItemArray.Select(Function(v) v.ToString).ToArray()))
            Next
        End If
        ErrorStatusLabel.Text = ListView1.Items.Count & " row(s)."
    End Sub

    Private Sub Button324_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button324.Click
        Using dialog As New SaveFileDialog()
            If dialog.ShowDialog(Me) = DialogResult.OK Then TextBox306.Text = dialog.FileName
        End Using
    End Sub

    Private Sub Button325_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button325.Click, Button326.Click
        ' Button325 writes CSV; Button326 writes PDF and also passes TextBox305's text. Both use
        ' the path in TextBox306 and the rows in ListView1.
        Dim done As Boolean = If(sender Is Button325, ExportToCsv(TextBox306.Text.Trim, ListView1), ExportToPdf(TextBox306.Text.Trim, ListView1, TextBox305.Text))
        ErrorStatusLabel.Text = If(done, "The report is saved.", "The report could not be saved.")
    End Sub

    ''' <summary>
    ''' Import: the CSV's folder becomes the working folder, where LoadData and InsertImportedData
    ''' look for the photo files that the CSV names.
    ''' </summary>
    Private Sub Button316_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button316.Click
        Using dialog As New OpenFileDialog()
            dialog.Filter = "CSV files|*.csv|All files|*.*"
            ' This only records the chosen path. Button317 does the reading.
            If dialog.ShowDialog(Me) = DialogResult.OK Then TextBox302.Text = dialog.FileName
        End Using
    End Sub

    Private Sub Button317_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button317.Click
        ListBox303.Items.Clear()
        ListBox304.Items.Clear()
        TextBox303.Text = ""
        ' The file is checked before the working folder changes. GetFullPath resolves a relative
        ' name against the current folder before that folder is replaced. The current directory is
        ' process-wide, so every relative path afterwards resolves against the CSV's folder.
        If Not ValidateLocation(TextBox302.Text.Trim) Then
            ErrorStatusLabel.Text = "The CSV file was not found."
            Exit Sub
        End If
        IO.Directory.SetCurrentDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(TextBox302.Text.Trim)))
        ' ReadCSVFile sets the shared num_rows that the status line reports. The two lists it
        ' feeds are what Link pairs up.
        ReadCSVFile(TextBox302.Text.Trim)
        PopulateMemberFields(ListBox303)
        PopulateCSVColumns(ListBox304)
        ErrorStatusLabel.Text = num_rows & " row(s) read."
    End Sub

    Private Sub Button318_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button318.Click
        Dim messages As String() = {"Linked.", "One of these fields is already linked.", "This pair is already linked.", "Choose a member field and a CSV column.", "The link could not be made."}
        ' Link's result is used as an index into messages, so its values 0 to 4 must stay in this
        ' order.
        ErrorStatusLabel.Text = messages(Link(TextBox303, ListBox303, ListBox304))
    End Sub

    Private Sub Button319_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button319.Click
        ' The checks run in this order: the map's characters, then the links themselves, then
        ' loading the rows. Nothing is inserted until all three pass.
        If Not ValidateChars(TextBox303) Then
            ErrorStatusLabel.Text = "The link map may only hold digits, ""-"" and "","" ."
            Exit Sub
        End If
        Dim problem As String = ValidateLinks(TextBox303, ListBox303, ListBox304)
        If problem.Length > 0 Then
            ErrorStatusLabel.Text = problem
        ElseIf Not LoadData(TextBox303.Text, ListBox303, TextBox302) Then
            ErrorStatusLabel.Text = "The CSV could not be loaded: every row needs its card number, first and last name."
        Else
            ' InsertImportedData returns three counts joined by "*". For example, "5*1*2" reports
            ' 5 added, 1 failed and 2 updated.
            Dim counts As String() = InsertImportedData(TextBox302).Split("*"c)
            ErrorStatusLabel.Text = "Added " & counts(0) & ", failed " & counts(1) & ", updated " & counts(2) & "."
        End If
    End Sub

    Private Sub Button320_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button320.Click
        For Each item As Object In ListBox305.SelectedItems
            ' A column already in the chosen list is not added again.
            If Not ListBox306.Items.Contains(item) Then ListBox306.Items.Add(item)
        Next
    End Sub

    Private Sub Button340_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button340.Click
        ListBox306.Items.Clear()
    End Sub

    Private Sub Button321_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button321.Click
        Using dialog As New FolderBrowserDialog()
            If dialog.ShowDialog(Me) = DialogResult.OK Then TextBox304.Text = dialog.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' Export: members.csv and the photos go to the chosen folder, which becomes the working folder
    ''' that ExportData writes the photos to.
    ''' </summary>
    Private Sub Button322_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button322.Click
        ' An existing folder and at least one chosen column are both required before anything is
        ' written.
        If Not ValidateLocation2(TextBox304.Text.Trim) OrElse ListBox306.Items.Count = 0 Then
            ErrorStatusLabel.Text = "Choose the columns and an existing folder."
            Exit Sub
        End If
        ' The working folder is set so that the photo files ExportData writes land beside
        ' members.csv. The TextBox exists only to carry the file path in the form ExportData
        ' takes.
        IO.Directory.SetCurrentDirectory(TextBox304.Text.Trim)
        Dim file As New TextBox With {.Text = IO.Path.Combine(TextBox304.Text.Trim, "members.csv")}
        ErrorStatusLabel.Text = ExportData(ListBox306, file) & " member(s) exported."
    End Sub

    ''' <summary>
    ''' The list editor's tables: caption, table and column.
    ''' </summary>
    Private ReadOnly ListTables As String(,) = {{"Custom 1", "TBL_CUSTOM_1", "CUSTOM_VAL"}, {"Custom 2", "TBL_CUSTOM_2", "CUSTOM_VAL"},
        {"Classification", "TBL_CLASSIFICATION", "CLASS_VAL"}, {"List 1", "TBL_LIST_1", "LIST_VAL"}, {"List 2", "TBL_LIST_2", "LIST_VAL"},
        {"List 3", "TBL_LIST_3", "LIST_VAL"}, {"List 4", "TBL_LIST_4", "LIST_VAL"}, {"Pass types", "TBL_PASS_T", "PT_VAL"},
        {"Pass origins", "TBL_PASS_O", "PO_VAL"}, {"Violation types", "TBL_VIOLATION_TYPE", "VIOLATION_TYPE"},
        {"Event types", "TBL_EVENT_TYPE", "EVENT_TYPE"}, {"Departments", "TBL_DEPARTMENT", "DEPT_VAL"}}

    ''' <summary>
    ''' Opening the administration screen loads the workstations, the captions, the list tables and
    ''' the database settings.
    ''' </summary>
    Private Sub LoadAdministration()
        ComboBox301.Items.Clear()
        Dim table As DataTable = QueryWorkstation()
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                ' The workstation list shows WNAME values trimmed, which
                ' ComboBox301_SelectedIndexChanged compares against.
                ComboBox301.Items.Add(row("WNAME").ToString.Trim)
            Next
        End If
        RetrieveMiscLabel("TBL_LABEL_TEXT", "CUSTOM_1,CUSTOM_2", Me)
        RetrieveMiscLabel("TBL_LABEL_TEXT", "BOX_1,LIST_1,LIST_2", Me)
        RetrieveMiscLabel("TBL_LABEL_TEXT_SM", "", Me)
        ComboBox302.Items.Clear()
        ' Items are added in row order, so SelectedIndex is the ListTables row.
        For i As Integer = 0 To ListTables.GetUpperBound(0)
            ComboBox302.Items.Add(ListTables(i, 0))
        Next
        ' The stored settings are shown after Transform. The checkbox is ticked only when daun
        ' becomes exactly "yes".
        TextBox308.Text = Transform(My.Settings.dpkey, "123")
        TextBox309.Text = Transform(My.Settings.dsvr, "123")
        CheckBox301.Checked = Transform(My.Settings.daun, "123") = "yes"
        TextBox310.Text = Transform(My.Settings.dun, "123")
        TextBox311.Text = Transform(My.Settings.dpwd, "123")
    End Sub

    Private Sub ComboBox301_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox301.SelectedIndexChanged
        ' The workstations are queried again and the row whose trimmed name matches the choice
        ' fills the fields. If several rows match, the last one wins. Each permission column is
        ' read with Convert.ToBoolean.
        For Each row As DataRow In QueryWorkstation().Rows
            If row("WNAME").ToString.Trim = ComboBox301.Text Then
                TextBox37.Text = row("WNAME").ToString.Trim
                TextBox39.Text = row("WPASS").ToString
                CheckBox8.Checked = Convert.ToBoolean(row("DALL"))
                CheckBox9.Checked = Convert.ToBoolean(row("DADMIN"))
                CheckBox10.Checked = Convert.ToBoolean(row("DREPORTS"))
                CheckBox17.Checked = Convert.ToBoolean(row("DIMPEXP"))
            End If
        Next
    End Sub

    Private Sub Button327_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button327.Click
        ErrorStatusLabel.Text = If(UpdateWrkStn("TBL_WORKSTATION", Me), "The workstation is saved.", "The workstation could not be saved.")
    End Sub

    ''' <summary>
    ''' Saves each caption into row 1 of its table (TBL_LABEL_TEXT, or TBL_LABEL_TEXT_SM for lists 3
    ''' and 4), adding the row when the table has none yet, and shows them on the member screen.
    ''' </summary>
    Private Sub Button329_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button329.Click
        ' Each row is a caption box, its table and its column. Lists 3 and 4 live in the _SM
        ' table.
        Dim captions As Object(,) = {{TextBox73, "TBL_LABEL_TEXT", "CUSTOM_1"}, {TextBox75, "TBL_LABEL_TEXT", "CUSTOM_2"},
            {TextBox87, "TBL_LABEL_TEXT", "BOX_1"}, {TextBox79, "TBL_LABEL_TEXT", "LIST_1"}, {TextBox78, "TBL_LABEL_TEXT", "LIST_2"},
            {TextBox86, "TBL_LABEL_TEXT", "BOX_2"}, {TextBox89, "TBL_LABEL_TEXT_SM", "LIST_3"}, {TextBox88, "TBL_LABEL_TEXT_SM", "LIST_4"}}
        For i As Integer = 0 To captions.GetUpperBound(0)
            Dim text As String = CType(captions(i, 0), TextBox).Text.Trim
            Dim firstRow As New TextBox()
            ' RetrieveLabel reads the table's ID into a throwaway TextBox. Empty text means the
            ' table has no row yet, so the caption is inserted; otherwise row "1" is updated.
            RetrieveLabel(CStr(captions(i, 1)), "ID", firstRow)
            If firstRow.Text.Length = 0 Then
                InsertLogin(CStr(captions(i, 1)), CStr(captions(i, 2)), text)
            Else
                UpdateLogin(CStr(captions(i, 1)), CStr(captions(i, 2)), text, "1")
            End If
        Next
        ' The lists and captions are reloaded so the member screen shows the new text.
        LoadCaptionsAndLists()
        ErrorStatusLabel.Text = "The captions are saved."
    End Sub

    Private Sub ComboBox302_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox302.SelectedIndexChanged
        If ComboBox302.SelectedIndex >= 0 Then RetrieveLOV(ListTables(ComboBox302.SelectedIndex, 1), ListTables(ComboBox302.SelectedIndex, 2), ListBox307)
    End Sub

    Private Sub Button330_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button330.Click
        Dim i As Integer = ComboBox302.SelectedIndex
        Dim value As String = TextBox307.Text.Trim
        If i < 0 OrElse value.Length = 0 Then Exit Sub
        ListBox307.ClearSelected()
        If CheckDuplicate(ListBox307, value) Then
            ErrorStatusLabel.Text = "The value is already in the list."
            Exit Sub
        End If
        ' After the insert, both the editor's list and the member screen's lists are reloaded so
        ' the new value appears in each.
        InsertLogin(ListTables(i, 1), ListTables(i, 2), value)
        RetrieveLOV(ListTables(i, 1), ListTables(i, 2), ListBox307)
        LoadCaptionsAndLists()
        TextBox307.Text = ""
        ErrorStatusLabel.Text = "The value is added."
    End Sub

    Private Sub Button331_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button331.Click
        ' The status line reports only whether CleanupHistory returned True.
        ErrorStatusLabel.Text = If(CleanupHistory(), "Visits left open from earlier days are closed.", "No visit was closed.")
    End Sub

    Private Sub Button332_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button332.Click
        ErrorStatusLabel.Text = If(CorrectStatus(), "Member status now follows the expiry dates.", "No member status needed a change.")
    End Sub

    Private Sub Button333_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button333.Click
        ErrorStatusLabel.Text = If(DeleteVioHistory(), "The violation history is deleted.", "There was no violation history to delete.")
    End Sub

    Private Sub Button334_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button334.Click
        ErrorStatusLabel.Text = If(ResetAllPasses(), "Every pass's guest visits are reset.", "There were no passes to reset.")
    End Sub

    Private Sub Button335_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button335.Click
        ' The connection is tested with the typed values before they are saved, so a failed test
        ' changes no setting.
        Dim ok As Boolean = TestDBSB(TextBox308.Text.Trim, CheckBox301.Checked, TextBox309.Text.Trim, TextBox310.Text.Trim, TextBox311.Text)
        ErrorStatusLabel.Text = If(ok, "The connection succeeded.", "The connection failed.")
    End Sub

    ''' <summary>
    ''' Stores the SQL Server settings, transformed as every reader expects, and writes opscfg.txt.
    ''' </summary>
    Private Sub Button336_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button336.Click
        ' Every setting goes through Transform with the same key that LoadAdministration and
        ' ReportQuery use to read it back. dtkey is given a fixed value. Save persists the
        ' settings before SetConfigurationSettings runs.
        My.Settings.dtkey = Transform("S", "123")
        My.Settings.dpkey = Transform(TextBox308.Text.Trim, "123")
        My.Settings.dsvr = Transform(TextBox309.Text.Trim, "123")
        My.Settings.daun = Transform(If(CheckBox301.Checked, "yes", "no"), "123")
        My.Settings.dun = Transform(TextBox310.Text.Trim, "123")
        My.Settings.dpwd = Transform(TextBox311.Text, "123")
        My.Settings.Save()
        SetConfigurationSettings()
        ErrorStatusLabel.Text = "The database settings are saved."
    End Sub

    ''' <summary>
    ''' Asks the licensing server about the activation key: the expiry date it gives, or that the
    ''' licence is not confirmed, or that the server is not reachable.
    ''' </summary>
    Private Sub Button337_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button337.Click
        ' smaexpdate is cleared first, so an unreachable server or an unconfirmed key leaves it
        ' empty.
        smaexpdate = ""
        If Not CheckConnection() Then
            Label304.Text = "The licensing server is not reachable."
        Else
            ' The reply is trimmed, and an empty reply means the licence is not confirmed.
            smaexpdate = GetExpDate(TextBox312.Text.Trim).Trim
            Label304.Text = If(smaexpdate.Length > 0, "Licensed until " & smaexpdate & ".", "The licence is not confirmed.")
        End If
    End Sub

    ''' <summary>
    ''' Starts the ID scanner: the SDK objects, the licence string and the scan and face image files
    ''' in the program's own folder. A failed start leaves scanning off.
    ''' </summary>
    Private Sub StartScanner()
        ' The scanning library objects are created anew each time StartLoad runs.
        CScan = New NetScanW.SLibEx()
        CScanEx = New NetScanWex.SLibEx()
        IdData = New NetScanW.IdData()
        IdDataEx = New NetScanWex.IdData()
        ImageEx = New NetScanW.CImage()
        CBizScan = New NetBizCOM.CBiz()
        mLicense = GetSDKLicense()
        ' The scan and face files live in a Scan subfolder of the user's local application data
        ' folder. CreateDirectory does nothing when the folder already exists.
        m_DirPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BrasaVio", "Scan")
        IO.Directory.CreateDirectory(m_DirPath)
        m_ScanPath = IO.Path.Combine(m_DirPath, "scan.jpg")
        m_FacePath = IO.Path.Combine(m_DirPath, "face.jpg")
        ' InitSDK's result enables both scan buttons together, so neither can start a scan after a
        ' failed start.
        Button338.Enabled = InitSDK()
        Button339.Enabled = Button338.Enabled
        If Not Button338.Enabled Then ErrorStatusLabel.Text = "The scanner did not start; scanning is off."
    End Sub

    Private Sub Button338_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button338.Click
        DL_BZ_SCAN_ID(Me)
    End Sub

    Private Sub Button339_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button339.Click
        ' This uses the same scan routine as Button338 with an extra argument of 1.
        DL_BZ_SCAN_ID(Me, 1)
    End Sub

    ''' <summary>
    ''' The tracking type chosen in ComboBox35 shows its panel.
    ''' </summary>
    Private Sub ComboBox35_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox35.SelectedIndexChanged
        ' Each panel needs an exact text match. Any other text, including an empty box, hides all
        ' three panels.
        GroupBox17.Visible = ComboBox35.Text = "Attendance/Activity"
        GroupBox18.Visible = ComboBox35.Text = "Violation"
        GroupBox19.Visible = ComboBox35.Text = "Event/Course"
    End Sub

End Class
