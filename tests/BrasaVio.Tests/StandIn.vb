Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in on a fresh data file and a free port, and points the program's
''' settings at it, as opscfg.txt does.
''' </summary>
Public Module StandIn
    Private server As Process

    Public Sub Fresh()
        StopServer()
        RemoveHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Unload
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Unload
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim dataFile As String = Path.Combine(Path.GetTempPath(), "brasavio-test-" & port & ".db")
        For Each f As String In Directory.GetFiles(Path.GetTempPath(), "brasavio-test-*")
            Try
                File.Delete(f)
            Catch
            End Try
        Next
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "SqlServerStandIn.exe") & """ --data """ & dataFile & """ --login frontdesk --password desk --port " & port & " --schema """ & Path.Combine(dir, "Database", "BrasaVio.sql") & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        server = Process.Start(info)
        server.StandardOutput.ReadLine()
        Dim settings = Global.BrasaVio.My.MySettings.Default
        settings("dtkey") = Common.Transform("S", "123")
        settings("dpkey") = Common.Transform("localhost," & port, "123")
        settings("dsvr") = Common.Transform("BrasaVio", "123")
        settings("daun") = Common.Transform("no", "123")
        settings("dun") = Common.Transform("frontdesk", "123")
        settings("dpwd") = Common.Transform("desk", "123")
        settings("wname") = ""
        SqlClient.SqlConnection.ClearAllPools()
    End Sub

    Private Sub Unload(sender As Object, e As EventArgs)
        StopServer()
    End Sub

    Public Sub StopServer()
        If server IsNot Nothing AndAlso Not server.HasExited Then server.Kill()
        server = Nothing
    End Sub

    ''' <summary>Signs in as Admin through the Login window, as the program does, and returns the main window that it opens.</summary>
    Public Function SignIn(Optional password As String = "admin") As Main
        Dim forms = Global.BrasaVio.My.MyProject.Forms
        forms.Main = Nothing
        Dim login As New Login()
        login.Show()
        Application.DoEvents()
        CType(login.Controls.Find("ComboBox12", True)(0), ComboBox).Text = "Admin"
        CType(login.Controls.Find("TextBox1", True)(0), TextBox).Text = password
        CType(login.Controls.Find("Button25", True)(0), Button).PerformClick()
        login.Dispose()
        Application.DoEvents()
        Return forms.Main
    End Function

    ''' <summary>Adds a member through the member screen and returns its MEMBER_ID.</summary>
    Public Function Member(frm As Main, last As String, Optional email As String = "", Optional cls As String = "") As String
        frm.TabControl1.SelectedTab = frm.TabPage1
        frm.Button303.PerformClick()
        frm.txtLname.Text = last
        frm.txtFname.Text = "Ann"
        frm.TextBox26.Text = email
        frm.ComboBox8.Text = cls
        frm.Button304.PerformClick()
        Return frm.txtID.Text
    End Function

    ''' <summary>Runs a step with the day-first en-GB culture on this thread, then puts the culture back.</summary>
    Public Sub DayFirst(dayFirstStep As Action)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            dayFirstStep()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    Public Function Count(where As String) As Long
        Return CLng(Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[" & where))
    End Function

    ''' <summary>Runs a statement on the stand-in directly and returns the first value of its result.</summary>
    Public Function Scalar(sql As String) As Object
        Using con As New SqlClient.SqlConnection(ConnectionString())
            con.Open()
            Using cmd As New SqlClient.SqlCommand(sql, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Function ConnectionString() As String
        Dim s = Global.BrasaVio.My.MySettings.Default
        Return "Data Source=" & Common.Transform(s.dpkey, "123") & ";Initial Catalog=BrasaVio;User ID=frontdesk;Password=desk"
    End Function
End Module

''' <summary>
''' Starts the SMTP stand-in once, on port 587 with a certificate that Mono trusts (its setup.sh),
''' and gives the folder where it keeps the messages it receives.
''' </summary>
Public Module SmtpStandIn
    Private server As Process
    Public ReadOnly MailFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "brasavio-test-mail")

    Public Sub Start()
        If server IsNot Nothing AndAlso Not server.HasExited Then Exit Sub
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim certDir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".brasavio", "smtp")
        Process.Start("bash", """" & IO.Path.Combine(dir, "setup.sh") & """ """ & certDir & """").WaitForExit()
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "SmtpStandIn.exe") & """ --cert """ & IO.Path.Combine(certDir, "smtp.pfx") & """ --mail """ & MailFolder & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        server = Process.Start(info)
        server.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) If Not server.HasExited Then server.Kill()
    End Sub

    Public Function Received() As String()
        If Not IO.Directory.Exists(MailFolder) Then Return New String() {}
        Return IO.Directory.GetFiles(MailFolder).Select(Function(f) IO.File.ReadAllText(f)).ToArray()
    End Function
End Module
