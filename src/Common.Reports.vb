' Loads report data from whichever backend the settings select: a database file opened through the
' ACE OLE DB provider when the transformed dtkey is "A", or a SQL Server database when it is "S".
' Each method repeats the same setup, reading dtkey and dpkey (and, on the SQL Server path, dsvr,
' daun, dun and dpwd) from My.Settings, passing each through Transform and building a connection
' string before opening a fresh connection for its own queries. RetrieveReportLabelsAndValues
' writes captions and drop-down lists straight onto a Main form, while PopulateReport,
' SearchTrackByAuxId and QueryLogin hand back a DataTable. Every method swallows exceptions, and
' the three functions then return Nothing, the same value they return when no rows match, so
' callers must test for Nothing rather than for an empty table.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Common



    ''' <summary>
    ''' Fills the report controls of the given Main form in a fixed order: four captions from
    ''' TBL_LABEL_TEXT, two from TBL_LABEL_TEXT_SM, seven lookup combos from single-column tables,
    ''' then three more combos through PopulateReportCombo and RetrieveTypes. Both branches run the
    ''' same queries and differ only in connection setup and catalog-prefixed table names. The empty
    ''' Catch stops the sequence where a failure happens, so controls filled before that point keep
    ''' their new contents and later ones keep their old ones.
    ''' </summary>
    Public Sub RetrieveReportLabelsAndValues(obj As Main)
        Try
            ' An empty or Nothing dtkey means no backend is configured, so the method does nothing
            ' and the form keeps what it already shows.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                ' Only "A" and "S", compared after trimming, select a branch; any other
                ' transformed value falls through both tests and leaves the form untouched.
                If dbKey.Trim() = "A" Then
                    ' Once transformed, dpkey is the Access file location; a blank setting becomes
                    ' an empty key, so the length test below skips the connection rather than
                    ' trying to open a file with no path.
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    If dbKey.Trim().Length > 0 Then
                        Dim cnAccess As New OleDbConnection
                        ' The Using block disposes the connection when the block is left,
                        ' including when a query throws and control jumps to the outer Catch.
                        Using cnAccess
                        ' The path is wrapped in double quotes (Chr(34)) so that the connection
                        ' string parser reads a path containing spaces or semicolons as one Data
                        ' Source value.
                        cnAccess.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        cnAccess.Open()
                        If cnAccess.State = ConnectionState.Open Then
                            Dim sql As String = "SELECT CUSTOM_1,CUSTOM_2,LIST_1,LIST_2 FROM TBL_LABEL_TEXT"
                            Dim cmd As New OleDbCommand(sql, cnAccess)
                            ' One command object serves every query below through changes to
                            ' CommandText, and each reader is closed before the next ExecuteReader
                            ' runs on the same connection.
                            Dim rd As OleDbDataReader = cmd.ExecuteReader
                            If rd.HasRows Then
                                ' Each row overwrites all four captions, so if the table holds
                                ' several rows the last one read wins; with no rows the captions
                                ' are not touched at all and keep their current text rather than
                                ' the defaults below.
                                While rd.Read
                                    ' A blank or whitespace-only value falls back to a fixed
                                    ' default caption: CUSTOM_1 = "  " shows "Custom 1", while
                                    ' "Grade" is shown as stored, untrimmed.
                                    If rd("CUSTOM_1").ToString.Trim.Length > 0 Then
                                        obj.Label269.Text = rd("CUSTOM_1").ToString
                                    Else
                                        obj.Label269.Text = "Custom 1"
                                    End If
                                    If rd("CUSTOM_2").ToString.Trim.Length > 0 Then
                                        obj.Label110.Text = rd("CUSTOM_2").ToString
                                    Else
                                        obj.Label110.Text = "Custom 2"
                                    End If
                                    If rd("LIST_1").ToString.Trim.Length > 0 Then
                                        obj.Label117.Text = rd("LIST_1").ToString
                                    Else
                                        obj.Label117.Text = "List 1"
                                    End If
                                    If rd("LIST_2").ToString.Trim.Length > 0 Then
                                        obj.Label261.Text = rd("LIST_2").ToString
                                    Else
                                        obj.Label261.Text = "List 2"
                                    End If
                                End While
                            End If
                            rd.Close()

                            ' TBL_LABEL_TEXT_SM supplies the two remaining list captions under the
                            ' same last-row-wins and blank-to-default rules.
                            sql = "SELECT LIST_3,LIST_4 FROM TBL_LABEL_TEXT_SM"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox8.Items.Add("")
                                While rd.Read
                                    If rd("LIST_3").ToString.Trim.Length > 0 Then
                                        obj.Label189.Text = rd("LIST_3").ToString
                                    Else
                                        obj.Label189.Text = "List 3"
                                    End If
                                    If rd("LIST_4").ToString.Trim.Length > 0 Then
                                        obj.Label185.Text = rd("LIST_4").ToString
                                    Else
                                        obj.Label185.Text = "List 4"
                                    End If
                                End While
                            End If
                            rd.Close()

                            ' Each lookup combo is cleared before its query, so repeated calls
                            ' replace the list instead of appending to it.
                            obj.ComboBox76.Items.Clear()
                            sql = "Select CUSTOM_VAL From TBL_CUSTOM_1"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                ' The leading blank item is added only when the table has rows and
                                ' gives an unselected choice: TBL_CUSTOM_1 rows "Red" and "Blue"
                                ' yield items "", "Red", "Blue", while an empty table leaves the
                                ' combo with no items at all.
                                obj.ComboBox76.Items.Add("")
                                While rd.Read
                                    ' ToString turns a DBNull value into an empty string, so a
                                    ' null CUSTOM_VAL shows up as a second blank item.
                                    obj.ComboBox76.Items.Add(rd("CUSTOM_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox23.Items.Clear()
                            sql = "Select CUSTOM_VAL From TBL_CUSTOM_2"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox23.Items.Add("")
                                While rd.Read
                                    obj.ComboBox23.Items.Add(rd("CUSTOM_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox22.Items.Clear()
                            sql = "Select CLASS_VAL From TBL_CLASSIFICATION"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox22.Items.Add("")
                                While rd.Read
                                    obj.ComboBox22.Items.Add(rd("CLASS_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox27.Items.Clear()
                            sql = "Select LIST_VAL From TBL_LIST_1"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox27.Items.Add("")
                                While rd.Read
                                    obj.ComboBox27.Items.Add(rd("LIST_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox28.Items.Clear()
                            sql = "Select LIST_VAL From TBL_LIST_2"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox28.Items.Add("")
                                While rd.Read
                                    obj.ComboBox28.Items.Add(rd("LIST_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox72.Items.Clear()
                            sql = "Select LIST_VAL From TBL_LIST_4"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox72.Items.Add("")
                                While rd.Read
                                    obj.ComboBox72.Items.Add(rd("LIST_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            obj.ComboBox54.Items.Clear()
                            sql = "Select LIST_VAL From TBL_LIST_3"
                            cmd.CommandText = sql
                            rd = cmd.ExecuteReader
                            If rd.HasRows Then
                                obj.ComboBox54.Items.Add("")
                                While rd.Read
                                    obj.ComboBox54.Items.Add(rd("LIST_VAL").ToString)
                                End While
                            End If
                            rd.Close()

                            ' The Access connection is closed before the helper calls below and is
                            ' not passed to them.
                            cnAccess.Close()

                            'populate pass types for report combobox
                            PopulateReportCombo("TBL_PASS_T", "PT_VAL", obj.ComboBox59)
                            ' "None" is appended after PopulateReportCombo has filled ComboBox59,
                            ' so it sits after the table values.
                            obj.ComboBox59.Items.Add("None")
                            'populate pass origins for report combobox
                            PopulateReportCombo("TBL_PASS_O", "PO_VAL", obj.ComboBox69)
                            ' Likewise "Family" is added after the TBL_PASS_O values have been put
                            ' in ComboBox69.
                            obj.ComboBox69.Items.Add("Family")
                            'populate violation types for report
                            obj.ComboBox24.Items.Clear()
                            ' The blank and "Detention[E]" entries are in place before
                            ' RetrieveTypes is handed ComboBox24.
                            obj.ComboBox24.Items.Add("")
                            obj.ComboBox24.Items.Add("Detention[E]")
                            RetrieveTypes(obj.ComboBox24)

                            ' ComboBox68 is only cleared here; nothing in this method refills it.
                            obj.ComboBox68.Items.Clear()
                            'populate violation reasons for report combobox
                            PopulateReportCombo("TBL_VIOLATION_TYPE", "VIOLATION_TYPE", obj.ComboBox79)
                        End If
                        End Using
                    End If
                ElseIf dbKey.Trim() = "S" Then
                    ' On this path the transformed dpkey is the server name used as Data Source,
                    ' not a file path; unlike the Access branch, a blank setting is still passed
                    ' to Transform and only the result's length is tested.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim().Length > 0 Then
                        obj.ListView1.Clear()
                        Dim cnStr As String
                        Dim cnsql As String
                        Dim catalogstr As String = ""
                        ' The transformed dsvr is used twice: as Initial Catalog in the connection
                        ' string and as the database prefix of every table name in the queries
                        ' below.
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            catalogstr = Transform(My.Settings.dsvr, "123")
                        Else
                            catalogstr = ""
                        End If
                        Dim unamestr As String = ""
                        Dim pwdstr As String = ""
                        ' Worked example: with dpkey giving "SRV01", dsvr giving "Reports" and
                        ' daun giving "yes", cnStr is "Data Source=SRV01;Initial
                        ' Catalog=Reports;Integrated Security=SSPI", which is Windows
                        ' authentication; any other daun result leads to the User ID/Password
                        ' form.
                        If (My.Settings.daun.Trim().Length > 0) Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";Integrated Security=SSPI"
                            Else
                                ' Blank dun or dpwd settings leave the user name or password empty
                                ' instead of sending a blank value through Transform.
                                If My.Settings.dun.Trim().Length > 0 Then
                                    unamestr = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    pwdstr = Transform(My.Settings.dpwd, "123")
                                End If
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                            End If
                        Else
                            ' With no daun setting at all, SQL authentication is built exactly as
                            ' in the non-"yes" case above.
                            If My.Settings.dun.Trim().Length > 0 Then
                                unamestr = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                pwdstr = Transform(My.Settings.dpwd, "123")
                            End If
                            cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                        End If
                        If cnStr.Trim.Length > 0 Then
                            Dim cnSQLS As New SqlConnection(cnStr)
                            Using cnSQLS
                            cnSQLS.Open()
                            If cnSQLS.State = ConnectionState.Open Then
                                ' Table names are written as [catalog].[dbo].[table]; with catalog
                                ' "Reports" this reads "[Reports].[dbo].[TBL_LABEL_TEXT]", so each
                                ' query names the database explicitly besides the Initial Catalog.
                                cnsql = "SELECT CUSTOM_1,CUSTOM_2,LIST_1,LIST_2 FROM [" & catalogstr & "].[dbo].[TBL_LABEL_TEXT]"
                                Dim cmds As New SqlCommand(cnsql, cnSQLS)
                                ' The single SqlCommand is reused for every query below; unless
                                ' Multiple Active Result Sets is enabled, SQL Server permits one
                                ' open reader per connection, so each rd.Close must come before
                                ' the next ExecuteReader.
                                Dim rd As SqlDataReader = cmds.ExecuteReader
                                If rd.HasRows Then
                                    While rd.Read
                                        ' Captions follow the Access branch's rules: the last row
                                        ' wins, blank values take the defaults, and an empty table
                                        ' leaves the captions unchanged.
                                        If rd("CUSTOM_1").ToString.Trim.Length > 0 Then
                                            obj.Label269.Text = rd("CUSTOM_1").ToString
                                        Else
                                            obj.Label269.Text = "Custom 1"
                                        End If
                                        If rd("CUSTOM_2").ToString.Trim.Length > 0 Then
                                            obj.Label110.Text = rd("CUSTOM_2").ToString
                                        Else
                                            obj.Label110.Text = "Custom 2"
                                        End If
                                        If rd("LIST_1").ToString.Trim.Length > 0 Then
                                            obj.Label117.Text = rd("LIST_1").ToString
                                        Else
                                            obj.Label117.Text = "List 1"
                                        End If
                                        If rd("LIST_2").ToString.Trim.Length > 0 Then
                                            obj.Label261.Text = rd("LIST_2").ToString
                                        Else
                                            obj.Label261.Text = "List 2"
                                        End If
                                    End While
                                End If
                                rd.Close()

                                cnsql = "SELECT LIST_3,LIST_4 FROM [" & catalogstr & "].[dbo].[TBL_LABEL_TEXT_SM]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox8.Items.Add("")
                                    While rd.Read
                                        If rd("LIST_3").ToString.Trim.Length > 0 Then
                                            obj.Label189.Text = rd("LIST_3").ToString
                                        Else
                                            obj.Label189.Text = "List 3"
                                        End If
                                        If rd("LIST_4").ToString.Trim.Length > 0 Then
                                            obj.Label185.Text = rd("LIST_4").ToString
                                        Else
                                            obj.Label185.Text = "List 4"
                                        End If
                                    End While
                                End If
                                rd.Close()

                                ' Same clear-then-fill pattern as the Access branch, with the
                                ' blank leading item added only when the table returns rows.
                                obj.ComboBox76.Items.Clear()
                                cnsql = "Select CUSTOM_VAL From [" & catalogstr & "].[dbo].[TBL_CUSTOM_1]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox76.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox76.Items.Add(rd("CUSTOM_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox23.Items.Clear()
                                cnsql = "Select CUSTOM_VAL From [" & catalogstr & "].[dbo].[TBL_CUSTOM_2]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox23.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox23.Items.Add(rd("CUSTOM_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox22.Items.Clear()
                                cnsql = "Select CLASS_VAL From [" & catalogstr & "].[dbo].[TBL_CLASSIFICATION]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox22.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox22.Items.Add(rd("CLASS_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox27.Items.Clear()
                                cnsql = "Select LIST_VAL From [" & catalogstr & "].[dbo].[TBL_LIST_1]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox27.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox27.Items.Add(rd("LIST_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox28.Items.Clear()
                                cnsql = "Select LIST_VAL From [" & catalogstr & "].[dbo].[TBL_LIST_2]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox28.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox28.Items.Add(rd("LIST_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox72.Items.Clear()
                                cnsql = "Select LIST_VAL From [" & catalogstr & "].[dbo].[TBL_LIST_4]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox72.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox72.Items.Add(rd("LIST_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                obj.ComboBox54.Items.Clear()
                                cnsql = "Select LIST_VAL From [" & catalogstr & "].[dbo].[TBL_LIST_3]"
                                cmds.CommandText = cnsql
                                rd = cmds.ExecuteReader
                                If rd.HasRows Then
                                    obj.ComboBox54.Items.Add("")
                                    While rd.Read
                                        obj.ComboBox54.Items.Add(rd("LIST_VAL").ToString)
                                    End While
                                End If
                                rd.Close()

                                ' The SQL Server connection is closed before the helper calls,
                                ' which do not receive it; leaving the Using block afterwards also
                                ' disposes it.
                                cnSQLS.Close()

                                'populate pass types for report combobox
                                PopulateReportCombo("TBL_PASS_T", "PT_VAL", obj.ComboBox59)
                                obj.ComboBox59.Items.Add("None")
                                'populate pass origins for report combobox
                                PopulateReportCombo("TBL_PASS_O", "PO_VAL", obj.ComboBox69)
                                obj.ComboBox69.Items.Add("Family")
                                'populate violation types for report
                                obj.ComboBox24.Items.Clear()
                                obj.ComboBox24.Items.Add("")
                                obj.ComboBox24.Items.Add("Detention[E]")
                                RetrieveTypes(obj.ComboBox24)

                                obj.ComboBox68.Items.Clear()
                                'populate violation reasons for report combobox
                                PopulateReportCombo("TBL_VIOLATION_TYPE", "VIOLATION_TYPE", obj.ComboBox79)
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Runs a caller-supplied query with optional positional values and returns the rows as a
    ''' DataTable. The same sql text goes to whichever backend the settings select, so callers must
    ''' write SQL both the Access engine and SQL Server accept, and no catalog prefix is added to
    ''' table names here. Returns Nothing when dtkey is unset or unrecognised, when no connection
    ''' key is configured, when the query yields no rows, when loading fails, or on any exception;
    ''' it never returns an empty table.
    ''' </summary>
    Public Function PopulateReport(sql As String, obj As Main, Optional values As Object() = Nothing) As DataTable
        Try
            ' Assigning to the function name sets the return value; starting with Nothing makes
            ' every path that assigns nothing else return Nothing.
            PopulateReport = Nothing
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If dbKey.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    If dbKey.Trim().Length > 0 Then
                        ' obj is used only to clear ListView1, and this happens before the query
                        ' runs, so the list is emptied even when the query later fails or finds
                        ' nothing.
                        obj.ListView1.Clear()
                        Dim cnAccess As New OleDbConnection
                        cnAccess.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        cnAccess.Open()
                        If cnAccess.State = ConnectionState.Open Then
                            Dim cmd As New OleDbCommand(sql, cnAccess)
                            ' Values become parameters @p0, @p1, … in array order; for values =
                            ' {"Smith", 3} this adds @p0 = "Smith" and @p1 = 3. OleDb binds by
                            ' position, so with Access the placeholders in sql must appear in the
                            ' same order as the array.
                            If values IsNot Nothing Then For i As Integer = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, values(i)) : Next
                            Dim rd As OleDbDataReader = cmd.ExecuteReader
                            ' With no rows the table is never created, so an empty result set
                            ' comes back as Nothing rather than as an empty DataTable.
                            If rd.HasRows Then
                                Dim dataTable As New DataTable()
                                Try
                                    ' DataTable.Load reads the whole result set and builds its
                                    ' columns from the reader's schema; a failure here is caught
                                    ' locally, the result becomes Nothing, and execution still
                                    ' reaches the reader and connection Close calls below.
                                    dataTable.Load(rd)
                                    PopulateReport = dataTable
                                Catch
                                    PopulateReport = Nothing
                                End Try
                            End If
                            rd.Close()
                            cnAccess.Close()
                        End If
                    End If
                ElseIf dbKey.Trim() = "S" Then
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim().Length > 0 Then
                        obj.ListView1.Clear()
                        Dim cnStr As String
                        Dim catalogstr As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            catalogstr = Transform(My.Settings.dsvr, "123")
                        Else
                            catalogstr = ""
                        End If
                        Dim unamestr As String = ""
                        Dim pwdstr As String = ""
                        If (My.Settings.daun.Trim().Length > 0) Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    unamestr = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    pwdstr = Transform(My.Settings.dpwd, "123")
                                End If
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                unamestr = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                pwdstr = Transform(My.Settings.dpwd, "123")
                            End If
                            cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                        End If
                        If cnStr.Trim.Length > 0 Then
                            Dim cnSQLS As New SqlConnection(cnStr)
                            cnSQLS.Open()
                            If cnSQLS.State = ConnectionState.Open Then
                                Dim cmds As New SqlCommand(sql, cnSQLS)
                                ' SqlClient binds by name, so for SQL Server the sql text must use
                                ' @p0, @p1, … exactly; a placeholder without a matching value
                                ' makes the query throw, and the outer Catch returns Nothing.
                                If values IsNot Nothing Then For i As Integer = 0 To values.Length - 1 : cmds.Parameters.AddWithValue("@p" & i, values(i)) : Next
                                Dim rd As SqlDataReader = cmds.ExecuteReader
                                If rd.HasRows Then
                                    Dim dataTable As New DataTable()
                                    Try
                                        dataTable.Load(rd)
                                        PopulateReport = dataTable
                                    Catch
                                        PopulateReport = Nothing
                                    End Try
                                End If
                                rd.Close()
                                cnSQLS.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            ' Connection failures and query failures land in the same Catch, so a caller cannot
            ' tell a failed query from one that found no rows.
            PopulateReport = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up the members whose TBL_MEMBERS.AUX_ID equals id, joined with their TBL_MEMBERS_SM
    ''' rows on MEMBER_ID. The LEFT JOIN keeps members that have no TBL_MEMBERS_SM row, with that
    ''' table's columns null. Returns a DataTable of all matching rows, or Nothing for no match, no
    ''' configured backend or any error.
    ''' </summary>
    Public Function SearchTrackByAuxId(id As String) As DataTable
        Try
            ' Starting from Nothing covers the paths below that assign no value, such as an
            ' unrecognised dtkey or a blank dpkey.
            SearchTrackByAuxId = Nothing
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If dbKey.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    If dbKey.Trim().Length > 0 Then
                        Dim cnAccess As New OleDbConnection
                        cnAccess.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        cnAccess.Open()
                        If cnAccess.State = ConnectionState.Open Then
                            Dim cnsql As String = "SELECT * FROM TBL_MEMBERS LEFT JOIN TBL_MEMBERS_SM ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE TBL_MEMBERS.AUX_ID=?"
                            Dim cmd As New OleDbCommand(cnsql, cnAccess)
                            ' Access binds the "?" placeholder by position, so the parameter name
                            ' does not matter; a Nothing id is sent as an empty string, which
                            ' matches only rows whose AUX_ID is empty, never rows where it is
                            ' null.
                            cmd.Parameters.AddWithValue("?", If(id, ""))
                            Dim rd As OleDbDataReader = cmd.ExecuteReader
                            If rd.HasRows Then
                                Dim dataTable As New DataTable()
                                Try
                                    dataTable.Load(rd)
                                    SearchTrackByAuxId = dataTable
                                Catch
                                    SearchTrackByAuxId = Nothing
                                End Try
                            Else
                                ' No match is reported as Nothing, the same value an error
                                ' produces.
                                SearchTrackByAuxId = Nothing
                            End If
                            rd.Close()
                            cnAccess.Close()
                        Else
                            SearchTrackByAuxId = Nothing
                        End If
                    End If
                ElseIf dbKey.Trim() = "S" Then
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim().Length > 0 Then
                        Dim cnStr As String
                        Dim cnsql As String
                        Dim catalogstr As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            catalogstr = Transform(My.Settings.dsvr, "123")
                        Else
                            catalogstr = ""
                        End If
                        Dim unamestr As String = ""
                        Dim pwdstr As String = ""
                        If (My.Settings.daun.Trim().Length > 0) Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    unamestr = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    pwdstr = Transform(My.Settings.dpwd, "123")
                                End If
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                unamestr = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                pwdstr = Transform(My.Settings.dpwd, "123")
                            End If
                            cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                        End If
                        If cnStr.Trim.Length > 0 Then
                            Dim cnSQLS As New SqlConnection(cnStr)
                            cnSQLS.Open()
                            If cnSQLS.State = ConnectionState.Open Then
                                ' On this path the id is bound by the name @auxId, which must
                                ' match the placeholder in the text, and both joined tables carry
                                ' the catalog prefix.
                                cnsql = "SELECT * FROM [" & catalogstr & "].[dbo].[TBL_MEMBERS] LEFT JOIN [" & catalogstr & "].[dbo].[TBL_MEMBERS_SM] ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE TBL_MEMBERS.AUX_ID=@auxId"
                                Dim cmds As New SqlCommand(cnsql, cnSQLS)
                                ' As in the Access branch, a Nothing id becomes an empty string,
                                ' so null AUX_ID values are never matched.
                                cmds.Parameters.AddWithValue("@auxId", If(id, ""))
                                Dim rd As SqlDataReader = cmds.ExecuteReader
                                If rd.HasRows Then
                                    Dim dataTable As New DataTable()
                                    Try
                                        dataTable.Load(rd)
                                        SearchTrackByAuxId = dataTable
                                    Catch
                                        SearchTrackByAuxId = Nothing
                                    End Try
                                Else
                                    SearchTrackByAuxId = Nothing
                                End If
                                rd.Close()
                                cnSQLS.Close()
                            Else
                                SearchTrackByAuxId = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            SearchTrackByAuxId = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the single TBL_LOGIN row with ID = 1 from the configured backend. It takes no input
    ''' and returns a DataTable holding that row, or Nothing when the row is absent, no backend is
    ''' configured, or any step throws.
    ''' </summary>
    Public Function QueryLogin() As DataTable
        Try
            QueryLogin = Nothing
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If dbKey.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    If dbKey.Trim().Length > 0 Then
                        Dim cnAccess As New OleDbConnection
                        cnAccess.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        cnAccess.Open()
                        If cnAccess.State = ConnectionState.Open Then
                            ' The row is fixed by the literal ID = 1, so no parameters are needed
                            ' and no other TBL_LOGIN rows are read.
                            Dim cnsql As String = "SELECT * FROM TBL_LOGIN WHERE ID=1"
                            Dim cmd As New OleDbCommand(cnsql, cnAccess)
                            Dim rd As OleDbDataReader = cmd.ExecuteReader
                            If rd.HasRows Then
                                Dim dataTable As New DataTable()
                                Try
                                    dataTable.Load(rd)
                                    QueryLogin = dataTable
                                Catch
                                    QueryLogin = Nothing
                                End Try
                            Else
                                QueryLogin = Nothing
                            End If
                            rd.Close()
                            cnAccess.Close()
                        Else
                            QueryLogin = Nothing
                        End If
                    End If
                ElseIf dbKey.Trim() = "S" Then
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim().Length > 0 Then
                        Dim cnStr As String
                        Dim cnsql As String
                        Dim catalogstr As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            catalogstr = Transform(My.Settings.dsvr, "123")
                        Else
                            catalogstr = ""
                        End If
                        Dim unamestr As String = ""
                        Dim pwdstr As String = ""
                        If (My.Settings.daun.Trim().Length > 0) Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    unamestr = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    pwdstr = Transform(My.Settings.dpwd, "123")
                                End If
                                cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                unamestr = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                pwdstr = Transform(My.Settings.dpwd, "123")
                            End If
                            cnStr = "Data Source=" & dbKey & ";Initial Catalog=" & catalogstr & ";User ID=" & unamestr & ";Password=" & pwdstr
                        End If
                        If cnStr.Trim.Length > 0 Then
                            Dim cnSQLS As New SqlConnection(cnStr)
                            cnSQLS.Open()
                            If cnSQLS.State = ConnectionState.Open Then
                                ' Same fixed ID = 1 lookup, with the catalog-qualified table name,
                                ' for example "[Reports].[dbo].[TBL_LOGIN]".
                                cnsql = "SELECT * FROM [" & catalogstr & "].[dbo].[TBL_LOGIN] WHERE ID=1"
                                Dim cmds As New SqlCommand(cnsql, cnSQLS)
                                Dim rd As SqlDataReader = cmds.ExecuteReader
                                If rd.HasRows Then
                                    Dim dataTable As New DataTable()
                                    Try
                                        dataTable.Load(rd)
                                        QueryLogin = dataTable
                                    Catch
                                        QueryLogin = Nothing
                                    End Try
                                Else
                                    QueryLogin = Nothing
                                End If
                                rd.Close()
                                cnSQLS.Close()
                            Else
                                QueryLogin = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            ' Returning Nothing on error means that, to the caller, a failed connection looks the
            ' same as a missing login row.
            QueryLogin = Nothing
        End Try
    End Function

End Module
