' Runs maintenance jobs against the membership database: clearing pass assignments, closing stale
' visits, checking for a marker table, setting family expiry dates, deleting families and checking
' that a column exists. Every function first reads the stored settings through Common.Transform
' with the key "123". The dtkey result picks the backend: "A" opens the file named by dpkey with
' the ACE OLE DB provider; "S" builds a SQL Server connection from dpkey, dsvr, daun, dun and
' dpwd. Any other result, or an empty dtkey, makes the function return False. The functions share
' no state beyond My.Settings and wname, and none needs another to run first. Each opens its own
' connection and reports success as a Boolean that is False on any exception.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports System.Reflection
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Imaging
Partial Module Common

    ''' <summary>
    ''' Sets PGU to '0' on every row of TBL_ASSIGN_PG. Returns True only when at least one row was
    ''' changed.
    ''' </summary>
    Public Function ResetAllPasses() As Boolean
        'Remove All Membership Passes
        Try
            ' Starting at False means every path that skips the update, including an unknown
            ' backend or an empty path, returns False.
            ResetAllPasses = False
            ' With no dtkey there is no backend to choose, so nothing runs and the result stays
            ' False.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' dbtype first holds the backend code. It is then reused to hold either the
                ' database file path or the SQL Server name.
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                If dbtype.Trim() = "A" Then
                    ' In the "A" branch, dpkey gives the file path. A blank dpkey leaves dbtype
                    ' empty, so no connection is attempted.
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If

                    If dbtype.Trim().Length > 0 Then
                        Dim accdb As New OleDbConnection
                        ' The path is wrapped in double quotes so the connection string treats it
                        ' as one value even if it holds spaces or semicolons.
                        accdb.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbtype & """;Persist Security Info=False;"
                        accdb.Open()
                        If accdb.State = ConnectionState.Open Then
                            ' There is no WHERE clause, so all assignments are cleared in a single
                            ' statement.
                            Dim getData As String = "Update [TBL_ASSIGN_PG] Set PGU='0'"
                            Dim cmd As New OleDbCommand(getData, accdb)
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            ' An empty table changes zero rows, so the function returns False even
                            ' though no error occurred.
                            If rowsAffected > 0 Then
                                ResetAllPasses = True
                            End If
                            accdb.Close()
                        End If
                    Else
                    End If
                ElseIf dbtype.Trim() = "S" Then
                    ' In the "S" branch, dpkey gives the Data Source (server) and dsvr gives the
                    ' Initial Catalog.
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim sqlcon As String
                        Dim sqldb As SqlConnection
                        Dim dbserver As String = ""
                        ' dbserver is used twice: as the catalog in the connection string and as
                        ' the database part of the three-part table names in the queries.
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        ' Only an exact, case-sensitive "yes" from daun selects Windows
                        ' authentication. Any other daun value, or a blank one, falls back to a
                        ' SQL login built from dun and dpwd. A blank dun or dpwd becomes an empty
                        ' string.
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If

                        If sqlcon.Trim().Length > 0 Then
                            sqldb = New SqlConnection(sqlcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                ' The database name from dsvr is bracketed, so the update hits
                                ' that catalog's dbo.TBL_ASSIGN_PG whatever default the login has.
                                Dim getData As String = "Update [" & dbserver & "].[dbo].[TBL_ASSIGN_PG] Set PGU='0'"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                                If rowsAffected > 0 Then
                                    ResetAllPasses = True
                                End If
                                sqldb.Close()
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            ' A failed Open, a bad path or a SQL error all land here. Callers therefore cannot
            ' tell a failure from a table that had no rows to change.
            ResetAllPasses = False
        End Try
    End Function
    ''' <summary>
    ''' Closes visits that were left open on earlier days. The close-out time comes from this
    ''' workstation's last recorded checkout, minus one day. Only the "S" backend does any work; the
    ''' "A" branch resolves a path and returns False.
    ''' </summary>
    Public Function CleanupHistory() As Boolean
        Try
            CleanupHistory = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                ' The Access path is resolved here but never used, so an "A" configuration always
                ' returns False.
                If dbtype.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If
                ElseIf dbtype.Trim() = "S" Then
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim dbserver As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        Dim strcon As String
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If

                        ' ted starts as the default DateTime. It changes only if a non-empty
                        ' CHKTIME2 is read below.
                        Dim ted As DateTime

                        If strcon.Trim().Length > 0 Then
                            Dim sqldb As New SqlConnection(strcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                ' An empty wname falls back to "Admin", so the checkout row for
                                ' that name is used instead.
                                Dim myname As String = "Admin"
                                If wname.Trim().Length > 0 Then myname = wname
                                ' The name is passed as the @wname parameter rather than joined
                                ' into the SQL text.
                                Dim getData As String = "Select CHKTIME2 FROM [" & dbserver & "].[dbo].[TBL_CHECK_OUT] WHERE WNAME=@wname"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                cmd.Parameters.AddWithValue("@wname", myname)
                                Dim reader As SqlDataReader = cmd.ExecuteReader()
                                If reader.HasRows Then
                                    ' Each non-empty CHKTIME2 overwrites ted, so the last row read
                                    ' wins. With no ORDER BY, the server decides which row comes
                                    ' last.
                                    While reader.Read()
                                        If reader("CHKTIME2").ToString <> "" Then
                                            ' Convert.ToDateTime parses with the current culture.
                                            ' Text that does not parse throws, and the outer Catch
                                            ' returns False before any visit is touched.
                                            ted = Convert.ToDateTime(reader("CHKTIME2").ToString.Trim)
                                        End If
                                    End While
                                End If
                                reader.Close()

                                sqldb.Close()
                            End If
                        End If

                        ' co is joined into the SQL text as the literal status written to every
                        ' closed visit.
                        Dim co As String = "OUT"
                        If strcon.Trim().Length > 0 Then
                            Dim sqldb As New SqlConnection(strcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                ' A CHKTIME2 of 18:00 yields a VISIT_OUT of 18:00 on the previous
                                ' day. If no CHKTIME2 was found, ted is still DateTime.MinValue
                                ' and subtracting a day throws, so neither table is updated and
                                ' the result is False.
                                ted = ted.AddDays(-1)
                                ' Only visits that began before today and still have no VISIT_OUT
                                ' (NULL or empty) are closed, so visits opened today stay open.
                                ' @today is sent as a date, so no text format has to agree.
                                Dim getData As String = "Update TBL_VISIT_HISTORY_A SET VISIT_OUT = @visitout,VISIT_STATUS='" & co & "' WHERE CAST(VISIT_IN AS DATE) < @today AND (VISIT_OUT IS NULL OR VISIT_OUT='')"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                ' CStr formats ted with the current culture, so VISIT_OUT is
                                ' stored as text in the local date format, not as a typed date.
                                cmd.Parameters.AddWithValue("@visitout", CStr(ted))
                                cmd.Parameters.AddWithValue("@today", Date.Today)
                                ' Closing any visit makes the result True.
                                Dim reader As SqlDataReader = cmd.ExecuteReader()
                                reader.Close()
                                sqldb.Close()
                                ' RecordsAffected can still be read after the reader and
                                ' connection are closed.
                                If reader.RecordsAffected > 0 Then CleanupHistory = True
                            End If
                        End If

                        ' The second table gets the same update over a fresh connection, using the
                        ' same ted and today values.
                        If strcon.Trim().Length > 0 Then
                            Dim sqldb As New SqlConnection(strcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                ' The table name has no database or schema prefix, so it resolves
                                ' in the Initial Catalog and the login's default schema.
                                Dim getData As String = "Update TBL_VISIT_HISTORY_E SET VISIT_OUT = @visitout,VISIT_STATUS='" & co & "' WHERE CAST(VISIT_IN AS DATE) < @today AND (VISIT_OUT IS NULL OR VISIT_OUT='')"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                cmd.Parameters.AddWithValue("@visitout", CStr(ted))
                                cmd.Parameters.AddWithValue("@today", Date.Today)
                                Dim reader As SqlDataReader = cmd.ExecuteReader()
                                reader.Close()
                                sqldb.Close()
                                ' This only ever sets True, so the result is True if either table
                                ' had a visit closed.
                                If reader.RecordsAffected > 0 Then CleanupHistory = True
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            ' Any exception, from the connection, the parse or either update, returns False. An
            ' update already committed by then is not undone.
            CleanupHistory = False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the SQL database has any row in datasync.provision_marker_dss. The "A"
    ''' backend always answers False.
    ''' </summary>
    Public Function IsMobileCustomer() As Boolean
        Try
            IsMobileCustomer = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                If dbtype.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If
                    ' The Access path is computed but no query runs; the answer for "A" is fixed
                    ' at False.
                    IsMobileCustomer = False
                ElseIf dbtype.Trim() = "S" Then
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim dbserver As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        Dim strcon As String
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If
                        If strcon.Trim().Length > 0 Then
                            Dim sqldb As New SqlConnection(strcon)
                            sqldb.Open()
                            ' The inner Try catches query errors, such as the datasync table being
                            ' absent, and leaves the result False. A failed Open sits outside it
                            ' and is handled by the outer Catch.
                            Try
                                If sqldb.State = ConnectionState.Open Then
                                    ' Only whether rows exist matters; the column values are never
                                    ' read.
                                    Dim getData As String = "Select * FROM datasync.provision_marker_dss"
                                    Dim cmd As New SqlCommand(getData, sqldb)
                                    Dim reader As SqlDataReader = cmd.ExecuteReader()
                                    If reader.HasRows Then
                                        IsMobileCustomer = True
                                    Else
                                        IsMobileCustomer = False
                                    End If
                                    reader.Close()
                                    sqldb.Close()
                                End If
                            Catch
                            End Try
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            IsMobileCustomer = False
        End Try
    End Function
    ''' <summary>
    ''' Sets EXP_DATE to DateTimePicker7's date on the Main form for every member whose RelID equals
    ''' fid. Returns True when at least one member row changed.
    ''' </summary>
    Public Function UpdateFamilyPass(ByVal frm As Main, fid As String) As Boolean
        Try
            UpdateFamilyPass = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                If dbtype.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If
                    If dbtype.Trim().Length > 0 Then
                        Dim accdb As New OleDbConnection
                        accdb.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbtype & """;Persist Security Info=False;"
                        accdb.Open()
                        If accdb.State = ConnectionState.Open Then
                            Dim getData As String = ""
                            ' fid is a String compared with a number, so VB converts it to a
                            ' number first. A fid of "12" passes, while "0" or a negative value
                            ' leaves the command text empty. Executing an empty command throws, so
                            ' the Catch returns False. Non-numeric text throws at this comparison.
                            If fid > 0 Then
                                getData = "Update TBL_MEMBERS Set EXP_DATE= ? WHERE RelID=?"
                            End If
                            Dim cmd As New OleDbCommand(getData, accdb)
                            ' OLE DB binds "?" markers by position, so the date must be added
                            ' before the RelID to match the order in the UPDATE.
                            cmd.Parameters.AddWithValue("?", frm.DateTimePicker7.Value.ToString("MM/dd/yyyy"))
                            cmd.Parameters.AddWithValue("?", fid)
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            ' One call can update several members sharing the RelID; any non-zero
                            ' count counts as success.
                            If rowsAffected > 0 Then UpdateFamilyPass = True
                            accdb.Close()
                        End If
                    Else
                    End If
                ElseIf dbtype.Trim() = "S" Then
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim sqlcon As String
                        Dim sqldb As SqlConnection
                        Dim dbserver As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If
                        If sqlcon.Trim().Length > 0 Then

                            sqldb = New SqlConnection(sqlcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                Dim getData As String = ""
                                ' The same fid rule applies as in the "A" branch.
                                If fid > 0 Then
                                    getData = "Update [" & dbserver & "].[dbo].[TBL_MEMBERS] Set EXP_DATE=@expdate WHERE RelID=@relid"
                                End If
                                Dim cmd As New SqlCommand(getData, sqldb)
                                ' The date is sent as "MM/dd/yyyy" text, so the server converts it
                                ' to EXP_DATE's type. Month and day order does not follow the
                                ' current culture.
                                cmd.Parameters.AddWithValue("@expdate", frm.DateTimePicker7.Value.ToString("MM/dd/yyyy"))
                                ' Here the parameters are matched by name, so their order does not
                                ' affect binding.
                                cmd.Parameters.AddWithValue("@relid", fid)
                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                                If rowsAffected > 0 Then UpdateFamilyPass = True
                                sqldb.Close()
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            UpdateFamilyPass = False
        End Try
    End Function
    ''' <summary>
    ''' Deletes every TBL_Members row whose RelID equals id. Returns True when at least one row was
    ''' removed.
    ''' </summary>
    Public Function DeleteFamily(id As String) As Boolean
        Try
            DeleteFamily = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                If dbtype.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If
                    If dbtype.Trim().Length > 0 Then
                        Dim accdb As New OleDbConnection
                        accdb.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbtype & """;Persist Security Info=False;"
                        accdb.Open()
                        If accdb.State = ConnectionState.Open Then
                            ' Several members can share one RelID, and all of them are removed by
                            ' this single statement.
                            Dim getData As String = "Delete From TBL_Members Where RelID=?"
                            Dim cmd As New OleDbCommand(getData, accdb)
                            ' id is passed as a string parameter, so matching a numeric RelID
                            ' relies on the provider converting the value.
                            cmd.Parameters.AddWithValue("?", id)
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            If rowsAffected > 0 Then
                                DeleteFamily = True
                            End If
                            accdb.Close()
                        End If
                    Else
                    End If
                ElseIf dbtype.Trim() = "S" Then
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim sqlcon As String
                        Dim sqldb As SqlConnection
                        Dim dbserver As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            sqlcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If
                        If sqlcon.Trim().Length > 0 Then
                            sqldb = New SqlConnection(sqlcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                Dim getData As String = "Delete From [" & dbserver & "].[dbo].[TBL_Members] Where RelID=@relid"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                cmd.Parameters.AddWithValue("@relid", id)
                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                                ' Zero rows deleted, such as for an unknown RelID, returns False
                                ' without any error.
                                If rowsAffected > 0 Then
                                    DeleteFamily = True
                                End If
                                sqldb.Close()
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            DeleteFamily = False
        End Try
    End Function
    ''' <summary>
    ''' Tells whether a column named fieldName exists in tableName. It reads the column list from a
    ''' one-row SELECT on either backend. Unlike the other functions here, errors are shown to the
    ''' user before False is returned.
    ''' </summary>
    Public Function CheckDB(tableName As String, fieldName As String) As Boolean
        Try
            CheckDB = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbtype As String = Common.Transform(My.Settings.dtkey, "123")
                If dbtype.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbtype = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dbtype = ""
                    End If
                    If dbtype.Trim().Length > 0 Then
                        Dim accdb As New OleDbConnection
                        accdb.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbtype & """;Persist Security Info=False;"
                        accdb.Open()
                        If accdb.State = ConnectionState.Open Then
                            Dim dt = New DataTable
                            ' tableName is joined into the SQL unbracketed, so a name that needs
                            ' quoting makes the query fail. The Catch below then shows the error
                            ' and returns False.
                            Dim sql As String = "Select TOP 1 * from " & tableName
                            Dim myAdapter As New OleDbDataAdapter(sql, accdb)
                            ' Fill adds the result columns even when the table has no rows, so an
                            ' empty table still gives a correct answer.
                            myAdapter.Fill(dt)
                            ' IndexOf returns -1 when no column of that name is in the filled
                            ' DataTable.
                            Dim ordinal As Integer = dt.Columns.IndexOf(fieldName)
                            If ordinal = -1 Then
                                CheckDB = False
                            Else
                                CheckDB = True
                            End If
                            dt.Dispose()
                            accdb.Close()
                        End If
                    End If
                ElseIf dbtype.Trim() = "S" Then
                    dbtype = Common.Transform(My.Settings.dpkey, "123")
                    If dbtype.Trim().Length > 0 Then
                        Dim dbserver As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            dbserver = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbserver = ""
                        End If
                        Dim dbuser As String = ""
                        Dim dbpwd As String = ""
                        Dim strcon As String
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    dbuser = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    dbpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                dbuser = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                dbpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            strcon = "Data Source=" & dbtype & ";Initial Catalog=" & dbserver & ";User ID=" & dbuser & ";Password=" & dbpwd
                        End If
                        If strcon.Trim().Length > 0 Then
                            Dim sqldb As New SqlConnection(strcon)
                            sqldb.Open()
                            If sqldb.State = ConnectionState.Open Then
                                ' Any closing bracket in tableName is doubled so it stays inside
                                ' the bracketed name. For example, "a]b" becomes [a]]b].
                                Dim getData As String = "SELECT TOP 1 * FROM [" & dbserver & "].[dbo].[" & tableName.Replace("]", "]]") & "]"
                                Dim cmd As New SqlCommand(getData, sqldb)
                                Dim reader2 As SqlDataReader = cmd.ExecuteReader()
                                ' GetSchemaTable returns one row per result column, with the
                                ' column's name in ColumnName. This works whether or not the table
                                ' has data.
                                For Each row2 As DataRow In reader2.GetSchemaTable().Rows
                                    Dim myfield As String = row2("ColumnName").ToString
                                    ' Both names are upper-cased, so "exp_date" matches
                                    ' "EXP_DATE". The loop stops at the first match.
                                    If myfield.ToUpper = fieldName.ToUpper Then
                                        CheckDB = True
                                        Exit For
                                    End If
                                Next
                                reader2.Close()
                                sqldb.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' This is the only function here that tells the user about a failure. The others
            ' return False silently.
            MessageBox.Show(String.Format("Error: {0}", ex.Message))
            CheckDB = False
        End Try
    End Function

End Module
