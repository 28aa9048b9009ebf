''' <summary>
''' Tests of violations, families and guest passes on a member's screen, each starting from
''' StandIn.Fresh and a sign-in. A recorded violation adds a row to TBL_VISIT_HISTORY_V and can add
''' a detention as an event assignment in TBL_ASSIGN_EC. Family members share the head's id in
''' RelID, and the head's id is kept in txtID.Tag for the family actions. Passes in TBL_ASSIGN_PG
''' pair an allowed guest count (PGA) with a used count (PGU); "left" is PGA minus PGU, and
''' check-ins with guests raise PGU.
''' </summary>
Public Class FamilyTests

    <Fact>
    Public Sub ViolationRecordedWithItsDetentionListedAndDeleted()
        StandIn.Fresh()
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_VIOLATION_TYPE] (VIOLATION_TYPE) VALUES ('Late')")
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Rowdy")
        Assert.Contains("Late", frm.ComboBox49.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        frm.ComboBox49.Text = "Late"
        frm.ComboBox50.Text = "Saturday"
        frm.TextBox62.Text = "Gym"
        Threading.Thread.Sleep(1100)
        frm.Button309.PerformClick()
        Assert.Equal("Violation recorded.", frm.ErrorStatusLabel.Text)
        Assert.Equal("Count: 1", frm.Label167.Text)
        Assert.Equal(1, frm.ListBox301.Items.Count)
        ' The detention becomes an event assignment of type 'Detention[E]' whose description is
        ' the chosen day, and it also appears in ListBox5.
        Assert.Equal(1L, StandIn.Count("TBL_ASSIGN_EC] WHERE TYPE_VAL='Detention[E]' AND DESCR='Saturday' AND MEMBER_ID=" & id))
        Assert.Contains("Saturday", frm.ListBox5.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        frm.CheckBox51.Checked = True
        ' With CheckBox51 checked, a second violation adds a history line but no second detention.
        ' The count label also stays at 1.
        frm.Button309.PerformClick()
        Assert.Equal("Count: 1", frm.Label167.Text)
        Assert.Equal(2, frm.ListBox301.Items.Count)
        Assert.Equal(1L, StandIn.Count("TBL_ASSIGN_EC]"))
        ' Deleting the second line leaves one history row, and the count label drops to 0.
        frm.ListBox301.SelectedIndex = 1
        frm.Button310.PerformClick()
        Assert.Equal("Violation deleted.", frm.ErrorStatusLabel.Text)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_V]"))
        Assert.Equal("Count: 0", frm.Label167.Text)
    End Sub

    <Fact>
    Public Sub FamilyMemberAddedListedAndCheckedIn()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim head As String = StandIn.Member(frm, "Parent")
        frm.TabControl2.SelectedTab = frm.TabPage11
        frm.TextBox65.Text = "Parent"
        frm.TextBox67.Text = "Kid"
        frm.TextBox63.Text = "Son"
        frm.ComboBox37.Text = "Active"
        Dim expiry As String = frm.MaskedTextBox2.Text
        ' The impossible date 99/99/2026 makes the add fail. The original expiry is then restored
        ' so the second add can succeed.
        frm.MaskedTextBox2.Text = "99/99/2026"
        frm.Button311.PerformClick()
        Assert.Equal("The family member could not be added.", frm.ErrorStatusLabel.Text)
        frm.MaskedTextBox2.Text = expiry
        StandIn.DayFirst(Sub() frm.Button311.PerformClick())
        Assert.Equal("Family member added.", frm.ErrorStatusLabel.Text)
        ' txtID.Tag holds the head's id. Both the head and the new member carry it in RelID, and
        ' ListBox302 lists both.
        Assert.Equal(head, CStr(frm.txtID.Tag))
        Assert.Equal(2, frm.ListBox302.Items.Count)
        Assert.Equal(2L, StandIn.Count("TBL_MEMBERS] WHERE RelID='" & head & "'"))
        frm.ListBox302.SelectedIndex = 1
        frm.Button312.PerformClick()
        Assert.Equal("Family member checked in.", frm.ErrorStatusLabel.Text)
        ' TextBox14.Tag holds the id of the member just checked in, which must be the added member
        ' and not the head.
        Dim kid As String = CStr(frm.TextBox14.Tag)
        Assert.NotEqual(head, kid)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE VISIT_OUT='' AND MEMBER_ID=" & kid))
    End Sub

    <Fact>
    Public Sub FamilyExpirySetDeactivatedAndDeleted()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim head As String = StandIn.Member(frm, "House")
        frm.TabControl2.SelectedTab = frm.TabPage11
        frm.TextBox65.Text = "House"
        frm.TextBox67.Text = "Two"
        frm.Button311.PerformClick()
        ' The chosen date is stored on both family rows as '6/1/2030', which is the M/d/yyyy form.
        frm.DateTimePicker7.Value = New Date(2030, 6, 1)
        frm.Button313.PerformClick()
        Assert.Equal("The family's expiry date is set.", frm.ErrorStatusLabel.Text)
        Assert.Equal(2L, StandIn.Count("TBL_MEMBERS] WHERE EXP_DATE='6/1/2030'"))
        ' Deactivation marks both rows Inactive and sets their expiry to yesterday in MM/dd/yyyy.
        StandIn.DayFirst(Sub() frm.Button314.PerformClick())
        Assert.Equal("The family is deactivated.", frm.ErrorStatusLabel.Text)
        Assert.Equal(2L, StandIn.Count("TBL_MEMBERS] WHERE MEMBER_AUTH='Inactive' AND EXP_DATE='" & Date.Today.AddDays(-1).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "'"))
        frm.Button315.PerformClick()
        Assert.Equal("The family is deleted.", frm.ErrorStatusLabel.Text)
        Assert.Equal(0L, StandIn.Count("TBL_MEMBERS]"))
        ' After the delete no family rows remain, and UpdateFamilyPass for the head returns False.
        Assert.False(Common.UpdateFamilyPass(frm, head))
    End Sub

    <Fact>
    Public Sub FamilyActionsWithoutAFamilyChangeNobody()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        StandIn.Member(frm, "Alone")
        StandIn.Member(frm, "Single")
        ' A member without a family has an empty txtID.Tag. Each family action then reports that
        ' nothing changed, and neither member is deactivated.
        Assert.Equal("", CStr(frm.txtID.Tag))
        frm.TabControl2.SelectedTab = frm.TabPage11
        frm.Button313.PerformClick()
        Assert.Equal("No family member was changed.", frm.ErrorStatusLabel.Text)
        frm.Button314.PerformClick()
        Assert.Equal("No family member was changed.", frm.ErrorStatusLabel.Text)
        frm.Button315.PerformClick()
        Assert.Equal("No family member was deleted.", frm.ErrorStatusLabel.Text)
        Assert.Equal(2L, StandIn.Count("TBL_MEMBERS] WHERE MEMBER_AUTH<>'Inactive' OR MEMBER_AUTH IS NULL"))
    End Sub

    <Fact>
    Public Sub FamilyPassChosenByAMemberOfTheFamilyShowsItsOwnGuestVisits()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim head As String = StandIn.Member(frm, "Clan")
        Dim kid As String = StandIn.Member(frm, "Clan")
        ' Setting RelID on every row makes the second member part of the head's family. The head's
        ' family passes are then offered when that member is shown.
        StandIn.Scalar("UPDATE [BrasaVio].[dbo].[TBL_MEMBERS] SET RelID='" & head & "'")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, E_DATE, PGA, PGU) VALUES (" & head & ", 'Gold', 'Family', '12/31/2099', 5, 1)")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, E_DATE, PGA, PGU) VALUES (" & head & ", 'Silver', 'Family', '12/31/2099', 5, 4)")
        frm.Button303.PerformClick()
        frm.txtID.Text = kid
        frm.Button16.PerformClick()
        frm.ComboBox56.SelectedItem = "Silver - Family"
        ' For the Silver pass, 5 allowed minus 4 used leaves 1.
        Assert.Equal("Guest visits left: 1 (used 4).", frm.ErrorStatusLabel.Text)
    End Sub

    <Fact>
    Public Sub PassListShowsCurrentPassesAndTheirGuestVisits()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Passer")
        ' Gold is current with 5 allowed and 2 used, so 3 are left. Old expired in 2020 and is not
        ' listed. Used has an empty expiry and is listed with 3 - 3 = 0 left.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, E_DATE, PGA, PGU) VALUES (" & id & ", 'Gold', 'Front', '12/31/2099', 5, 2)")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, E_DATE, PGA, PGU) VALUES (" & id & ", 'Old', 'Front', '01/01/2020', 5, 0)")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, E_DATE, PGA, PGU) VALUES (" & id & ", 'Used', 'Desk', '', 3, 3)")
        frm.Button303.PerformClick()
        frm.txtID.Text = id
        frm.Button16.PerformClick()
        Assert.Equal({"Gold - Front", "Used - Desk"}, frm.ComboBox56.Items.Cast(Of Object).Select(Function(o) o.ToString()).OrderBy(Function(t) t).ToArray())
        frm.ComboBox56.SelectedItem = "Gold - Front"
        Assert.Equal("Guest visits left: 3 (used 2).", frm.ErrorStatusLabel.Text)
        frm.ComboBox56.SelectedItem = "Used - Desk"
        Assert.Equal("No guest visits remaining for this pass.", frm.ErrorStatusLabel.Text)
        frm.ComboBox70.Text = "2"
        frm.ComboBox56.SelectedItem = "Gold - Front"
        ' Checking in with 2 guests stores the pass and guest count on the visit and raises Gold's
        ' PGU from 2 to 4. It also empties the pass and guest boxes.
        frm.Button9.PerformClick()
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE PASS='Gold - Front' AND GUESTS=2"))
        Assert.Equal(4L, CLng(StandIn.Scalar("SELECT PGU FROM [BrasaVio].[dbo].[TBL_ASSIGN_PG] WHERE PT_VAL='Gold'")))
        Assert.Equal("", frm.ComboBox56.Text)
        Assert.Equal("", frm.ComboBox70.Text)
        frm.Button56.PerformClick()
        frm.ComboBox56.SelectedItem = "Gold - Front"
        frm.ComboBox70.Text = "2"
        ' Only 5 - 4 = 1 guest visit is left, so 2 guests are refused and no second visit row is
        ' written.
        frm.Button9.PerformClick()
        Assert.Equal("No guest visits remaining for this pass.", frm.ErrorStatusLabel.Text)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_A]"))
        ' A second member with the same last name is added, and the screen is reached by searching
        ' on last name. Button302 is expected to empty the pass, the guest count and the note.
        StandIn.Member(frm, "Passer")
        frm.Button303.PerformClick()
        frm.txtLname.Text = "Passer"
        frm.Button16.PerformClick()
        frm.ComboBox56.Text = "Gold - Front"
        frm.ComboBox70.Text = "1"
        frm.TextBox301.Text = "note"
        frm.Button302.PerformClick()
        Assert.Equal({"", "", ""}, {frm.ComboBox56.Text, frm.ComboBox70.Text, frm.TextBox301.Text})
    End Sub

End Class
