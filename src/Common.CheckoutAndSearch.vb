' Closes visits and searches member records in whichever database the saved settings select: a
' file opened through the ACE OLE DB provider, or a SQL Server database reached through SqlClient.
' Each public function repeats the same setup. dtkey, passed through Common.Transform, picks the
' "A" or "S" branch, and dpkey, dsvr, daun, dun and dpwd, transformed the same way, supply the
' file path or the server, database and login. Every call opens its own connection, runs one
' command and closes it, so no connection state is shared and no call order is required. Failures
' are swallowed: the checkout functions report False and the search reports Nothing, the same
' values they give for an unmatched visit or an empty result.
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Module Common

    'checkout-A
    Public Function CheckoutA(mstr As String, frm As Main) As Boolean
        ' Marks the visit whose VISIT_ID equals mstr as checked out in TBL_VISIT_HISTORY_A,
        ' storing the trimmed text of frm.ComboBox3 and frm.ComboBox4 in CUSTOM_1 and CUSTOM_2.
        ' Returns True only when the update changed at least one row. An unknown visit id, an
        ' unrecognised dtkey, a blank data path or any exception gives False. The WHERE clause
        ' does not test VISIT_STATUS, so a visit that is already OUT gets its time rewritten and
        ' still returns True.
        Try
            ' Setting the return variable first means every path that ends without an assignment
            ' below, including the branches with no Else, returns False.
            CheckoutA = False
            ' An unset dtkey skips all work and the result stays False.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' The transformed dtkey selects the back end: "A" for the ACE OLE DB file, "S" for
                ' SQL Server. The comparison is made on the trimmed value and is case-sensitive,
                ' so any other value, such as "a", falls through both branches and returns False.
                Dim prv As String = Common.Transform(My.Settings.dtkey, "123")
                If prv.Trim = "A" Then
                    ' In this branch dpkey holds the database file path once transformed. A blank
                    ' setting leaves prv empty, so the path check below skips the connection.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        prv = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        prv = ""
                    End If
                    If prv.Trim.Length > 0 Then
                        Dim acc_conn As OleDbConnection = New OleDbConnection()
                        ' The path is wrapped in double quotes inside the connection string, so a
                        ' path containing spaces or semicolons stays one value.
                        acc_conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & prv & """;Persist Security Info=False;"
                        ' Open throws if the file cannot be opened or the provider is not
                        ' installed, and the Catch at the end turns that into False.
                        acc_conn.Open()
                        Dim sout As String = "OUT"
                        If acc_conn.State = ConnectionState.Open Then
                            ' OLE DB binds ? placeholders by position, not by name, so the three
                            ' parameters below must be added in the order CUSTOM_1, CUSTOM_2,
                            ' VISIT_ID. The checkout time and status are written into the text
                            ' itself; the time comes from Date.Now.ToString, so its layout follows
                            ' the current culture.
                            Dim query As String = "Update TBL_VISIT_HISTORY_A Set VISIT_OUT='" & Date.Now.ToString & "',CUSTOM_1=?,CUSTOM_2=?,VISIT_STATUS='" & sout & "' WHERE VISIT_ID=?"
                            Dim cmd As New OleDbCommand(query, acc_conn)
                            ' Trim strips surrounding spaces from the combo box text before it is
                            ' stored, and an empty combo box stores an empty string rather than
                            ' NULL.
                            cmd.Parameters.AddWithValue("@custom1", frm.ComboBox3.Text.Trim)
                            cmd.Parameters.AddWithValue("@custom2", frm.ComboBox4.Text.Trim)
                            ' mstr is passed exactly as given, without trimming.
                            cmd.Parameters.AddWithValue("@visitid", mstr)
                            ' ExecuteNonQuery returns the count of updated rows, so 0 means no
                            ' visit matched mstr and the function keeps False.
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery
                            If rowsAffected > 0 Then
                                CheckoutA = True
                            End If
                            acc_conn.Close()
                        End If
                    Else
                        'set data path
                    End If
                ElseIf prv.Trim = "S" Then
                    ' For SQL Server, dpkey holds the server name once transformed. Unlike the "A"
                    ' branch, it is transformed without first checking the setting's length.
                    ' dsvr's transformed value becomes dbName, and a blank dsvr leaves it empty.
                    prv = Common.Transform(My.Settings.dpkey, "123")
                    If prv.Trim.Length > 0 Then
                        Dim sql_conn As SqlClient.SqlConnection
                        Dim connString As String
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        ' daun chooses the login mode. Only a transformed value of exactly "yes"
                        ' (case-sensitive, untrimmed) uses Windows integrated security. Any other
                        ' value, or a blank setting, builds a SQL login from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            Dim chkaunvr As String = Common.Transform(My.Settings.daun, "123")
                            If chkaunvr = "yes" Then
                                ' With SSPI the connection authenticates as the Windows account
                                ' running the program, so dun and dpwd are not read.
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                ' A blank dun or dpwd setting leaves usr or pwd as an empty string
                                ' in the connection string.
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            ' This branch matches the non-"yes" branch above: a blank daun setting
                            ' also means a SQL login.
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        ' sout is the status literal written into VISIT_STATUS, and both back ends
                        ' write the same value.
                        Dim sout As String = "OUT"
                        If connString.Trim.Length > 0 Then
                            sql_conn = New SqlClient.SqlConnection(connString)
                            ' Open throws on an unreachable server or a failed login, and the
                            ' outer Catch returns False.
                            sql_conn.Open()
                            If sql_conn.State = ConnectionState.Open Then
                                ' dbName is used both as the Initial Catalog and as the database part
                                ' of the three-part table name.
                                Dim sqlquery As String = "Update [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_A] Set VISIT_OUT='" & Date.Now.ToString & "',CUSTOM_1=@custom1,CUSTOM_2=@custom2,VISIT_STATUS='" & sout & "' WHERE VISIT_ID=@visitid"
                                ' SqlClient binds by name, so @custom1, @custom2 and @visitid must
                                ' match the names in the text. Unlike the OLE DB branch, the order
                                ' of the Add calls does not matter here.
                                Dim cmd As New SqlClient.SqlCommand(sqlquery, sql_conn)
                                cmd.Parameters.AddWithValue("@custom1", frm.ComboBox3.Text.Trim)
                                cmd.Parameters.AddWithValue("@custom2", frm.ComboBox4.Text.Trim)
                                cmd.Parameters.AddWithValue("@visitid", mstr)
                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery
                                If rowsAffected > 0 Then
                                    CheckoutA = True
                                End If
                                sql_conn.Close()
                            End If
                        End If
                    Else
                        'set data path
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, whether from Transform, Open or the update, lands here. It is
            ' reported only as False, and the exception itself is discarded.
            CheckoutA = False
        End Try
    End Function

    ''' <summary>
    ''' Performs the same checkout as CheckoutA, but against TBL_VISIT_HISTORY_E, and sets only
    ''' VISIT_OUT and VISIT_STATUS; no custom columns are written. Returns True only when a row with
    ''' VISIT_ID equal to mstr was updated. An unknown id, unrecognised settings or any exception
    ''' gives False. As in CheckoutA, a visit that is already checked out is updated again and
    ''' returns True.
    ''' </summary>
    Public Function CheckoutE(mstr As String, frm As Main) As Boolean
        Try
            CheckoutE = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim prv As String = Common.Transform(My.Settings.dtkey, "123")
                If prv.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        prv = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        prv = ""
                    End If
                    Dim sout As String = "OUT"
                    If prv.Trim.Length > 0 Then
                        Dim acc_conn As OleDbConnection = New OleDbConnection()
                        acc_conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & prv & """;Persist Security Info=False;"
                        acc_conn.Open()
                        If acc_conn.State = ConnectionState.Open Then
                            ' With one ? placeholder, only the mstr parameter is bound. The time
                            ' and status are in the text, so any placeholder added later needs a
                            ' matching parameter in the same position.
                            Dim query As String = "Update TBL_VISIT_HISTORY_E Set VISIT_OUT='" & Date.Now.ToString & "',VISIT_STATUS='" & sout & "' WHERE VISIT_ID=?"
                            Dim cmd As New OleDbCommand(query, acc_conn)
                            cmd.Parameters.AddWithValue("@visitid", mstr)
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery
                            If rowsAffected > 0 Then
                                CheckoutE = True
                            End If
                            acc_conn.Close()
                        End If
                    Else
                        'set data path
                    End If
                ElseIf prv.Trim = "S" Then
                    ' The server name comes from dpkey, the database name from dsvr and the login
                    ' mode from daun, built the same way as in CheckoutA. A change to this
                    ' connection logic has to be made in all three public functions.
                    prv = Common.Transform(My.Settings.dpkey, "123")
                    If prv.Trim.Length > 0 Then
                        Dim sql_conn As SqlClient.SqlConnection
                        Dim connString As String
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            Dim chkaunvr As String = Common.Transform(My.Settings.daun, "123")
                            If chkaunvr = "yes" Then
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        Dim sout As String = "OUT"
                        If connString.Trim.Length > 0 Then
                            ' The branches above always produce a non-empty connString, since it at
                            ' least holds the key names.
                            sql_conn = New SqlClient.SqlConnection(connString)
                            sql_conn.Open()
                            If sql_conn.State = ConnectionState.Open Then
                                ' Only @visitid is bound, and the table is addressed through
                                ' dbName in the three-part name, as in CheckoutA.
                                Dim sqlquery As String = "Update [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_E] Set VISIT_OUT='" & Date.Now.ToString & "',VISIT_STATUS='" & sout & "' WHERE VISIT_ID=@visitid"
                                Dim cmd As New SqlClient.SqlCommand(sqlquery, sql_conn)
                                cmd.Parameters.AddWithValue("@visitid", mstr)
                                ' Zero rows means no visit matched mstr, which leaves False.
                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery
                                If rowsAffected > 0 Then
                                    CheckoutE = True
                                End If
                                sql_conn.Close()
                            End If
                        End If
                    Else
                        'set data path
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors of any kind are reported only as False.
            CheckoutE = False
        End Try
    End Function

    ''' <summary>
    ''' Finds members matching up to five criteria (last name, first name, date of birth, first
    ''' address line and RELID) and returns the joined rows of TBL_MEMBERS and TBL_MEMBERS_SM. Each
    ''' non-blank argument adds one condition, and all conditions are joined with AND. A trailing *
    ''' turns a criterion into a prefix match. Returns a DataTable only when at least one row
    ''' matches; no match, an unrecognised back end and any failure all return Nothing. A Nothing
    ''' argument throws at its Trim inside the Try, so it also yields Nothing.
    ''' </summary>
    Public Function SearchTrack(lnm As String, fnm As String, dob As String, add As String, relid As String) As DataTable
        Try
            ' Starting with Nothing means every branch that ends without a result, including an
            ' unrecognised dtkey, returns Nothing.
            SearchTrack = Nothing
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim prv As String = Common.Transform(My.Settings.dtkey, "123")
                If prv.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        prv = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        prv = ""
                    End If
                    If prv.Trim.Length > 0 Then
                        Dim acc_conn As OleDbConnection = New OleDbConnection()
                        acc_conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & prv & """;Persist Security Info=False;"
                        ' Using closes and disposes the connection at End Using, whether the block
                        ' finishes or throws.
                        Using acc_conn
                        acc_conn.Open()
                        If acc_conn.State = ConnectionState.Open Then
                            ' Conditions are appended straight after WHERE. With every criterion
                            ' blank, nothing is appended, the text ends in WHERE, ExecuteReader
                            ' throws, and the outer Catch returns Nothing. The LEFT JOIN keeps
                            ' members that have no TBL_MEMBERS_SM row, with NULLs in that table's
                            ' columns.
                            Dim query As String = "SELECT * FROM TBL_MEMBERS LEFT JOIN TBL_MEMBERS_SM ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE "
                            ' Parameters are collected alongside the text and attached at the end.
                            ' Because OLE DB binds ? by position, each Add must happen in the same
                            ' order as its ? is appended, which the fixed lnm, fnm, dob, add,
                            ' relid sequence ensures.
                            Dim pars As New List(Of OleDbParameter)
                            If lnm.Trim.Length > 0 Then
                                ' Only a trailing * counts, and only after trimming: " Sm* "
                                ' becomes the pattern "Sm%", and "*" alone becomes "%", which
                                ' matches every non-null name. Without a star, the untrimmed value
                                ' is compared, so " Smith" matches only a stored " Smith".
                                If lnm.Trim.Substring(lnm.Trim.Length - 1, 1) = "*" Then
                                    ' ALIKE reads % as the any-characters wildcard whatever ANSI
                                    ' mode the database uses, which is why the star is replaced by
                                    ' % in the parameter value.
                                    query &= "TBL_MEMBERS.LNAME ALIKE ?"
                                    pars.Add(New OleDbParameter("@lnm", lnm.Trim.Substring(0, lnm.Trim.Length - 1) & "%"))
                                Else
                                    query &= "TBL_MEMBERS.LNAME=?"
                                    pars.Add(New OleDbParameter("@lnm", lnm))
                                End If
                            End If
                            If fnm.Trim.Length > 0 Then
                                ' The Contains tests ask whether an earlier condition was already
                                ' appended, which decides whether this one needs a leading AND.
                                ' They search the whole text; this works because the fixed SELECT
                                ' and JOIN part contains none of LNAME=, FNAME=, DOB=, ADDRESS1=
                                ' or ALIKE. Example: lnm "Sm*" and fnm "Ann" give "WHERE
                                ' TBL_MEMBERS.LNAME ALIKE ? AND TBL_MEMBERS.FNAME=?" with the
                                ' values "Sm%" and "Ann".
                                If query.Contains("LNAME=") Or query.Contains("ALIKE") Then
                                    If fnm.Trim.Substring(fnm.Trim.Length - 1, 1) = "*" Then
                                        query &= " AND TBL_MEMBERS.FNAME ALIKE ?"
                                        pars.Add(New OleDbParameter("@fnm", fnm.Trim.Substring(0, fnm.Trim.Length - 1) & "%"))
                                    Else
                                        query &= " AND TBL_MEMBERS.FNAME=?"
                                        pars.Add(New OleDbParameter("@fnm", fnm))
                                    End If
                                Else
                                    If fnm.Trim.Substring(fnm.Trim.Length - 1, 1) = "*" Then
                                        query &= "TBL_MEMBERS.FNAME ALIKE ?"
                                        pars.Add(New OleDbParameter("@fnm", fnm.Trim.Substring(0, fnm.Trim.Length - 1) & "%"))
                                    Else
                                        query &= "TBL_MEMBERS.FNAME=?"
                                        pars.Add(New OleDbParameter("@fnm", fnm))
                                    End If
                                End If
                            End If
                            ' Date of birth has no wildcard form and is always an exact match.
                            ' Example: dob "03/04/1990" parses as 4 March 1990 at midnight, so
                            ' only a stored DOB equal to that exact value, including its time
                            ' part, matches.
                            If dob.Trim.Length > 0 Then
                                ' A prefix match on either name puts ALIKE in the text, so that
                                ' also counts as an earlier condition here.
                                If query.Contains("LNAME=") Or query.Contains("FNAME=") Or query.Contains("ALIKE") Then
                                    query &= " AND TBL_MEMBERS.DOB=?"
                                    ' dob is month-first text, read the same under any culture. Text
                                    ' it cannot read throws, and the whole search returns Nothing.
                                    pars.Add(New OleDbParameter("@dob", Convert.ToDateTime(dob, Globalization.CultureInfo.InvariantCulture)))
                                Else
                                    query &= "TBL_MEMBERS.DOB=?"
                                    pars.Add(New OleDbParameter("@dob", Convert.ToDateTime(dob, Globalization.CultureInfo.InvariantCulture)))
                                End If
                            End If
                            If add.Trim.Length > 0 Then
                                ' The address test adds DOB= to the markers, since a date
                                ' condition may now come before it.
                                If query.Contains("LNAME=") Or query.Contains("FNAME=") Or query.Contains("DOB=") Or query.Contains("ALIKE") Then
                                    If add.Trim.Substring(add.Trim.Length - 1, 1) = "*" Then
                                        query &= " AND TBL_MEMBERS.ADDRESS1 ALIKE ?"
                                        pars.Add(New OleDbParameter("@add", add.Trim.Substring(0, add.Trim.Length - 1) & "%"))
                                    Else
                                        query &= " AND TBL_MEMBERS.ADDRESS1=?"
                                        pars.Add(New OleDbParameter("@add", add))
                                    End If
                                Else
                                    If add.Trim.Substring(add.Trim.Length - 1, 1) = "*" Then
                                        query &= "TBL_MEMBERS.ADDRESS1 ALIKE ?"
                                        pars.Add(New OleDbParameter("@add", add.Trim.Substring(0, add.Trim.Length - 1) & "%"))
                                    Else
                                        query &= "TBL_MEMBERS.ADDRESS1=?"
                                        pars.Add(New OleDbParameter("@add", add))
                                    End If
                                End If
                            End If
                            ' RELID is the last criterion, so its test covers every earlier
                            ' marker, and the text never needs a RELID= marker.
                            If relid.Trim.Length > 0 Then
                                If query.Contains("LNAME=") Or query.Contains("FNAME=") Or query.Contains("DOB=") Or query.Contains("ADDRESS1=") Or query.Contains("ALIKE") Then
                                    If relid.Trim.Substring(relid.Trim.Length - 1, 1) = "*" Then
                                        query &= " AND TBL_MEMBERS.RELID ALIKE ?"
                                        pars.Add(New OleDbParameter("@relid", relid.Trim.Substring(0, relid.Trim.Length - 1) & "%"))
                                    Else
                                        query &= " AND TBL_MEMBERS.RELID=?"
                                        pars.Add(New OleDbParameter("@relid", relid))
                                    End If
                                Else
                                    If relid.Trim.Substring(relid.Trim.Length - 1, 1) = "*" Then
                                        query &= "TBL_MEMBERS.RELID ALIKE ?"
                                        pars.Add(New OleDbParameter("@relid", relid.Trim.Substring(0, relid.Trim.Length - 1) & "%"))
                                    Else
                                        query &= "TBL_MEMBERS.RELID=?"
                                        pars.Add(New OleDbParameter("@relid", relid))
                                    End If
                                End If
                            End If
                            Dim cmd As New OleDbCommand(query, acc_conn)
                            ' AddRange attaches the parameters in list order, which is the order
                            ' their ? placeholders appear.
                            cmd.Parameters.AddRange(pars.ToArray)
                            Dim dr As OleDbDataReader = cmd.ExecuteReader
                            ' When there are no rows, the function returns Nothing instead of an
                            ' empty table, so callers cannot tell a search with no match from an
                            ' error.
                            If dr.HasRows Then
                                Dim dt As New DataTable
                                Try
                                    ' Load reads every row from the reader and builds the columns
                                    ' from its schema. If Load throws, the result is Nothing, and
                                    ' the reader and connection are still closed below.
                                    dt.Load(dr)
                                    SearchTrack = dt
                                Catch ex As Exception
                                    SearchTrack = Nothing
                                End Try
                            Else
                                SearchTrack = Nothing
                            End If
                            ' The reader is closed before the connection on the normal path, and
                            ' End Using disposes the connection on every path.
                            dr.Close()
                            acc_conn.Close()
                        Else
                            ' A connection that opens without reaching the Open state also gives
                            ' Nothing.
                            SearchTrack = Nothing
                        End If
                        End Using
                    Else
                        'set data path
                    End If
                ElseIf prv.Trim = "S" Then
                    ' The SQL Server branch reads dpkey, dsvr, daun, dun and dpwd exactly as the
                    ' checkout functions do.
                    prv = Common.Transform(My.Settings.dpkey, "123")
                    If prv.Trim.Length > 0 Then
                        Dim sql_conn As SqlClient.SqlConnection
                        Dim connString As String
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            Dim chkaunvr As String = Common.Transform(My.Settings.daun, "123")
                            If chkaunvr = "yes" Then
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & prv & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        If connString.Trim.Length > 0 Then
                            sql_conn = New SqlClient.SqlConnection(connString)
                            ' Using disposes sql_conn at End Using even when the query or Load
                            ' throws.
                            Using sql_conn
                            sql_conn.Open()
                            If sql_conn.State = ConnectionState.Open Then
                                ' Both tables are qualified with dbName and dbo, while the ON
                                ' clause and every condition refer to them by table name alone,
                                ' which SQL Server resolves because each table appears once in the
                                ' query. As with OLE DB, all-blank criteria leave a bare WHERE,
                                ' the command fails and the result is Nothing.
                                Dim sqlquery As String = "SELECT * FROM [" & dbName & "].[dbo].[TBL_MEMBERS] LEFT JOIN [" & dbName & "].[dbo].[TBL_MEMBERS_SM] ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE "
                                ' SqlClient binds by name, so each @name in the text must match
                                ' the name given to its SqlParameter, and the order of this list
                                ' does not matter.
                                Dim pars As New List(Of SqlClient.SqlParameter)
                                If lnm.Trim.Length > 0 Then
                                    If lnm.Trim.Substring(lnm.Trim.Length - 1, 1) = "*" Then
                                        ' LIKE on SQL Server uses % for any characters, matching
                                        ' the % appended after the star is stripped. Characters
                                        ' such as _ or [ ] in the typed value are also read as
                                        ' LIKE wildcards, since the value is passed as typed.
                                        sqlquery &= "TBL_MEMBERS.LNAME LIKE @lnm"
                                        pars.Add(New SqlClient.SqlParameter("@lnm", lnm.Trim.Substring(0, lnm.Trim.Length - 1) & "%"))
                                    Else
                                        sqlquery &= "TBL_MEMBERS.LNAME=@lnm"
                                        pars.Add(New SqlClient.SqlParameter("@lnm", lnm))
                                    End If
                                End If
                                If fnm.Trim.Length > 0 Then
                                    ' Here the marker is LIKE rather than ALIKE. The base SELECT
                                    ' text contains no LIKE, LNAME= or FNAME=, so the checks only
                                    ' see conditions added below.
                                    If sqlquery.Contains("LNAME=") Or sqlquery.Contains("LIKE") Then
                                        If fnm.Trim.Substring(fnm.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= " AND TBL_MEMBERS.FNAME LIKE @fnm"
                                            pars.Add(New SqlClient.SqlParameter("@fnm", fnm.Trim.Substring(0, fnm.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= " AND TBL_MEMBERS.FNAME=@fnm"
                                            pars.Add(New SqlClient.SqlParameter("@fnm", fnm))
                                        End If
                                    Else
                                        If fnm.Trim.Substring(fnm.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= "TBL_MEMBERS.FNAME LIKE @fnm"
                                            pars.Add(New SqlClient.SqlParameter("@fnm", fnm.Trim.Substring(0, fnm.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= "TBL_MEMBERS.FNAME=@fnm"
                                            pars.Add(New SqlClient.SqlParameter("@fnm", fnm))
                                        End If
                                    End If
                                End If
                                If dob.Trim.Length > 0 Then
                                    ' A dob that Convert.ToDateTime cannot read throws out of this
                                    ' branch to the outer Catch, and the search returns Nothing.
                                    If sqlquery.Contains("LNAME=") Or sqlquery.Contains("FNAME=") Or sqlquery.Contains("LIKE") Then
                                        sqlquery &= " AND TBL_MEMBERS.DOB=@dob"
                                        ' The parsed date goes to SQL Server as a date, so the
                                        ' server's language setting does not change its reading.
                                        pars.Add(New SqlClient.SqlParameter("@dob", Convert.ToDateTime(dob, Globalization.CultureInfo.InvariantCulture)))
                                    Else
                                        sqlquery &= "TBL_MEMBERS.DOB=@dob"
                                        pars.Add(New SqlClient.SqlParameter("@dob", Convert.ToDateTime(dob, Globalization.CultureInfo.InvariantCulture)))
                                    End If
                                End If
                                If add.Trim.Length > 0 Then
                                    If sqlquery.Contains("LNAME=") Or sqlquery.Contains("FNAME=") Or sqlquery.Contains("DOB=") Or sqlquery.Contains("LIKE") Then
                                        If add.Trim.Substring(add.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= " AND TBL_MEMBERS.ADDRESS1 LIKE @add"
                                            pars.Add(New SqlClient.SqlParameter("@add", add.Trim.Substring(0, add.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= " AND TBL_MEMBERS.ADDRESS1=@add"
                                            pars.Add(New SqlClient.SqlParameter("@add", add))
                                        End If
                                    Else
                                        If add.Trim.Substring(add.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= "TBL_MEMBERS.ADDRESS1 LIKE @add"
                                            pars.Add(New SqlClient.SqlParameter("@add", add.Trim.Substring(0, add.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= "TBL_MEMBERS.ADDRESS1=@add"
                                            pars.Add(New SqlClient.SqlParameter("@add", add))
                                        End If
                                    End If
                                End If
                                If relid.Trim.Length > 0 Then
                                    If sqlquery.Contains("LNAME=") Or sqlquery.Contains("FNAME=") Or sqlquery.Contains("DOB=") Or sqlquery.Contains("ADDRESS1=") Or sqlquery.Contains("LIKE") Then
                                        If relid.Trim.Substring(relid.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= " AND TBL_MEMBERS.RELID LIKE @relid"
                                            pars.Add(New SqlClient.SqlParameter("@relid", relid.Trim.Substring(0, relid.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= " AND TBL_MEMBERS.RELID=@relid"
                                            pars.Add(New SqlClient.SqlParameter("@relid", relid))
                                        End If
                                    Else
                                        If relid.Trim.Substring(relid.Trim.Length - 1, 1) = "*" Then
                                            sqlquery &= "TBL_MEMBERS.RELID LIKE @relid"
                                            pars.Add(New SqlClient.SqlParameter("@relid", relid.Trim.Substring(0, relid.Trim.Length - 1) & "%"))
                                        Else
                                            sqlquery &= "TBL_MEMBERS.RELID=@relid"
                                            pars.Add(New SqlClient.SqlParameter("@relid", relid))
                                        End If
                                    End If
                                End If
                                ' The command runs on the open connection inside the Using block,
                                ' and Load reads the reader fully before the connection closes.
                                Dim cmd As New SqlClient.SqlCommand(sqlquery, sql_conn)
                                cmd.Parameters.AddRange(pars.ToArray)
                                Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                                ' As in the OLE DB branch, no rows gives Nothing rather than an
                                ' empty table.
                                If dr.HasRows Then
                                    Dim dt As New DataTable
                                    Try
                                        dt.Load(dr)
                                        SearchTrack = dt
                                    Catch ex As Exception
                                        SearchTrack = Nothing
                                    End Try
                                Else
                                    SearchTrack = Nothing
                                End If
                                dr.Close()
                                sql_conn.Close()
                            Else
                                SearchTrack = Nothing
                            End If
                            End Using
                        Else
                            SearchTrack = Nothing
                        End If
                    Else
                        'set data path
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a Nothing argument reaching Trim, an unreadable dob or a
            ' failed Open, returns Nothing.
            SearchTrack = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one line to importlog.txt under Documents\BrasaVioDataStore\log\ followed by str,
    ''' creating the folder and file on first use. s is a zero-based record index printed one-based,
    ''' so s = "4" writes "Import Error - Record 5". A non-numeric s makes CInt throw, and nothing
    ''' here catches it, so the exception reaches the caller.
    ''' </summary>
    Private Sub WriteLogToFile(str As String, s As String)
        ' MyDocuments resolves to the current user's Documents folder, so each Windows user gets a
        ' separate log tree.
        Dim doc As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' CreateDirectory also creates any missing parent folders, so the log tree need not exist
        ' beforehand. str becomes a folder name, so characters not allowed in a path make these
        ' calls throw.
        If Not System.IO.Directory.Exists(doc & "\BrasaVioDataStore\log\" & str) Then
            System.IO.Directory.CreateDirectory(doc & "\BrasaVioDataStore\log\" & str)
        End If
        ' Both branches write the identical line: the first creates the file, the second appends
        ' to the existing one. Each call opens, writes, flushes and closes the file, so no handle
        ' stays open between calls.
        If Not System.IO.File.Exists(doc & "\BrasaVioDataStore\log\" & str & "\importlog.txt") Then
            Dim sw As StreamWriter = System.IO.File.CreateText(doc & "\BrasaVioDataStore\log\" & str & "\importlog.txt")
            sw.WriteLine("Import Error - Record " & (CInt(s) + 1))
            sw.Flush()
            sw.Close()
        Else
            Dim sw As StreamWriter = System.IO.File.AppendText(doc & "\BrasaVioDataStore\log\" & str & "\importlog.txt")
            sw.WriteLine("Import Error - Record " & (CInt(s) + 1))
            sw.Flush()
            sw.Close()
        End If
    End Sub
End Module
