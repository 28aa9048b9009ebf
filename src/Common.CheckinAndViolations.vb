' Records member check-ins and violations into either an OLE DB database file or a SQL Server
' database, and checks a list box for duplicate text. Each database method passes
' My.Settings.dtkey through Transform to choose the backend. The code "A" selects a file path
' taken from dpkey. The code "S" selects a server from dpkey, a catalog from dsvr, and either
' integrated security or a user and password from dun and dpwd. The values written come from
' controls on the Main form passed in, plus the module-level oNotes and wname shared with the rest
' of Common. Each database method turns any exception into False, so callers learn that a write
' failed but not why.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Common

    ''' <summary>
    ''' Writes one "IN" visit row to TBL_VISIT_HISTORY_A for the member in txtID, with VISIT_OUT as
    ''' an empty string. If that row is added, it also sets the member's LAST_VISIT_DATE to today.
    ''' It returns False when dtkey is empty, the backend code is neither "A" nor "S", the database
    ''' setting is blank, or any step throws.
    ''' </summary>
    Public Function CheckinA(ByVal frm As Main) As Boolean
        Try
            ' Assigning to the function name sets the default result, so every path that skips the
            ' insert returns False.
            CheckinA = False

            ' An empty dtkey means the method does nothing and returns False.
            If (Not String.IsNullOrEmpty(My.Settings.dtkey)) Then
                ' dbKey first holds the backend code and is then reused for the database location,
                ' so the comparisons against "A" and "S" must happen before it is overwritten.
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If (dbKey.Trim = "A") Then
                    ' A blank dpkey leaves dbKey empty, which skips the whole OLE DB branch and
                    ' keeps the False result.
                    If (My.Settings.dpkey.Trim.Length > 0) Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If

                    If (dbKey.Trim.Length > 0) Then

                        Dim cn As New OleDbConnection()
                        Using cn
                        ' The file path from dpkey is wrapped in double quotes, so a path
                        ' containing spaces or semicolons stays a single Data Source value.
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbKey & """;Persist Security Info=False;"
                        ' Open throws if the file or provider cannot be reached, and the catch
                        ' then returns False.
                        cn.Open()

                        Dim status As String = "IN"

                        If (cn.State = ConnectionState.Open) Then
                            ' OLE DB ignores parameter names and binds each ? placeholder by
                            ' position, so the AddWithValue calls below must stay in the same
                            ' order as the column list.
                            Dim query As String = "Insert Into TBL_VISIT_HISTORY_A (MEMBER_ID,CUSTOM_1,CUSTOM_2,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS,PASS,GUESTS,LOGIN) Values(?,?,?,?,?,?,?,?,?,?)"
                            Dim mcmd As New OleDbCommand(query, cn)
                            mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                            mcmd.Parameters.AddWithValue("@CUSTOM_1", frm.ComboBox3.Text.Trim)
                            mcmd.Parameters.AddWithValue("@CUSTOM_2", frm.ComboBox4.Text.Trim)
                            ' The check-in time is stored as text in the current culture's format,
                            ' so anything reading VISIT_IN must parse it with the same culture.
                            mcmd.Parameters.AddWithValue("@VISIT_IN", Date.Now.ToString)
                            mcmd.Parameters.AddWithValue("@VISIT_OUT", "")
                            mcmd.Parameters.AddWithValue("@VISIT_NOTE", oNotes.Trim)
                            mcmd.Parameters.AddWithValue("@VISIT_STATUS", status)
                            mcmd.Parameters.AddWithValue("@PASS", frm.ComboBox56.Text.Trim)
                            mcmd.Parameters.AddWithValue("@GUESTS", frm.ComboBox70.Text.Trim)
                            ' If(wname, "") writes an empty LOGIN when wname is Nothing, instead
                            ' of passing a null parameter.
                            mcmd.Parameters.AddWithValue("@LOGIN", If(wname, ""))
                            Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                            ' Only the visit insert decides success. If the member update below
                            ' throws, control goes to the catch and the method returns False, even
                            ' though the visit row is already written.
                            If (rowsAffected > 0) Then
                                CheckinA = True

                                ' LAST_VISIT_DATE receives today's date as culture-formatted text.
                                ' If no member row matches the ID, nothing is updated and the
                                ' result stays True.
                                Dim sql As String = "Update TBL_MEMBERS Set LAST_VISIT_DATE= ? Where MEMBER_ID= ?"
                                Dim mcmd1 As New OleDbCommand(sql, cn)
                                mcmd1.Parameters.AddWithValue("@LAST_VISIT_DATE", Date.Today.ToString)
                                ' The member is matched by the same trimmed txtID text that was
                                ' stored in the visit row.
                                mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                mcmd1.ExecuteNonQuery()
                            End If
                            cn.Close()
                        End If
                        End Using
                    End If

                ElseIf (dbKey.Trim = "S") Then

                    ' In the "S" branch, dbKey becomes the server used as Data Source, and dsvr
                    ' supplies the catalog name.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If (dbKey.Trim.Length > 0) Then
                        Dim dbName As String = ""
                        If (My.Settings.dsvr.Trim.Length > 0) Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim un As String = ""
                        Dim pw As String = ""

                        Dim connString As String
                        ' When daun transforms to exactly "yes", Windows integrated security is
                        ' used and dun and dpwd are ignored. Any other value, or a blank daun,
                        ' builds a SQL login from dun and dpwd.
                        If (My.Settings.daun.Trim.Length > 0) Then
                            If (Transform(My.Settings.daun, "123") = "yes") Then
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If (My.Settings.dun.Trim.Length > 0) Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If (My.Settings.dpwd.Trim.Length > 0) Then
                                    pw = Transform(My.Settings.dpwd, "123")
                                End If
                                ' A blank dun or dpwd leaves un or pw empty, so the string still
                                ' carries User ID= and Password= with no value after them.
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                            End If
                        Else
                            If (My.Settings.dun.Trim.Length > 0) Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If (My.Settings.dpwd.Trim.Length > 0) Then
                                pw = Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                        End If

                        Dim status As String = "IN"

                        ' Each branch above builds a string that starts with "Data Source=", so
                        ' this check never skips the insert.
                        If (connString.Trim.Length > 0) Then
                            Dim cn As New SqlConnection(connString)
                            Using cn
                            cn.Open()
                            If (cn.State = ConnectionState.Open) Then
                                ' The table is qualified with the catalog from dsvr and the dbo
                                ' schema, so the insert targets that database. SqlClient binds the
                                ' @ parameters by name, so their order in the AddWithValue calls
                                ' does not matter here.
                                Dim query As String = "Insert Into [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_A] (MEMBER_ID,CUSTOM_1,CUSTOM_2,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS,PASS,GUESTS,LOGIN) Values(@MEMBER_ID,@CUSTOM_1,@CUSTOM_2,@VISIT_IN,@VISIT_OUT,@VISIT_NOTE,@VISIT_STATUS,@PASS,@GUESTS,@LOGIN)"
                                Dim mcmd As New SqlCommand(query, cn)
                                mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                mcmd.Parameters.AddWithValue("@CUSTOM_1", frm.ComboBox3.Text.Trim)
                                mcmd.Parameters.AddWithValue("@CUSTOM_2", frm.ComboBox4.Text.Trim)
                                mcmd.Parameters.AddWithValue("@VISIT_IN", Date.Now.ToString)
                                mcmd.Parameters.AddWithValue("@VISIT_OUT", "")
                                mcmd.Parameters.AddWithValue("@VISIT_NOTE", oNotes.Trim)
                                mcmd.Parameters.AddWithValue("@VISIT_STATUS", status)
                                mcmd.Parameters.AddWithValue("@PASS", frm.ComboBox56.Text.Trim)
                                mcmd.Parameters.AddWithValue("@GUESTS", frm.ComboBox70.Text.Trim)
                                mcmd.Parameters.AddWithValue("@LOGIN", If(wname, ""))
                                Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                                If (rowsAffected > 0) Then
                                    CheckinA = True

                                    ' This update uses an unqualified table name, so it runs
                                    ' against the connection's Initial Catalog rather than the
                                    ' bracketed name used for the insert.
                                    Dim sql As String = "Update TBL_MEMBERS Set LAST_VISIT_DATE= @LAST_VISIT_DATE Where MEMBER_ID= @MEMBER_ID"
                                    Dim mcmd1 As New SqlCommand(sql, cn)
                                    mcmd1.Parameters.AddWithValue("@LAST_VISIT_DATE", Date.Today.ToString)
                                    mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                    mcmd1.ExecuteNonQuery()

                                End If
                                cn.Close()
                            End If
                            End Using
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Any failure, from a bad setting to a rejected row, is reduced to False here. The
            ' exception is discarded.
            CheckinA = False
        End Try
    End Function

    ''' <summary>
    ''' Records a violation for the member in txtID in TBL_VISIT_HISTORY_V. For an unexcused
    ''' violation it raises the count shown in Label167. If the violation is unexcused and an
    ''' assignment is chosen in ComboBox50, it also writes a row to TBL_ASSIGN_EC. It returns True
    ''' only when the violation row is written and either no assignment row is needed or that row is
    ''' written too.
    ''' </summary>
    Public Function AddMemberViolation(ByVal frm As Main) As Boolean
        Try
            AddMemberViolation = False

            If (Not String.IsNullOrEmpty(My.Settings.dtkey)) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If (dbKey.Trim = "A") Then
                    If (My.Settings.dpkey.Trim.Length > 0) Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If

                    If (dbKey.Trim.Length > 0) Then

                        Dim cn As New OleDbConnection()
                        Using cn
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbKey & """;Persist Security Info=False;"
                        cn.Open()

                        If (cn.State = ConnectionState.Open) Then
                            ' CheckBox51 sets excused. The "yes" or "no" string is both stored in
                            ' V_EXCUSED and reused below to skip the count change and the
                            ' assignment.
                            Dim excused As String = "no"
                            If (frm.CheckBox51.Checked = True) Then
                                excused = "yes"
                            End If

                            Dim query As String = "Insert Into TBL_VISIT_HISTORY_V (MEMBER_ID,V_TYPE,V_ASSIGN,VISIT_IN,VISIT_NOTE,V_EXCUSED) Values(?,?,?,?,?,?)"
                            Dim mcmd As New OleDbCommand(query, cn)
                            mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                            mcmd.Parameters.AddWithValue("@V_TYPE", frm.ComboBox49.Text.Trim)
                            mcmd.Parameters.AddWithValue("@V_ASSIGN", frm.ComboBox50.Text.Trim)
                            ' VISIT_IN comes from DateTimePicker8 rather than the clock, formatted
                            ' with the current culture.
                            mcmd.Parameters.AddWithValue("@VISIT_IN", frm.DateTimePicker8.Value.ToString)
                            mcmd.Parameters.AddWithValue("@VISIT_NOTE", frm.TextBox62.Text.Trim)
                            mcmd.Parameters.AddWithValue("@V_EXCUSED", excused)
                            Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                            ' If the violation insert adds no row, the label is left alone and the
                            ' result stays False.
                            If (rowsAffected > 0) Then
                                ' Label167 is read as text such as "Count: 3". The part after the
                                ' first colon, up to any second colon, is parsed and incremented,
                                ' which gives "Count: 4". With no colon, or nothing after it, the
                                ' count becomes 1. Non-numeric text makes CInt throw, so the
                                ' method returns False although the violation row is already
                                ' saved.
                                Dim vcount As Integer = 1
                                If (frm.Label167.Text.Trim.Contains(":")) Then
                                    Dim countText As String = frm.Label167.Text.Trim.Split(":"c)(1).Trim
                                    If (countText.Trim.Length > 0) Then
                                        vcount = CInt(countText.Trim) + 1
                                    End If
                                End If
                                ' Excused violations are stored but do not change the displayed
                                ' count.
                                If (excused = "no") Then
                                    frm.Label167.Text = "Count: " & vcount
                                End If

                                ' The Else branch reports success when no assignment is needed,
                                ' because the violation row alone is enough then. And evaluates
                                ' both sides, but neither side has side effects.
                                If (frm.ComboBox50.Text.Trim.Length > 0 And excused = "no") Then
                                    ' TYPE_VAL is fixed to the text Detention[E] built by
                                    ' concatenation. ID_NO is '0', EVETIME is a single space,
                                    ' RECURRING is 'No', and RDAYS is seven zeros joined by
                                    ' asterisks. Only MEMBER_ID, DESCR, LOC, EVDATE and EVSTIME
                                    ' are bound, in that positional order.
                                    query = "Insert Into TBL_ASSIGN_EC(MEMBER_ID,DESCR,TYPE_VAL,ID_NO,LOC,EVDATE,EVSTIME,EVETIME,RECURRING,RDAYS) Values(?,?,'" & String.Concat("Detention", "[", "E", "]") & "','0',?,?,?,' ','No','"
                                    query = query & "0*0*0*0*0*0*0')"

                                    ' A second connection to the same file is opened while cn is
                                    ' still open. The two inserts share no transaction, so a
                                    ' failure here leaves the violation row saved while the method
                                    ' returns False.
                                    Dim cn1 As New OleDbConnection()
                                    Using cn1
                                    cn1.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbKey & """;Persist Security Info=False;"
                                    cn1.Open()
                                    Dim mcmd1 As New OleDbCommand(query, cn1)
                                    mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                    mcmd1.Parameters.AddWithValue("@DESCR", frm.ComboBox50.Text.Trim)
                                    ' LOC is filled from TextBox62, the same text stored as
                                    ' VISIT_NOTE in the violation row.
                                    mcmd1.Parameters.AddWithValue("@LOC", frm.TextBox62.Text.Trim)
                                    ' EVDATE and EVSTIME split the picker value into date text and
                                    ' time text. For example, 2:05 in the afternoon becomes "2:05
                                    ' PM". The "/" in the date format is replaced by the current
                                    ' culture's date separator.
                                    mcmd1.Parameters.AddWithValue("@EVDATE", frm.DateTimePicker8.Value.ToString("MM/dd/yyyy"))
                                    mcmd1.Parameters.AddWithValue("@EVSTIME", frm.DateTimePicker8.Value.ToString("h:mm tt"))
                                    Dim rowsAffected1 As Integer = mcmd1.ExecuteNonQuery()
                                    If (rowsAffected1 > 0) Then
                                        AddMemberViolation = True
                                    End If
                                    cn1.Close()

                                    End Using
                                Else
                                    AddMemberViolation = True
                                End If

                            End If
                            cn.Close()
                        End If
                        End Using
                    End If
                ElseIf (dbKey.Trim = "S") Then

                    ' The "S" branch repeats the same steps with SqlClient, building the
                    ' connection string exactly as CheckinA does.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If (dbKey.Trim.Length > 0) Then
                        Dim dbName As String = ""
                        If (My.Settings.dsvr.Trim.Length > 0) Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim un As String = ""
                        Dim pw As String = ""

                        Dim connString As String
                        If (My.Settings.daun.Trim.Length > 0) Then
                            If (Transform(My.Settings.daun, "123") = "yes") Then
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If (My.Settings.dun.Trim.Length > 0) Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If (My.Settings.dpwd.Trim.Length > 0) Then
                                    pw = Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                            End If
                        Else
                            If (My.Settings.dun.Trim.Length > 0) Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If (My.Settings.dpwd.Trim.Length > 0) Then
                                pw = Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                        End If

                        If (connString.Trim.Length > 0) Then
                            Dim cn As New SqlConnection(connString)
                            Using cn
                            cn.Open()
                            If (cn.State = ConnectionState.Open) Then
                                Dim excused As String = "no"
                                If (frm.CheckBox51.Checked = True) Then
                                    excused = "yes"
                                End If

                                ' This has the same columns as the OLE DB insert, but the values
                                ' are bound by name and the table is qualified with the catalog.
                                Dim query As String = "Insert Into [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_V] (MEMBER_ID,V_TYPE,V_ASSIGN,VISIT_IN,VISIT_NOTE,V_EXCUSED) Values(@MEMBER_ID,@V_TYPE,@V_ASSIGN,@VISIT_IN,@VISIT_NOTE,@V_EXCUSED)"
                                Dim mcmd As New SqlCommand(query, cn)
                                mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                mcmd.Parameters.AddWithValue("@V_TYPE", frm.ComboBox49.Text.Trim)
                                mcmd.Parameters.AddWithValue("@V_ASSIGN", frm.ComboBox50.Text.Trim)
                                mcmd.Parameters.AddWithValue("@VISIT_IN", frm.DateTimePicker8.Value.ToString)
                                mcmd.Parameters.AddWithValue("@VISIT_NOTE", frm.TextBox62.Text.Trim)
                                mcmd.Parameters.AddWithValue("@V_EXCUSED", excused)
                                Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                                If (rowsAffected > 0) Then
                                    Dim vcount As Integer = 1
                                    If (frm.Label167.Text.Trim.Contains(":")) Then
                                        Dim countText As String = frm.Label167.Text.Trim.Split(":"c)(1).Trim
                                        If (countText.Trim.Length > 0) Then
                                            vcount = CInt(countText.Trim) + 1
                                        End If
                                    End If
                                    If (excused = "no") Then
                                        frm.Label167.Text = "Count: " & vcount
                                    End If

                                    If (frm.ComboBox50.Text.Trim.Length > 0 And excused = "no") Then
                                        ' The assignment table is qualified with the catalog like
                                        ' the violation insert, and it uses the same fixed
                                        ' TYPE_VAL, ID_NO, EVETIME, RECURRING and RDAYS values.
                                        query = "Insert Into [" & dbName & "].[dbo].[TBL_ASSIGN_EC] (MEMBER_ID,DESCR,TYPE_VAL,ID_NO,LOC,EVDATE,EVSTIME,EVETIME,RECURRING,RDAYS) Values(@MEMBER_ID,@DESCR,'" & String.Concat("Detention", "[", "E", "]") & "','0',@LOC,@EVDATE,@EVSTIME,' ','No','"
                                        query = query & "0*0*0*0*0*0*0')"

                                        ' The second connection reuses connString, so it reaches
                                        ' the same server and catalog with the same credentials as
                                        ' cn.
                                        Dim cn1 As New SqlConnection(connString)
                                        Using cn1
                                        cn1.Open()
                                        Dim mcmd1 As New SqlCommand(query, cn1)
                                        mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                        mcmd1.Parameters.AddWithValue("@DESCR", frm.ComboBox50.Text.Trim)
                                        mcmd1.Parameters.AddWithValue("@LOC", frm.TextBox62.Text.Trim)
                                        mcmd1.Parameters.AddWithValue("@EVDATE", frm.DateTimePicker8.Value.ToString("MM/dd/yyyy"))
                                        mcmd1.Parameters.AddWithValue("@EVSTIME", frm.DateTimePicker8.Value.ToString("h:mm tt"))
                                        Dim rowsAffected1 As Integer = mcmd1.ExecuteNonQuery()
                                        If (rowsAffected1 > 0) Then
                                            AddMemberViolation = True
                                        End If
                                        cn1.Close()

                                        End Using
                                    Else
                                        AddMemberViolation = True
                                    End If

                                End If
                                cn.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' As in CheckinA, every exception becomes False, including one raised after the
            ' violation row was already committed.
            AddMemberViolation = False
        End Try
    End Function

    ''' <summary>
    ''' Writes an "IN" visit row to TBL_VISIT_HISTORY_E for the event selected in ListBox5. If that
    ''' row is added, it updates the member's LAST_VISIT_DATE. Backend selection and the True or
    ''' False result follow the same rules as CheckinA.
    ''' </summary>
    Public Function CheckinE(ByVal frm As Main) As Boolean
        Try
            CheckinE = False

            If (Not String.IsNullOrEmpty(My.Settings.dtkey)) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If (dbKey.Trim = "A") Then
                    If (My.Settings.dpkey.Trim.Length > 0) Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If

                    If (dbKey.Trim.Length > 0) Then

                        Dim cn As New OleDbConnection()
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & dbKey & """;Persist Security Info=False;"
                        cn.Open()

                        Dim status As String = "IN"

                        If (cn.State = ConnectionState.Open) Then
                            Dim query As String = "Insert Into TBL_VISIT_HISTORY_E (MEMBER_ID,TYPE_VAL,ASSIGN_VAL,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS) Values(?,?,?,?,?,?,?)"
                            Dim mcmd As New OleDbCommand(query, cn)
                            mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                            ' evcsarray is indexed by the list box selection, so its entries must
                            ' be in the same order as ListBox5's items. With no selection,
                            ' SelectedIndex is -1, the lookups throw, and the method returns
                            ' False.
                            mcmd.Parameters.AddWithValue("@TYPE_VAL", evcsarray(frm.ListBox5.SelectedIndex).TypeVal)
                            ' ASSIGN_VAL stores the display text of the selected item, while
                            ' TYPE_VAL comes from the matching evcsarray entry.
                            mcmd.Parameters.AddWithValue("@ASSIGN_VAL", CStr(frm.ListBox5.Items(frm.ListBox5.SelectedIndex)))
                            mcmd.Parameters.AddWithValue("@VISIT_IN", Date.Now.ToString)
                            mcmd.Parameters.AddWithValue("@VISIT_OUT", "")
                            mcmd.Parameters.AddWithValue("@VISIT_NOTE", oNotes.Trim)
                            mcmd.Parameters.AddWithValue("@VISIT_STATUS", status)
                            Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                            If (rowsAffected > 0) Then
                                CheckinE = True

                                ' The member row is updated only after the event visit is stored,
                                ' and its outcome does not change the True result unless it
                                ' throws.
                                Dim sql As String = "Update TBL_MEMBERS Set LAST_VISIT_DATE= ? Where MEMBER_ID= ?"
                                Dim mcmd1 As New OleDbCommand(sql, cn)
                                mcmd1.Parameters.AddWithValue("@LAST_VISIT_DATE", Date.Today.ToString)
                                mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                mcmd1.ExecuteNonQuery()

                            End If
                            cn.Close()
                        End If
                    End If
                ElseIf (dbKey.Trim = "S") Then

                    ' As in CheckinA, dpkey gives the server, dsvr gives the catalog, and daun
                    ' chooses between integrated security and dun/dpwd.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If (dbKey.Trim.Length > 0) Then
                        Dim dbName As String = ""
                        If (My.Settings.dsvr.Trim.Length > 0) Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim un As String = ""
                        Dim pw As String = ""

                        Dim connString As String
                        If (My.Settings.daun.Trim.Length > 0) Then
                            If (Transform(My.Settings.daun, "123") = "yes") Then
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If (My.Settings.dun.Trim.Length > 0) Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If (My.Settings.dpwd.Trim.Length > 0) Then
                                    pw = Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                            End If
                        Else
                            If (My.Settings.dun.Trim.Length > 0) Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If (My.Settings.dpwd.Trim.Length > 0) Then
                                pw = Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & un & ";Password=" & pw
                        End If

                        Dim status As String = "IN"

                        If (connString.Trim.Length > 0) Then
                            Dim cn As New SqlConnection(connString)
                            cn.Open()
                            If (cn.State = ConnectionState.Open) Then
                                ' The table is qualified with the catalog and dbo schema, and the
                                ' parameters are bound by name.
                                Dim query As String = "Insert Into [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_E] (MEMBER_ID,TYPE_VAL,ASSIGN_VAL,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS) Values(@MEMBER_ID,@TYPE_VAL,@ASSIGN_VAL,@VISIT_IN,@VISIT_OUT,@VISIT_NOTE,@VISIT_STATUS)"
                                Dim mcmd As New SqlCommand(query, cn)
                                mcmd.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                mcmd.Parameters.AddWithValue("@TYPE_VAL", evcsarray(frm.ListBox5.SelectedIndex).TypeVal)
                                mcmd.Parameters.AddWithValue("@ASSIGN_VAL", CStr(frm.ListBox5.Items(frm.ListBox5.SelectedIndex)))
                                mcmd.Parameters.AddWithValue("@VISIT_IN", Date.Now.ToString)
                                mcmd.Parameters.AddWithValue("@VISIT_OUT", "")
                                mcmd.Parameters.AddWithValue("@VISIT_NOTE", oNotes.Trim)
                                mcmd.Parameters.AddWithValue("@VISIT_STATUS", status)
                                Dim rowsAffected As Integer = mcmd.ExecuteNonQuery()
                                If (rowsAffected > 0) Then
                                    CheckinE = True

                                    ' This update is unqualified, so it runs against the catalog
                                    ' named in the connection string.
                                    Dim sql As String = "Update TBL_MEMBERS Set LAST_VISIT_DATE= @LAST_VISIT_DATE Where MEMBER_ID= @MEMBER_ID"
                                    Dim mcmd1 As New SqlCommand(sql, cn)
                                    mcmd1.Parameters.AddWithValue("@LAST_VISIT_DATE", Date.Today.ToString)
                                    mcmd1.Parameters.AddWithValue("@MEMBER_ID", frm.txtID.Text.Trim)
                                    mcmd1.ExecuteNonQuery()

                                End If
                                cn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CheckinE = False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether str already appears among lst's items. It returns False for an empty list or
    ''' when an item is selected, and True when str equals an item.
    ''' </summary>
    Public Function CheckDuplicate(ByVal lst As ListBox, ByVal str As String) As Boolean
        Try
            CheckDuplicate = False

            ' The search runs only when the list has items and nothing is selected, so a list with
            ' a selection is never reported as containing a duplicate.
            If (lst.Items.Count > 0 And lst.SelectedIndex = -1) Then
                For i As Integer = 0 To lst.Items.Count - 1
                    ' Each item is compared with = against str, so only an item whose whole text
                    ' matches counts.
                    If lst.Items(i) = str Then
                        CheckDuplicate = True
                        ' Exit For stops at the first match, since one match is enough to return
                        ' True.
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' A failure during the search is reported as a duplicate, so a caller that rejects
            ' values on True will refuse the value rather than accept it.
            CheckDuplicate = True
        End Try
    End Function

End Module
