''' <summary>
''' Tests of check-in and check-out from the main form, each starting from StandIn.Fresh and a
''' sign-in as Admin. Activity visits live in TBL_VISIT_HISTORY_A and event visits in
''' TBL_VISIT_HISTORY_E; an empty VISIT_OUT marks a visit as still open. Members come from
''' StandIn.Member, which returns the new id, and they are reached again through Button303, txtID
''' and Button16. Workstation rows in TBL_CHECK_OUT and TBL_CHECK_IN_SM decide how open visits close
''' and whether a mail notice is sent. The event date rules in Common are checked directly by
''' filling evcsarray.
''' </summary>
Public Class CheckinTests

    <Fact>
    Public Sub ActivityCheckInThenCheckOut()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        ' The member just added is the one Button9 checks in, so no search is needed here.
        Dim id As String = StandIn.Member(frm, "Smith")
        frm.TextBox301.Text = "front door"
        frm.Button9.PerformClick()
        Assert.Equal("Checked in.", frm.ErrorStatusLabel.Text)
        ' The argument to StandIn.Count starts at the table name and carries its closing bracket,
        ' followed by any WHERE clause. The note typed in TextBox301 lands in VISIT_NOTE, and
        ' LOGIN holds the workstation name.
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE VISIT_OUT='' AND VISIT_NOTE='front door' AND LOGIN='Admin'"))
        ' While a visit is open only the check-out button shows. After check-out the check-in
        ' button returns.
        Assert.True(frm.Button56.Visible)
        Assert.False(frm.Button9.Visible)
        frm.Button56.PerformClick()
        Assert.Equal("Checked out.", frm.ErrorStatusLabel.Text)
        Assert.Equal(0L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE VISIT_OUT=''"))
        Assert.True(frm.Button9.Visible)
    End Sub

    <Fact>
    Public Sub ShowingAMemberClosesAVisitWhoseRuleHasRunOut()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Late")
        ' Rule B_OPTION 1 closes a visit a fixed time after it began, here 30 minutes. A visit
        ' opened two hours ago has passed that limit.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CHECK_OUT] (WNAME, B_OPTION, CQUAN, CUNIT) VALUES ('Admin', 1, '30', 'Minutes')")
        Dim visitIn As Date = Date.Now.AddHours(-2)
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_VISIT_HISTORY_A] (MEMBER_ID, VISIT_IN, VISIT_OUT) VALUES (" & id & ", '" & visitIn.ToString() & "', '')")
        frm.Button303.PerformClick()
        frm.txtID.Text = id
        frm.Button16.PerformClick()
        ' The visit closes at VISIT_IN plus 30 minutes, not at the moment the member is shown. For
        ' example, in at 10:00 gives out at 10:30.
        Assert.Equal(visitIn.AddMinutes(30).ToString(), StandIn.Scalar("SELECT VISIT_OUT FROM [BrasaVio].[dbo].[TBL_VISIT_HISTORY_A]"))
        Assert.Equal("Checked out by the workstation's rule at " & visitIn.AddMinutes(30).ToString() & ".", frm.Label302.Text)
        Assert.True(frm.Button9.Visible)
    End Sub

    <Fact>
    Public Sub AVisitFromAnEarlierDayClosesAtTheCutoffAndNeverBeforeItBegan()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        ' Rule B_OPTION 2 closes visits from earlier days at the 5:30 PM cut-off. One visit begins
        ' yesterday at 10:00 and one at 23:00.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CHECK_OUT] (WNAME, B_OPTION, CHKTIME2) VALUES ('Admin', 2, '5:30 PM')")
        For Each visitIn As Date In {Date.Today.AddDays(-1).AddHours(10), Date.Today.AddDays(-1).AddHours(23)}
            Dim id As String = StandIn.Member(frm, "Night")
            Dim showMember As Action = Sub()
                StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_VISIT_HISTORY_A] (MEMBER_ID, VISIT_IN, VISIT_OUT) VALUES (" & id & ", '" & visitIn.ToString() & "', '')")
                frm.Button303.PerformClick()
                frm.txtID.Text = id
                frm.Button16.PerformClick()
                ' A 10:00 visit closes at yesterday 17:30. A 23:00 visit began after the cut-off,
                ' so it closes at its own start time, and VISIT_OUT never comes before VISIT_IN.
                Dim closedAt As Date = If(visitIn.Hour < 17, visitIn.Date.AddHours(17.5), visitIn)
                Assert.Equal(closedAt.ToString(), StandIn.Scalar("SELECT VISIT_OUT FROM [BrasaVio].[dbo].[TBL_VISIT_HISTORY_A] WHERE MEMBER_ID=" & id))
                Assert.Equal("Checked out by the workstation's rule at " & closedAt.ToString() & ".", frm.Label302.Text)
            End Sub
            If visitIn.Hour > 17 Then StandIn.DayFirst(showMember) Else showMember()
        Next
    End Sub

    <Fact>
    Public Sub CheckOutEveryoneClosesEveryOpenVisit()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        StandIn.Member(frm, "One")
        frm.Button9.PerformClick()
        StandIn.Member(frm, "Two")
        frm.Button9.PerformClick()
        Assert.Equal(2L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE VISIT_OUT=''"))
        ' Button306 closes the open visits of both members at once.
        frm.Button306.PerformClick()
        Assert.Equal("Everyone has been checked out.", frm.ErrorStatusLabel.Text)
        Assert.Equal(0L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE VISIT_OUT=''"))
    End Sub

    <Fact>
    Public Sub CheckInAddsThePointsOfTheChosenValues()
        StandIn.Fresh()
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CUSTOM_1] (CUSTOM_VAL, POINTS) VALUES ('Swim', 5)")
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CUSTOM_2] (CUSTOM_VAL, POINTS) VALUES ('Gold', 2)")
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Points")
        ' The combo boxes in GroupBox17 are taken in control order. The CUSTOM_1/CUSTOM_2
        ' assertion below shows that the first feeds CUSTOM_1 and the second feeds CUSTOM_2.
        Dim panel As ComboBox() = frm.GroupBox17.Controls.OfType(Of ComboBox)().ToArray()
        panel(0).Text = "Swim"
        panel(1).Text = "Gold"
        frm.Button9.PerformClick()
        ' Worked points: Swim is worth 5 and Gold is worth 2, so one check-in shows 7.
        Assert.Equal("Points: 7", frm.Label301.Text)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_A] WHERE CUSTOM_1='Swim' AND CUSTOM_2='Gold'"))
        frm.Button56.PerformClick()
        ' A second visit with only Swim adds 5 more, so the member total is 7 + 5 = 12. An empty
        ' value adds nothing.
        frm.ComboBox3.Text = "Swim"
        frm.ComboBox4.Text = ""
        frm.Button9.PerformClick()
        Assert.Equal("12", Common.GetMPoint(id))
    End Sub

    <Fact>
    Public Sub EventCheckInAndOutFromTheMembersEventList()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Event")
        ' The assignment recurs with all seven day flags set and a start date long past. The event
        ' is therefore due today, and its next date is today.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_ASSIGN_EC] (MEMBER_ID, DESCR, TYPE_VAL, ID_NO, LOC, EVDATE, EVSTIME, EVETIME, RECURRING, RDAYS) VALUES (" & id & ", 'Math', 'Class', '1', 'Room 1', '01/01/2020', '9:00 AM', '10:00 AM', 'yes', '1*1*1*1*1*1*1')")
        frm.Button303.PerformClick()
        frm.txtID.Text = id
        frm.Button16.PerformClick()
        Assert.Equal(1, frm.ListBox5.Items.Count)
        frm.ListBox5.SelectedIndex = 0
        Assert.Equal("Next: " & Date.Now.ToString("MM/dd/yyyy"), frm.Label303.Text)
        frm.Button307.PerformClick()
        Assert.Equal("Checked in to Math.", frm.ErrorStatusLabel.Text)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_E] WHERE TYPE_VAL='Class' AND ASSIGN_VAL='Math' AND VISIT_OUT=''"))
        ' A second check-in to the same event is refused while the first is open, so the E table
        ' still has one row.
        frm.Button307.PerformClick()
        Assert.Equal("Already checked in to Class - Math.", frm.ErrorStatusLabel.Text)
        Assert.Equal(1L, StandIn.Count("TBL_VISIT_HISTORY_E]"))
        frm.Button308.PerformClick()
        Assert.Equal("Checked out of the event.", frm.ErrorStatusLabel.Text)
        Assert.Equal(0L, StandIn.Count("TBL_VISIT_HISTORY_E] WHERE VISIT_OUT=''"))
    End Sub

    <Fact>
    Public Sub CheckInSendsTheNoticeWhenTheWorkstationAsks()
        SmtpStandIn.Start()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        ' NOTIFY_A is on and NOTIFY_E is off, so the activity check-in by Button9 should send a
        ' notice. The mail must carry the member's address and the "has checked in" text.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_CHECK_IN_SM] (WNAME, NOTIFY_A, NOTIFY_E) VALUES ('Admin', 1, 0)")
        StandIn.Member(frm, "Mailer", "ann.mailer@example.org")
        frm.Button9.PerformClick()
        Assert.Contains(SmtpStandIn.Received(), Function(m) m.Contains("ann.mailer@example.org") AndAlso m.Contains("Ann Mailer has checked in"))
    End Sub

    <Fact>
    Public Sub DefaultEventRulesAndNextDay()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim id As String = StandIn.Member(frm, "Rules")
        Dim flags(6) As String
        For k As Integer = 0 To 6
            flags(k) = "0"
        Next
        ' The day flags run Fri, Sat, Thu, Tue, Wed, Sun, Mon.
        Dim order As DayOfWeek() = {DayOfWeek.Friday, DayOfWeek.Saturday, DayOfWeek.Thursday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Sunday, DayOfWeek.Monday}
        ' Only the flag for the day two days ahead is set. ComputeNextDay must return that date,
        ' and today fails IsValidDateorDay. For example, on a Monday the target is Wednesday,
        ' index 4 in the order above.
        flags(Array.IndexOf(order, Date.Now.AddDays(2).DayOfWeek)) = "1"
        Common.evcsarray(0) = New EvCs() With {.TypeVal = "Class", .Descr = "Art", .DateVal = "01/01/2020", .Rdays = String.Join("*", flags) & "*yes"}
        Assert.Equal(Date.Now.AddDays(2).ToString("MM/dd/yyyy"), Common.ComputeNextDay(0))
        Assert.StartsWith("This event/course is not available on", Common.IsValidDateorDay(0))
        frm.ListBox5.Items.Clear()
        frm.ListBox5.Items.Add("Art")
        frm.ListBox5.SelectedIndex = 0
        frm.Label149.Text = "Default: Class - Math"
        ' Label149 names a default event whose description, Math, is not in ListBox5, and
        ' CheckDefaultCheckin returns "ABCDEF". With Art, which is the selected item, it returns
        ' "".
        Assert.Equal("ABCDEF", Common.CheckDefaultCheckin(frm))
        frm.Label149.Text = "Default: Class - Art"
        Assert.Equal("", Common.CheckDefaultCheckin(frm))
        frm.Label149.Text = "Default: Class - Pre-K"
        Assert.Equal("", Common.CheckDefaultCheckin(frm))
        StandIn.DayFirst(Sub()
                             ' A daily event that started 01/20/2020 must pass IsValidDateorDay
                             ' when run through StandIn.DayFirst.
                             Common.evcsarray(0) = New EvCs() With {.DateVal = "01/20/2020", .Rdays = "1*1*1*1*1*1*1*yes"}
                             Assert.Equal("", Common.IsValidDateorDay(0))
                         End Sub)
    End Sub

End Class
