Public Class MemberTests

    Private Shared Function NewMember(frm As Main, last As String, first As String, card As String) As String
        ' Button303 resets the form (a later test shows it hides imgClient2 and empties
        ' PictureBox2), so fields from the member shown before do not end up in the new one.
        frm.Button303.PerformClick()
        frm.txtLname.Text = last
        frm.txtFname.Text = first
        frm.TextBox40.Text = card
        ' Every member added here gets birth date 01/02/1990, which later queries and searches
        ' match on.
        frm.txtDob.Text = "01/02/1990"
        frm.Button304.PerformClick()
        ' Checking the status before reading txtID makes a failed add stop the test here instead
        ' of returning an id that is not new.
        Assert.Equal("Member added.", frm.ErrorStatusLabel.Text)
        Return frm.txtID.Text
    End Function

    <Fact>
    Public Sub StartLoadUpgradesTheDatabaseAndLoadsCaptionsAndLists()
        StandIn.Fresh()
        ' The label row renames the custom captions; Label23 is then expected to show CUSTOM_1's
        ' 'Sport', and ComboBox3 to list the 'Swim' value of TBL_CUSTOM_1.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_LABEL_TEXT] (CUSTOM_1, CUSTOM_2, LIST_1, LIST_2, BOX_1, BOX_2) VALUES ('Sport', 'Level', 'Team', 'Shirt', 'Locker', 'Key')")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CUSTOM_1] (CUSTOM_VAL, POINTS) VALUES ('Swim', 5)")
        ' The LOGIN column is absent before sign-in and present after it, which shows that signing
        ' in upgrades the schema.
        Assert.False(Common.CheckDB("TBL_ASSIGN_PG", "LOGIN"))
        Dim frm As Main = StandIn.SignIn()
        Assert.True(Common.CheckDB("TBL_ASSIGN_PG", "LOGIN"))
        Assert.True(Common.CheckDB("TBL_CHECK_IN_SM", "NOTIFY_V"))
        Assert.Equal("Sport", frm.Label23.Text)
        Assert.Contains("Swim", frm.ComboBox3.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        Assert.Equal("12/31/2099", frm.MaskedTextBox2.Text)
    End Sub

    <Fact>
    Public Sub AddWritesAMemberAndSearchStepsThroughResults()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim first As String = NewMember(frm, "Smith", "Ann", "CARD1")
        ' Bob has no card number, yet his AUX_ID is expected to be 11 characters long, so the add
        ' must fill one in; the step runs under en-GB.
        StandIn.DayFirst(Sub() NewMember(frm, "Smithers", "Bob", ""))
        Assert.Equal(2L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS]")))
        Assert.Equal(11, CStr(StandIn.Scalar("SELECT AUX_ID FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE FNAME='Bob'")).Length)
        frm.Button303.PerformClick()
        ' A trailing star turns the search into a case-insensitive prefix match: 'smith*' finds
        ' both Smith and Smithers, giving profileCount 2 and the label '(1 of 2)'.
        frm.txtLname.Text = "smith*"
        frm.Button16.PerformClick()
        Assert.Equal(2, Common.profileCount)
        Assert.Equal("(1 of 2)", frm.Label12.Text)
        ' Button302 steps to the next result, so the label moves to '(2 of 2)'.
        frm.Button302.PerformClick()
        Assert.Equal("(2 of 2)", frm.Label12.Text)
        frm.Button303.PerformClick()
        ' The card search ignores case: 'card1' finds the member stored with 'CARD1'.
        frm.TextBox40.Text = "card1"
        frm.Button16.PerformClick()
        Assert.Equal(first, frm.txtID.Text)
        frm.Button303.PerformClick()
        ' An id alone is enough to find the member.
        frm.txtID.Text = first
        frm.Button16.PerformClick()
        Assert.Equal("Ann", frm.txtFname.Text)
    End Sub

    <Fact>
    Public Sub SearchWithoutStarIsAnExactMatchOnNameAndBirthDate()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        NewMember(frm, "Smith", "Ann", "")
        frm.Button303.PerformClick()
        ' Without a star the last name must match in full, so 'Smi' finds nothing and the status
        ' says so.
        frm.txtLname.Text = "Smi"
        frm.Button16.PerformClick()
        Assert.Equal(0, Common.profileCount)
        Assert.Equal("No member found.", frm.ErrorStatusLabel.Text)
        ' A different case still matches. The birth date typed month-first still finds the
        ' 01/02/1990 record when the search runs under en-GB.
        frm.txtLname.Text = "SMITH"
        frm.txtDob.Text = "01/02/1990"
        StandIn.DayFirst(Sub() frm.Button16.PerformClick())
        Assert.Equal(1, Common.profileCount)
    End Sub

    <Fact>
    Public Sub ShowingAMemberFillsFieldsAndPhotos()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        frm.Button303.PerformClick()
        frm.txtLname.Text = "Jones"
        frm.txtFname.Text = "Cy"
        frm.TextBox10.Text = "Springfield"
        ' Every third row gets random colours, so the image compresses poorly and its stored bytes
        ' exceed the 8000 checked on profilearray below.
        Dim face As New Bitmap(400, 500)
        Dim rnd As New Random(1)
        For x As Integer = 0 To 399
            For y As Integer = 0 To 499 Step 3
                face.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
            Next
        Next
        ' The photo is set in imgClient2 with imgClient hidden, and the later asserts expect it
        ' back in imgClient2 at 400 pixels wide.
        frm.imgClient2.Image = face
        frm.imgClient2.Visible = True
        frm.imgClient.Visible = False
        ' The 60x30 image in PictureBox2 is saved with the member and reloaded at width 60.
        frm.PictureBox2.Image = New Bitmap(60, 30)
        ' The TextBox63 value comes back as txtID.Tag after the search.
        frm.TextBox63.Text = "77"
        frm.Button304.PerformClick()
        ' Resetting hides the photo and drops PictureBox2's image, so the later asserts can only
        ' pass if both are reloaded from the database.
        frm.Button303.PerformClick()
        Assert.False(frm.imgClient2.Visible)
        Assert.Null(frm.PictureBox2.Image)
        frm.txtLname.Text = "Jones"
        frm.Button16.PerformClick()
        Assert.Equal("Springfield", frm.TextBox10.Text)
        ' Only the length is compared, so any ten-character date form passes.
        Assert.Equal("01/02/1990".Length, frm.MaskedTextBox3.Text.Length)
        Assert.Equal("77", frm.txtID.Tag)
        Assert.True(frm.imgClient2.Visible)
        Assert.Equal(400, frm.imgClient2.Image.Width)
        Assert.True(CType(Common.profilearray(0).Image1, Byte()).Length > 8000)
        Assert.Equal(60, frm.PictureBox2.Image.Width)
    End Sub

    <Fact>
    Public Sub SaveChangesAMemberAndWritesItsSubRecordOnce()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = NewMember(frm, "Brown", "Dee", "B1")
        frm.TextBox10.Text = "Shelbyville"
        ' TextBox43 is stored as PASS_NO in TBL_MEMBERS_SM, as the next test queries.
        frm.TextBox43.Text = "P-1"
        frm.Button305.PerformClick()
        Assert.Equal("Member saved.", frm.ErrorStatusLabel.Text)
        frm.TextBox43.Text = "P-2"
        ' The second save runs under en-GB and must update the existing TBL_MEMBERS_SM row, not
        ' add one, so the count below stays 1.
        StandIn.DayFirst(Sub() frm.Button305.PerformClick())
        Assert.Equal("Member saved.", frm.ErrorStatusLabel.Text)
        ' StandIn.Count puts "SELECT COUNT(*) FROM [BrasaVio].[dbo].[" in front, so the argument
        ' starts with the table name and its closing bracket. The dates must still be stored
        ' month-first after the en-GB save.
        Assert.Equal(1L, StandIn.Count("TBL_MEMBERS] WHERE EXP_DATE='12/31/2099' AND DOB='01/02/1990' AND ENROLL_DATE <= GETDATE()"))
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS_SM] WHERE MEMBER_ID=" & id)))
        frm.Button303.PerformClick()
        frm.TextBox40.Text = "B1"
        frm.Button16.PerformClick()
        Assert.Equal("Shelbyville", frm.TextBox10.Text)
        Assert.Equal("P-2", frm.TextBox43.Text)
    End Sub

    <Fact>
    Public Sub AddKeepsTheSubRecordAndFindTakesNumericCardsAndApostrophes()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        frm.Button303.PerformClick()
        ' The apostrophe in the name and the all-digit card must both survive the insert and the
        ' later searches.
        frm.txtLname.Text = "O'Brien"
        frm.txtFname.Text = "Pat"
        frm.TextBox40.Text = "100200"
        frm.TextBox43.Text = "P-7"
        ' ComboBox48 is stored as LIST_3 of the sub-record.
        frm.ComboBox48.Text = "Blue"
        frm.Button304.PerformClick()
        Dim id As String = frm.txtID.Text
        ' The pass number stays on the form after the add.
        Assert.Equal("P-7", frm.TextBox43.Text)
        Assert.Equal(1L, StandIn.Count("TBL_MEMBERS_SM] WHERE PASS_NO='P-7' AND LIST_3='Blue' AND MEMBER_ID=" & id))
        frm.Button303.PerformClick()
        frm.TextBox40.Text = "100200"
        frm.Button16.PerformClick()
        Assert.Equal(id, frm.txtID.Text)
        Assert.Equal("P-7", frm.TextBox43.Text)
        frm.Button303.PerformClick()
        frm.txtLname.Text = "O'Brien"
        frm.txtFname.Text = "Pat"
        frm.Button16.PerformClick()
        Assert.Equal(id, frm.txtID.Text)
    End Sub

    <Fact>
    Public Sub TrackDisplayRowLeavesTheOtherPagesInOrder()
        StandIn.Fresh()
        ' A 1 in a display flag hides that page and a 0 keeps it: VEHICLE, OTHER and VIOLATION are
        ' set to 1, which leaves the six pages expected below.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_TRACK_DISPLAY] (WNAME, CONTACT, VEHICLE, MISC, OTHER) VALUES ('Admin', 0, 1, 0, 1)")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_TRACK_DISPLAY_SM] (WNAME, FAMILY, EVENTTRACK, SCHEDULE, ACTIVITY, VIOLATION, PASSES) VALUES ('Admin', 0, 0, 0, 0, 1, 0)")
        ' onceflag and colRemovedTabs are shared members of Common, so they are reset here and
        ' this sign-in starts with no tabs removed.
        Common.onceflag = 0
        Common.colRemovedTabs.Clear()
        Dim frm As Main = StandIn.SignIn()
        Assert.Equal({"Member", "CONTACT", "MISC", "FAMILY", "SCHEDULE", "PASSES"}, frm.TabControl2.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray())
        ' EVENTTRACK and ACTIVITY are 0, so both entries stay in ComboBox35.
        Assert.Equal({"Attendance/Activity", "Event/Course"}, frm.ComboBox35.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub ReloadingViolationTypesKeepsOneOfEach()
        StandIn.Fresh()
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_VIOLATION_TYPE] (VIOLATION_TYPE) VALUES ('Late')")
        Dim frm As Main = StandIn.SignIn()
        ' The violation types are loaded a second time, and the list must still hold 2 items.
        Common.RetrieveCustomNamesAndValuesV(frm)
        Assert.Equal(2, frm.ComboBox32.Items.Count)
    End Sub

End Class
