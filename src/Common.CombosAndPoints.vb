' Reads defaults, list values and point totals from the application's database and either writes
' them into the Main form's controls or returns them to callers. Each routine first passes the
' dtkey setting through Transform: "A" opens a database file through OLE DB at the path from
' dpkey, "S" connects to SQL Server with dpkey as the data source and dsvr as the catalog, and any
' other value does nothing. The other connection settings (dsvr, daun, dun, dpwd) also go through
' Transform before use. Every call opens and closes its own connection, so no connection is shared
' between routines.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Common
    ''' <summary>
    ''' Fills the track screen's classification, status, custom, expiry and list controls from
    ''' TBL_DEFAULTS and TBL_DEFAULTS_SM for the current wname. It then copies the resulting control
    ''' text into the module-level default fields. A flag other than 1 applies only the two custom
    ''' values, and the rest of the controls keep their current text.
    ''' </summary>
    Public Sub PopulateDefaultsForTrackScreen(obj As Main, Optional flag As Integer = 1)
        Try
            ' With no dtkey saved, nothing is read. Execution still falls through to the
            ' assignments after the Try block.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dkey As String = Transform(My.Settings.dtkey, "123")
                ' "A" selects the file-based OLE DB path. The file location comes from dpkey, and
                ' a blank dpkey leaves dkey empty so no connection is attempted.
                If dkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dkey = ""
                    End If
                    If dkey.Trim.Length > 0 Then
                        Dim dcon As OleDbConnection = New OleDbConnection
                        Using dcon
                        ' The path is wrapped in double quotes so a file location containing
                        ' spaces or semicolons stays one Data Source value.
                        dcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ChrW(34) & dkey & ChrW(34) & ";" & "Persist Security Info=False;"
                        dcon.Open()
                        If dcon.State = ConnectionState.Open Then
                            ' Rows are keyed by workstation name. A blank wname falls back to the
                            ' "Admin" row, so a machine without a name still gets defaults.
                            Dim loc As String = "Admin"
                            If wname.Trim.Length > 0 Then
                                loc = wname
                            End If
                            Dim sqlq As String = "SELECT * FROM TBL_DEFAULTS WHERE WNAME=?"
                            Dim dcmd As OleDbCommand = New OleDbCommand(sqlq, dcon)
                            ' OLE DB binds ? placeholders by position, so the "@wname" name is
                            ' only a label here. The same parameter is reused by the second query
                            ' below.
                            dcmd.Parameters.AddWithValue("@wname", loc)
                            Dim drd As OleDbDataReader = dcmd.ExecuteReader
                            If drd.HasRows Then
                                ' Every matching row overwrites the controls, so when several rows
                                ' share a WNAME the last one read wins.
                                While drd.Read
                                    ' Classification and status are applied only for flag = 1.
                                    If flag = 1 Then
                                        If drd("CLASSIFICATION").ToString.Trim.Length > 0 Then
                                            obj.ComboBox8.Text = drd("CLASSIFICATION").ToString
                                        End If
                                        If drd("STATUS").ToString.Trim.Length > 0 Then
                                            obj.ComboBox10.Text = drd("STATUS").ToString
                                        End If
                                    End If
                                    ' The custom values are applied whatever the flag is. Each
                                    ' value is also kept in c1def/c2def so later code can restore
                                    ' it, but only when the column is not blank.
                                    If drd("CUSTOM_1").ToString.Trim.Length > 0 Then
                                        obj.ComboBox3.Text = drd("CUSTOM_1").ToString
                                        c1def = drd("CUSTOM_1").ToString
                                    End If
                                    If drd("CUSTOM_2").ToString.Trim.Length > 0 Then
                                        obj.ComboBox4.Text = drd("CUSTOM_2").ToString
                                        c2def = drd("CUSTOM_2").ToString
                                    End If
                                    If flag = 1 Then
                                        ' B_OPTION picks how the expiry date in MaskedTextBox2 is
                                        ' built. A value that is not numeric makes CInt throw, and
                                        ' the Catch below ends all further loading.
                                        Select Case CInt(drd("B_OPTION").ToString)
                                            Case 1
                                                Dim dval As DateTime = DateTime.Now
                                                ' CUNIT is converted implicitly from text, so for
                                                ' example "6" becomes 6 and the expiry lands six
                                                ' months after the current moment, shown as
                                                ' MM/dd/yyyy. A non-numeric CUNIT throws and ends
                                                ' the load.
                                                Dim cnt As Integer = drd("CUNIT").ToString.Trim
                                                dval = dval.AddMonths(cnt)
                                                obj.MaskedTextBox2.Text = dval.ToString("MM/dd/yyyy")
                                            Case 2
                                                ' Options 2 and 3 both take a fixed date stored in
                                                ' EXPDATE and only reformat it. A blank or
                                                ' unparseable EXPDATE throws.
                                                obj.MaskedTextBox2.Text = Convert.ToDateTime(drd("EXPDATE").ToString.Trim).ToString("MM/dd/yyyy")
                                            Case 3
                                                obj.MaskedTextBox2.Text = Convert.ToDateTime(drd("EXPDATE").ToString.Trim).ToString("MM/dd/yyyy")
                                            Case 4
                                                ' Option 4 counts CUNIT in days instead of months,
                                                ' so a CUNIT of "30" gives a date thirty days after
                                                ' now.
                                                Dim dval As DateTime = DateTime.Now
                                                Dim cnt As Integer = drd("CUNIT").ToString.Trim
                                                dval = dval.AddDays(cnt)
                                                obj.MaskedTextBox2.Text = dval.ToString("MM/dd/yyyy")
                                            ' Any other option, including 0, gets a fixed
                                            ' far-future expiry.
                                            Case Else
                                                obj.MaskedTextBox2.Text = "12/31/2099"
                                        End Select
                                    End If
                                End While
                            End If
                            ' The reader must be closed before the same command and connection can
                            ' run another query.
                            drd.Close()
                            ' Only CommandText changes, so the wname parameter added above is
                            ' reused for this query.
                            sqlq = "SELECT LIST_1,LIST_2 FROM TBL_DEFAULTS_SM WHERE WNAME=?"
                            dcmd.CommandText = sqlq
                            drd = dcmd.ExecuteReader
                            If drd.HasRows Then
                                While drd.Read
                                    ' The list defaults, like classification and status, apply
                                    ' only when flag = 1.
                                    If flag = 1 Then
                                        If drd("LIST_1").ToString.Trim.Length > 0 Then
                                            obj.ComboBox5.Text = drd("LIST_1").ToString
                                        End If
                                        If drd("LIST_2").ToString.Trim.Length > 0 Then
                                            obj.ComboBox6.Text = drd("LIST_2").ToString
                                        End If
                                    End If
                                End While
                            End If
                            drd.Close()
                            dcon.Close()
                        End If
                        End Using
                    End If
                ElseIf dkey.Trim = "S" Then
                    ' "S" selects SQL Server. dpkey here is the server name and dsvr the database
                    ' name.
                    dkey = Transform(My.Settings.dpkey, "123")
                    If dkey.Trim.Length > 0 Then
                        Dim dsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dsvr = ""
                        End If
                        Dim duser As String = ""
                        Dim dpwd As String = ""
                        Dim con_str As String
                        ' A daun setting that Transform turns into exactly "yes" selects Windows
                        ' integrated authentication. Any other non-blank value falls through to a
                        ' SQL login built from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    duser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Transform(My.Settings.dpwd, "123")
                                End If
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                            End If
                        Else
                            ' A blank daun takes the same SQL-login path as a non-"yes" value. A
                            ' missing user name or password is left as an empty string.
                            If My.Settings.dun.Trim.Length > 0 Then
                                duser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Transform(My.Settings.dpwd, "123")
                            End If
                            con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                        End If
                        ' The connection string always contains its literal keywords, so this
                        ' check passes whenever a branch above built it.
                        If con_str.Trim.Length > 0 Then
                            Dim dcon As SqlConnection = New SqlConnection(con_str)
                            Using dcon
                            dcon.Open()
                            If dcon.State = ConnectionState.Open Then
                                Dim loc As String = "Admin"
                                If wname.Trim.Length > 0 Then
                                    loc = wname
                                End If
                                ' The table is addressed by a three-part name using the configured
                                ' catalog, so the query targets dsvr even if the login's default
                                ' database differs.
                                Dim sqlq As String = "SELECT * FROM [" & dsvr & "].[dbo].[TBL_DEFAULTS] WHERE WNAME=@wname"
                                Dim dcmd As SqlCommand = New SqlCommand(sqlq, dcon)
                                ' SqlClient binds by name, so "@wname" here must match the
                                ' placeholder in both queries run on this command.
                                dcmd.Parameters.AddWithValue("@wname", loc)
                                Dim drd As SqlDataReader = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    ' As in the file branch, the last matching row wins for every
                                    ' control it sets.
                                    While drd.Read
                                        If flag = 1 Then
                                            If drd("CLASSIFICATION").ToString.Trim.Length > 0 Then
                                                obj.ComboBox8.Text = drd("CLASSIFICATION").ToString
                                            End If
                                            If drd("STATUS").ToString.Trim.Length > 0 Then
                                                obj.ComboBox10.Text = drd("STATUS").ToString
                                            End If
                                        End If
                                        If drd("CUSTOM_1").ToString.Trim.Length > 0 Then
                                            obj.ComboBox3.Text = drd("CUSTOM_1").ToString
                                            c1def = drd("CUSTOM_1").ToString
                                        End If
                                        If drd("CUSTOM_2").ToString.Trim.Length > 0 Then
                                            obj.ComboBox4.Text = drd("CUSTOM_2").ToString
                                            c2def = drd("CUSTOM_2").ToString
                                        End If
                                        If flag = 1 Then
                                            ' The expiry rules are the same as the OLE DB branch:
                                            ' options 1 and 4 add CUNIT months or days to now,
                                            ' options 2 and 3 reformat EXPDATE, and anything else
                                            ' gets the fixed far-future date.
                                            Select Case CInt(drd("B_OPTION").ToString)
                                                Case 1
                                                    Dim dval As DateTime = DateTime.Now
                                                    Dim cnt As Integer = drd("CUNIT").ToString.Trim
                                                    dval = dval.AddMonths(cnt)
                                                    obj.MaskedTextBox2.Text = dval.ToString("MM/dd/yyyy")
                                                Case 2
                                                    obj.MaskedTextBox2.Text = Convert.ToDateTime(drd("EXPDATE").ToString.Trim).ToString("MM/dd/yyyy")
                                                Case 3
                                                    obj.MaskedTextBox2.Text = Convert.ToDateTime(drd("EXPDATE").ToString.Trim).ToString("MM/dd/yyyy")
                                                Case 4
                                                    Dim dval As DateTime = DateTime.Now
                                                    Dim cnt As Integer = drd("CUNIT").ToString.Trim
                                                    dval = dval.AddDays(cnt)
                                                    obj.MaskedTextBox2.Text = dval.ToString("MM/dd/yyyy")
                                                Case Else
                                                    obj.MaskedTextBox2.Text = "12/31/2099"
                                            End Select
                                        End If
                                    End While
                                End If
                                ' The first reader is closed before the command is re-executed for
                                ' the list defaults.
                                drd.Close()
                                ' This second query keeps the wname parameter already bound to
                                ' dcmd.
                                sqlq = "SELECT LIST_1,LIST_2 FROM [" & dsvr & "].[dbo].[TBL_DEFAULTS_SM] WHERE WNAME=@wname"
                                dcmd.CommandText = sqlq
                                drd = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    While drd.Read
                                        If flag = 1 Then
                                            If drd("LIST_1").ToString.Trim.Length > 0 Then
                                                obj.ComboBox5.Text = drd("LIST_1").ToString
                                            End If
                                            If drd("LIST_2").ToString.Trim.Length > 0 Then
                                                obj.ComboBox6.Text = drd("LIST_2").ToString
                                            End If
                                        End If
                                    End While
                                End If
                                drd.Close()
                                dcon.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        ' These assignments run whether loading succeeded, was skipped or was cut short by an
        ' exception. They record whatever the controls show at this point, so defaults from before
        ' the call survive when the database was not reached.
        ClassDef = obj.ComboBox8.Text
        StatusDef = obj.ComboBox10.Text
        Act1Def = obj.ComboBox3.Text
        Act2Def = obj.ComboBox4.Text
        ExpDef = obj.MaskedTextBox2.Text
        List1Def = obj.ComboBox5.Text
        List2Def = obj.ComboBox6.Text
    End Sub
    ''' <summary>
    ''' Replaces a ComboBox's items with every value of column fld in table tbl, converted to text
    ''' in reader order. Any failure is swallowed, which can leave the combo cleared but unfilled.
    ''' </summary>
    Public Sub PopulateCombo(ByVal tbl As String, ByVal fld As String, ByVal cmb As ComboBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dkey As String = Transform(My.Settings.dtkey, "123")
                If dkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dkey = ""
                    End If
                    If dkey.Trim.Length > 0 Then
                        ' ComboBox64 is never cleared, so each call appends to its existing items.
                        ' Every other combo is emptied before the connection is opened.
                        If cmb.Name <> "ComboBox64" Then
                            cmb.Items.Clear()
                        End If
                        Dim dcon As OleDbConnection = New OleDbConnection
                        dcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ChrW(34) & dkey & ChrW(34) & ";" & "Persist Security Info=False;"
                        dcon.Open()
                        If dcon.State = ConnectionState.Open Then
                            ' Table and column names are joined straight into the SQL text. They
                            ' must be valid identifiers for the target database.
                            Dim sqlq As String = "SELECT " & fld & " FROM " & tbl
                            Dim dcmd As OleDbCommand = New OleDbCommand(sqlq, dcon)
                            Dim drd As OleDbDataReader = dcmd.ExecuteReader
                            If drd.HasRows Then
                                While drd.Read
                                    ' Values are looked up by the same name passed in fld, so fld
                                    ' must be a single column name rather than an expression with
                                    ' an alias. Null values become empty strings.
                                    cmb.Items.Add(drd(fld).ToString)
                                End While
                            End If
                            drd.Close()
                            dcon.Close()
                        End If
                    End If
                ElseIf dkey.Trim = "S" Then
                    dkey = Transform(My.Settings.dpkey, "123")
                    If dkey.Trim.Length > 0 Then
                        Dim dsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dsvr = ""
                        End If
                        Dim duser As String = ""
                        Dim dpwd As String = ""
                        Dim con_str As String
                        ' Authentication is chosen exactly as in PopulateDefaultsForTrackScreen:
                        ' integrated security for "yes", otherwise a SQL login from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    duser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Transform(My.Settings.dpwd, "123")
                                End If
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                duser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Transform(My.Settings.dpwd, "123")
                            End If
                            con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                        End If

                        If con_str.Trim.Length > 0 Then
                            ' In the SQL Server branch the clearing happens only after the
                            ' connection string is built. ComboBox64 is again left to accumulate.
                            If cmb.Name <> "ComboBox64" Then
                                cmb.Items.Clear()
                            End If
                            Dim dcon As SqlConnection = New SqlConnection(con_str)
                            dcon.Open()
                            If dcon.State = ConnectionState.Open Then
                                ' The table name is bracketed and qualified with the configured
                                ' catalog and dbo schema. The column list is not bracketed.
                                Dim sqlq As String = "SELECT " & fld & " FROM [" & dsvr & "].[dbo].[" & tbl & "]"
                                Dim dcmd As SqlCommand = New SqlCommand(sqlq, dcon)
                                Dim drd As SqlDataReader = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    While drd.Read
                                        cmb.Items.Add(drd(fld).ToString)
                                    End While
                                End If
                                drd.Close()
                                dcon.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Works like PopulateCombo but puts an empty first item in the list so a report filter can be
    ''' left unset.
    ''' </summary>
    Public Sub PopulateReportCombo(ByVal tbl As String, ByVal fld As String, ByVal cmb As ComboBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dkey As String = Transform(My.Settings.dtkey, "123")
                If dkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dkey = ""
                    End If
                    If dkey.Trim.Length > 0 Then
                        ' ComboBox24 is neither cleared nor given the leading blank. Every other
                        ' combo restarts with an empty string at index 0, followed by the table
                        ' values.
                        If cmb.Name <> "ComboBox24" Then
                            cmb.Items.Clear()
                            cmb.Items.Add("")
                        End If
                        Dim dcon As OleDbConnection = New OleDbConnection
                        dcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ChrW(34) & dkey & ChrW(34) & ";" & "Persist Security Info=False;"
                        dcon.Open()
                        If dcon.State = ConnectionState.Open Then
                            ' The query is built as in PopulateCombo, so fld and tbl must be plain
                            ' names the database accepts.
                            Dim sqlq As String = "SELECT " & fld & " FROM " & tbl
                            Dim dcmd As OleDbCommand = New OleDbCommand(sqlq, dcon)
                            Dim drd As OleDbDataReader = dcmd.ExecuteReader
                            If drd.HasRows Then
                                While drd.Read
                                    cmb.Items.Add(drd(fld).ToString)
                                End While
                            End If
                            drd.Close()
                            dcon.Close()
                        End If
                    End If
                ElseIf dkey.Trim = "S" Then
                    dkey = Transform(My.Settings.dpkey, "123")
                    If dkey.Trim.Length > 0 Then
                        Dim dsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dsvr = ""
                        End If
                        Dim duser As String = ""
                        Dim dpwd As String = ""
                        Dim con_str As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' The authentication choice matches the other routines in this module.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    duser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Transform(My.Settings.dpwd, "123")
                                End If
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                duser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Transform(My.Settings.dpwd, "123")
                            End If
                            con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                        End If

                        If con_str.Trim.Length > 0 Then
                            ' The SQL Server path clears and seeds the blank item only once a
                            ' connection string exists, keeping ComboBox24 untouched.
                            If cmb.Name <> "ComboBox24" Then
                                cmb.Items.Clear()
                                cmb.Items.Add("")
                            End If
                            Dim dcon As SqlConnection = New SqlConnection(con_str)
                            dcon.Open()
                            If dcon.State = ConnectionState.Open Then
                                ' The configured catalog and dbo schema qualify the table, as in
                                ' PopulateCombo.
                                Dim sqlq As String = "SELECT " & fld & " FROM [" & dsvr & "].[dbo].[" & tbl & "]"
                                Dim dcmd As SqlCommand = New SqlCommand(sqlq, dcon)
                                Dim drd As SqlDataReader = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    While drd.Read
                                        cmb.Items.Add(drd(fld).ToString)
                                    End While
                                End If
                                drd.Close()
                                dcon.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns the POINTS value from table tbl for the row whose CUSTOM_VAL equals fld, as a
    ''' string. Despite its name, fld is the value matched, not a column.
    ''' </summary>
    Public Function GetPoint(ByVal tbl As String, ByVal fld As String) As String
        Try
            ' "0" is the result when dtkey is empty or unrecognised, the connection does not open,
            ' or no row matches.
            GetPoint = "0"
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dkey As String = Transform(My.Settings.dtkey, "123")
                If dkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dkey = ""
                    End If
                    If dkey.Trim.Length > 0 Then
                        Dim dcon As OleDbConnection = New OleDbConnection
                        dcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ChrW(34) & dkey & ChrW(34) & ";" & "Persist Security Info=False;"
                        dcon.Open()
                        If dcon.State = ConnectionState.Open Then
                            Dim sqlq As String = "SELECT POINTS FROM " & tbl & " WHERE CUSTOM_VAL=?"
                            Dim dcmd As OleDbCommand = New OleDbCommand(sqlq, dcon)
                            ' The lookup value is passed as a parameter, so only the table name is
                            ' joined into the SQL text.
                            dcmd.Parameters.AddWithValue("@val", fld)
                            Dim drd As OleDbDataReader = dcmd.ExecuteReader
                            If drd.HasRows Then
                                While drd.Read
                                    ' With duplicate CUSTOM_VAL rows the last one read is
                                    ' returned. A null POINTS gives an empty string rather than
                                    ' "0".
                                    GetPoint = drd("POINTS").ToString
                                End While
                            End If
                            drd.Close()
                            dcon.Close()
                        End If
                    End If
                ElseIf dkey.Trim = "S" Then
                    dkey = Transform(My.Settings.dpkey, "123")
                    If dkey.Trim.Length > 0 Then
                        Dim dsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dsvr = ""
                        End If
                        Dim duser As String = ""
                        Dim dpwd As String = ""
                        Dim con_str As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' The connection string is built the same way as in the routines
                            ' above.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    duser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Transform(My.Settings.dpwd, "123")
                                End If
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                duser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Transform(My.Settings.dpwd, "123")
                            End If
                            con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                        End If

                        If con_str.Trim.Length > 0 Then
                            Dim dcon As SqlConnection = New SqlConnection(con_str)
                            dcon.Open()
                            If dcon.State = ConnectionState.Open Then
                                ' The table is qualified with the configured catalog, and the
                                ' value is bound by the name @val.
                                Dim sqlq As String = "SELECT POINTS FROM [" & dsvr & "].[dbo].[" & tbl & "] WHERE CUSTOM_VAL=@val"
                                Dim dcmd As SqlCommand = New SqlCommand(sqlq, dcon)
                                dcmd.Parameters.AddWithValue("@val", fld)
                                Dim drd As SqlDataReader = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    While drd.Read
                                        GetPoint = drd("POINTS").ToString
                                    End While
                                End If
                                drd.Close()
                                dcon.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as a bad table name or a failed connection, yields "0" instead
            ' of propagating.
            GetPoint = "0"
        End Try
    End Function
    ''' <summary>
    ''' Returns the POINTS total stored for one member in TBL_MEMBERS_SM, as a string, with "0" for
    ''' a blank id, no match or any error.
    ''' </summary>
    Public Function GetMPoint(ByVal id As String) As String
        Try
            GetMPoint = "0"
            ' A blank or whitespace id returns "0" at once without touching the database.
            If id.Trim.Length = 0 Then
                Exit Function
            End If
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dkey As String = Transform(My.Settings.dtkey, "123")
                If dkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dkey = ""
                    End If
                    If dkey.Trim.Length > 0 Then
                        Dim dcon As OleDbConnection = New OleDbConnection
                        Using dcon
                        dcon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ChrW(34) & dkey & ChrW(34) & ";" & "Persist Security Info=False;"
                        dcon.Open()
                        If dcon.State = ConnectionState.Open Then
                            Dim sqlq As String = "SELECT POINTS FROM TBL_MEMBERS_SM WHERE MEMBER_ID=?"
                            Dim dcmd As OleDbCommand = New OleDbCommand(sqlq, dcon)
                            ' The id is converted with CLng, so the column is matched as a 64-bit
                            ' number. A non-numeric id such as "A12" throws and ends in the Catch
                            ' with "0".
                            dcmd.Parameters.AddWithValue("@mid", CLng(id))
                            Dim drd As OleDbDataReader = dcmd.ExecuteReader
                            If drd.HasRows Then
                                While drd.Read
                                    ' If several rows share a MEMBER_ID, the last one read wins.
                                    GetMPoint = drd("POINTS").ToString
                                End While
                            End If
                            drd.Close()
                            dcon.Close()
                        End If
                        End Using
                    End If
                ElseIf dkey.Trim = "S" Then
                    dkey = Transform(My.Settings.dpkey, "123")
                    If dkey.Trim.Length > 0 Then
                        Dim dsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dsvr = ""
                        End If
                        Dim duser As String = ""
                        Dim dpwd As String = ""
                        Dim con_str As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' The authentication choice is identical to the other lookups: "yes"
                            ' means integrated security, otherwise dun and dpwd form a SQL login.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    duser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Transform(My.Settings.dpwd, "123")
                                End If
                                con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                duser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Transform(My.Settings.dpwd, "123")
                            End If
                            con_str = "Data Source=" & dkey & ";Initial Catalog=" & dsvr & ";User ID=" & duser & ";Password=" & dpwd
                        End If

                        If con_str.Trim.Length > 0 Then
                            Dim dcon As SqlConnection = New SqlConnection(con_str)
                            Using dcon
                            dcon.Open()
                            If dcon.State = ConnectionState.Open Then
                                Dim sqlq As String = "SELECT POINTS FROM [" & dsvr & "].[dbo].[TBL_MEMBERS_SM] WHERE MEMBER_ID=@mid"
                                Dim dcmd As SqlCommand = New SqlCommand(sqlq, dcon)
                                ' The same CLng conversion applies on SQL Server, so ids that
                                ' overflow a Long also fall to the Catch.
                                dcmd.Parameters.AddWithValue("@mid", CLng(id))
                                Dim drd As SqlDataReader = dcmd.ExecuteReader
                                If drd.HasRows Then
                                    While drd.Read
                                        GetMPoint = drd("POINTS").ToString
                                    End While
                                End If
                                drd.Close()
                                dcon.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures of any kind report zero points rather than raising to the caller.
            GetMPoint = "0"
        End Try
    End Function

End Module
