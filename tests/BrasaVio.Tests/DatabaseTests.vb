''' <summary>
''' Tests of sign-in and of the workstation table as Common reads and updates it. Sign-in goes
''' through a fresh Login form, and its controls are reached by name. Successful sign-in must set
''' the rights flags and the workstation name both in Common and in the saved settings. The query
''' and update helpers are checked for Boolean flag columns and for a row count that reports whether
''' anything changed.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub SignInWithWrongThenRightPassword()
        StandIn.Fresh()
        ' Clearing the default Main instance lets the later check see the Main that this sign-in
        ' opens.
        Global.BrasaVio.My.MyProject.Forms.Main = Nothing
        Dim frm As New Login()
        frm.Show()
        Application.DoEvents()
        ' Find with True searches nested containers too. The first match is cast to the expected
        ' control type.
        Dim list As ComboBox = CType(frm.Controls.Find("ComboBox12", True)(0), ComboBox)
        Assert.Contains("Admin", list.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        list.Text = "Admin"
        CType(frm.Controls.Find("CheckBox18", True)(0), CheckBox).Checked = True
        Dim pwd As TextBox = CType(frm.Controls.Find("TextBox1", True)(0), TextBox)
        pwd.Text = "wrong"
        CType(frm.Controls.Find("Button25", True)(0), Button).PerformClick()
        Assert.True(frm.Visible)
        ' A wrong password keeps Login open and shows Label8.
        Assert.True(frm.Controls.Find("Label8", True)(0).Visible)
        pwd.Text = "admin"
        CType(frm.Controls.Find("Button25", True)(0), Button).PerformClick()
        Assert.False(frm.Visible)
        Assert.True(Common.dall And Common.dadmin And Common.dreports And Common.dimpexp)
        Assert.Equal("Admin", Common.wname)
        Assert.Equal("Admin", Common.Transform(Global.BrasaVio.My.MySettings.Default.wname, "123"))
        Assert.True(Global.BrasaVio.My.MyProject.Forms.Main.Visible)
        Global.BrasaVio.My.MyProject.Forms.Main.Hide()
    End Sub

    <Fact>
    Public Sub WorkstationFlagsComeBackAsBooleans()
        StandIn.Fresh()
        Dim row As DataRow = Common.QueryWorkstation().Rows(0)
        Assert.Equal("Admin", row("WNAME"))
        Assert.IsType(Of Boolean)(row("DALL"))
        Assert.True(CBool(row("DIMPEXP")))
    End Sub

    <Fact>
    Public Sub ThreePartNameUpdateReportsItsRowCount()
        StandIn.Fresh()
        Dim frm As New Main()
        frm.TextBox37.Text = "admin"
        frm.TextBox39.Text = "changed"
        frm.CheckBox9.Checked = True
        ' The lower-case "admin" in TextBox37 still matches the 'Admin' row. The call returns True
        ' because a row was updated, and the new password plus the cleared DALL flag are then read
        ' back.
        Assert.True(Common.UpdateWrkStn("TBL_WORKSTATION", frm))
        Assert.Equal("changed", StandIn.Scalar("SELECT WPASS FROM [BrasaVio].[dbo].[TBL_WORKSTATION] WHERE WNAME='Admin'"))
        Assert.Equal(False, StandIn.Scalar("SELECT DALL FROM [BrasaVio].[dbo].[TBL_WORKSTATION]"))
        frm.TextBox37.Text = "Nobody"
        ' An unknown workstation name updates no row, so the call returns False.
        Assert.False(Common.UpdateWrkStn("TBL_WORKSTATION", frm))
    End Sub

End Class
