Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports RawInput
Imports System.IO.Ports

Partial Module Common

    ''' <summary>
    ''' Returns every row of TBL_WORKSTATION as a DataTable, reading from the OLE DB (ACE) database
    ''' or from SQL Server depending on the dtkey setting. A blank dtkey, a backend tag other than
    ''' "A" or "S", a blank data source, a table with no rows, or any exception all give Nothing.
    ''' Callers therefore cannot tell an empty table from a failure.
    ''' </summary>
    Public Function QueryWorkstation() As DataTable
        Try
            ' Assigning Nothing first means every branch that falls through without querying still
            ' returns Nothing.
            QueryWorkstation = Nothing

            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' Ans first holds the transformed dtkey, which picks the backend. Only the trimmed
                ' values "A" (ACE file) and "S" (SqlClient) are handled. Ans is then reused to
                ' hold the transformed dpkey, which becomes the Data Source.
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    ' A blank dpkey leaves Ans empty, so the check below skips the connection and
                    ' the function returns the initial Nothing.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    If Ans.Trim.Length > 0 Then
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ' The data source is wrapped in Chr(34) double quotes, so a file path
                        ' containing spaces or semicolons stays a single Data Source value in the
                        ' connection string.
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ' Open throws on failure rather than returning, so a missing or locked
                        ' file lands in the outer Catch. The State check that follows only guards
                        ' the query.
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            Dim Query As String = "SELECT * FROM TBL_WORKSTATION"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            Dim mydr As OleDbDataReader = sqlcmd.ExecuteReader
                            ' An empty result is reported as Nothing rather than an empty
                            ' DataTable, so callers see the same value as on an error.
                            If mydr.HasRows Then
                                Dim mydt As DataTable = New DataTable
                                Try
                                    ' Load consumes the whole reader. If it fails, the inner Catch
                                    ' sets Nothing but execution still reaches the Close calls
                                    ' below.
                                    mydt.Load(mydr)
                                    QueryWorkstation = mydt
                                Catch
                                    QueryWorkstation = Nothing
                                End Try
                            Else
                                QueryWorkstation = Nothing
                            End If
                            ' The reader is closed before its connection. The connection stays
                            ' busy while a reader is open on it.
                            mydr.Close()
                            ACcon.Close()
                        Else
                            QueryWorkstation = Nothing
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' In the SqlClient branch the transformed dpkey is the server name. Unlike the
                    ' ACE branch, it is transformed without a blank check first.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            ' DBs, taken from dsvr, is used twice: as Initial Catalog and as the
                            ' bracketed database prefix in the query. A blank dsvr leaves both
                            ' empty.
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        ' User and Pass default to empty, so a blank dun or dpwd produces "User
                        ' ID=;" or "Password=" with no value.
                        Dim User As String = ""
                        Dim Pass As String = ""

                        ' Only when daun is non-blank and transforms to exactly "yes" is Windows
                        ' authentication (SSPI) used. Any other value, or a blank daun, falls back
                        ' to SQL login with the transformed dun and dpwd. The two SQL-login
                        ' branches build the identical string.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        'Open Connection
                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' The table is fully qualified as database, dbo schema and table.
                                ' For example, DBs "Sample" gives SELECT * FROM
                                ' [Sample].[dbo].[TBL_WORKSTATION].
                                Dim Query As String = "SELECT * FROM [" & DBs & "].[dbo].[TBL_WORKSTATION]"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                Dim mydr As SqlDataReader = sqlcmd.ExecuteReader
                                ' As in the ACE branch, no rows gives Nothing rather than an empty
                                ' table.
                                If mydr.HasRows Then
                                    'Create DataTable
                                    Dim mydt As DataTable = New DataTable
                                    Try
                                        mydt.Load(mydr)
                                        QueryWorkstation = mydt
                                    Catch
                                        QueryWorkstation = Nothing
                                    End Try
                                Else
                                    QueryWorkstation = Nothing
                                End If

                                ' The reader is closed before the connection for the same reason
                                ' as in the ACE branch.
                                mydr.Close()
                                Scon.Close()
                            Else
                                QueryWorkstation = Nothing
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
            ' The outer Catch covers reading settings, Transform, opening the connection and
            ' executing the command. All of these yield Nothing.
            QueryWorkstation = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets column fld to txt on the row of table tbl whose ID equals id. It uses the same backend
    ''' selection and connection building as QueryWorkstation. Nothing is returned and every
    ''' exception is swallowed, so callers cannot learn whether any row matched or whether the write
    ''' failed.
    ''' </summary>
    Public Sub UpdateLogin(ByVal tbl As String, ByVal fld As String, ByVal txt As String, ByVal id As String)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' A blank dtkey, or a tag other than "A" or "S", means no connection is opened and
                ' the sub does nothing.
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    If Ans.Trim.Length > 0 Then
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ' The ACE connection string matches the one in QueryWorkstation, so both
                        ' methods open the same file.
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            ' tbl and fld are joined into the SQL text because identifiers cannot
                            ' be parameters, while txt and id are passed as values. OLE DB binds ?
                            ' markers by position, not by name.
                            Dim Query As String = "Update " & tbl & " Set " & fld & "=? WHERE ID=?"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            ' The parameters must be added in the order of the ? markers: txt for
                            ' the SET value first, then id for the WHERE. The "@txt" and "@id"
                            ' names are not used for matching here.
                            sqlcmd.Parameters.AddWithValue("@txt", txt)
                            sqlcmd.Parameters.AddWithValue("@id", id)
                            ' The affected-row count is discarded, so an id with no matching row
                            ' passes silently.
                            sqlcmd.ExecuteNonQuery()

                            ACcon.Close()
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' From here the SqlClient connection string is built exactly as in
                    ' QueryWorkstation: dpkey gives the server, dsvr the catalog, and daun chooses
                    ' SSPI or SQL login.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        Dim User As String = ""
                        Dim Pass As String = ""

                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' In this form tbl is bracketed and prefixed with the database and
                                ' dbo schema, while fld is inserted bare. SqlClient binds @txt and
                                ' @id by name, so their add order does not matter here.
                                Dim Query As String = "Update [" & DBs & "].[dbo].[" & tbl & "] Set " & fld & "=@txt WHERE ID=@id"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                sqlcmd.Parameters.AddWithValue("@txt", txt)
                                sqlcmd.Parameters.AddWithValue("@id", id)
                                ' The result count is ignored, as in the ACE branch.
                                sqlcmd.ExecuteNonQuery()

                                Scon.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row into table tbl, giving only the single column fld the value txt. It selects
    ''' the backend and builds the connection like the other methods. All errors are swallowed and
    ''' no result is reported.
    ''' </summary>
    Public Sub InsertLogin(ByVal tbl As String, ByVal fld As String, ByVal txt As String)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    ' With a blank data source the insert is skipped without any signal to the
                    ' caller.
                    If Ans.Trim.Length > 0 Then
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            ' There is one ? placeholder, filled by the single txt parameter
                            ' below. tbl and fld are concatenated into the SQL text as they are.
                            Dim Query As String = "Insert Into " & tbl & "(" & fld & ") Values(?)"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            sqlcmd.Parameters.AddWithValue("@txt", txt)
                            sqlcmd.ExecuteNonQuery()

                            ACcon.Close()
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' The SqlClient connection is built from dpkey, dsvr, daun, dun and dpwd, as
                    ' in the methods above.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        Dim User As String = ""
                        Dim Pass As String = ""

                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' Here the table is qualified as [DBs].[dbo].[tbl], and the value
                                ' is bound by the name @txt.
                                Dim Query As String = "Insert Into [" & DBs & "].[dbo].[" & tbl & "] (" & fld & ") Values(@txt)"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                sqlcmd.Parameters.AddWithValue("@txt", txt)
                                ' The insert count is not checked, so callers get no confirmation
                                ' that a row was written.
                                sqlcmd.ExecuteNonQuery()

                                Scon.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes four permission flags and a password, taken from controls on a Main form, into the
    ''' row of table tbl whose WNAME matches TextBox37's text. It returns True only when
    ''' ExecuteNonQuery reports at least one affected row. No match, a blank or unknown backend
    ''' setting, or any exception gives False.
    ''' </summary>
    Public Function UpdateWrkStn(ByVal tbl As String, ByVal obj As Main) As Boolean
        Try
            ' Starting at False covers every path that does not reach a successful update.
            UpdateWrkStn = False

            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    If Ans.Trim.Length > 0 Then
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            ' Convert.ToInt16 turns each Checked value into 1 or 0, concatenated
                            ' as literals. The mapping is CheckBox9 to DADMIN, CheckBox17 to
                            ' DIMPEXP, CheckBox10 to DREPORTS and CheckBox8 to DALL. For example,
                            ' only CheckBox9 checked gives "DADMIN=1,DIMPEXP=0,DREPORTS=0,DALL=0".
                            Dim Query As String = "Update " & tbl & " Set DADMIN=" & Convert.ToInt16(obj.CheckBox9.Checked) & ",DIMPEXP=" & Convert.ToInt16(obj.CheckBox17.Checked) & ",DREPORTS=" & Convert.ToInt16(obj.CheckBox10.Checked) & ",DALL=" & Convert.ToInt16(obj.CheckBox8.Checked) & ",WPASS=? WHERE WNAME=?"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            ' The password must be added before the workstation name because the ?
                            ' markers are bound by position: WPASS comes first in the SET, and
                            ' WNAME is in the WHERE.
                            sqlcmd.Parameters.AddWithValue("@WPASS", obj.TextBox39.Text)
                            sqlcmd.Parameters.AddWithValue("@WNAME", obj.TextBox37.Text)
                            ' ExecuteNonQuery returns the number of rows updated. If WNAME is not
                            ' unique, several rows change and the result is still True.
                            Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                            If ctr > 0 Then
                                UpdateWrkStn = True
                            End If

                            ACcon.Close()
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' The SqlClient connection string is assembled from the settings in the same
                    ' way as in QueryWorkstation.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        Dim User As String = ""
                        Dim Pass As String = ""

                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' This is the same flag mapping as the ACE query. Here the
                                ' password and name go through the named parameters @WPASS and
                                ' @WNAME, and the table is qualified with DBs and dbo.
                                Dim Query As String = "Update [" & DBs & "].[dbo].[" & tbl & "] Set DADMIN=" & Convert.ToInt16(obj.CheckBox9.Checked) & ",DIMPEXP=" & Convert.ToInt16(obj.CheckBox17.Checked) & ",DREPORTS=" & Convert.ToInt16(obj.CheckBox10.Checked) & ",DALL=" & Convert.ToInt16(obj.CheckBox8.Checked) & ",WPASS=@WPASS WHERE WNAME=@WNAME"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                sqlcmd.Parameters.AddWithValue("@WPASS", obj.TextBox39.Text)
                                sqlcmd.Parameters.AddWithValue("@WNAME", obj.TextBox37.Text)
                                Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                                ' Only a positive affected-row count sets True. Zero leaves the
                                ' initial False.
                                If ctr > 0 Then
                                    UpdateWrkStn = True
                                End If

                                Scon.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
            ' Any exception, including a failed Open, reports False.
            UpdateWrkStn = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every row of the V visit-history table with no filter. It returns True only when at
    ''' least one row was removed, so an already empty table returns False, the same as an error or
    ''' a missing backend setting.
    ''' </summary>
    Public Function DeleteVioHistory() As Boolean
        Try
            DeleteVioHistory = False

            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    If Ans.Trim.Length > 0 Then
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            ' "Delete * From" is the Access form of the statement. The SQL Server
                            ' query below uses plain "Delete From".
                            Dim Query As String = "Delete * From TBL_Visit_history_V"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            ' The count is the number of rows deleted. For example, 0 on an empty
                            ' table makes the method return False even though nothing failed.
                            Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                            If ctr > 0 Then
                                DeleteVioHistory = True
                            Else
                                DeleteVioHistory = False
                            End If

                            ACcon.Close()
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' The SqlClient connection is built from the same settings as in the methods
                    ' above.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        Dim User As String = ""
                        Dim Pass As String = ""

                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' The table is qualified with DBs and the dbo schema, and is
                                ' written here in upper case.
                                Dim Query As String = "Delete From [" & DBs & "].[dbo].[TBL_VISIT_HISTORY_V]"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                ' On SQL Server the same count rule decides the result: one or
                                ' more deleted rows gives True.
                                Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                                If ctr > 0 Then
                                    DeleteVioHistory = True
                                Else
                                    DeleteVioHistory = False
                                End If

                                Scon.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
            ' Exceptions from the settings, the connection or the delete all give False.
            DeleteVioHistory = False
        End Try
    End Function

    ''' <summary>
    ''' Closes every visit in TBL_VISIT_HISTORY_A that has no VISIT_OUT by stamping it with the
    ''' current time and the status "OUT". It returns True when at least one visit was updated. No
    ''' open visits, an unknown backend setting, or an exception gives False.
    ''' </summary>
    Public Function CheckOutEveryone() As Boolean
        Try
            CheckOutEveryone = False

            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim Ans As String = Transform(My.Settings.dtkey, "123")
                If Ans.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        Ans = Transform(My.Settings.dpkey, "123")
                    Else
                        Ans = ""
                    End If

                    If Ans.Trim.Length > 0 Then
                        ' The status is fixed to "OUT" and inserted as a literal into the query.
                        Dim Stat As String = "OUT"
                        'Open Connection
                        Dim ACcon As OleDbConnection = New OleDbConnection
                        ACcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & Ans & Chr(34) & ";Persist Security Info=False;"
                        ACcon.Open()
                        If ACcon.State = ConnectionState.Open Then
                            ' Date.Now.ToString uses the current culture's format, and the result
                            ' is quoted into the SQL as text, so VISIT_OUT receives that
                            ' culture-formatted string. In this ACE form only rows whose VISIT_OUT
                            ' equals the empty string are matched. Rows holding Null are not
                            ' touched.
                            Dim Query As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Date.Now.ToString & "',VISIT_STATUS='" & Stat & "' WHERE VISIT_OUT = ''"
                            Dim sqlcmd As OleDbCommand = New OleDbCommand(Query, ACcon)
                            ' The count is the number of visits closed. For example, three open
                            ' visits give 3 and a result of True, while none gives 0 and False.
                            Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                            If ctr > 0 Then
                                CheckOutEveryone = True
                            End If

                            ACcon.Close()
                        End If
                    Else

                    End If
                ElseIf Ans.Trim = "S" Then
                    ' The SqlClient connection is built from dpkey, dsvr, daun, dun and dpwd as in
                    ' the other methods.
                    Ans = Transform(My.Settings.dpkey, "123")
                    If Ans.Trim.Length > 0 Then
                        Dim constr As String
                        Dim Scon As SqlConnection
                        Dim DBs As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            DBs = Transform(My.Settings.dsvr, "123")
                        Else
                            DBs = ""
                        End If
                        Dim User As String = ""
                        Dim Pass As String = ""

                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    User = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    Pass = Transform(My.Settings.dpwd, "123")
                                End If
                                constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                User = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                Pass = Transform(My.Settings.dpwd, "123")
                            End If
                            constr = "Data Source=" & Ans & ";Initial Catalog=" & DBs & ";User ID=" & User & ";Password=" & Pass
                        End If

                        ' Stat is declared here, outside the connection check, with the same fixed
                        ' "OUT" value as the ACE branch.
                        Dim Stat As String = "OUT"
                        If constr.Trim.Length > 0 Then
                            Scon = New SqlConnection(constr)
                            Scon.Open()
                            If Scon.State = ConnectionState.Open Then
                                ' Unlike the ACE query, this filter matches both NULL and empty
                                ' VISIT_OUT values. The time is embedded as a culture-formatted
                                ' string literal in the same way.
                                Dim Query As String = "Update [" & DBs & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Date.Now.ToString & "',VISIT_STATUS='" & Stat & "' WHERE (VISIT_OUT IS NULL or VISIT_OUT = '')"
                                Dim sqlcmd As SqlCommand = New SqlCommand(Query, Scon)
                                Dim ctr As Integer = sqlcmd.ExecuteNonQuery

                                ' A positive row count sets True. Zero leaves the initial False.
                                If ctr > 0 Then
                                    CheckOutEveryone = True
                                End If

                                Scon.Close()
                            End If
                        End If
                    Else

                    End If
                End If
            End If
        Catch
            ' Any exception reports False, even if some rows were updated before it was raised.
            CheckOutEveryone = False
        End Try
    End Function

End Module
