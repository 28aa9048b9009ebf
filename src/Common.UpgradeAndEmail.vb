' Keeps the database's columns and member statuses up to date and sends notification mail when
' someone checks in or receives a violation. Every database routine reads the same settings:
' dtkey, after Common.Transform, chooses an Access file opened through the ACE OLE DB provider
' ("A") or SQL Server ("S"), and the other settings supply the data source, catalog and
' credentials. Each routine builds its own connection from these settings and returns a Boolean,
' with exceptions turned into False instead of being thrown. DeactivateFam and CorrectStatus work
' on the same MEMBER_AUTH and EXP_DATE columns, so a row DeactivateFam changes stays Inactive when
' CorrectStatus runs later. The three mail routines share one SMTP setup, differ only in subject
' and body, and report failures in a message box instead of to the caller.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports DirectShowLib
Imports Newtonsoft.Json
Imports System.Net
Imports System.Security.Cryptography

Partial Module Common
    ''' <summary>
    ''' Adds columns one statement at a time, each in its own Try, so a statement that throws does
    ''' not stop the ones after it. The result is the outcome of the last statement that ran,
    ''' because each success sets res to True and each failure sets it to False. For example, if the
    ''' first three Access statements throw and the fourth succeeds, the function returns True.
    ''' </summary>
    Public Function UpdateDB() As Boolean
        Try
            Dim res As Boolean = False
            ' An empty dtkey, or a transformed value other than "A" or "S", runs no statement and
            ' returns False.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dblist As String = Common.Transform(My.Settings.dtkey, "123")
                If dblist.Trim = "A" Then
                    Dim dt As String
                    ' An empty dpkey leaves dt empty, so every Access block below is skipped and
                    ' res stays False.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dt = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dt = ""
                    End If
                    Try
                        'UPDATE MDB
                        If dt.Trim.Length > 0 Then
                            Dim cn As OleDbConnection = New OleDbConnection()
                            Using cn
                            ' Chr(34) puts double quotes around the file path so the provider
                            ' reads the whole path as one Data Source value.
                            cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                Dim sql As String = "ALTER TABLE TBL_PASS ADD COLUMN G_UNIT TEXT(25)"
                                Dim cmd As New OleDbCommand(sql, cn)
                                ' Adding a column that already exists throws here and lands in the
                                ' Catch. Running UpdateDB again on a file that already has the
                                ' columns therefore returns False for that step, but the later
                                ' steps still run.
                                cmd.ExecuteNonQuery()
                                res = True
                                cn.Close()
                            End If
                            End Using
                        End If
                    Catch
                        res = False
                    End Try
                    Try
                        'UPDATE MDB
                        If dt.Trim.Length > 0 Then
                            Dim cn As OleDbConnection = New OleDbConnection()
                            Using cn
                            cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' YESNO is the Access Boolean type. All three flags are added in
                                ' one ALTER statement.
                                Dim sql As String = "ALTER TABLE TBL_CHECK_IN_SM ADD COLUMN NOTIFY_A YESNO, NOTIFY_E YESNO, NOTIFY_V YESNO"
                                Dim cmd As New OleDbCommand(sql, cn)
                                cmd.ExecuteNonQuery()
                                res = True
                                cn.Close()
                            End If
                            End Using
                        End If
                    Catch
                        res = False
                    End Try
                    Try
                        'UPDATE MDB
                        If dt.Trim.Length > 0 Then
                            Dim cn As OleDbConnection = New OleDbConnection()
                            Using cn
                            cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' Two columns are added in this statement. Any exception from it
                                ' is handled only by this block's Catch.
                                Dim sql As String = "ALTER TABLE TBL_VISIT_HISTORY_A ADD COLUMN GUESTS int, PASS TEXT(25)"
                                Dim cmd As New OleDbCommand(sql, cn)
                                cmd.ExecuteNonQuery()
                                res = True
                                cn.Close()
                            End If
                            End Using
                        End If
                    Catch
                        res = False
                    End Try
                    Try
                        'UPDATE MDB
                        If dt.Trim.Length > 0 Then
                            Dim cn As OleDbConnection = New OleDbConnection()
                            Using cn
                            cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' LOGIN has its own statement, so it is still attempted when the
                                ' GUESTS and PASS statement above has thrown.
                                Dim sql As String = "ALTER TABLE TBL_VISIT_HISTORY_A ADD COLUMN LOGIN TEXT(25)"
                                Dim cmd As New OleDbCommand(sql, cn)
                                cmd.ExecuteNonQuery()
                                res = True
                                cn.Close()
                            End If
                            End Using
                        End If
                    Catch
                        res = False
                    End Try
                ElseIf dblist.Trim = "S" Then
                    ' Here dt is the server name used as Data Source, not a file path. Unlike the
                    ' Access branch, dpkey goes to Common.Transform without a length check first.
                    Dim dt As String = Common.Transform(My.Settings.dpkey, "123")
                    If dt.Trim.Length > 0 Then
                        Dim connectionString As String
                        Dim dbcmd As String
                        Dim cn As SqlConnection
                        Dim srv As String = ""
                        ' srv is used twice: as Initial Catalog and as the database part of the
                        ' three-part table names in every ALTER below.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            srv = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            srv = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        ' When daun is set and transforms to "yes", Windows integrated security is
                        ' used. Any other value, or an empty daun, builds a SQL login string, and
                        ' an empty dun or dpwd leaves User ID or Password blank.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        ' The SQL Server branch runs seven ALTERs: the four changes made in the
                        ' Access branch, plus LOGIN on TBL_VISIT_HISTORY_E, TBL_VISIT_HISTORY_V
                        ' and TBL_ASSIGN_PG. Each opens a fresh connection inside Using, so it is
                        ' disposed even when the statement throws.
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    ' On SQL Server the text columns are nvarchar(255), not the
                                    ' TEXT(25) used for Access.
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_PASS] ADD G_UNIT nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    ' bit is the SQL Server counterpart of the Access YESNO
                                    ' columns added above.
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_CHECK_IN_SM] ADD NOTIFY_A bit, NOTIFY_E bit, NOTIFY_V bit"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_VISIT_HISTORY_A] ADD GUESTS int, PASS nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_VISIT_HISTORY_A] ADD LOGIN nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_VISIT_HISTORY_E] ADD LOGIN nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_VISIT_HISTORY_V] ADD LOGIN nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                        Try
                            If connectionString.Trim.Length > 0 Then
                                cn = New SqlConnection(connectionString)
                                Using cn
                                cn.Open()
                                If cn.State = ConnectionState.Open Then
                                    dbcmd = "ALTER TABLE [" & srv & "].[dbo].[TBL_ASSIGN_PG] ADD LOGIN nvarchar(255)"
                                    Dim commands As New SqlCommand(dbcmd, cn)
                                    commands.ExecuteNonQuery()
                                    res = True
                                    cn.Close()
                                End If
                                End Using
                            End If
                        Catch
                            res = False
                        End Try
                    End If
                End If
            End If
            ' Reached only when no exception escaped the inner Try blocks; it carries the outcome
            ' of the last statement that ran.
            Return res
        Catch
            ' Catches exceptions raised outside the per-statement Try blocks, such as those from
            ' reading settings or from Common.Transform.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets every member row whose RelID equals id to Inactive and sets its EXP_DATE to yesterday.
    ''' Because yesterday is earlier than today, CorrectStatus's reactivation step, which needs
    ''' EXP_DATE on or after today, leaves these rows Inactive. Returns True only if at least one
    ''' row changed, so an unknown id gives False.
    ''' </summary>
    Public Function DeactivateFam(ByVal id As String) As Boolean
        Try
            Dim res As Boolean = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dblist As String = Common.Transform(My.Settings.dtkey, "123")
                If dblist.Trim = "A" Then
                    Dim dt As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dt = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dt = ""
                    End If
                    If dt.Trim.Length > 0 Then
                        Dim cn As OleDbConnection = New OleDbConnection()
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                        cn.Open()
                        If cn.State = ConnectionState.Open Then
                            ' Date.Today has no time of day. For example, 3:45 PM on 03/15 gives
                            ' 03/15 at 00:00, and the next line makes it 03/14.
                            Dim expD As Date = Date.Today
                            expD = expD.AddDays(-1)
                            ' OLE DB binds ? markers by position, not by name, so the parameters
                            ' must be added in the order EXP_DATE, then RelID.
                            Dim sql As String = "Update TBL_MEMBERS Set MEMBER_AUTH = 'Inactive', EXP_DATE=? Where RelID=?"
                            Dim cmd As New OleDbCommand(sql, cn)
                            cmd.Parameters.AddWithValue("@EXP_DATE", expD)
                            ' A Nothing id becomes an empty string, so it matches only rows whose
                            ' RelID is empty.
                            cmd.Parameters.AddWithValue("@RelID", If(id, ""))
                            Dim ct As Integer = cmd.ExecuteNonQuery()
                            If ct > 0 Then
                                res = True
                            End If
                            cn.Close()
                        End If
                    Else

                    End If
                ElseIf dblist.Trim = "S" Then
                    ' Builds the same three kinds of SQL Server connection string as UpdateDB,
                    ' from the same settings.
                    Dim dt As String = Common.Transform(My.Settings.dpkey, "123")
                    If dt.Trim.Length > 0 Then
                        Dim connectionString As String
                        Dim dbcmd As String
                        Dim cn As SqlConnection
                        Dim srv As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            srv = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            srv = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        If connectionString.Trim.Length > 0 Then
                            cn = New SqlConnection(connectionString)
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' The date is worked out on the client here as well. For example,
                                ' a call on 03/15 stores 03/14 as EXP_DATE.
                                Dim expD As Date = Date.Today
                                expD = expD.AddDays(-1)
                                ' The SqlClient parameters are matched by name (@EXP_DATE,
                                ' @RelID), so their order in the Parameters collection does not
                                ' matter here.
                                dbcmd = "Update [" & srv & "].[dbo].[TBL_Members] Set MEMBER_AUTH='Inactive', EXP_DATE=@EXP_DATE Where RelID=@RelID"
                                Dim commands As New SqlCommand(dbcmd, cn)
                                commands.Parameters.AddWithValue("@EXP_DATE", expD)
                                commands.Parameters.AddWithValue("@RelID", If(id, ""))
                                Dim rowsAffected As Integer = commands.ExecuteNonQuery()
                                ' rowsAffected counts only rows matching RelID, so True means at
                                ' least one member row was deactivated.
                                If rowsAffected > 0 Then
                                    res = True
                                End If
                                cn.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
            Return res
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs two updates: Active members whose EXP_DATE is before today become Inactive, then
    ''' Inactive members whose EXP_DATE is today or later become Active. The conditions do not
    ''' overlap (&lt; against &gt;=), so the second update cannot undo the first. For example, on
    ''' 03/15 an Active row with 03/14 becomes Inactive, an Inactive row with 03/15 becomes Active,
    ''' and an Active row with 03/20 is untouched. Returns True if either update changed any row.
    ''' </summary>
    Public Function CorrectStatus() As Boolean
        Try
            Dim res As Boolean = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dblist As String = Common.Transform(My.Settings.dtkey, "123")
                If dblist.Trim = "A" Then
                    Dim dt As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dt = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dt = ""
                    End If
                    If dt.Trim.Length > 0 Then
                        ' curD is taken once, so both Access updates use the same cutoff even if
                        ' midnight passes between them.
                        Dim curD As Date = Date.Today
                        Dim cn As OleDbConnection = New OleDbConnection()
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dt & Chr(34) & ";Persist Security Info=False;"
                        cn.Open()
                        If cn.State = ConnectionState.Open Then
                            ' curD is passed as a date parameter, and CDate turns the stored
                            ' EXP_DATE text into a date so the two are compared as dates and not
                            ' as strings.
                            Dim sql As String = "Update TBL_MEMBERS Set MEMBER_AUTH='Inactive' Where MEMBER_AUTH ='Active' and CDate(EXP_DATE) < ?"
                            Dim cmd As New OleDbCommand(sql, cn)
                            cmd.Parameters.AddWithValue("@curD", curD)
                            Dim ct As Integer = cmd.ExecuteNonQuery()
                            If ct > 0 Then
                                res = True
                            End If
                            cn.Close()
                        End If
                        ' The same OleDbConnection object is opened again after Close for the
                        ' second statement.
                        cn.Open()
                        If cn.State = ConnectionState.Open Then
                            Dim sqls As String = "Update TBL_MEMBERS Set MEMBER_AUTH='Active' Where MEMBER_AUTH ='Inactive' and CDate(EXP_DATE) >= ?"
                            Dim cmds As New OleDbCommand(sqls, cn)
                            cmds.Parameters.AddWithValue("@curD", curD)
                            ' res is only ever set to True after it starts as False, so rows
                            ' changed by either statement make the result True.
                            Dim ct As Integer = cmds.ExecuteNonQuery()
                            If ct > 0 Then
                                res = True
                            End If
                            cn.Close()
                        End If
                    Else

                    End If
                ElseIf dblist.Trim = "S" Then
                    Dim dt As String = Common.Transform(My.Settings.dpkey, "123")
                    If dt.Trim.Length > 0 Then
                        Dim connectionString As String
                        Dim dbcmd As String
                        Dim cn As SqlConnection
                        Dim srv As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            srv = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            srv = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connectionString = "Data Source=" & dt & ";Initial Catalog=" & srv & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        If connectionString.Trim.Length > 0 Then
                            cn = New SqlConnection(connectionString)
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' On SQL Server the cutoff comes from the server's clock through
                                ' GETDATE, not the client's Date.Today. CONVERT(date, ...) drops
                                ' the time of day so the comparison is by day, as in the Access
                                ' path. If the server and client dates differ, the two paths use
                                ' different cutoffs.
                                dbcmd = "Update [" & srv & "].[dbo].[TBL_MEMBERS] Set MEMBER_AUTH = 'Inactive' WHERE MEMBER_AUTH = 'Active' And EXP_DATE < CONVERT(date,GETDATE())"
                                Dim commands As New SqlCommand(dbcmd, cn)
                                Dim rowsAffected As Integer = commands.ExecuteNonQuery()
                                If rowsAffected > 0 Then
                                    res = True
                                End If
                                cn.Close()
                            End If
                        End If
                        If connectionString.Trim.Length > 0 Then
                            cn = New SqlConnection(connectionString)
                            cn.Open()
                            If cn.State = ConnectionState.Open Then
                                ' This is the reactivation step. It runs on a new connection after
                                ' the first one is closed, with the same server-side cutoff.
                                dbcmd = "Update [" & srv & "].[dbo].[TBL_MEMBERS] Set MEMBER_AUTH = 'Active' WHERE MEMBER_AUTH = 'Inactive' And EXP_DATE >= CONVERT(date,GETDATE())"
                                Dim commands As New SqlCommand(dbcmd, cn)
                                Dim rowsAffected As Integer = commands.ExecuteNonQuery()
                                If rowsAffected > 0 Then
                                    res = True
                                End If
                                cn.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
            ' Returns False when neither update matched any row or when the database type is
            ' unrecognised.
            Return res
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a new SMTP client for each call, on port 587 with EnableSsl, so the connection is
    ''' upgraded through STARTTLS before logging in with the "apikey" user name. Sends a plain-text
    ''' message whose subject is the first and last name followed by " has checked in".
    ''' </summary>
    Public Sub SendEmail(ByVal email As String, ByVal Fname As String, ByVal Lname As String, ByVal obj As Main)
        Try
            Dim smtp As New SmtpClient()
            Dim message As New MailMessage()
            smtp.UseDefaultCredentials = False
            smtp.Credentials = New Net.NetworkCredential("apikey", "YOUR_SENDGRID_API_KEY")
            smtp.Port = 587
            smtp.EnableSsl = True
            smtp.Host = "smtp.sendgrid.net"
            message = New MailMessage()
            message.From = New MailAddress("tracker@mailer.example")
            ' To.Add throws for an empty or malformed address. The exception goes to the Catch
            ' below, so nothing is sent.
            message.To.Add(email)
            message.Subject = Fname & " " & Lname & " has checked in"
            message.IsBodyHtml = False
            message.Body = "Do Not Reply"
            ' Send is synchronous and returns only after the server has accepted the message or an
            ' error has been raised.
            smtp.Send(message)
        Catch ex As Exception
            ' The full exception text, including the stack trace, is shown to the user. The caller
            ' gets no result and cannot tell whether the mail was sent.
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same SMTP setup and error handling as SendEmail, but the subject names the activity. For
    ''' example, Fname "First", Lname "Last" and Activity "Pool" give "First Last has checked in to:
    ''' Pool".
    ''' </summary>
    Public Sub SendAEEmail(ByVal email As String, ByVal Fname As String, ByVal Lname As String, ByVal Activity As String, ByVal obj As Main)
        Try
            Dim smtp As New SmtpClient()
            Dim message As New MailMessage()
            smtp.UseDefaultCredentials = False
            smtp.Credentials = New Net.NetworkCredential("apikey", "YOUR_SENDGRID_API_KEY")
            smtp.Port = 587
            smtp.EnableSsl = True
            smtp.Host = "smtp.sendgrid.net"
            message = New MailMessage()
            message.From = New MailAddress("tracker@mailer.example")
            message.To.Add(email)
            ' Activity is appended as given, so an empty Activity leaves the subject ending in
            ' "checked in to: ".
            message.Subject = Fname & " " & Lname & " has checked in to: " & Activity
            message.IsBodyHtml = False
            message.Body = "Please do not reply to this message."
            smtp.Send(message)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same SMTP setup and error handling as SendEmail. The subject carries the violation text from
    ''' Vio, and the body is marked as HTML.
    ''' </summary>
    Public Sub SendVEmail(ByVal email As String, ByVal Fname As String, ByVal Lname As String, ByVal Vio As String, ByVal Assign As String, ByVal Note As String, ByVal Count As String, ByVal obj As Main)
        Try
            Dim smtp As New SmtpClient()
            Dim message As New MailMessage()
            smtp.UseDefaultCredentials = False
            smtp.Credentials = New Net.NetworkCredential("apikey", "YOUR_SENDGRID_API_KEY")
            smtp.Port = 587
            smtp.EnableSsl = True
            smtp.Host = "smtp.sendgrid.net"
            message = New MailMessage()
            message.From = New MailAddress("tracker@mailer.example")
            message.To.Add(email)
            message.Subject = Fname & " " & Lname & " has received a violation: " & Vio
            ' With IsBodyHtml True, mail clients render the body as HTML instead of showing it as
            ' plain text.
            message.IsBodyHtml = True
            ' The body comes from a Visual Basic XML literal assigned to the string Body property.
            message.Body = <html>
                               <p>Please do not reply to this message</p>
                           </html>
            smtp.Send(message)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

End Module
