' Works out whether a visitor who checked in at the time in visitin is past their allowed stay. It
' returns the moment they became due as text, or an empty string when they are not due or when
' anything fails. The transformed dtkey setting picks the store: "A" opens an ACE OLE DB file
' named by dpkey, "S" opens a SQL Server connection built from dpkey, dsvr, daun, dun and dpwd,
' and any other value returns at once. Both branches read the TBL_CHECK_OUT rows for the current
' wname, or "Admin", and apply the same rules to each row. B_OPTION 1 adds a CQUAN amount in CUNIT
' units to the check-in, and B_OPTION 2 uses the time of day in CHKTIME2. The rule code is written
' out twice, once per branch, so a change to one must be made in the other too.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Module Common

    Public Function GetCheckinoutStatus(visitin As String) As String
        Dim checkout As String
        Try
            Dim dbKey As String
            ' Starts empty so that every path that finds no due row, and every unknown dtkey
            ' value, returns "".
            checkout = ""
            ' With no dtkey set the function returns "" without opening any connection.
            If String.IsNullOrEmpty(My.Settings.dtkey) Then
                Return checkout
            End If
            ' The transformed dtkey value selects the back end, and only the exact values "A" and
            ' "S" after trimming lead anywhere.
            dbKey = Common.Transform(My.Settings.dtkey, "123")
            If dbKey.Trim() = "A" Then
                If My.Settings.dpkey.Trim().Length > 0 Then
                    dbKey = Common.Transform(My.Settings.dpkey, "123")
                Else
                    dbKey = ""
                End If
                If dbKey.Trim().Length > 0 Then
                    ' A blank or whitespace-only check-in skips the query, so the result stays "".
                    If visitin.Trim().Length > 0 Then
                        Dim con As OleDbConnection = New OleDbConnection()
                        Using con
                        ' dbKey now holds the value Transform gives for dpkey, used as Data
                        ' Source. The quotes keep paths that contain spaces or semicolons intact.
                        con.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbKey & """;Persist Security Info=False;"
                        con.Open()
                        If con.State = ConnectionState.Open Then
                            Dim wuser As String = "Admin"
                            ' A blank wname falls back to the rows stored under "Admin".
                            If wname.Trim().Length > 0 Then
                                wuser = wname
                            End If
                            Dim sqlstm As String = "SELECT * FROM TBL_CHECK_OUT WHERE WNAME=?"
                            Dim cmd As OleDbCommand = New OleDbCommand(sqlstm, con)
                            ' OLE DB matches parameters by position to the ? marker, so the name
                            ' given here is not used and only the order matters.
                            cmd.Parameters.AddWithValue("@WNAME", wuser)
                            Dim objReader As OleDbDataReader = cmd.ExecuteReader()
                            If objReader.HasRows = True Then
                                ' Each row that turns out to be due overwrites checkout, so when
                                ' several rows are due the last one read wins, and a later row
                                ' that is not due does not clear an earlier result.
                                While objReader.Read()
                                    ' B_OPTION is read as text and passed to CInt, so a null or
                                    ' non-numeric value throws and the catch block returns "".
                                    ' Values other than 1 and 2 are ignored.
                                    Dim btime As Integer = CInt(objReader("B_OPTION").ToString())
                                    If btime = 1 Then
                                        Dim cvalue As String = objReader("CQUAN").ToString().Trim()
                                        Dim cunit As String = objReader("CUNIT").ToString().Trim()
                                        ' Unit names must match exactly, case included, and any
                                        ' other CUNIT value leaves checkout unchanged for that
                                        ' row.
                                        If cunit.Trim() = "Minutes" Then
                                            Dim ndate As DateTime = DateTime.Now
                                            Dim checktime, indate As DateTime
                                            ' Formatting and reparsing with the current culture's
                                            ' general pattern drops fractions of a second, so the
                                            ' comparison below works in whole seconds.
                                            checktime = Convert.ToDateTime(ndate.ToString())
                                            indate = Convert.ToDateTime(visitin)
                                            indate = Convert.ToDateTime(indate.ToString())
                                            indate = indate.AddMinutes(CInt(cvalue))
                                            ' The test is strict. Example: a check-in at 09:00
                                            ' with CQUAN 30 is due at 09:30, so at 09:45 the
                                            ' result is 09:30 of that day, while at 09:20 or at
                                            ' exactly 09:30:00 nothing is set.
                                            If checktime > indate Then
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                Dim nwdate As DateTime = indate.AddMinutes(CInt(cvalue))
                                                ' The result is the check-in plus the allowed stay,
                                                ' not the current time, written in the current
                                                ' culture's default date and time format.
                                                checkout = nwdate.ToString()
                                            End If
                                        ElseIf cunit.Trim() = "Hours" Then
                                            Dim ndate As DateTime = DateTime.Now
                                            Dim checktime, indate As DateTime
                                            checktime = Convert.ToDateTime(ndate.ToString())
                                            indate = Convert.ToDateTime(visitin)
                                            indate = Convert.ToDateTime(indate.ToString())
                                            ' Same rule in hours. Example: a check-in at 08:15
                                            ' with CQUAN 2 is due at 10:15 and is reported once
                                            ' the clock passes it.
                                            indate = indate.AddHours(CInt(cvalue))
                                            If checktime > indate Then
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                Dim nwdate As DateTime = indate.AddHours(CInt(cvalue))
                                                checkout = nwdate.ToString()
                                            End If
                                        ElseIf cunit.Trim() = "Seconds" Then
                                            Dim ndate As DateTime = DateTime.Now
                                            Dim checktime, indate As DateTime
                                            checktime = Convert.ToDateTime(ndate.ToString())
                                            indate = Convert.ToDateTime(visitin)
                                            indate = Convert.ToDateTime(indate.ToString())
                                            ' Same rule in seconds. CQUAN must parse as an Integer
                                            ' here as well, or the catch returns "".
                                            indate = indate.AddSeconds(CInt(cvalue))
                                            If checktime > indate Then
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                Dim nwdate As DateTime = indate.AddSeconds(CInt(cvalue))
                                                checkout = nwdate.ToString()
                                            End If
                                        End If
                                    ElseIf btime = 2 Then
                                        ' CHKTIME2 is parsed again at each use. A time-only string
                                        ' parses to today's date at that time, and only its
                                        ' TimeOfDay is kept when building the result.
                                        Dim chkout As String = objReader("CHKTIME2").ToString().Trim()
                                        Dim ndate As DateTime = DateTime.Now
                                        ' Compares calendar days only. If today is later than the
                                        ' check-in day, the visitor is due whatever the check-in
                                        ' time was. Example: a check-in at 10:00 yesterday with
                                        ' CHKTIME2 "17:00" returns yesterday at 17:00, and one at
                                        ' 18:00 returns its check-in, never an earlier time.
                                        If ndate.Date > Convert.ToDateTime(visitin).Date Then
                                            Dim nwdate As DateTime = Convert.ToDateTime(visitin).Date + Convert.ToDateTime(chkout).TimeOfDay
                                            If nwdate < Convert.ToDateTime(visitin) Then nwdate = Convert.ToDateTime(visitin)
                                            Dim cmpdate As DateTime = nwdate
                                            checkout = cmpdate.ToString()
                                        Else
                                            ' Same-day case. Both sides carry today's date, and
                                            ' the short time string drops seconds. Example: with
                                            ' CHKTIME2 "17:00" the visitor is not yet due at
                                            ' 17:00:30, because that parses back to 17:00:00, and
                                            ' becomes due at 17:01.
                                            If Convert.ToDateTime(DateTime.Now.ToShortTimeString()) > Convert.ToDateTime(chkout) Then
                                                ' A check-in on the same day at or after CHKTIME2
                                                ' leaves checkout unchanged, unlike the earlier-day
                                                ' case, which returns the check-in itself.
                                                If Convert.ToDateTime(Convert.ToDateTime(visitin).ToShortTimeString()) < Convert.ToDateTime(chkout) Then
                                                    Dim nwdate As DateTime = Convert.ToDateTime(visitin).Date + Convert.ToDateTime(chkout).TimeOfDay
                                                    Dim cmpdate As DateTime = nwdate
                                                    checkout = cmpdate.ToString()
                                                End If
                                            End If
                                        End If
                                    End If
                                End While
                            End If
                            ' The reader is closed before the connection closes. End Using then
                            ' disposes the connection, including when an exception leaves the
                            ' block early.
                            objReader.Close()
                        End If
                        con.Close()
                        End Using
                    End If
                End If
            ElseIf dbKey.Trim() = "S" Then
                ' For SQL Server the transformed dpkey is the server, used as Data Source. When it
                ' is empty the function returns "".
                dbKey = Common.Transform(My.Settings.dpkey, "123")
                If dbKey.Trim().Length > 0 Then
                    Dim connString As String
                    Dim connection As SqlConnection
                    Dim dbName As String = ""
                    ' The transformed dsvr value serves both as Initial Catalog and as the
                    ' database qualifier in the query text.
                    If My.Settings.dsvr.Trim().Length > 0 Then
                        dbName = Common.Transform(My.Settings.dsvr, "123")
                    Else
                        dbName = ""
                    End If
                    Dim userid As String = ""
                    Dim pswd As String = ""
                    Dim integratedLogin As String = ""
                    If My.Settings.daun.Trim().Length > 0 Then
                        integratedLogin = Common.Transform(My.Settings.daun, "123")
                        ' Integrated security is chosen only when the transformed daun value is
                        ' exactly "yes", lowercase and untrimmed. Any other value uses a SQL
                        ' login.
                        If integratedLogin = "yes" Then
                            ' SSPI connects as the Windows account running the process, and dun
                            ' and dpwd are not read.
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                userid = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                pswd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            ' A blank dun or dpwd setting leaves that part of the connection
                            ' string empty.
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & userid & ";Password=" & pswd
                        End If
                    Else
                        ' With no daun setting at all, the SQL login from dun and dpwd is used as
                        ' well.
                        If My.Settings.dun.Trim().Length > 0 Then
                            userid = Common.Transform(My.Settings.dun, "123")
                        End If
                        If My.Settings.dpwd.Trim().Length > 0 Then
                            pswd = Common.Transform(My.Settings.dpwd, "123")
                        End If
                        connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & userid & ";Password=" & pswd
                    End If
                    If connString.Trim.Length > 0 Then
                        If visitin.Trim.Length > 0 Then
                            connection = New SqlClient.SqlConnection(connString)
                            Using connection
                            connection.Open()
                            If connection.State = ConnectionState.Open Then
                                Dim wuser As String = "Admin"
                                If wname.Trim().Length > 0 Then
                                    wuser = wname
                                End If
                                ' The table is qualified with dbName so the query targets the same
                                ' database named in Initial Catalog.
                                Dim sqlstm As String = "SELECT * FROM [" & dbName & "].[dbo].[TBL_CHECK_OUT] WHERE WNAME=@WNAME"
                                Dim cmd As SqlCommand = New SqlCommand(sqlstm, connection)
                                ' SqlClient binds by name, so this parameter name must match the
                                ' @WNAME marker in the statement.
                                cmd.Parameters.AddWithValue("@WNAME", wuser)
                                Dim objReader As SqlDataReader = cmd.ExecuteReader()
                                If objReader.HasRows = True Then
                                    ' As in the Access branch, the last due row wins and a row
                                    ' that is not due never clears an earlier result.
                                    While objReader.Read()
                                        Dim btime As Integer = CInt(objReader("B_OPTION").ToString())
                                        ' The duration rules below match the Access branch step
                                        ' for step, including the whole-second comparison and the
                                        ' strict greater-than test.
                                        If btime = 1 Then
                                            Dim cvalue As String = objReader("CQUAN").ToString().Trim()
                                            Dim cunit As String = objReader("CUNIT").ToString().Trim()
                                            If cunit.Trim() = "Minutes" Then
                                                Dim ndate As DateTime = DateTime.Now
                                                Dim checktime, indate As DateTime
                                                checktime = Convert.ToDateTime(ndate.ToString())
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                indate = indate.AddMinutes(CInt(cvalue))
                                                If checktime > indate Then
                                                    indate = Convert.ToDateTime(visitin)
                                                    indate = Convert.ToDateTime(indate.ToString())
                                                    Dim nwdate As DateTime = indate.AddMinutes(CInt(cvalue))
                                                    checkout = nwdate.ToString()
                                                End If
                                            ElseIf cunit.Trim() = "Hours" Then
                                                Dim ndate As DateTime = DateTime.Now
                                                Dim checktime, indate As DateTime
                                                checktime = Convert.ToDateTime(ndate.ToString())
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                indate = indate.AddHours(CInt(cvalue))
                                                If checktime > indate Then
                                                    indate = Convert.ToDateTime(visitin)
                                                    indate = Convert.ToDateTime(indate.ToString())
                                                    Dim nwdate As DateTime = indate.AddHours(CInt(cvalue))
                                                    checkout = nwdate.ToString()
                                                End If
                                            ElseIf cunit.Trim() = "Seconds" Then
                                                Dim ndate As DateTime = DateTime.Now
                                                Dim checktime, indate As DateTime
                                                checktime = Convert.ToDateTime(ndate.ToString())
                                                indate = Convert.ToDateTime(visitin)
                                                indate = Convert.ToDateTime(indate.ToString())
                                                indate = indate.AddSeconds(CInt(cvalue))
                                                If checktime > indate Then
                                                    indate = Convert.ToDateTime(visitin)
                                                    indate = Convert.ToDateTime(indate.ToString())
                                                    Dim nwdate As DateTime = indate.AddSeconds(CInt(cvalue))
                                                    checkout = nwdate.ToString()
                                                End If
                                            End If
                                        ElseIf btime = 2 Then
                                            ' CHKTIME2 must parse as a time, or the catch returns
                                            ' "".
                                            Dim chkout As String = objReader("CHKTIME2").ToString().Trim()
                                            Dim ndate As DateTime = DateTime.Now
                                            ' As in the Access branch, a check-in on an earlier
                                            ' calendar day is due at that day's CHKTIME2, or at its
                                            ' check-in when it began after CHKTIME2.
                                            If ndate.Date > Convert.ToDateTime(visitin).Date Then
                                                Dim nwdate As DateTime = Convert.ToDateTime(visitin).Date + Convert.ToDateTime(chkout).TimeOfDay
                                                If nwdate < Convert.ToDateTime(visitin) Then nwdate = Convert.ToDateTime(visitin)
                                                Dim cmpdate As DateTime = nwdate
                                                checkout = cmpdate.ToString()
                                            Else
                                                ' The same-day test works at minute precision and
                                                ' skips check-ins at or after CHKTIME2, as in the
                                                ' Access branch.
                                                If Convert.ToDateTime(DateTime.Now.ToShortTimeString()) > Convert.ToDateTime(chkout) Then
                                                    If Convert.ToDateTime(Convert.ToDateTime(visitin).ToShortTimeString()) < Convert.ToDateTime(chkout) Then
                                                        Dim nwdate As DateTime = Convert.ToDateTime(visitin).Date + Convert.ToDateTime(chkout).TimeOfDay
                                                        Dim cmpdate As DateTime = nwdate
                                                        checkout = cmpdate.ToString()
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End While
                                End If
                                objReader.Close()
                            End If
                            connection.Close()
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a bad date string, a connection error or a non-numeric column,
            ' discards any due time already found and returns "".
            checkout = ""
        End Try
        ' The caller gets either "" or a date and time string in the current culture's format, so
        ' it must parse the result with the same culture.
        Return checkout
    End Function


End Module
