' Decides whether the visit whose ID is held in visitid is still open and whether the checkout
' rules for the current station say it should now be closed, then sets Button9 and Button56 on the
' given Main form to match. The dtkey setting picks the store. A selects an Access file opened
' with the ACE OLEDB provider, and S selects a SQL Server database through SqlClient. Both
' branches follow the same order of steps. They read VISIT_IN and VISIT_OUT for the visit and stop
' with Button9 shown when there is no check-in or VISIT_OUT is already filled. Otherwise they read
' every TBL_CHECK_OUT row for the station name and let each row's B_OPTION decide. When a rule has
' run out, a second connection writes VISIT_OUT and VISIT_STATUS, PopulateCheckinInfoA is called
' with the form's ID text, and Button9 is shown; while the visit stays open, Button56 is shown
' instead.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security
Imports System.Security.Cryptography
Imports System.Windows.Forms

Partial Module Common
    ''' <summary>
    ''' obj supplies txtID, Button9 and Button56, while the visit comes from the module-level
    ''' visitid and the station from wname, so both must be set before the call. Every assignment
    ''' below sets the two buttons as a pair, one shown and one hidden. Paths that read no rule, or
    ''' a rule matching no branch, leave both buttons as they were.
    ''' </summary>
    Public Sub DetermineCheckinoutStatusA(ByVal obj As Main)
        ' Any exception ends the method with no message. Causes include a non-numeric visitid,
        ' B_OPTION or CQUAN, an unparsable VISIT_IN or CHKTIME2, or a connection that fails to
        ' open. The buttons keep whatever state was set before the failure, and any update already
        ' executed stays in the database.
        Try
            ' strStatus is never reassigned, so every update below writes VISIT_STATUS as OUT.
            Dim strStatus As String = "OUT"
            ' With dtkey empty, or with a trimmed Transform result other than A or S, nothing is
            ' read and the buttons are untouched.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dt As String = Transform(My.Settings.dtkey, "123")
                Dim dbtype As String = dt.Trim
                If dbtype = "A" Then
                    Dim dbcon2 As OleDb.OleDbConnection
                    Dim dbcommand2 As OleDb.OleDbCommand
                    Dim sSQL2 As String
                    Dim dbreader2 As OleDb.OleDbDataReader
                    Dim dbPath As String
                    ' An empty dpkey gives an empty dbPath, and the test below then skips the
                    ' whole Access branch, leaving the buttons alone.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dbPath = Transform(My.Settings.dpkey, "123")
                    Else
                        dbPath = ""
                    End If
                    If dbPath.Trim.Length > 0 Then
                        dbcon2 = New OleDb.OleDbConnection
                        ' Using disposes dbcon2 on every exit from the block, including when a
                        ' query inside throws into the catch.
                        Using dbcon2
                        ' The path is wrapped in double quotes inside the connection string so
                        ' that it stays one value even if it holds spaces or semicolons. The same
                        ' string is rebuilt for each update connection below.
                        dbcon2.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                        dbcon2.Open()
                        ' Only an open connection goes on; any other State leaves the buttons
                        ' alone and the method returns.
                        If dbcon2.State = ConnectionState.Open Then
                            Dim visitIn As String = ""
                            Dim visitOut As String = ""
                            ' OleDb placeholders are positional. The name given to the parameter
                            ' below is not matched against the SQL; only its position in the list
                            ' counts.
                            sSQL2 = "SELECT * FROM TBL_VISIT_HISTORY_A Where VISIT_ID=?"
                            dbcommand2 = New OleDbCommand(sSQL2, dbcon2)
                            ' CInt throws on a visitid that is empty or not numeric, which drops
                            ' to the catch before any button changes.
                            dbcommand2.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                            dbreader2 = dbcommand2.ExecuteReader()
                            ' VISIT_ID is expected to match one row. If several match, the last
                            ' one read supplies visitIn and visitOut.
                            If dbreader2.HasRows Then
                                Do While dbreader2.Read
                                    visitIn = dbreader2.Item("VISIT_IN").ToString.Trim
                                    visitOut = dbreader2.Item("VISIT_OUT").ToString.Trim
                                Loop
                            End If
                            ' The reader is closed here because dbcommand2 is executed again for
                            ' the rule query, and a command cannot run while its own reader is
                            ' still open.
                            dbreader2.Close()
                            ' There are three outcomes. No check-in time, from no row or a blank
                            ' VISIT_IN, shows Button9. A non-blank VISIT_OUT also shows Button9.
                            ' Only a check-in with a blank VISIT_OUT goes on to the checkout
                            ' rules.
                            If visitIn.Trim.Length > 0 Then
                                If visitOut.Trim.Length = 0 Then
                                    ' A blank wname falls back to the rules stored under the name
                                    ' Admin. A non-blank wname is passed untrimmed, so any
                                    ' surrounding spaces must match WNAME exactly.
                                    Dim stationName As String = "Admin"
                                    If wname.Trim.Length > 0 Then
                                        stationName = wname
                                    End If
                                    sSQL2 = "SELECT * FROM TBL_CHECK_OUT WHERE WNAME=?"
                                    dbcommand2.CommandText = sSQL2
                                    ' Clearing is required because dbcommand2 still holds
                                    ' @VISIT_ID. Since placeholders bind by position, leaving it
                                    ' would put the visit ID first in the list, where the single
                                    ' WNAME placeholder would take it.
                                    dbcommand2.Parameters.Clear()
                                    dbcommand2.Parameters.AddWithValue("@WNAME", stationName)
                                    dbreader2 = dbcommand2.ExecuteReader()
                                    ' With no rule row for stationName, the buttons are left as they were.
                                    If dbreader2.HasRows Then
                                        Dim i As Integer
                                        ' Every TBL_CHECK_OUT row for stationName is evaluated in turn. visitIn
                                        ' and visitOut are not re-read, so several matching rows can
                                        ' each write VISIT_OUT, and the last row decides which
                                        ' button stays visible.
                                        While dbreader2.Read
                                            ' B_OPTION is read as text and converted to Integer by
                                            ' this assignment, so blank or non-numeric text throws
                                            ' into the catch. Values 1 and 2 carry timed rules,
                                            ' and 0 and 3 keep the visit open. Any other number
                                            ' leaves the buttons unchanged for that row.
                                            i = dbreader2.Item("B_OPTION").ToString()
                                            If i = 1 Then
                                                Dim quantity As String
                                                Dim unit As String
                                                ' CQUAN goes through CInt before each use. Blank
                                                ' text throws, and a fraction is rounded to the
                                                ' nearest whole number with halves going to the even
                                                ' one, so 2.5 becomes 2.
                                                quantity = dbreader2.Item("CQUAN").ToString.Trim
                                                unit = dbreader2.Item("CUNIT").ToString.Trim
                                                ' Unit names are matched exactly and
                                                ' case-sensitively. A CUNIT other than Minutes,
                                                ' Hours or Seconds skips the row without touching
                                                ' the buttons.
                                                If unit.Trim = "Minutes" Then
                                                    ' The deadline is VISIT_IN plus CQUAN units, and the
                                                    ' visit closes only once Now is strictly past it.
                                                    ' Both sides go through ToString and back, which
                                                    ' drops any fraction of a second. With VISIT_IN
                                                    ' 09:00 and 90 Minutes the deadline is 10:30, so at
                                                    ' 10:30:00 the visit stays open and at 10:30:01 it
                                                    ' closes.
                                                    If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddMinutes(CInt(quantity)) Then
                                                        ' The update uses its own connection while dbreader2
                                                        ' stays open on dbcon2. dbconx is opened and closed
                                                        ' for this one statement.
                                                        Dim dbconx As New OleDb.OleDbConnection
                                                        dbconx.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                                                        dbconx.Open()
                                                        If dbconx.State = ConnectionState.Open Then
                                                            ' VISIT_OUT receives the deadline, not the time the
                                                            ' check ran. In the 90-minute example it is 10:30
                                                            ' even if the check happens at 14:00. The value is
                                                            ' spliced into the SQL as text in the current
                                                            ' culture's default date format, and only VISIT_ID
                                                            ' is passed as a parameter.
                                                            Dim uSQL As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddMinutes(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=?"
                                                            Dim uCmd As OleDb.OleDbCommand
                                                            uCmd = New OleDb.OleDbCommand(uSQL, dbconx)
                                                            uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                            uCmd.ExecuteNonQuery()
                                                            dbconx.Close()
                                                        End If
                                                        ' PopulateCheckinInfoA is called after the update
                                                        ' statement, with the form's trimmed txtID text.
                                                        PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                        ' This is the same pair of button states set when a
                                                        ' visit is found with VISIT_OUT already filled.
                                                        obj.Button9.Visible = True
                                                        obj.Button56.Visible = False
                                                    Else
                                                        ' The deadline has not passed yet, so Button56 is
                                                        ' shown, the same pair used for rule types 0 and 3.
                                                        obj.Button9.Visible = False
                                                        obj.Button56.Visible = True
                                                    End If
                                                ElseIf unit.Trim = "Hours" Then
                                                    ' The test matches the Minutes case but uses
                                                    ' AddHours. VISIT_IN 08:15 with CQUAN 8 gives a
                                                    ' deadline of 16:15, so a check at 16:20 writes
                                                    ' VISIT_OUT 16:15 and shows Button9.
                                                    If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddHours(CInt(quantity)) Then
                                                        Dim dbconx As New OleDb.OleDbConnection
                                                        dbconx.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                                                        dbconx.Open()
                                                        If dbconx.State = ConnectionState.Open Then
                                                            Dim uSQL As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddHours(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=?"
                                                            Dim uCmd As OleDb.OleDbCommand
                                                            uCmd = New OleDb.OleDbCommand(uSQL, dbconx)
                                                            uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                            uCmd.ExecuteNonQuery()
                                                            dbconx.Close()
                                                        End If
                                                        PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                        obj.Button9.Visible = True
                                                        obj.Button56.Visible = False
                                                    Else
                                                        obj.Button9.Visible = False
                                                        obj.Button56.Visible = True
                                                    End If
                                                ElseIf unit.Trim = "Seconds" Then
                                                    ' Seconds follows the same pattern. With CQUAN 30
                                                    ' and VISIT_IN 12:00:00, the strict comparison on
                                                    ' second-truncated times closes the visit only from
                                                    ' 12:00:31 on.
                                                    If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddSeconds(CInt(quantity)) Then
                                                        Dim dbconx As New OleDb.OleDbConnection
                                                        dbconx.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                                                        dbconx.Open()
                                                        If dbconx.State = ConnectionState.Open Then
                                                            Dim uSQL As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddSeconds(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=?"
                                                            Dim uCmd As OleDb.OleDbCommand
                                                            uCmd = New OleDb.OleDbCommand(uSQL, dbconx)
                                                            uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                            uCmd.ExecuteNonQuery()
                                                            dbconx.Close()
                                                        End If
                                                        PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                        obj.Button9.Visible = True
                                                        obj.Button56.Visible = False
                                                    Else
                                                        obj.Button9.Visible = False
                                                        obj.Button56.Visible = True
                                                    End If
                                                End If
                                            ElseIf i = 2 Then
                                                ' CHKTIME2 is parsed with Convert.ToDateTime in the
                                                ' tests below, so a blank or unparsable value throws
                                                ' into the catch.
                                                Dim checkoutTime As String = dbreader2.Item("CHKTIME2").ToString.Trim
                                                ' Only calendar days are compared. True means the
                                                ' visit began on an earlier day and has crossed
                                                ' midnight.
                                                If Date.Today > Convert.ToDateTime(visitIn).Date Then
                                                    ' The checkout is stamped on the check-in day at
                                                    ' CHKTIME2, whatever the current time. A check-in on
                                                    ' 03/04 at 10:00 with CHKTIME2 5:00 PM, viewed on
                                                    ' 03/05, gives VISIT_OUT 03/04 5:00 PM. A visit that
                                                    ' began after CHKTIME2 is stamped at its check-in.
                                                    Dim dt1 As String = CStr(Convert.ToDateTime(visitIn).Date + Convert.ToDateTime(checkoutTime).TimeOfDay)
                                                    If Convert.ToDateTime(dt1) < Convert.ToDateTime(visitIn) Then dt1 = visitIn
                                                    ' This path closes the visit whatever the current
                                                    ' time of day, so a visit left open overnight is
                                                    ' closed on the first run of any later day.
                                                    Dim dbconx As New OleDb.OleDbConnection
                                                    dbconx.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                                                    dbconx.Open()
                                                    If dbconx.State = ConnectionState.Open Then
                                                        Dim uSQL As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Convert.ToDateTime(dt1).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=?"
                                                        Dim uCmd As OleDb.OleDbCommand
                                                        uCmd = New OleDb.OleDbCommand(uSQL, dbconx)
                                                        uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                        uCmd.ExecuteNonQuery()
                                                        dbconx.Close()
                                                    End If
                                                    ' The form is refreshed after the overnight close,
                                                    ' just as in the timed rules.
                                                    PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                    obj.Button9.Visible = True
                                                    obj.Button56.Visible = False
                                                Else
                                                    ' This is the same-day case. The current time is cut
                                                    ' to a short time string and parsed back, giving
                                                    ' today's date with seconds dropped in the usual
                                                    ' short-time patterns. The check therefore passes
                                                    ' only from the minute after CHKTIME2. With CHKTIME2
                                                    ' 5:00 PM, a run at 5:00:40 PM leaves the visit open
                                                    ' and one at 5:01 PM passes.
                                                    Dim tm As String = Date.Now.ToShortTimeString
                                                    If Convert.ToDateTime(tm) > Convert.ToDateTime(checkoutTime) Then
                                                        Dim s As String
                                                        ' VISIT_IN is reduced the same way, so only its
                                                        ' clock time to the minute is compared with
                                                        ' CHKTIME2.
                                                        s = Convert.ToDateTime(visitIn).ToShortTimeString
                                                        ' A check-in before CHKTIME2 closes at CHKTIME2 on
                                                        ' the check-in day. VISIT_IN 10:00 with CHKTIME2
                                                        ' 5:00 PM, checked at 5:30 PM, writes VISIT_OUT 5:00
                                                        ' PM. A check-in at or after CHKTIME2, say 6:00 PM,
                                                        ' fails this test, and with no Else the buttons stay
                                                        ' unchanged until a later day's run takes the branch
                                                        ' above.
                                                        If Convert.ToDateTime(s) < Convert.ToDateTime(checkoutTime) Then
                                                            ' dt1 joins the check-in date with CHKTIME2's time
                                                            ' of day. CStr renders it in the current culture,
                                                            ' and Convert.ToDateTime reads it back for the
                                                            ' update text.
                                                            Dim dt1 As String = CStr(Convert.ToDateTime(visitIn).Date + Convert.ToDateTime(checkoutTime).TimeOfDay)
                                                            Dim dbconx As New OleDb.OleDbConnection
                                                            dbconx.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbPath & """;Persist Security Info=False;"
                                                            dbconx.Open()
                                                            If dbconx.State = ConnectionState.Open Then
                                                                Dim uSQL As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Convert.ToDateTime(dt1).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=?"
                                                                Dim uCmd As OleDb.OleDbCommand
                                                                uCmd = New OleDb.OleDbCommand(uSQL, dbconx)
                                                                uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                                uCmd.ExecuteNonQuery()
                                                                dbconx.Close()
                                                            End If
                                                            PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                            obj.Button9.Visible = True
                                                            obj.Button56.Visible = False
                                                        End If
                                                    Else
                                                        obj.Button9.Visible = False
                                                        obj.Button56.Visible = True
                                                    End If
                                                End If
                                            ElseIf i = 3 Then
                                                ' Option 3 never closes the visit; it only shows
                                                ' Button56.
                                                obj.Button9.Visible = False
                                                obj.Button56.Visible = True
                                            ElseIf i = 0 Then
                                                obj.Button9.Visible = False
                                                obj.Button56.Visible = True
                                            End If
                                        End While
                                    End If
                                    ' The reader is closed whether or not any rule rows were read,
                                    ' and before dbcon2 is closed below.
                                    dbreader2.Close()
                                Else
                                    ' VISIT_OUT already holds a value, so no rule is read and
                                    ' Button9 is shown.
                                    obj.Button9.Visible = True
                                    obj.Button56.Visible = False
                                End If
                            Else
                                ' No row matched visitid, or VISIT_IN is blank, and the result is
                                ' the same as for a filled VISIT_OUT.
                                obj.Button9.Visible = True
                                obj.Button56.Visible = False
                            End If
                            dbcon2.Close()
                        End If
                        End Using
                    End If
                ElseIf dbtype = "S" Then
                    ' In this branch the dpkey result becomes the server (Data Source). The dsvr
                    ' result becomes the database (Initial Catalog), which also prefixes every
                    ' table as [database].[dbo].[table].
                    Dim dbPath As String = Transform(My.Settings.dpkey, "123")
                    If dbPath.Trim.Length > 0 Then
                        Dim dbsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dbsvr = ""
                        End If
                        Dim un As String = ""
                        Dim pwd As String = ""
                        Dim strconn As String
                        ' A daun result of exactly yes, case-sensitive and untrimmed, selects
                        ' Windows integrated security and ignores dun and dpwd. Any other value
                        ' builds a SQL login from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            Dim daun As String = Transform(My.Settings.daun, "123")
                            If daun = "yes" Then
                                strconn = "Data Source=" & dbPath & ";Initial Catalog=" & dbsvr & ";Integrated Security=SSPI"
                            Else
                                ' A blank dun or dpwd leaves un or pwd empty, so the connection
                                ' string still carries User ID= and Password= with no value.
                                If My.Settings.dun.Trim.Length > 0 Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                strconn = "Data Source=" & dbPath & ";Initial Catalog=" & dbsvr & ";User ID=" & un & ";Password=" & pwd
                            End If
                        Else
                            ' This builds the same login string as the non-yes case above, reached
                            ' when daun is blank.
                            If My.Settings.dun.Trim.Length > 0 Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            strconn = "Data Source=" & dbPath & ";Initial Catalog=" & dbsvr & ";User ID=" & un & ";Password=" & pwd
                        End If
                        If strconn.Trim.Length > 0 Then
                            ' Using disposes dbconn on every exit from this block, including when
                            ' a query throws into the catch.
                            Dim dbconn As New SqlClient.SqlConnection(strconn)
                            Using dbconn
                            dbconn.Open()
                            If dbconn.State = ConnectionState.Open Then
                                Dim visitIn As String = ""
                                Dim visitOut As String = ""
                                ' SqlClient parameters are named, so @VISIT_ID binds by name
                                ' rather than by position as in the Access branch.
                                Dim strSQL As String = "SELECT * FROM [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Where VISIT_ID=@VISIT_ID"
                                Dim dbcommand As New SqlClient.SqlCommand(strSQL, dbconn)
                                dbcommand.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                Dim dbreader As SqlClient.SqlDataReader
                                ' As in the Access branch, several rows for one VISIT_ID leave the
                                ' last row's values in visitIn and visitOut.
                                dbreader = dbcommand.ExecuteReader()
                                If dbreader.HasRows Then
                                    Do While dbreader.Read
                                        visitIn = dbreader.Item("VISIT_IN").ToString.Trim
                                        visitOut = dbreader.Item("VISIT_OUT").ToString.Trim
                                    Loop
                                End If
                                ' The reader must be closed before dbcommand runs its second
                                ' query. SqlClient refuses another command on a connection with an
                                ' open reader unless Multiple Active Result Sets is enabled.
                                dbreader.Close()
                                If visitIn.Trim.Length > 0 Then
                                    If visitOut.Trim.Length = 0 Then
                                        ' A blank wname again falls back to the Admin rules, and a
                                        ' non-blank one is used untrimmed.
                                        Dim stationName As String = "Admin"
                                        If wname.Trim.Length > 0 Then
                                            stationName = wname
                                        End If
                                        strSQL = "SELECT * FROM [" & dbsvr & "].[dbo].[TBL_CHECK_OUT] WHERE WNAME=@WNAME"
                                        dbcommand.CommandText = strSQL
                                        ' Clearing drops @VISIT_ID so the command carries only
                                        ' @WNAME for the rule query.
                                        dbcommand.Parameters.Clear()
                                        dbcommand.Parameters.AddWithValue("@WNAME", stationName)
                                        dbreader = dbcommand.ExecuteReader()
                                        ' No rule row for the station leaves the buttons
                                        ' unchanged. With several rows, each is evaluated in order
                                        ' and the last one decides, as in the Access branch.
                                        If dbreader.HasRows Then
                                            Dim i As Integer
                                            While dbreader.Read
                                                ' B_OPTION is converted implicitly as in the Access
                                                ' branch, and non-numeric text throws into the
                                                ' catch.
                                                i = dbreader.Item("B_OPTION").ToString()
                                                If i = 1 Then
                                                    Dim quantity As String
                                                    Dim unit As String
                                                    quantity = dbreader.Item("CQUAN").ToString.Trim
                                                    unit = dbreader.Item("CUNIT").ToString.Trim
                                                    If unit.Trim = "Minutes" Then
                                                        If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddMinutes(CInt(quantity)) Then
                                                            ' The update needs its own SqlConnection because
                                                            ' dbreader is still open on dbconn, and SqlClient
                                                            ' rejects a second command there without Multiple
                                                            ' Active Result Sets. dbconx reuses strconn and is
                                                            ' closed right after the statement.
                                                            Dim dbconx As New SqlClient.SqlConnection
                                                            dbconx.ConnectionString = strconn
                                                            dbconx.Open()
                                                            If dbconx.State = ConnectionState.Open Then
                                                                ' VISIT_OUT is the deadline, VISIT_IN plus CQUAN
                                                                ' minutes, written as culture-formatted text inside
                                                                ' the SQL string. Only VISIT_ID is a parameter.
                                                                Dim uSQL As String = "Update [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddMinutes(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=@VISIT_ID"
                                                                Dim uCmd As SqlClient.SqlCommand
                                                                uCmd = New SqlClient.SqlCommand(uSQL, dbconx)
                                                                uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                                uCmd.ExecuteNonQuery()
                                                                dbconx.Close()
                                                            End If
                                                            ' As in the Access branch, the form is refreshed
                                                            ' only after the update statement has run.
                                                            PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                            obj.Button9.Visible = True
                                                            obj.Button56.Visible = False
                                                        Else
                                                            obj.Button9.Visible = False
                                                            obj.Button56.Visible = True
                                                        End If
                                                    ElseIf unit.Trim = "Hours" Then
                                                        ' AddHours can cross midnight. VISIT_IN 22:00 with
                                                        ' CQUAN 4 gives 02:00 the next day, so the visit
                                                        ' closes after 02:00 even though the date has
                                                        ' changed.
                                                        If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddHours(CInt(quantity)) Then
                                                            Dim dbconx As New SqlClient.SqlConnection
                                                            dbconx.ConnectionString = strconn
                                                            dbconx.Open()
                                                            If dbconx.State = ConnectionState.Open Then
                                                                Dim uSQL As String = "Update [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddHours(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=@VISIT_ID"
                                                                Dim uCmd As SqlClient.SqlCommand
                                                                uCmd = New SqlClient.SqlCommand(uSQL, dbconx)
                                                                uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                                uCmd.ExecuteNonQuery()
                                                                dbconx.Close()
                                                            End If
                                                            PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                            obj.Button9.Visible = True
                                                            obj.Button56.Visible = False
                                                        Else
                                                            obj.Button9.Visible = False
                                                            obj.Button56.Visible = True
                                                        End If
                                                    ElseIf unit.Trim = "Seconds" Then
                                                        ' The comparison is strict on second-truncated
                                                        ' times, so the visit closes from one whole second
                                                        ' past VISIT_IN plus CQUAN seconds.
                                                        If Convert.ToDateTime(Date.Now.ToString()) > Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddSeconds(CInt(quantity)) Then
                                                            Dim dbconx As New SqlClient.SqlConnection
                                                            dbconx.ConnectionString = strconn
                                                            dbconx.Open()
                                                            If dbconx.State = ConnectionState.Open Then
                                                                Dim uSQL As String = "Update [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Convert.ToDateTime(Convert.ToDateTime(visitIn).ToString()).AddSeconds(CInt(quantity)).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=@VISIT_ID"
                                                                Dim uCmd As SqlClient.SqlCommand
                                                                uCmd = New SqlClient.SqlCommand(uSQL, dbconx)
                                                                uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                                uCmd.ExecuteNonQuery()
                                                                dbconx.Close()
                                                            End If
                                                            PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                            obj.Button9.Visible = True
                                                            obj.Button56.Visible = False
                                                        Else
                                                            obj.Button9.Visible = False
                                                            obj.Button56.Visible = True
                                                        End If
                                                    End If
                                                ElseIf i = 2 Then
                                                    Dim checkoutTime As String = dbreader.Item("CHKTIME2").ToString.Trim
                                                    ' Same crossing-midnight test as the Access branch.
                                                    ' An earlier check-in day always closes the visit at
                                                    ' CHKTIME2 on that day, or at its check-in when it
                                                    ' began after CHKTIME2.
                                                    If Date.Today > Convert.ToDateTime(visitIn).Date Then
                                                        Dim dt1 As String = CStr(Convert.ToDateTime(visitIn).Date + Convert.ToDateTime(checkoutTime).TimeOfDay)
                                                        If Convert.ToDateTime(dt1) < Convert.ToDateTime(visitIn) Then dt1 = visitIn
                                                        ' The update again runs on a separate connection
                                                        ' because dbreader is still open on dbconn.
                                                        Dim dbconx As New SqlClient.SqlConnection
                                                        dbconx.ConnectionString = strconn
                                                        dbconx.Open()
                                                        If dbconx.State = ConnectionState.Open Then
                                                            Dim uSQL As String = "Update [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Convert.ToDateTime(dt1).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=@VISIT_ID"
                                                            Dim uCmd As SqlClient.SqlCommand
                                                            uCmd = New SqlClient.SqlCommand(uSQL, dbconx)
                                                            uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                            uCmd.ExecuteNonQuery()
                                                            dbconx.Close()
                                                        End If
                                                        PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                        obj.Button9.Visible = True
                                                        obj.Button56.Visible = False
                                                    Else
                                                        ' This same-day case is compared to the minute, as
                                                        ' in the Access branch. Only after CHKTIME2 has
                                                        ' passed is the check-in time examined.
                                                        Dim tm As String = Date.Now.ToShortTimeString
                                                        If Convert.ToDateTime(tm) > Convert.ToDateTime(checkoutTime) Then
                                                            Dim s As String
                                                            s = Convert.ToDateTime(visitIn).ToShortTimeString
                                                            ' A check-in at or after CHKTIME2 has no Else, so
                                                            ' the buttons stay as they were and the visit waits
                                                            ' for a later day's run.
                                                            If Convert.ToDateTime(s) < Convert.ToDateTime(checkoutTime) Then
                                                                Dim dt1 As String = CStr(Convert.ToDateTime(visitIn).Date + Convert.ToDateTime(checkoutTime).TimeOfDay)
                                                                Dim dbconx As New SqlClient.SqlConnection
                                                                dbconx.ConnectionString = strconn
                                                                dbconx.Open()
                                                                If dbconx.State = ConnectionState.Open Then
                                                                    Dim uSQL As String = "Update [" & dbsvr & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Convert.ToDateTime(dt1).ToString() & "',VISIT_STATUS='" & strStatus & "' WHERE VISIT_ID=@VISIT_ID"
                                                                    Dim uCmd As SqlClient.SqlCommand
                                                                    uCmd = New SqlClient.SqlCommand(uSQL, dbconx)
                                                                    uCmd.Parameters.AddWithValue("@VISIT_ID", CInt(visitid))
                                                                    uCmd.ExecuteNonQuery()
                                                                    dbconx.Close()
                                                                End If
                                                                PopulateCheckinInfoA(obj.txtID.Text.Trim, obj)
                                                                obj.Button9.Visible = True
                                                                obj.Button56.Visible = False
                                                            End If
                                                        Else
                                                            obj.Button9.Visible = False
                                                            obj.Button56.Visible = True
                                                        End If
                                                    End If
                                                ElseIf i = 3 Then
                                                    ' Options 3 and 0 never close the visit; each only
                                                    ' shows Button56.
                                                    obj.Button9.Visible = False
                                                    obj.Button56.Visible = True
                                                ElseIf i = 0 Then
                                                    obj.Button9.Visible = False
                                                    obj.Button56.Visible = True
                                                End If
                                            End While
                                        End If
                                        ' The reader is closed here, before dbconn is closed below
                                        ' and before the Using block disposes it.
                                        dbreader.Close()
                                    Else
                                        ' VISIT_OUT is already set, so Button9 is shown and no
                                        ' rules are read.
                                        obj.Button9.Visible = True
                                        obj.Button56.Visible = False
                                    End If
                                Else
                                    ' No check-in was found for visitid, so Button9 is shown, as
                                    ' in the Access branch.
                                    obj.Button9.Visible = True
                                    obj.Button56.Visible = False
                                End If
                                dbconn.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
