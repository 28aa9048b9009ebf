Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Common

    ''' <summary>
    ''' Opens the configured database: an OleDb connection for "A", a SqlClient connection for "S".
    ''' Returns Nothing when the settings name no database. svr receives the catalog of the
    ''' three-part table names.
    ''' </summary>
    Private Function OpenSubConnection(ByRef svr As String) As IDbConnection
        OpenSubConnection = Nothing
        svr = ""
        If String.IsNullOrEmpty(My.Settings.dtkey) Then Exit Function
        Dim dkey As String = Transform(My.Settings.dtkey, "123").Trim
        Dim adr As String = Transform(My.Settings.dpkey, "123")
        If adr.Trim.Length = 0 Then Exit Function
        Dim con As IDbConnection = Nothing
        If dkey = "A" Then
            con = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & adr & """;Persist Security Info=False;")
        ElseIf dkey = "S" Then
            svr = Transform(My.Settings.dsvr, "123")
            If Transform(My.Settings.daun, "123") = "yes" Then
                con = New SqlConnection("Data Source=" & adr & ";Initial Catalog=" & svr & ";Integrated Security=SSPI")
            Else
                con = New SqlConnection("Data Source=" & adr & ";Initial Catalog=" & svr & ";User ID=" & Transform(My.Settings.dun, "123") & ";Password=" & Transform(My.Settings.dpwd, "123"))
            End If
        End If
        If con IsNot Nothing Then
            con.Open()
            If con.State = ConnectionState.Open Then Return con
        End If
    End Function

    ''' <summary>
    ''' Gives the table name in the form of the open database: plain for Access, three-part for SQL Server.
    ''' </summary>
    Private Function SubTableName(ByVal svr As String, ByVal tbl As String) As String
        If svr.Length = 0 Then Return tbl
        Return "[" & svr & "].[dbo].[" & tbl & "]"
    End Function

    ''' <summary>
    ''' A command on con with its values given as name, value pairs: {0}, {1}, ... in sql stand for
    ''' their markers, "?" for Access (in the order of the pairs) and the name for SQL Server.
    ''' </summary>
    Private Function SubCommand(ByVal con As IDbConnection, ByVal svr As String, ByVal sql As String, ByVal ParamArray namesAndValues As Object()) As IDbCommand
        Dim cmd As IDbCommand = con.CreateCommand()
        Dim markers As New List(Of Object)
        For i As Integer = 0 To namesAndValues.Length - 2 Step 2
            markers.Add(If(svr.Length = 0, "?", namesAndValues(i)))
            Dim p As IDbDataParameter = cmd.CreateParameter()
            p.ParameterName = CStr(namesAndValues(i))
            p.Value = namesAndValues(i + 1)
            cmd.Parameters.Add(p)
        Next
        cmd.CommandText = String.Format(sql, markers.ToArray())
        Return cmd
    End Function

    ''' <summary>
    ''' True when TBL_MEMBERS_SM holds a row for the member id.
    ''' </summary>
    Public Function QuerySubTrack(ByVal id As String) As Boolean
        Try
            QuerySubTrack = False
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT COUNT(*) FROM " & SubTableName(svr, "TBL_MEMBERS_SM") & " WHERE MEMBER_ID={0}", "@mid", CLng(id))
                QuerySubTrack = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                con.Close()
            End If
        Catch
            QuerySubTrack = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the TBL_MEMBERS_SM row whose values UpdateTrack passes, quoted inside but without the
    ''' outer quotes: AUX_ID',MEMBER_ID,'PASS_NO','SUSPEND_B','SUSPEND_E','LIST_3','LIST_4.
    ''' </summary>
    Public Function AddSubTrack(ByVal values As String) As Boolean
        Try
            AddSubTrack = False
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = con.CreateCommand()
                cmd.CommandText = "INSERT INTO " & SubTableName(svr, "TBL_MEMBERS_SM") & " (AUX_ID,MEMBER_ID,PASS_NO,SUSPEND_B,SUSPEND_E,LIST_3,LIST_4) VALUES('" & values & "')"
                AddSubTrack = cmd.ExecuteNonQuery() > 0
                con.Close()
            End If
        Catch
            AddSubTrack = False
        End Try
    End Function

    ''' <summary>
    ''' Sets PGU (guest visits used) to used on the pass chosen in ComboBox56 ("PT_VAL - PO_VAL"),
    ''' found as RetrievePRecord finds it: the member's own, else through TextBox63 (that member's
    ''' pass, or a Family pass of that family). True when a pass row was changed.
    ''' </summary>
    Public Function UsePassGuests(ByVal frm As Main, ByVal used As Integer) As Boolean
        UsePassGuests = False
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim pass As String() = frm.ComboBox56.Text.Trim.Split("-"c)
                Dim sql As String = "UPDATE " & SubTableName(svr, "TBL_ASSIGN_PG") & " SET PGU={0} WHERE MEMBER_ID={1} AND PT_VAL={2} AND PO_VAL={3}"
                UsePassGuests = SubCommand(con, svr, sql, "@pgu", used, "@id", CLng(frm.txtID.Text.Trim), "@pt", pass(0).Trim, "@pn", pass(1).Trim).ExecuteNonQuery() > 0
                If Not UsePassGuests AndAlso frm.TextBox63.Text.Trim.Length > 0 Then
                    sql &= " OR (PO_VAL LIKE '%Family%' AND MEMBER_ID IN (SELECT MEMBER_ID FROM " & SubTableName(svr, "TBL_MEMBERS") & " WHERE RelID={4}) AND PT_VAL={5} AND PO_VAL={6})"
                    UsePassGuests = SubCommand(con, svr, sql, "@pgu", used, "@id", frm.TextBox63.Text.Trim, "@pt", pass(0).Trim, "@pn", pass(1).Trim, "@relid", frm.TextBox63.Text, "@pt2", pass(0).Trim, "@pn2", pass(1).Trim).ExecuteNonQuery() > 0
                End If
                con.Close()
            End If
        Catch
            UsePassGuests = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the member's latest activity visit, sets visitid to its VISIT_ID ("" when there is none)
    ''' and shows its check-in and check-out times on the member screen (Label300.Tag keeps the check-in
    ''' time while the visit is open).
    ''' </summary>
    Public Sub PopulateCheckinInfoA(ByVal id As String, ByVal frm As Main)
        Try
            visitid = ""
            frm.Label300.Text = ""
            frm.Label300.Tag = ""
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT TOP 1 VISIT_ID,VISIT_IN,VISIT_OUT FROM " & SubTableName(svr, "TBL_VISIT_HISTORY_A") & " WHERE MEMBER_ID={0} ORDER BY VISIT_ID DESC", "@mid", CLng(id))
                Dim rdr As IDataReader = cmd.ExecuteReader()
                If rdr.Read() Then
                    visitid = rdr("VISIT_ID").ToString
                    frm.Label300.Text = "In: " & rdr("VISIT_IN").ToString.Trim & "   Out: " & rdr("VISIT_OUT").ToString.Trim
                    If rdr("VISIT_OUT").ToString.Trim.Length = 0 Then frm.Label300.Tag = rdr("VISIT_IN").ToString.Trim
                End If
                rdr.Close()
                con.Close()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adds the scanned person (the s_ fields of the last scan) as a new member on the default Main
    ''' window. True when the member was added.
    ''' </summary>
    Public Function AutoAdd() As Boolean
        Try
            S_SetFields(Main)
            If Not AddTrack(Main) Then Return False
            Main.ErrorStatusLabel.Text = "The scanned person is added as a new member."
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills ListBox5 and evcsarray together (item i is evcsarray(i)) with the member's events from
    ''' TBL_ASSIGN_EC; Rdays holds the seven day flags of RDAYS and then RECURRING.
    ''' </summary>
    Public Sub PopulateEventList(ByVal id As String, ByVal frm As Main)
        frm.ListBox5.Items.Clear()
        evcsCount = 0
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT * FROM " & SubTableName(svr, "TBL_ASSIGN_EC") & " WHERE MEMBER_ID={0} ORDER BY ID", "@mid", CLng(id))
                Dim rdr As IDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    Dim ev As New EvCs()
                    ev.Id = rdr("ID").ToString
                    ev.Descr = rdr("DESCR").ToString.Trim
                    ev.TypeVal = rdr("TYPE_VAL").ToString.Trim
                    ev.Section = rdr("ID_NO").ToString.Trim
                    ev.Loc = rdr("LOC").ToString.Trim
                    ev.DateVal = rdr("EVDATE").ToString.Trim
                    ev.StartTime = rdr("EVSTIME").ToString.Trim
                    ev.EndTime = rdr("EVETIME").ToString.Trim
                    ev.Rdays = rdr("RDAYS").ToString.Trim & "*" & rdr("RECURRING").ToString.Trim
                    evcsarray(evcsCount) = ev
                    frm.ListBox5.Items.Add(ev.Descr)
                    evcsCount += 1
                End While
                rdr.Close()
                con.Close()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The VISIT_ID of the member's open event visit (no VISIT_OUT), or "" when there is none.
    ''' </summary>
    Public Function OpenEventVisit(ByVal id As String) As String
        OpenEventVisit = ""
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT VISIT_ID,VISIT_OUT FROM " & SubTableName(svr, "TBL_VISIT_HISTORY_E") & " WHERE MEMBER_ID={0} ORDER BY VISIT_ID DESC", "@mid", CLng(id))
                Dim rdr As IDataReader = cmd.ExecuteReader()
                If rdr.Read() AndAlso rdr("VISIT_OUT").ToString.Trim.Length = 0 Then OpenEventVisit = rdr("VISIT_ID").ToString
                rdr.Close()
                con.Close()
            End If
        Catch
            OpenEventVisit = ""
        End Try
    End Function

    ''' <summary>
    ''' True when this workstation (wname, or Admin when blank) asks for the e-mail notice of a kind:
    ''' the TBL_CHECK_IN_SM column NOTIFY_A (activity), NOTIFY_E (event) or NOTIFY_V (violation).
    ''' </summary>
    Public Function IsNotifySet(ByVal column As String) As Boolean
        IsNotifySet = False
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT " & column & " FROM " & SubTableName(svr, "TBL_CHECK_IN_SM") & " WHERE WNAME={0}", "@wname", If(wname.Trim.Length > 0, wname, "Admin"))
                Dim rdr As IDataReader = cmd.ExecuteReader()
                If rdr.Read() AndAlso Not IsDBNull(rdr(0)) Then IsNotifySet = Convert.ToBoolean(rdr(0))
                rdr.Close()
                con.Close()
            End If
        Catch
            IsNotifySet = False
        End Try
    End Function

    ''' <summary>
    ''' Lists the member's violations in lst (VISIT_IN - V_TYPE - V_ASSIGN, newest first) and sets
    ''' Label167 to "Count: N", N being the violations that were not excused.
    ''' </summary>
    Public Sub PopulateViolationList(ByVal id As String, ByVal lst As ListBox, ByVal frm As Main)
        lst.Items.Clear()
        frm.Label167.Text = "Count: 0"
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT VISIT_IN,V_TYPE,V_ASSIGN,V_EXCUSED FROM " & SubTableName(svr, "TBL_VISIT_HISTORY_V") & " WHERE MEMBER_ID={0} ORDER BY VISIT_ID DESC", "@mid", CLng(id))
                Dim rdr As IDataReader = cmd.ExecuteReader()
                Dim count As Integer = 0
                While rdr.Read()
                    lst.Items.Add(rdr("VISIT_IN").ToString.Trim & " - " & rdr("V_TYPE").ToString.Trim & " - " & rdr("V_ASSIGN").ToString.Trim)
                    If rdr("V_EXCUSED").ToString.Trim <> "yes" Then count += 1
                End While
                rdr.Close()
                con.Close()
                frm.Label167.Text = "Count: " & count
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lists the members of a family (TBL_MEMBERS.RelID = relid) in lst as "MEMBER_ID - FNAME LNAME".
    ''' </summary>
    Public Sub PopulateFamilyList(ByVal relid As String, ByVal lst As ListBox)
        lst.Items.Clear()
        If relid.Trim.Length = 0 Then Exit Sub
        Try
            Dim svr As String = ""
            Dim con As IDbConnection = OpenSubConnection(svr)
            If con IsNot Nothing Then
                Dim cmd As IDbCommand = SubCommand(con, svr, "SELECT MEMBER_ID,FNAME,LNAME FROM " & SubTableName(svr, "TBL_MEMBERS") & " WHERE RelID={0} ORDER BY MEMBER_ID", "@relid", relid.Trim)
                Dim rdr As IDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    lst.Items.Add(rdr("MEMBER_ID").ToString & " - " & rdr("FNAME").ToString.Trim & " " & rdr("LNAME").ToString.Trim)
                End While
                rdr.Close()
                con.Close()
            End If
        Catch
        End Try
    End Sub

End Module
