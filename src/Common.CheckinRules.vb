' Applies check-in rules to the event/course entries held in evcsarray. It parses each entry's
' weekday schedule, checks whether the entry can be checked in today, and runs two lookups in the
' TBL_VISIT_HISTORY_E visit table. Rdays is split on "*" into eight parts. Part 7 is "yes" or "no"
' for repeating, and parts 0 to 6 are weekday flags in the fixed order Friday=0, Saturday=1,
' Thursday=2, Tuesday=3, Wednesday=4, Sunday=5, Monday=6. Both lookups pick a backend from decoded
' settings: an OLE DB file connection when the decoded type is "A", SQL Server when it is "S", and
' no query otherwise. Each function catches every exception and returns a fixed string instead.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Drawing.Printing

Partial Module Common

    ''' <summary>
    ''' Returns the nearest scheduled day from today onward as MM/dd/yyyy text. It returns "" when
    ''' the entry does not repeat, has no day flagged "1", or its data cannot be read. Each weekday
    ''' branch tests today's flag first, then the following days in calendar order, adding 0 to 6
    ''' days to Date.Now. For example, on a Wednesday with only part 0 (Friday) set to "1", the
    ''' Wednesday test (part 4) and the Thursday test (part 2) fail, and the Friday test adds 2
    ''' days.
    ''' </summary>
    Public Function ComputeNextDay(ByVal i As Integer) As String
        Try
            Dim nextdateval As String = ""
            ' An i outside evcsarray, or an Rdays with fewer than eight parts, throws here or at
            ' repeatDays(7), and the Catch turns that into "".
            Dim repeatDays() As String = evcsarray(i).Rdays.Split("*")
            ' A repeat flag other than "yes" or "no" after trimming and lowercasing passes both
            ' tests, so the result stays "".
            If repeatDays(7).Trim.ToLower = "no" Then
                nextdateval = ""
            ElseIf repeatDays(7).Trim.ToLower = "yes" Then
                Dim td As Date
                ' Only a flag exactly equal to "1" counts as scheduled; "0", blanks and any other
                ' text are skipped and the next day in order is tried.
                If Date.Now.DayOfWeek = DayOfWeek.Monday Then
                    ' A flag set for today wins over every later day, so today's date is returned
                    ' even if check-in time has passed.
                    If repeatDays(6) = "1" Then
                        td = Date.Now
                        ' The format keeps only the calendar part; the "/" in the pattern is
                        ' replaced by the current culture's date separator.
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        ' AddDays keeps the time of day, but the format drops it, so only the date
                        ' shifts.
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Tuesday Then
                    If repeatDays(3) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Wednesday Then
                    If repeatDays(4) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Thursday Then
                    If repeatDays(2) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Friday Then
                    If repeatDays(0) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Saturday Then
                    If repeatDays(1) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(5) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                ElseIf Date.Now.DayOfWeek = DayOfWeek.Sunday Then
                    If repeatDays(5) = "1" Then
                        td = Date.Now
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(6) = "1" Then
                        td = Date.Now
                        td = td.AddDays(1.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(3) = "1" Then
                        td = Date.Now
                        td = td.AddDays(2.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(4) = "1" Then
                        td = Date.Now
                        td = td.AddDays(3.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(2) = "1" Then
                        td = Date.Now
                        td = td.AddDays(4.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(0) = "1" Then
                        td = Date.Now
                        td = td.AddDays(5.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    ElseIf repeatDays(1) = "1" Then
                        td = Date.Now
                        td = td.AddDays(6.0)
                        nextdateval = td.ToString("MM/dd/yyyy")
                    End If
                End If
            End If
            ' Stays "" when none of the seven flags is "1", since no branch then assigns a date.
            Return nextdateval
        Catch ex As Exception
            ' Errors give the same "" as "not repeating", so callers cannot tell the two apart.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when entry i may be checked in today, and otherwise a user-facing reason for
    ''' refusal. A start date after today always fails, and a non-repeating entry must fall on
    ''' today. A repeating entry needs today's weekday flag, read with the same part order as
    ''' ComputeNextDay, to be anything other than "0". Past start dates are then accepted without
    ''' limit.
    ''' </summary>
    Public Function IsValidDateorDay(ByVal i As Integer) As String
        Try
            Dim message As String = ""
            ' A negative index is rejected before evcsarray is indexed, so it gets its own message
            ' instead of the generic error from the Catch.
            If i < 0 Then
                message = "No event/course is available to check in."
            Else
                ' Both dates drop the time of day, so that the comparison below is by calendar
                ' day.
                Dim tdate As Date = Convert.ToDateTime(evcsarray(i).DateVal, Globalization.CultureInfo.InvariantCulture).Date
                Dim todaydate As Date = Date.Today
                ' This test runs first, so a future start date is refused even when today's
                ' weekday flag is set.
                If CDate(tdate) > CDate(todaydate) Then
                    message = "Event/Course is yet to start.Failed to check in."
                Else
                    Dim repeatDays() As String = evcsarray(i).Rdays.Split("*")
                    ' When part 7 is neither "yes" nor "no", no day test runs and the message
                    ' stays "", which allows check-in.
                    If repeatDays(7).Trim.ToLower = "no" Then
                        ' For a one-off entry, only the exact start day passes; any earlier start
                        ' date gives this message.
                        If CDate(tdate) <> CDate(todaydate) Then
                            message = "This event/course is not scheduled for today.Failed to check in."
                        End If
                    ElseIf repeatDays(7).Trim.ToLower = "yes" Then
                        If Date.Now.DayOfWeek = DayOfWeek.Monday Then
                            ' Only an exact "0" blocks; a blank or any other value in today's slot
                            ' lets check-in through.
                            If repeatDays(6) = "0" Then
                                message = "This event/course is not available on monday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Tuesday Then
                            If repeatDays(3) = "0" Then
                                message = "This event/course is not available on tuseday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Wednesday Then
                            If repeatDays(4) = "0" Then
                                message = "This event/course is not available on wednesday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Thursday Then
                            If repeatDays(2) = "0" Then
                                message = "This event/course is not available on thursday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Friday Then
                            If repeatDays(0) = "0" Then
                                message = "This event/course is not available on friday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Saturday Then
                            If repeatDays(1) = "0" Then
                                message = "This event/course is not available on saturday.Failed to check in."
                            End If
                        ElseIf Date.Now.DayOfWeek = DayOfWeek.Sunday Then
                            If repeatDays(5) = "0" Then
                                message = "This event/course is not available on sunday.Failed to check in."
                            End If
                        End If
                    End If
                End If
            End If
            ' An empty message means every rule passed.
            Return message
        Catch ex As Exception
            ' A failure here blocks check-in, unlike the other functions in this module, which
            ' return "" on error.
            Return "An unexpected error occured.Failed to check in."
        End Try
    End Function
    ''' <summary>
    ''' Compares the default shown in Label149 with the entry selected in ListBox5. When they
    ''' differ, it checks whether the member in txtID has any visit row for the default's type and
    ''' assignment. It returns "ABCDEF" only when the two differ and no such row exists. A matching
    ''' selection, an unusable label, unset settings, a found row or any exception all give "". The
    ''' selected list position is used as the index into evcsarray, so the list and the array must
    ''' stay in the same order.
    ''' </summary>
    Public Function CheckDefaultCheckin(obj As Main) As String
        Try
            Dim magstr As String = ""
            Dim typeValue As String = ""
            Dim assignValue As String = ""
            ' The label must be longer than 8 characters, with exactly one ":" and, after it,
            ' exactly one "-". For example, "Default: Class - Math" gives typeValue "Class" and
            ' assignValue "Math". A type or assignment that itself contains ":" or "-" makes the split
            ' length differ from 2, so the function returns "".
            If obj.Label149.Text.Trim.Length > 8 Then
                Dim labelParts() As String = obj.Label149.Text.Trim.Split(":")
                If labelParts.Length = 2 Then
                    Dim typeAndAssignment() As String = labelParts(1).Trim.Split("-")
                    If typeAndAssignment.Length = 2 Then
                        typeValue = typeAndAssignment(0).Trim
                        assignValue = typeAndAssignment(1).Trim
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
            ' For example, "Default: - Math" splits into an empty type and "Math", so there is no
            ' usable default and nothing is checked.
            If typeValue.Trim.Length = 0 Or assignValue.Trim.Length = 0 Then
                Return ""
            End If
            ' Both comparisons are trimmed and case-insensitive: the type against the entry's
            ' TypeVal, the assignment against the selected item's text. A SelectedIndex of -1
            ' throws here, and the Catch returns "".
            If typeValue.Trim.ToLower = evcsarray(obj.ListBox5.SelectedIndex).TypeVal.Trim.ToLower And assignValue.Trim.ToLower = obj.ListBox5.Items(obj.ListBox5.SelectedIndex).ToString.Trim.ToLower Then
                Return ""
            Else
                ' An empty dtkey skips every lookup, so magstr stays "".
                If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                    Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                    ' The decoded backend type selects the branch; values other than "A" and "S"
                    ' run no query and leave magstr "".
                    If dbKey.Trim = "A" Then
                        If My.Settings.dpkey.Trim.Length > 0 Then
                            dbKey = Transform(My.Settings.dpkey, "123")
                        Else
                            dbKey = ""
                        End If
                        ' An unset dpkey gives an empty path, which skips the query instead of
                        ' opening a bad connection.
                        If dbKey.Trim.Length > 0 Then
                            Dim conn As New OleDbConnection
                            ' Using disposes the connection even when Open or the query throws;
                            ' the outer Catch then returns "".
                            Using conn
                            ' The decoded path is wrapped in double quotes so characters such as
                            ' ";" inside it do not end the Data Source value.
                            conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                ' OLE DB binds "?" placeholders by position, so the three
                                ' AddWithValue calls must stay in this order. The ORDER BY does
                                ' not change the result, because only the presence of rows is
                                ' tested.
                                Dim sql1 As String = "SELECT * FROM TBL_VISIT_HISTORY_E WHERE MEMBER_ID=? AND TYPE_VAL=? AND ASSIGN_VAL=? ORDER BY VISIT_ID DESC"
                                Dim cmd1 As New OleDbCommand(sql1, conn)
                                ' CDec throws on a blank or non-numeric member ID, which ends in
                                ' "" from the Catch.
                                cmd1.Parameters.AddWithValue("?", CDec(obj.txtID.Text.Trim))
                                cmd1.Parameters.AddWithValue("?", typeValue)
                                cmd1.Parameters.AddWithValue("?", assignValue)
                                Dim sdr1 As OleDbDataReader = cmd1.ExecuteReader
                                ' Any row means this member already has a visit with this type and
                                ' assignment, so no marker is returned.
                                If sdr1.HasRows Then
                                    magstr = ""
                                Else
                                    magstr = "ABCDEF"
                                End If
                                ' The reader is closed before the connection, since an open reader
                                ' holds the connection busy.
                                sdr1.Close()
                                conn.Close()
                            End If
                            End Using
                        End If
                    ElseIf dbKey.Trim = "S" Then
                        ' In this branch, the decoded dpkey is the SQL Server data source and the
                        ' decoded dsvr is the catalog; an empty dsvr leaves Initial Catalog blank.
                        dbKey = Transform(My.Settings.dpkey, "123")
                        If dbKey.Trim.Length > 0 Then
                            Dim dbName As String = ""
                            If My.Settings.dsvr.Trim.Length > 0 Then
                                dbName = Transform(My.Settings.dsvr, "123")
                            Else
                                dbName = ""
                            End If
                            Dim dbUser As String = ""
                            Dim dbPassword As String = ""
                            Dim connString As String
                            ' Windows authentication is used only when daun decodes to exactly
                            ' "yes" (case-sensitive). An empty daun or any other value builds a
                            ' user and password string, with blanks for unset dun or dpwd.
                            If My.Settings.daun.Trim.Length > 0 Then
                                If Transform(My.Settings.daun, "123") = "yes" Then
                                    connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                                Else
                                    If My.Settings.dun.Trim.Length > 0 Then
                                        dbUser = Transform(My.Settings.dun, "123")
                                    End If
                                    If My.Settings.dpwd.Trim.Length > 0 Then
                                        dbPassword = Transform(My.Settings.dpwd, "123")
                                    End If
                                    connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                                End If
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    dbUser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dbPassword = Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                            End If
                            If connString.Trim.Length > 0 Then
                                Dim conn As New SqlConnection(connString)
                                Using conn
                                conn.Open()
                                If conn.State = ConnectionState.Open Then
                                    ' This is the same existence test as the OLE DB branch, but
                                    ' here parameters are matched by name rather than position,
                                    ' and the table is prefixed with the catalog name.
                                    Dim sql1 As String = "SELECT * FROM [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_E] WHERE MEMBER_ID=@mid AND TYPE_VAL=@typ AND ASSIGN_VAL=@ass ORDER BY VISIT_ID DESC"
                                    Dim cmd1 As New SqlCommand(sql1, conn)
                                    ' A non-numeric member ID fails in CDec before the query runs,
                                    ' as in the OLE DB branch.
                                    cmd1.Parameters.AddWithValue("@mid", CDec(obj.txtID.Text.Trim))
                                    cmd1.Parameters.AddWithValue("@typ", typeValue)
                                    cmd1.Parameters.AddWithValue("@ass", assignValue)
                                    Dim sdr1 As SqlDataReader = cmd1.ExecuteReader
                                    If sdr1.HasRows Then
                                        magstr = ""
                                    Else
                                        magstr = "ABCDEF"
                                    End If
                                    ' The reader is closed first; the explicit Close and the Using
                                    ' disposal both leave the connection released.
                                    sdr1.Close()
                                    conn.Close()
                                End If
                                End Using
                            End If
                        End If
                    End If
                End If
            End If
            ' "" covers both "selection matches the default" and "member already has history for
            ' the default".
            Return magstr
        Catch ex As Exception
            ' An error gives "", the same as the "nothing to flag" result.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Looks up member s and returns "type - assignment" when that member's newest visit row
    ''' (highest VISIT_ID) has an empty VISIT_OUT; otherwise it returns "". The result has the same
    ''' "type - assignment" shape that CheckDefaultCheckin splits on "-". Backend choice and
    ''' connection building follow the same settings rules as CheckDefaultCheckin. A non-numeric s,
    ''' a failed connection or any other exception gives "".
    ''' </summary>
    Public Function IsAlreadyIn(ByVal s As String) As String
        Try
            Dim dar As String = ""
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If dbKey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    ' An unset dpkey leaves an empty path, and no connection is attempted.
                    If dbKey.Trim.Length > 0 Then
                        Dim conn As New OleDbConnection
                        Using conn
                        ' The path is quoted for the same reason as in CheckDefaultCheckin.
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' Descending VISIT_ID order puts the newest visit first, and only that
                            ' row is examined.
                            Dim sql1 As String = "SELECT * FROM TBL_VISIT_HISTORY_E WHERE MEMBER_ID=? ORDER BY VISIT_ID DESC"
                            Dim cmd1 As New OleDbCommand(sql1, conn)
                            ' CDec(s) throws for a blank or non-numeric ID, which the Catch turns
                            ' into "".
                            cmd1.Parameters.AddWithValue("?", CDec(s))
                            Dim sdr1 As OleDbDataReader = cmd1.ExecuteReader
                            If sdr1.HasRows Then
                                ' The flag lets only the first row count, and Exit While stops
                                ' reading right after it, so older visits with an empty VISIT_OUT
                                ' are never reported.
                                Dim flag As Integer = 0
                                While sdr1.Read
                                    If flag = 0 Then
                                        flag = 1
                                        ' A DBNull VISIT_OUT converts to "" through ToString, so
                                        ' both null and blank values count as empty.
                                        If sdr1.Item("VISIT_OUT").ToString.Trim.Length = 0 Then
                                            ' For example, a newest row with TYPE_VAL "Class",
                                            ' ASSIGN_VAL "Math" and no VISIT_OUT gives "Class -
                                            ' Math".
                                            dar = sdr1.Item("TYPE_VAL").ToString.Trim & " - " & sdr1.Item("ASSIGN_VAL").ToString.Trim
                                        End If
                                        Exit While
                                    End If
                                End While
                            End If
                            sdr1.Close()
                            conn.Close()
                        End If
                        End Using
                    End If
                ElseIf dbKey.Trim = "S" Then
                    ' The SQL Server settings are decoded the same way as in CheckDefaultCheckin:
                    ' data source from dpkey, catalog from dsvr, and credentials from daun, dun
                    ' and dpwd.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim.Length > 0 Then
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim dbUser As String = ""
                        Dim dbPassword As String = ""
                        Dim connString As String
                        ' Only a daun that decodes to exactly "yes" selects integrated security;
                        ' otherwise the user and password, possibly blank, are placed in the
                        ' string.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    dbUser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dbPassword = Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                dbUser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dbPassword = Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                        End If
                        If connString.Trim.Length > 0 Then
                            Dim conn As New SqlConnection(connString)
                            Using conn
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                ' This is the same newest-first query as the OLE DB branch, with
                                ' the member ID bound by name as @mid.
                                Dim sql1 As String = "SELECT * FROM [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_E] WHERE MEMBER_ID=@mid ORDER BY VISIT_ID DESC"
                                Dim cmd1 As New SqlCommand(sql1, conn)
                                cmd1.Parameters.AddWithValue("@mid", CDec(s))
                                Dim sdr1 As SqlDataReader = cmd1.ExecuteReader
                                If sdr1.HasRows Then
                                    Dim flag As Integer = 0
                                    While sdr1.Read
                                        If flag = 0 Then
                                            flag = 1
                                            ' As in the OLE DB branch, only the newest row's
                                            ' VISIT_OUT decides the result.
                                            If sdr1.Item("VISIT_OUT").ToString.Trim.Length = 0 Then
                                                dar = sdr1.Item("TYPE_VAL").ToString.Trim & " - " & sdr1.Item("ASSIGN_VAL").ToString.Trim
                                            End If
                                            Exit While
                                        End If
                                    End While
                                End If
                                ' Closing the reader before the connection matches the OLE DB
                                ' branch; Using disposes the connection afterwards.
                                sdr1.Close()
                                conn.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
            ' Stays "" when the member has no rows, when the newest row has VISIT_OUT set, or when
            ' dtkey is empty or decodes to neither "A" nor "S".
            Return dar
        Catch ex As Exception
            ' A failure gives the same "" as "no visit with an empty VISIT_OUT".
            Return ""
        End Try
    End Function
End Module
