<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LoginTests

    <Fact>
    Public Sub LoginWithoutDatabaseListsNoWorkstationAndStaysOpen()
        ' Blanking the stored connection settings and the workstation name leaves Login no
        ' database to reach.
        For Each name As String In {"dtkey", "dpkey", "dsvr", "daun", "dun", "dpwd", "wname"}
            Global.BrasaVio.My.MySettings.Default(name) = ""
        Next
        Dim frm As New Login()
        frm.Show()
        Application.DoEvents()
        ' The True argument makes Find search nested containers; with no database the workstation
        ' list must stay empty.
        Dim list As ComboBox = CType(frm.Controls.Find("ComboBox12", True)(0), ComboBox)
        Assert.Equal(0, list.Items.Count)
        CType(frm.Controls.Find("TextBox1", True)(0), TextBox).Text = "secret"
        CType(frm.Controls.Find("Button25", True)(0), Button).PerformClick()
        ' The form staying visible after the click shows the sign-in did not go through.
        Assert.True(frm.Visible)
        frm.Hide()
    End Sub

End Class
