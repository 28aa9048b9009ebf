' Fills captions and drop-down lists on the Main form from lookup tables in a configured database,
' and shows a per-station default in Label149. Every public Sub reads My.Settings.dtkey through
' Transform and branches on the result: "A" opens an OLE DB connection to the path held in dpkey,
' "S" builds a SQL Server connection string from dpkey, dsvr, daun, dun and dpwd, and any other
' value does nothing. Within one connection, a single command object is reused: its reader is
' closed, CommandText is swapped and ExecuteReader is called again. Results go straight into
' controls of the form passed in, and an empty Catch around each method body discards any
' exception, leaving the form as far as it had been filled.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Module Common
    ''' <summary>
    ''' Sets the captions of Label9 and Label7 from TBL_LABEL_TEXT, rebuilds ComboBox12 and
    ''' ComboBox1 from TBL_CUSTOM_1 and TBL_CUSTOM_2, and appends event types and departments to
    ''' ComboBox21, all over one connection opened from the settings.
    ''' </summary>
    Public Sub RetrieveCustomNamesAndValuesA(obj As Main)
        Try
            ' An empty dtkey means no back end is configured, so the method returns without
            ' touching the form.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbsource = Transform(My.Settings.dtkey, "123")
                ' The trimmed result of Transform picks the back end, so " A " also selects this
                ' branch; a value matching neither "A" nor "S" falls through and nothing on the
                ' form changes.
                If dbsource.Trim() = "A" Then
                    ' dpkey is passed to Transform only when it holds non-blank text; otherwise
                    ' dbsource becomes empty and the next check skips opening any connection.
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbsource = Transform(My.Settings.dpkey, "123")
                    Else
                        dbsource = ""
                    End If
                    If dbsource.Trim().Length > 0 Then
                        Dim conn As OleDbConnection = New OleDbConnection
                        ' Using disposes the connection even when a query throws; the exception
                        ' then reaches the empty Catch, so earlier controls stay filled and later
                        ' ones are left as they were.
                        Using conn
                        ' The path is wrapped in double quotes (doubled inside the literal) so
                        ' that a Data Source containing spaces or semicolons is read as one value.
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbsource & """;Persist Security Info=False;"
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            Dim query As String
                            query = "SELECT CUSTOM_1,CUSTOM_2 FROM TBL_LABEL_TEXT"
                            Dim command As OleDbCommand
                            command = New OleDbCommand(query, conn)
                            Dim DR As OleDbDataReader = command.ExecuteReader
                            ' Every row of TBL_LABEL_TEXT overwrites both labels, so with several
                            ' rows the last one read decides the captions; with no rows the labels
                            ' keep whatever text they already had and the fallback captions are
                            ' not applied.
                            If DR.HasRows Then
                                While DR.Read
                                    ' Empty, whitespace-only and DBNull values (DBNull.ToString
                                    ' gives an empty string) all fall back to the default caption;
                                    ' for example CUSTOM_1 = "   " trims to length 0 and Label9
                                    ' shows "Custom 1", while " Site " passes the check and is
                                    ' shown untrimmed.
                                    If DR("CUSTOM_1").ToString().Trim().Length > 0 Then
                                        obj.Label9.Text = DR("CUSTOM_1").ToString()
                                    Else
                                        obj.Label9.Text = "Custom 1"
                                    End If
                                    If DR("CUSTOM_2").ToString().Trim().Length > 0 Then
                                        obj.Label7.Text = DR("CUSTOM_2").ToString()
                                    Else
                                        obj.Label7.Text = "Custom 2"
                                    End If
                                End While
                            End If
                            ' The reader has to be closed before the same command runs again on
                            ' this connection; every later query reuses this command object by
                            ' changing only CommandText.
                            DR.Close()
                            ' Clearing happens just before this list's own query, so if the query
                            ' throws, ComboBox12 is left empty rather than holding stale entries.
                            obj.ComboBox12.Items.Clear()
                            query = "Select CUSTOM_VAL From TBL_CUSTOM_1"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            ' A leading blank item is added only when the table returns rows,
                            ' giving a way to choose no value; for rows "Red" and "Blue" the items
                            ' become "", "Red", "Blue", while an empty table leaves the combo with
                            ' no items at all.
                            If DR.HasRows Then
                                obj.ComboBox12.Items.Add("")
                                While DR.Read
                                    obj.ComboBox12.Items.Add(DR("CUSTOM_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            ' ComboBox1 follows the same clear, blank-first, then-values order as
                            ' ComboBox12, reading the same column name from a different table.
                            obj.ComboBox1.Items.Clear()
                            query = "Select CUSTOM_VAL From TBL_CUSTOM_2"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                obj.ComboBox1.Items.Add("")
                                While DR.Read
                                    obj.ComboBox1.Items.Add(DR("CUSTOM_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            ' ComboBox21 is never cleared in this method, so event types and then
                            ' departments are appended after whatever items it already holds, and
                            ' no blank entry is inserted.
                            query = "Select EVENT_TYPE From TBL_EVENT_TYPE"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                While DR.Read
                                    ' The suffix tells which table an entry came from inside the
                                    ' shared list: an event type "Meeting" becomes "Meeting[E]",
                                    ' and a department "Sales" read below becomes "Sales[C]"; the
                                    ' last three characters of a selection identify its source.
                                    obj.ComboBox21.Items.Add(DR("EVENT_TYPE").ToString() + "[E]")
                                End While
                            End If
                            DR.Close()
                            query = "Select DEPT_VAL From TBL_DEPARTMENT"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                While DR.Read
                                    obj.ComboBox21.Items.Add(DR("DEPT_VAL").ToString() + "[C]")
                                End While
                            End If
                            DR.Close()
                            conn.Close()
                        End If
                        End Using
                    End If
                ElseIf dbsource.Trim() = "S" Then
                    ' The transformed dpkey is the SQL Server instance used as Data Source; a
                    ' blank result skips the whole SQL Server path.
                    dbsource = Transform(My.Settings.dpkey, "123")
                    If dbsource.Trim().Length > 0 Then
                        Dim strconn As String
                        Dim conn As SqlConnection
                        Dim servername As String = ""
                        ' The transformed dsvr value serves twice, as Initial Catalog in the
                        ' connection string and as the first bracketed part of every table name,
                        ' so "Club" makes the queries read from [Club].[dbo].[...].
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            servername = Transform(My.Settings.dsvr, "123")
                        Else
                            servername = ""
                        End If
                        Dim username As String = ""
                        Dim password As String = ""
                        ' A daun value that transforms to exactly "yes" selects Windows integrated
                        ' security and ignores dun and dpwd; any other daun value, or a blank
                        ' daun, builds a SQL login from dun and dpwd, each left as an empty string
                        ' when its setting is blank.
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    username = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    password = Transform(My.Settings.dpwd, "123")
                                End If
                                ' With dun giving "ops" and dpwd giving "pw", the string reads
                                ' Data Source=<dpkey>;Initial Catalog=<dsvr>;User
                                ' ID=ops;Password=pw.
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                username = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                password = Transform(My.Settings.dpwd, "123")
                            End If
                            strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                        End If
                        If strconn.Trim().Length > 0 Then
                            conn = New SqlConnection(strconn)
                            ' The connection is disposed by Using as in the OLE DB branch; the
                            ' string sets no MultipleActiveResultSets, so SqlClient allows only
                            ' one open reader here, which is why each DR is closed before the next
                            ' ExecuteReader.
                            Using conn
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                Dim query As String
                                ' The catalog name from dsvr is placed inside square brackets to
                                ' form a three-part name, e.g. [Club].[dbo].[TBL_LABEL_TEXT].
                                query = "SELECT CUSTOM_1,CUSTOM_2 FROM [" & servername & "].[dbo].[TBL_LABEL_TEXT]"
                                Dim command As SqlCommand
                                command = New SqlCommand(query, conn)
                                Dim DR As SqlDataReader = command.ExecuteReader
                                ' The caption rules match the OLE DB branch: the last row read
                                ' wins, blank or null values give "Custom 1" and "Custom 2", and
                                ' no rows leaves the labels unchanged.
                                If DR.HasRows Then
                                    While DR.Read
                                        If DR("CUSTOM_1").ToString().Trim().Length > 0 Then
                                            obj.Label9.Text = DR("CUSTOM_1").ToString()
                                        Else
                                            obj.Label9.Text = "Custom 1"
                                        End If
                                        If DR("CUSTOM_2").ToString().Trim().Length > 0 Then
                                            obj.Label7.Text = DR("CUSTOM_2").ToString()
                                        Else
                                            obj.Label7.Text = "Custom 2"
                                        End If
                                    End While
                                End If
                                DR.Close()
                                ' Each list is cleared right before its own query, so a failure
                                ' partway leaves earlier lists rebuilt, this one empty and later
                                ' ones untouched.
                                obj.ComboBox12.Items.Clear()
                                query = "Select CUSTOM_VAL From [" & servername & "].[dbo].[TBL_CUSTOM_1]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    ' The blank first entry appears only when TBL_CUSTOM_1 has
                                    ' rows, mirroring the OLE DB branch.
                                    obj.ComboBox12.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox12.Items.Add(DR("CUSTOM_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                obj.ComboBox1.Items.Clear()
                                query = "Select CUSTOM_VAL From [" & servername & "].[dbo].[TBL_CUSTOM_2]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox1.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox1.Items.Add(DR("CUSTOM_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                ' As in the OLE DB branch, ComboBox21 is appended to without
                                ' clearing, with "[E]" marking event types and "[C]" marking
                                ' departments.
                                query = "Select EVENT_TYPE From [" & servername & "].[dbo].[TBL_EVENT_TYPE]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    While DR.Read
                                        obj.ComboBox21.Items.Add(DR("EVENT_TYPE").ToString() + "[E]")
                                    End While
                                End If
                                DR.Close()
                                query = "Select DEPT_VAL From [" & servername & "].[dbo].[TBL_DEPARTMENT]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    While DR.Read
                                        obj.ComboBox21.Items.Add(DR("DEPT_VAL").ToString() + "[C]")
                                    End While
                                End If
                                DR.Close()
                                conn.Close()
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
    ''' Rebuilds ComboBox32 from TBL_VIOLATION_TYPE, choosing the back end and building the
    ''' connection from dtkey, dpkey, dsvr, daun, dun and dpwd the same way as
    ''' RetrieveCustomNamesAndValuesA.
    ''' </summary>
    Public Sub RetrieveCustomNamesAndValuesV(obj As Main)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbsource = Transform(My.Settings.dtkey, "123")
                ' Only "A" and "S" after trimming lead to a query; any other value leaves
                ' ComboBox32 as it was.
                If dbsource.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbsource = Transform(My.Settings.dpkey, "123")
                    Else
                        dbsource = ""
                    End If
                    If dbsource.Trim().Length > 0 Then
                        Dim conn As OleDbConnection = New OleDbConnection
                        ' The same quoted-path OLE DB connection string as in
                        ' RetrieveCustomNamesAndValuesA; dbsource is the transformed dpkey.
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbsource & """;Persist Security Info=False;"
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' ComboBox32 is cleared only after the connection is open, so a failed
                            ' Open, which throws into the empty Catch, keeps its current items.
                            obj.ComboBox32.Items.Clear()
                            Dim query As String
                            query = "SELECT VIOLATION_TYPE FROM TBL_VIOLATION_TYPE"
                            Dim command As OleDbCommand
                            command = New OleDbCommand(query, conn)
                            Dim DR As OleDbDataReader = command.ExecuteReader
                            ' With rows, the list starts with a blank entry, so two violation
                            ' types give three items; with no rows it stays empty after the clear.
                            If DR.HasRows Then
                                obj.ComboBox32.Items.Add("")
                                While DR.Read
                                    obj.ComboBox32.Items.Add(DR("VIOLATION_TYPE").ToString())
                                End While
                            End If
                            DR.Close()
                            conn.Close()
                        End If
                    End If
                ElseIf dbsource.Trim() = "S" Then
                    ' From here the SQL Server connection string is built exactly as in
                    ' RetrieveCustomNamesAndValuesA: dpkey as Data Source, dsvr as Initial
                    ' Catalog, and integrated security only when daun transforms to "yes".
                    dbsource = Transform(My.Settings.dpkey, "123")
                    If dbsource.Trim().Length > 0 Then
                        Dim strconn As String
                        Dim conn As SqlConnection
                        Dim servername As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            servername = Transform(My.Settings.dsvr, "123")
                        Else
                            servername = ""
                        End If
                        Dim username As String = ""
                        Dim password As String = ""
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    username = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    password = Transform(My.Settings.dpwd, "123")
                                End If
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                username = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                password = Transform(My.Settings.dpwd, "123")
                            End If
                            strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                        End If
                        If strconn.Trim().Length > 0 Then
                            conn = New SqlConnection(strconn)
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                ' The clear again waits until the connection is open, matching the
                                ' OLE DB branch.
                                obj.ComboBox32.Items.Clear()
                                Dim query As String
                                ' The transformed dsvr value becomes the bracketed catalog prefix,
                                ' e.g. [Club].[dbo].[TBL_VIOLATION_TYPE].
                                query = "SELECT VIOLATION_TYPE FROM [" & servername & "].[dbo].[TBL_VIOLATION_TYPE]"
                                Dim command As SqlCommand
                                command = New SqlCommand(query, conn)
                                Dim DR As SqlDataReader = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox32.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox32.Items.Add(DR("VIOLATION_TYPE").ToString())
                                    End While
                                End If
                                DR.Close()
                                conn.Close()
                            End If
                        End If
                    End If

                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Sets the captions of Label141 and Label140 from the LIST_1 and LIST_2 columns of
    ''' TBL_LABEL_TEXT, then rebuilds five combos in order: ComboBox14 from TBL_CLASSIFICATION,
    ''' ComboBox31 and ComboBox30 from TBL_LIST_1 and TBL_LIST_2, ComboBox38 from TBL_PASS_T and
    ''' ComboBox46 from TBL_PASS_O.
    ''' </summary>
    Public Sub RetrieveCustomNamesAndValues(obj As Main)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbsource = Transform(My.Settings.dtkey, "123")
                If dbsource.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbsource = Transform(My.Settings.dpkey, "123")
                    Else
                        dbsource = ""
                    End If
                    ' A blank dpkey leaves dbsource empty, so nothing is opened and every control
                    ' keeps its current state.
                    If dbsource.Trim().Length > 0 Then
                        Dim conn As OleDbConnection = New OleDbConnection
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbsource & """;Persist Security Info=False;"
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            Dim query As String
                            ' This reads different columns of the same TBL_LABEL_TEXT table that
                            ' RetrieveCustomNamesAndValuesA reads for CUSTOM_1 and CUSTOM_2.
                            query = "SELECT LIST_1,LIST_2 FROM TBL_LABEL_TEXT"
                            Dim command As OleDbCommand
                            command = New OleDbCommand(query, conn)
                            Dim DR As OleDbDataReader = command.ExecuteReader
                            ' Each row overwrites both captions, so the last row decides; with no
                            ' rows the labels keep their previous text.
                            If DR.HasRows Then
                                While DR.Read
                                    ' A null, empty or whitespace LIST_1 gives the caption "Misc
                                    ' List 1"; for example LIST_1 = DBNull yields "" from
                                    ' ToString, trims to length 0, and Label141 shows the
                                    ' fallback.
                                    If DR("LIST_1").ToString().Trim().Length > 0 Then
                                        obj.Label141.Text = DR("LIST_1").ToString()
                                    Else
                                        obj.Label141.Text = "Misc List 1"
                                    End If
                                    If DR("LIST_2").ToString().Trim().Length > 0 Then
                                        obj.Label140.Text = DR("LIST_2").ToString()
                                    Else
                                        obj.Label140.Text = "Misc List 2"
                                    End If
                                End While
                            End If
                            ' The reader is closed before the command is reused with a new
                            ' CommandText, as every later step here requires.
                            DR.Close()
                            ' Each combo is cleared immediately before its own query, so an
                            ' exception partway through leaves earlier combos rebuilt, the current
                            ' one empty and the later ones unchanged.
                            obj.ComboBox14.Items.Clear()
                            query = "Select CLASS_VAL From TBL_CLASSIFICATION"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                ' A blank first item is added only when TBL_CLASSIFICATION has
                                ' rows; with three classes ComboBox14 ends with four items.
                                obj.ComboBox14.Items.Add("")
                                While DR.Read
                                    obj.ComboBox14.Items.Add(DR("CLASS_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            obj.ComboBox31.Items.Clear()
                            ' TBL_LIST_1 and TBL_LIST_2 share the column name LIST_VAL, so the
                            ' only thing separating ComboBox31 from ComboBox30 is the table named
                            ' in the query.
                            query = "Select LIST_VAL From TBL_LIST_1"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                obj.ComboBox31.Items.Add("")
                                While DR.Read
                                    obj.ComboBox31.Items.Add(DR("LIST_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            obj.ComboBox30.Items.Clear()
                            query = "Select LIST_VAL From TBL_LIST_2"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                obj.ComboBox30.Items.Add("")
                                While DR.Read
                                    obj.ComboBox30.Items.Add(DR("LIST_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            obj.ComboBox38.Items.Clear()
                            ' ComboBox38 and ComboBox46 are filled the same way from their own
                            ' tables and columns: clear, blank entry when rows exist, then one
                            ' item per row in reader order.
                            query = "Select PT_VAL From TBL_PASS_T"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                obj.ComboBox38.Items.Add("")
                                While DR.Read
                                    obj.ComboBox38.Items.Add(DR("PT_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            obj.ComboBox46.Items.Clear()
                            query = "Select PO_VAL From TBL_PASS_O"
                            command.CommandText = query
                            DR = command.ExecuteReader
                            If DR.HasRows Then
                                obj.ComboBox46.Items.Add("")
                                While DR.Read
                                    obj.ComboBox46.Items.Add(DR("PO_VAL").ToString())
                                End While
                            End If
                            DR.Close()
                            conn.Close()
                        End If
                    End If
                ElseIf dbsource.Trim() = "S" Then
                    ' The SQL Server connection string is built the same way as in the other
                    ' methods, from dpkey, dsvr, daun, dun and dpwd.
                    dbsource = Transform(My.Settings.dpkey, "123")
                    If dbsource.Trim().Length > 0 Then
                        Dim strconn As String
                        Dim conn As SqlConnection
                        Dim servername As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            servername = Transform(My.Settings.dsvr, "123")
                        Else
                            servername = ""
                        End If
                        Dim username As String = ""
                        Dim password As String = ""
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    username = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    password = Transform(My.Settings.dpwd, "123")
                                End If
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                username = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                password = Transform(My.Settings.dpwd, "123")
                            End If
                            strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                        End If
                        If strconn.Trim().Length > 0 Then
                            conn = New SqlConnection(strconn)
                            conn.Open()
                            ' The queries below read the same tables as the OLE DB branch, each
                            ' prefixed with the bracketed dsvr catalog and [dbo].
                            If conn.State = ConnectionState.Open Then
                                Dim query As String
                                query = "SELECT LIST_1,LIST_2 FROM [" & servername & "].[dbo].[TBL_LABEL_TEXT]"
                                Dim command As SqlCommand
                                command = New SqlCommand(query, conn)
                                Dim DR As SqlDataReader = command.ExecuteReader
                                ' The same last-row-wins and "Misc List 1"/"Misc List 2" fallback
                                ' rules apply here.
                                If DR.HasRows Then
                                    While DR.Read
                                        If DR("LIST_1").ToString().Trim().Length > 0 Then
                                            obj.Label141.Text = DR("LIST_1").ToString()
                                        Else
                                            obj.Label141.Text = "Misc List 1"
                                        End If
                                        If DR("LIST_2").ToString().Trim().Length > 0 Then
                                            obj.Label140.Text = DR("LIST_2").ToString()
                                        Else
                                            obj.Label140.Text = "Misc List 2"
                                        End If
                                    End While
                                End If
                                ' With no MultipleActiveResultSets in the string, each reader must
                                ' be closed before the next ExecuteReader on this connection.
                                DR.Close()
                                ' Clearing immediately before each query keeps the partial-failure
                                ' behaviour of the OLE DB branch: earlier combos filled, the
                                ' current one empty.
                                obj.ComboBox14.Items.Clear()
                                query = "Select CLASS_VAL From [" & servername & "].[dbo].[TBL_CLASSIFICATION]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox14.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox14.Items.Add(DR("CLASS_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                obj.ComboBox31.Items.Clear()
                                query = "Select LIST_VAL From [" & servername & "].[dbo].[TBL_LIST_1]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox31.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox31.Items.Add(DR("LIST_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                obj.ComboBox30.Items.Clear()
                                query = "Select LIST_VAL From [" & servername & "].[dbo].[TBL_LIST_2]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox30.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox30.Items.Add(DR("LIST_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                obj.ComboBox38.Items.Clear()
                                query = "Select PT_VAL From [" & servername & "].[dbo].[TBL_PASS_T]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox38.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox38.Items.Add(DR("PT_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                obj.ComboBox46.Items.Clear()
                                query = "Select PO_VAL From [" & servername & "].[dbo].[TBL_PASS_O]"
                                command.CommandText = query
                                DR = command.ExecuteReader
                                If DR.HasRows Then
                                    obj.ComboBox46.Items.Add("")
                                    While DR.Read
                                        obj.ComboBox46.Items.Add(DR("PO_VAL").ToString())
                                    End While
                                End If
                                DR.Close()
                                conn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Shows the default event type and course stored for the current station, read from
    ''' TBL_DEFAULTS_SM by WNAME, as text appended to Label149.
    ''' </summary>
    Public Sub GetDefaultE(obj As Main)
        Try
            ' The label is reset to "Default:" and hidden before any lookup, so it stays hidden
            ' unless a matching row has a non-blank EVENT_TYPE or EVENTCOURSE; an unset dtkey, a
            ' skipped branch or an exception therefore never shows text left from an earlier call.
            obj.Label149.Text = "Default:"
            obj.Label149.Visible = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbsource = Transform(My.Settings.dtkey, "123")
                If dbsource.Trim() = "A" Then
                    If My.Settings.dpkey.Trim().Length > 0 Then
                        dbsource = Transform(My.Settings.dpkey, "123")
                    Else
                        dbsource = ""
                    End If
                    If dbsource.Trim().Length > 0 Then
                        Dim conn As OleDbConnection = New OleDbConnection
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbsource & """;Persist Security Info=False;"
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' A blank or whitespace wname falls back to the station name "Admin".
                            Dim stationName As String = "Admin"
                            If wname.Trim().Length > 0 Then
                                stationName = wname
                            End If
                            Dim query As String
                            ' OLE DB binds ? placeholders by position, so the name "@WNAME" given
                            ' to AddWithValue below plays no part in matching; the one parameter
                            ' fills the one placeholder.
                            query = "SELECT * FROM TBL_DEFAULTS_SM WHERE WNAME=?"
                            Dim command As OleDbCommand
                            command = New OleDbCommand(query, conn)
                            command.Parameters.AddWithValue("@WNAME", stationName)
                            Dim DR As OleDbDataReader = command.ExecuteReader
                            ' Each matching row appends to the text: EVENT_TYPE "Race" with
                            ' EVENTCOURSE "North" gives "Default: Race - North", only EVENTCOURSE
                            ' "North" gives "Default: - North", and a second row would be appended
                            ' after the first.
                            If DR.HasRows Then
                                While DR.Read
                                    ' Visible becomes True as soon as either piece is added; a row
                                    ' with both columns blank adds nothing and leaves the label
                                    ' hidden.
                                    If DR("EVENT_TYPE").ToString().Trim().Length > 0 Then
                                        obj.Label149.Text = obj.Label149.Text & " " & DR("EVENT_TYPE").ToString()
                                        obj.Label149.Visible = True
                                    End If
                                    If DR("EVENTCOURSE").ToString().Trim().Length > 0 Then
                                        obj.Label149.Text = obj.Label149.Text & " - " & DR("EVENTCOURSE").ToString()
                                        obj.Label149.Visible = True
                                    End If
                                End While
                            End If
                            DR.Close()
                            conn.Close()
                        End If
                    End If
                ElseIf dbsource.Trim() = "S" Then
                    ' The SQL Server path builds its connection string exactly as the other
                    ' methods do.
                    dbsource = Transform(My.Settings.dpkey, "123")
                    If dbsource.Trim().Length > 0 Then
                        Dim strconn As String
                        Dim conn As SqlConnection
                        Dim servername As String = ""
                        If My.Settings.dsvr.Trim().Length > 0 Then
                            servername = Transform(My.Settings.dsvr, "123")
                        Else
                            servername = ""
                        End If
                        Dim username As String = ""
                        Dim password As String = ""
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim().Length > 0 Then
                                    username = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim().Length > 0 Then
                                    password = Transform(My.Settings.dpwd, "123")
                                End If
                                strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                            End If
                        Else
                            If My.Settings.dun.Trim().Length > 0 Then
                                username = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim().Length > 0 Then
                                password = Transform(My.Settings.dpwd, "123")
                            End If
                            strconn = "Data Source=" & dbsource & ";Initial Catalog=" & servername & ";User ID=" & username & ";Password=" & password
                        End If
                        If strconn.Trim().Length > 0 Then
                            conn = New SqlConnection(strconn)
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                ' The station-name fallback to "Admin" matches the OLE DB branch.
                                Dim stationName As String = "Admin"
                                If wname.Trim().Length > 0 Then
                                    stationName = wname
                                End If
                                Dim query As String
                                ' SqlClient binds parameters by name, so the @WNAME placeholder
                                ' here must match the name passed to AddWithValue below.
                                query = "SELECT * FROM [" & servername & "].[dbo].[TBL_DEFAULTS_SM] WHERE WNAME=@WNAME"
                                Dim command As SqlCommand
                                command = New SqlCommand(query, conn)
                                command.Parameters.AddWithValue("@WNAME", stationName)
                                Dim DR As SqlDataReader = command.ExecuteReader
                                ' The text is built the same way as in the OLE DB branch: " "
                                ' before EVENT_TYPE, " - " before EVENTCOURSE, one append per
                                ' matching row.
                                If DR.HasRows Then
                                    While DR.Read
                                        If DR("EVENT_TYPE").ToString().Trim().Length > 0 Then
                                            obj.Label149.Text = obj.Label149.Text & " " & DR("EVENT_TYPE").ToString()
                                            obj.Label149.Visible = True
                                        End If
                                        If DR("EVENTCOURSE").ToString().Trim().Length > 0 Then
                                            obj.Label149.Text = obj.Label149.Text & " - " & DR("EVENTCOURSE").ToString()
                                            obj.Label149.Visible = True
                                        End If
                                    End While
                                End If
                                DR.Close()
                                conn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
End Module
