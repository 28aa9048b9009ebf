''' <summary>
''' Login window that checks a workstation name and password against the table returned by
''' Common.QueryWorkstation. Login_Load fills the name list from that table, and Login_Shown then
''' preselects a remembered name kept in My.Settings.wname. Clicking Button25, or pressing Enter in
''' the password box, looks for a matching row, copies its permission flags and name into Common,
''' then hides this form and shows Main.
''' </summary>
Public Class Login

    Private Sub Login_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Any close other than an Application.Exit call ends the whole application, so dismissing
        ' the login window shuts the program down.
        If e.CloseReason <> CloseReason.ApplicationExitCall Then System.Windows.Forms.Application.Exit()
    End Sub

    
    ''' <summary>
    ''' Each load starts with no name chosen, an empty password and no error shown; Login_Shown
    ''' restores a remembered choice afterwards.
    ''' </summary>
    Private Sub Login_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CheckBox18.Checked = False
        ComboBox12.Items.Clear()
        TextBox1.Text = ""
        Label8.Visible = False


        ' '''''''''''''''BUILD USER NAME '''''''''''''''''''''''''''''''''''''''''''
        Dim Table As DataTable = Common.QueryWorkstation()
        ' A Nothing table leaves the name list empty.
        If Not Table Is Nothing Then
            For Each Row As DataRow In Table.Rows
                ComboBox12.Items.Add(Row.Item("WNAME").ToString.Trim)
            Next Row
        End If
        ' No name is chosen here; Login_Shown picks one only if it equals the saved setting.
        ComboBox12.SelectedIndex = -1
        Threading.Thread.Sleep(1500)
        TopMost = True

    End Sub

    Private Sub Login_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        Try
            If Not String.IsNullOrEmpty(My.Settings.wname) Then


                ' The saved value goes through Common.Transform with the same "123" argument used
                ' when saving in Button25_Click, and the result is compared with the list entries.
                Dim str As String = Common.Transform(My.Settings.wname, "123")

                If ComboBox12.Items.Count > 0 Then

                    'if the name is the in list that was previously chosen, then select it 
                    Dim k As Integer = 0
                    For ii = 0 To ComboBox12.Items.Count - 1
                        ' Exact, case-sensitive match against the trimmed entries; on a match the
                        ' box stays ticked so the name stays remembered, and focus moves to the
                        ' password box.
                        If ComboBox12.Items.Item(ii).ToString = str Then
                            ComboBox12.SelectedIndex = ii
                            CheckBox18.Checked = True
                            k = 1 'for found
                            TextBox1.Focus()

                            Exit For
                        End If
                    Next ii

                    ' With no match, focus goes to the name list instead.
                    If k = 0 Then
                        ComboBox12.Focus()
                    End If
                End If
            Else
                ComboBox12.Focus()
            End If

        Catch
        End Try
    End Sub

    Private Sub Button25_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button25.Click
        Dim Table As DataTable = Common.QueryWorkstation()
        If Not Table Is Nothing Then
            Dim k As Integer = 0
            For Each Row As DataRow In Table.Rows
                ' The first row whose name and password both equal the entered text supplies the
                ' flags; later matching rows are ignored.
                If Row("WNAME").ToString = ComboBox12.Text And Row("WPASS").ToString = TextBox1.Text Then
                    Common.dall = Convert.ToBoolean(Row("DALL"))
                    Common.dadmin = Convert.ToBoolean(Row("DADMIN"))
                    Common.dreports = Convert.ToBoolean(Row("DREPORTS"))
                    Common.dimpexp = Convert.ToBoolean(Row("DIMPEXP"))
                    Common.wname = Row("WNAME").ToString
                    k = 1
                    Exit For
                End If
            Next Row

            If k = 1 Then

                ' A ticked box stores the transformed name for Login_Shown to preselect next time;
                ' an unticked box clears it, so the next start just focuses the list.
                If CheckBox18.Checked = True Then
                    My.Settings.wname = Common.Transform(ComboBox12.Text, "123")
                Else
                    My.Settings.wname = ""
                End If
                My.Settings.Save()

                Me.Visible = False

                ' StartLoad runs only when Main already exists.
                If Main Is Nothing Then
                Else
                    Main.StartLoad()
                End If

                Main.Show()
            Else
                ' A failed match shows the error label, and TextBox1_TextChanged hides it again as
                ' soon as the password is edited.
                Label8.Visible = True
            End If
        End If


    End Sub


    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter runs the same check as the button, and marking it handled stops further processing
        ' of that key.
        If Asc(e.KeyChar) = Keys.Enter Then
            Button25_Click(Nothing, Nothing)
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Label8.Visible = False
    End Sub

  
End Class
