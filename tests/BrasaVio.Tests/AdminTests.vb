Imports System.IO

''' <summary>
''' Each test below first calls Admin(), which starts from StandIn.Fresh and signs in. It then opens
''' TabPage5 on the returned form, so every test begins from the same signed-in state on the same
''' tab.
''' </summary>
Public Class AdminTests

    Private Shared Function Admin() As Main
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        frm.TabControl1.SelectedTab = frm.TabPage5
        Return frm
    End Function

    <Fact>
    Public Sub WorkstationSavedAndUsedBySignIn()
        Dim frm As Main = Admin()
        frm.ComboBox301.SelectedItem = "Admin"
        Assert.Equal("admin", frm.TextBox39.Text)
        Assert.True(frm.CheckBox8.Checked)
        frm.TextBox39.Text = "s3cret"
        frm.CheckBox8.Checked = False
        frm.CheckBox10.Checked = False
        frm.Button327.PerformClick()
        Assert.Equal("The workstation is saved.", frm.ErrorStatusLabel.Text)
        ' A second sign-in with the new password only works if the save reached the row that
        ' sign-in reads. With the two boxes cleared, dall and dreports come back false, TabPage2
        ' is removed and TabPage5 stays.
        Dim again As Main = StandIn.SignIn("s3cret")
        Assert.True(again.Visible)
        Assert.False(Common.dall)
        Assert.False(Common.dreports)
        Assert.DoesNotContain(again.TabPage2, again.TabControl1.TabPages.Cast(Of TabPage))
        Assert.Contains(again.TabPage5, again.TabControl1.TabPages.Cast(Of TabPage))
    End Sub

    <Fact>
    Public Sub CaptionAndListValueShowOnTheMemberScreen()
        Dim frm As Main = Admin()
        ' One event type is seeded, so the event list has exactly one entry to check.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_EVENT_TYPE] (EVENT_TYPE) VALUES ('Class')")
        frm.TextBox73.Text = "Sport"
        frm.TextBox89.Text = "Locker"
        frm.Button329.PerformClick()
        Assert.Equal("Sport", frm.Label23.Text)
        Assert.Equal("Locker", frm.Label202.Text)
        ' Saving a caption that contains a single quote must still update the same row.
        ' TBL_LABEL_TEXT keeps one row, so captions are overwritten in place rather than added.
        frm.TextBox73.Text = "Kids' Games"
        frm.Button329.PerformClick()
        Assert.Equal("Kids' Games", frm.Label23.Text)
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_LABEL_TEXT]")))
        ' Event types show in ComboBox21 with an "[E]" suffix after the stored name.
        Assert.Equal({"Class[E]"}, frm.ComboBox21.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
        frm.ComboBox302.SelectedItem = "Custom 1"
        frm.TextBox307.Text = "Swim"
        frm.Button330.PerformClick()
        Assert.Equal("The value is added.", frm.ErrorStatusLabel.Text)
        Assert.Contains("Swim", frm.ComboBox3.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        ' Re-adding "Swim" while the existing entry is selected is refused as a duplicate, and the
        ' list stays at one item.
        frm.ListBox307.SelectedIndex = 0
        frm.TextBox307.Text = "Swim"
        frm.Button330.PerformClick()
        Assert.Equal("The value is already in the list.", frm.ErrorStatusLabel.Text)
        Assert.Equal(1, frm.ListBox307.Items.Count)
    End Sub

    <Fact>
    Public Sub MaintenanceActionsChangeTheTables()
        Dim frm As Main = Admin()
        Dim db As String = "[BrasaVio].[dbo]."
        ' There are two check-out rules for workstation Admin, one with no time and one with a
        ' 5:30 PM cut-off. Visits from earlier days are expected to close at that cut-off.
        StandIn.Scalar("INSERT INTO " & db & "[TBL_CHECK_OUT] (WNAME, B_OPTION, CHKTIME2) VALUES ('Admin', 0, NULL)")
        StandIn.Scalar("INSERT INTO " & db & "[TBL_CHECK_OUT] (WNAME, B_OPTION, CHKTIME2) VALUES ('Admin', 0, '5:30 PM')")
        ' Each of the A and E visit tables gets one open visit from yesterday (member 1) and one
        ' from today (member 2). VISIT_OUT is empty for all of them.
        Dim yesterday As String = Date.Now.AddDays(-1).ToString()
        For Each t As String In {"A", "E"}
            StandIn.Scalar("INSERT INTO " & db & "[TBL_VISIT_HISTORY_" & t & "] (MEMBER_ID, VISIT_IN, VISIT_OUT) VALUES (1, '" & yesterday & "', '')")
            StandIn.Scalar("INSERT INTO " & db & "[TBL_VISIT_HISTORY_" & t & "] (MEMBER_ID, VISIT_IN, VISIT_OUT) VALUES (2, '" & Date.Now.ToString() & "', '')")
        Next
        frm.Button331.PerformClick()
        Assert.Equal("Visits left open from earlier days are closed.", frm.ErrorStatusLabel.Text)
        ' A second run finds nothing left to close and reports that instead, so running the action
        ' twice is harmless.
        frm.Button331.PerformClick()
        Assert.Equal("No visit was closed.", frm.ErrorStatusLabel.Text)
        ' Worked example: yesterday at midnight plus 17.5 hours is yesterday 17:30, which matches
        ' the '5:30 PM' rule. Today's visit for member 2 stays open in both tables.
        Dim closedAt As String = Date.Today.AddDays(-1).AddHours(17.5).ToString()
        For Each t As String In {"A", "E"}
            Assert.Equal(closedAt, StandIn.Scalar("SELECT VISIT_OUT FROM " & db & "[TBL_VISIT_HISTORY_" & t & "] WHERE MEMBER_ID=1"))
            Assert.Equal("", StandIn.Scalar("SELECT VISIT_OUT FROM " & db & "[TBL_VISIT_HISTORY_" & t & "] WHERE MEMBER_ID=2"))
        Next
        ' The member that expired yesterday and is still Active becomes Inactive. The member that
        ' expires today and is Inactive becomes Active, so an expiry date equal to today still
        ' counts as current.
        StandIn.Scalar("INSERT INTO " & db & "[TBL_MEMBERS] (LNAME, MEMBER_AUTH, EXP_DATE) VALUES ('Lapsed', 'Active', '" & Date.Today.AddDays(-1).ToString("M/d/yyyy") & "')")
        StandIn.Scalar("INSERT INTO " & db & "[TBL_MEMBERS] (LNAME, MEMBER_AUTH, EXP_DATE) VALUES ('Renewed', 'Inactive', '" & Date.Today.ToString("M/d/yyyy") & "')")
        frm.Button332.PerformClick()
        Assert.Equal("Inactive", StandIn.Scalar("SELECT MEMBER_AUTH FROM " & db & "[TBL_MEMBERS] WHERE LNAME='Lapsed'"))
        Assert.Equal("Active", StandIn.Scalar("SELECT MEMBER_AUTH FROM " & db & "[TBL_MEMBERS] WHERE LNAME='Renewed'"))
        StandIn.Scalar("INSERT INTO " & db & "[TBL_VISIT_HISTORY_V] (MEMBER_ID, V_TYPE) VALUES (1, 'Late')")
        frm.Button333.PerformClick()
        Assert.Equal("The violation history is deleted.", frm.ErrorStatusLabel.Text)
        Assert.Equal(0L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM " & db & "[TBL_VISIT_HISTORY_V]")))
        ' This pass has 5 allowed guest visits (PGA) and 4 used (PGU); Button334 must bring the
        ' used count back to 0.
        StandIn.Scalar("INSERT INTO " & db & "[TBL_ASSIGN_PG] (MEMBER_ID, PT_VAL, PO_VAL, PGA, PGU) VALUES (1, 'Gold', 'Front', 5, 4)")
        frm.Button334.PerformClick()
        Assert.Equal(0L, CLng(StandIn.Scalar("SELECT PGU FROM " & db & "[TBL_ASSIGN_PG]")))
    End Sub

    <Fact>
    Public Sub DatabaseSettingsSavedAndReadBack()
        ' The test writes opscfg.txt in the common documents folder. Its prior contents are read
        ' first and put back, or the file is deleted, in the Finally block.
        Dim cfg As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt"
        Dim saved As String = If(File.Exists(cfg), File.ReadAllText(cfg), Nothing)
        Try
            Dim frm As Main = Admin()
            Assert.Equal("BrasaVio", frm.TextBox309.Text)
            frm.Button335.PerformClick()
            Assert.Equal("The connection succeeded.", frm.ErrorStatusLabel.Text)
            ' A wrong user name in TextBox310 must turn the connection test into a failure.
            frm.TextBox310.Text = "nobody"
            frm.Button335.PerformClick()
            Assert.Equal("The connection failed.", frm.ErrorStatusLabel.Text)
            frm.TextBox310.Text = "frontdesk"
            frm.Button336.PerformClick()
            Assert.Contains("dun=frontdesk", File.ReadAllLines(cfg))
            Dim settings = Global.BrasaVio.My.MySettings.Default
            ' The two settings are blanked so that GetConfigurationSettings has to refill them
            ' from the file just written. The assertions expect Transform with that key to give
            ' back the plain values.
            settings.dun = ""
            settings.dsvr = ""
            Common.GetConfigurationSettings()
            Assert.Equal("frontdesk", Common.Transform(settings.dun, "123"))
            Assert.Equal("BrasaVio", Common.Transform(settings.dsvr, "123"))
        Finally
            If saved Is Nothing Then File.Delete(cfg) Else File.WriteAllText(cfg, saved)
        End Try
    End Sub

    <Fact>
    Public Sub LicenceIsShownAsRefused()
        Dim frm As Main = Admin()
        frm.TextBox312.Text = "ANY-KEY"
        ' Both the environment proxy and the default web proxy point at port 9 on the loopback
        ' address, so the licence request cannot get through.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:9")
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:9")
        frm.Button337.PerformClick()
        Assert.Equal("The licensing server is not reachable.", frm.Label304.Text)
        ' A local licensing process is started on port 18085. The test reads one line of its
        ' output before clicking, so the process has started writing before the request is sent.
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicensingStandIn.exe") & """ --port 18085") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            server.StandardOutput.ReadLine()
            ' With the proxy now aimed at that process, the request gets an answer. A refusal must
            ' show as "not confirmed" and leave smaexpdate empty.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:18085")
            frm.Button337.PerformClick()
            Assert.Equal("The licence is not confirmed.", frm.Label304.Text)
            Assert.Equal("", Common.smaexpdate)
        Finally
            ' The process is killed in Finally, so a failed assertion does not leave it running.
            server.Kill()
        End Try
    End Sub

End Class
