Public Class Main

    ''' <summary>
    ''' Sets the main window going after a successful sign-in.
    ''' </summary>
    Public Sub StartLoad()
        ClearTrack()
    End Sub

    ''' <summary>
    ''' Empties the member screen for a new member.
    ''' </summary>
    Public Sub ClearTrack()
        For Each c As Control In New Control() {txtLname, txtFname, TextBox24, txtDob, TextBox40, txtID, TextBox63, TextBox8}
            c.Text = ""
        Next
        Label12.Text = ""
    End Sub

    ''' <summary>
    ''' The member search.
    ''' </summary>
    Public Sub Button16_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button16.Click
        ErrorStatusLabel.Text = ""
    End Sub

End Class
