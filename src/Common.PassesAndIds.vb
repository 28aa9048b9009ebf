' Looks up, assigns and removes member pass and visit data for the Main form, choosing a backend
' from settings that are first passed through Transform with "123". A dtkey of "A" opens an Access
' file through the ACE OLE DB provider, with dpkey as the file path. A dtkey of "S" opens SQL
' Server, with dpkey as the server, dsvr as the catalog and table qualifier, and daun, dun and
' dpwd choosing integrated or user/password login. RetrievePassList fills ComboBox56 with "PT_VAL
' - PO_VAL" entries, and RetrievePRecord later splits the chosen entry on its hyphen to read that
' pass's guest counts into the shared ap and pu fields. The other functions delete visit history
' rows, read a network hardware address and build random tokens.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation

Partial Module Common
    ''' <summary>
    ''' Deletes TBL_VISIT_HISTORY_V rows that match both the member id and the exact VISIT_IN value.
    ''' Returns True only when at least one row was removed. Matching zero rows returns False
    ''' without raising an error, and so does any failure.
    ''' </summary>
    Public Function DeleteEntryV(ByVal id As String, ByVal datein As String) As Boolean
        Dim res As Boolean
        Try
            res = False
            ' With no dtkey setting neither branch runs, so the function returns the initial False
            ' without touching any database.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtype As String = Transform(My.Settings.dtkey, "123")
                If dtype.Trim = "A" Then
                    ' An empty dpkey leaves the path blank, so the check below skips the
                    ' connection and the result stays False.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtype = Transform(My.Settings.dpkey, "123")
                    Else
                        dtype = ""
                    End If
                    If dtype.Trim.Length > 0 Then
                        Dim conne As New OleDbConnection
                        ' Chr(34) wraps the file path in double quotes inside the connection
                        ' string, so a path containing spaces or semicolons stays one Data Source
                        ' value.
                        conne.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dtype & Chr(34) & ";Persist Security Info=False;"
                        conne.Open()
                        If conne.State = ConnectionState.Open Then
                            ' OLE DB binds "?" markers by position, so the two parameters must be
                            ' added in this order: member id, then visit-in value.
                            Dim Str As String = "Delete From TBL_VISIT_HISTORY_V Where MEMBER_ID=? AND VISIT_IN= ?"
                            Dim cmde As New OleDbCommand(Str, conne)
                            ' The id is declared as an OLE DB Integer, so a non-numeric id makes
                            ' the command fail when it runs; the outer Catch then returns False.
                            cmde.Parameters.Add("?", OleDbType.Integer).Value = id
                            ' A Nothing datein is sent as an empty string, which only matches rows
                            ' whose VISIT_IN is itself empty.
                            cmde.Parameters.AddWithValue("?", If(datein, ""))
                            Dim n As Integer = cmde.ExecuteNonQuery
                            If n > 0 Then
                                res = True
                            End If
                            conne.Close()
                        End If
                    End If
                ElseIf dtype.Trim = "S" Then
                    dtype = Transform(My.Settings.dpkey, "123")
                    If dtype.Trim.Length > 0 Then
                        Dim connstr As String
                        Dim conns As SqlConnection
                        Dim svr As String = ""
                        ' dsvr serves as both the Initial Catalog and the database name in the
                        ' three-part table name below, so it must name the database that holds the
                        ' tables.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim uname As String = ""
                        Dim pwd As String = ""
                        ' The comparison with "yes" is case-sensitive, so only that exact value
                        ' selects Windows integrated security. An empty daun, or any other value,
                        ' builds a user/password string from dun and dpwd, and either of those may
                        ' be blank.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    uname = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                uname = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                        End If
                        If connstr.Trim.Length > 0 Then
                            conns = New SqlConnection(connstr)
                            conns.Open()
                            If conns.State = ConnectionState.Open Then
                                ' SqlClient binds named parameters, so the order in which @id and
                                ' @datein are added does not matter here, unlike the OLE DB
                                ' branch.
                                Dim Str As String = "Delete From [" & svr & "].[dbo].[TBL_VISIT_HISTORY_V] Where MEMBER_ID=@id AND VISIT_IN= @datein"
                                Dim cmds As New SqlCommand(Str, conns)
                                cmds.Parameters.AddWithValue("@id", id)
                                cmds.Parameters.AddWithValue("@datein", If(datein, ""))
                                Dim n As Integer = cmds.ExecuteNonQuery
                                If n > 0 Then
                                    res = True
                                End If
                                conns.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a failed Open or a bad connection string, ends here as False.
            res = False
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Returns the hardware address of the first suitable network adapter as uppercase hex digits
    ''' with no separators, or an empty string when none qualifies or enumeration throws.
    ''' </summary>
    Public Function getMacAddress() As String
        Try
            Dim nics As NetworkInterface() = Nothing
            Dim AddrressInfo As String = String.Empty
            nics = NetworkInterface.GetAllNetworkInterfaces
            For Each adapter As NetworkInterface In nics
                ' PPP, loopback and tunnel adapters are skipped, so the result comes from an
                ' adapter such as Ethernet or wireless.
                Select Case adapter.NetworkInterfaceType
                    Case NetworkInterfaceType.Ppp, NetworkInterfaceType.Loopback, NetworkInterfaceType.Tunnel
                        Continue For
                End Select
                ' Adapters whose address is empty, or equal to the one fixed value compared here,
                ' are passed over. Both tests call GetPhysicalAddress, and because And does not
                ' short-circuit, both are always evaluated.
                If adapter.GetPhysicalAddress.ToString <> String.Empty And adapter.GetPhysicalAddress.ToString <> "00000000000000E0" Then
                    ' The loop stops at the first match, so the result depends on the order in
                    ' which GetAllNetworkInterfaces lists the adapters.
                    AddrressInfo = adapter.GetPhysicalAddress.ToString
                    Exit For
                End If
            Next
            Return AddrressInfo
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Appends one "PT_VAL - PO_VAL" item to obj.ComboBox56 for each unexpired pass of member id.
    ''' When relid is given, it also appends the Family passes of other members whose RelID equals
    ''' relid. Existing items are not cleared, so callers that want a fresh list must empty the
    ''' combo box first.
    ''' </summary>
    Public Sub RetrievePassList(id As String, obj As Main, Optional relid As String = "")
        ' The Catch at the end is empty, so a connection failure or an unparsable E_DATE ends the
        ' method silently, keeping any items added before the failure.
        Try
            ' A blank id returns at once, before any database access, and adds nothing.
            If id.Trim.Length = 0 Then
                id = 0
                relid = ""
                Exit Sub
            End If
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtype As String = Transform(My.Settings.dtkey, "123")
                If dtype.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtype = Transform(My.Settings.dpkey, "123")
                    Else
                        dtype = ""
                    End If
                    If dtype.Trim.Length > 0 Then
                        Dim conne As New OleDbConnection
                        conne.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dtype & Chr(34) & ";Persist Security Info=False;"
                        conne.Open()
                        If conne.State = ConnectionState.Open Then
                            Dim Str As String = "SELECT * FROM TBL_ASSIGN_PG WHERE MEMBER_ID=?"
                            ' The UNION adds passes whose PO_VAL contains "Family" and that belong
                            ' to any member sharing relid. MEMBER_ID <> ? excludes the member's
                            ' own rows, which the first SELECT already returns.
                            If relid.Trim.Length > 0 Then
                                Str = Str & " UNION Select * FROM TBL_ASSIGN_PG WHERE PO_VAL like '%Family%' AND MEMBER_ID IN (Select MEMBER_ID FROM TBL_MEMBERS WHERE RelID=? And MEMBER_ID <> ?)"
                            End If
                            Dim cmd As New OleDbCommand(Str, conne)
                            ' The parameters must match the "?" markers in order: id for
                            ' MEMBER_ID, then relid for RelID, then id again for MEMBER_ID <>.
                            ' Without relid, only the first parameter is added, because the UNION
                            ' text is absent.
                            cmd.Parameters.Add("?", OleDbType.Integer).Value = id
                            If relid.Trim.Length > 0 Then
                                cmd.Parameters.AddWithValue("?", relid)
                                cmd.Parameters.Add("?", OleDbType.Integer).Value = id
                            End If
                            Dim reader As OleDbDataReader = cmd.ExecuteReader
                            If reader.HasRows() Then
                                While reader.Read = True
                                    ' A blank E_DATE means the pass never expires and is always
                                    ' listed. A dated pass is skipped only when today is after its
                                    ' end date. For example, a pass ending today is still listed,
                                    ' and one that ended yesterday is not.
                                    If reader.Item("E_DATE").ToString.Trim.Length > 0 Then
                                        Dim passEndDate As DateTime = Convert.ToDateTime(reader.Item("E_DATE").ToString.Trim)
                                        If Date.Today > passEndDate.Date Then
                                            Continue While
                                        End If
                                    End If

                                    ' This "type - option" format is exactly what RetrievePRecord
                                    ' splits on the hyphen, so changing it here breaks that
                                    ' lookup.
                                    obj.ComboBox56.Items.Add(reader.Item("PT_VAL").ToString & " - " & reader.Item("PO_VAL").ToString)
                                End While
                            End If
                            reader.Close()
                            conne.Close()
                        End If
                    End If
                ElseIf dtype.Trim = "S" Then
                    dtype = Transform(My.Settings.dpkey, "123")
                    If dtype.Trim.Length > 0 Then
                        Dim connstr As String
                        Dim conns As SqlConnection
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim uname As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    uname = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                uname = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                        End If
                        If connstr.Trim.Length > 0 Then
                            conns = New SqlConnection(connstr)
                            conns.Open()
                            If conns.State = ConnectionState.Open Then
                                ' In the SQL Server query, @id appears twice, as MEMBER_ID= and
                                ' MEMBER_ID <>, so it is added once and reused by name.
                                Dim Str As String = "SELECT * FROM [" & svr & "].[dbo].[TBL_ASSIGN_PG] WHERE MEMBER_ID=@id"
                                If relid.Trim.Length > 0 Then
                                    Str = Str & " UNION Select * FROM [" & svr & "].[dbo].[TBL_ASSIGN_PG] WHERE PO_VAL like '%Family%' AND MEMBER_ID IN (Select MEMBER_ID FROM [" & svr & "].[dbo].[TBL_MEMBERS] WHERE RelID=@relid And MEMBER_ID <> @id)"
                                End If
                                Dim cmds As New SqlCommand(Str, conns)
                                cmds.Parameters.AddWithValue("@id", id)
                                If relid.Trim.Length > 0 Then
                                    cmds.Parameters.AddWithValue("@relid", relid)
                                End If
                                Dim readers As SqlDataReader = cmds.ExecuteReader
                                If readers.HasRows() Then
                                    While readers.Read = True
                                        If readers.Item("E_DATE").ToString.Trim.Length > 0 Then
                                            Dim passEndDate As DateTime = Convert.ToDateTime(readers.Item("E_DATE").ToString.Trim)
                                            If Date.Today > passEndDate.Date Then
                                                Continue While
                                            End If
                                        End If

                                        obj.ComboBox56.Items.Add(readers.Item("PT_VAL").ToString & " - " & readers.Item("PO_VAL").ToString)
                                    End While
                                End If
                                readers.Close()
                                conns.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Reads how many guest visits remain on the pass chosen in ComboBox56 for the member in txtID.
    ''' Returns True when ap is above 0. Returns False when no id is given, no matching row exists
    ''' or any step fails. Error text goes to ErrorStatusLabel.
    ''' </summary>
    Public Function RetrievePRecord(obj As Main) As Boolean
        ' ap and pu are reset first, so every early return or failure leaves them at 0 rather than
        ' at values from an earlier pass.
        ap = 0
        pu = 0
        Try
            ' Without a looked-up member nothing is queried, and the status label asks the user to
            ' look one up first.
            If obj.txtID.Text.Trim.Length = 0 Then
                obj.ErrorStatusLabel.Text = "Please lookup a user"
                Return False
            End If
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtype As String = Transform(My.Settings.dtkey, "123")
                If dtype.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtype = Transform(My.Settings.dpkey, "123")
                    Else
                        dtype = ""
                    End If
                    If dtype.Trim.Length > 0 Then
                        Dim conne As New OleDbConnection
                        conne.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dtype & Chr(34) & ";Persist Security Info=False;"
                        conne.Open()
                        If conne.State = ConnectionState.Open Then

                            ' Splits the ComboBox56 text built by RetrievePassList. For example,
                            ' "Gold - Family Plus" gives passType "Gold" and passOption "Family
                            ' Plus". Text without a hyphen raises an index error at index 1, which
                            ' the outer Catch reports as "Unable to retrieve pass data.". Any text
                            ' after a second hyphen is dropped.
                            Dim passText As String = obj.ComboBox56.Text.Trim
                            Dim passType As String = passText.Split("-")(0)
                            Dim passOption As String = passText.Split("-")(1)
                            passType = passType.Trim
                            passOption = passOption.Trim

                            Dim passEndDate As String = ""
                            ' The first lookup uses the member in txtID and needs an exact match
                            ' on member, pass type and pass option.
                            Dim Str2 As String = "SELECT E_DATE, PGA, PGU FROM TBL_ASSIGN_PG WHERE MEMBER_ID=? And PT_VAL=? And PO_VAL=?"
                            Dim cmd2 As New OleDbCommand(Str2, conne)
                            cmd2.Parameters.Add("?", OleDbType.Integer).Value = obj.txtID.Text.Trim
                            cmd2.Parameters.AddWithValue("?", passType)
                            cmd2.Parameters.AddWithValue("?", passOption)
                            Dim reader2 As OleDbDataReader = cmd2.ExecuteReader
                            Try
                                If reader2.HasRows() Then
                                    ' Only the first matching row is used, because the loop body
                                    ' closes the reader and connection and returns.
                                    While reader2.Read = True
                                        Dim allowedCount As Integer = 0
                                        Dim usedCount As Integer = 0
                                        If reader2.Item("PGA").ToString.Trim.Length > 0 Then
                                            ' PGA and PGU are converted implicitly from text to
                                            ' Integer. A blank value counts as 0, and a
                                            ' non-numeric value throws into the inner Catch below.
                                            allowedCount = reader2.Item("PGA").ToString.Trim
                                        End If

                                        If reader2.Item("PGU").ToString.Trim.Length > 0 Then
                                            usedCount = reader2.Item("PGU").ToString.Trim
                                        End If

                                        pu = usedCount

                                        ' Remaining guest visits are allowed minus used. For
                                        ' example, PGA 5 and PGU 3 give ap 2 and pu 3, and the
                                        ' function returns True. PGA 3 and PGU 3 give ap 0, set
                                        ' the "No guest visits remaining" message and return
                                        ' False.
                                        ap = allowedCount - usedCount

                                        If ap <= 0 Then
                                            obj.ErrorStatusLabel.Text = "No guest visits remaining for this pass."
                                        End If

                                        RetrievePRecord = True

                                        reader2.Close()
                                        conne.Close()
                                        Return ap > 0
                                    End While
                                End If
                            Catch
                                ' A read or conversion failure is reported but not rethrown, so
                                ' control falls through to close the connection and try the
                                ' fallback below.
                                obj.ErrorStatusLabel.Text = "Unable to retrieve pass data."
                                RetrievePRecord = False
                            End Try

                            reader2.Close()
                            conne.Close()
                        End If
                        ' This point is reached only after the first lookup found no row or
                        ' failed, so the fallback runs whenever TextBox63 holds text. It reopens
                        ' the same connection object that was just closed.
                        If Not RetrievePRecord And obj.TextBox63.Text.Trim <> "" Then
                            conne.Open()
                            If conne.State = ConnectionState.Open Then

                                Dim passText As String = obj.ComboBox56.Text.Trim
                                Dim passType As String = passText.Split("-")(0)
                                Dim passOption As String = passText.Split("-")(1)
                                passType = passType.Trim
                                passOption = passOption.Trim

                                Dim passEndDate As String = ""

                                ' The fallback selects all columns, because the UNION needs both
                                ' halves to have the same shape. The second half finds the same
                                ' pass type and option held as a Family pass by any member whose
                                ' RelID equals TextBox63.
                                Dim Str2 As String = "SELECT * FROM TBL_ASSIGN_PG WHERE MEMBER_ID=? And PT_VAL=? And PO_VAL=?"

                                If obj.TextBox63.Text.Trim.Length > 0 Then
                                    Str2 = Str2 & " UNION Select * FROM TBL_ASSIGN_PG WHERE PO_VAL like '%Family%' AND MEMBER_ID IN (Select MEMBER_ID FROM TBL_MEMBERS WHERE RelID=?) AND PT_VAL=? AND PO_VAL=?"
                                End If

                                Dim cmd2 As New OleDbCommand(Str2, conne)
                                ' Parameters bind by position: TextBox63 as MEMBER_ID, then the
                                ' pass type, then the pass name, then TextBox63 again as RelID and
                                ' the pass type and name again for the UNION part.
                                cmd2.Parameters.Add("?", OleDbType.Integer).Value = obj.TextBox63.Text.Trim
                                cmd2.Parameters.AddWithValue("?", passType)
                                cmd2.Parameters.AddWithValue("?", passOption)
                                If obj.TextBox63.Text.Trim.Length > 0 Then
                                    cmd2.Parameters.AddWithValue("?", obj.TextBox63.Text)
                                    cmd2.Parameters.AddWithValue("?", passType)
                                    cmd2.Parameters.AddWithValue("?", passOption)
                                End If
                                Dim reader2 As OleDbDataReader = cmd2.ExecuteReader
                                Try
                                    If reader2.HasRows() Then
                                        While reader2.Read = True
                                            Dim allowedCount As Integer = 0
                                            Dim usedCount As Integer = 0
                                            If reader2.Item("PGA").ToString.Trim.Length > 0 Then
                                                allowedCount = reader2.Item("PGA").ToString.Trim
                                            End If

                                            If reader2.Item("PGU").ToString.Trim.Length > 0 Then
                                                usedCount = reader2.Item("PGU").ToString.Trim
                                            End If

                                            pu = usedCount

                                            ap = allowedCount - usedCount

                                            If ap <= 0 Then
                                                obj.ErrorStatusLabel.Text = "No guest visits remaining for this pass."
                                            End If

                                            RetrievePRecord = True

                                            reader2.Close()
                                            conne.Close()
                                            Return ap > 0

                                        End While
                                    End If
                                Catch
                                    obj.ErrorStatusLabel.Text = "Unable to retrieve pass data."
                                    RetrievePRecord = False
                                End Try

                                reader2.Close()
                                conne.Close()

                                ' When neither part of the fallback query returned a row, ap is
                                ' still the 0 set at the top, so the result is False.
                                Return ap > 0
                            End If
                        End If
                    End If
                ElseIf dtype.Trim = "S" Then
                    dtype = Transform(My.Settings.dpkey, "123")
                    If dtype.Trim.Length > 0 Then
                        Dim connstr As String
                        Dim conns As SqlConnection
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim uname As String = ""
                        Dim pwd As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    uname = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                uname = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            connstr = "Data Source=" & dtype & ";Initial Catalog=" & svr & ";User ID=" & uname & ";Password=" & pwd
                        End If
                        If connstr.Trim.Length > 0 Then
                            conns = New SqlConnection(connstr)
                            conns.Open()
                            If conns.State = ConnectionState.Open Then
                                ' The SQL Server branch mirrors the Access flow: an exact lookup
                                ' for txtID first, then the TextBox63 fallback, with the same
                                ' split rules and the same first-row-only read.
                                Dim passText As String = obj.ComboBox56.Text.Trim
                                Dim passType As String = passText.Split("-")(0)
                                Dim passOption As String = passText.Split("-")(1)
                                passType = passType.Trim
                                passOption = passOption.Trim

                                Dim passEndDate As String = ""

                                ' Named parameters are used here, so the pass type and option are
                                ' bound by name rather than by position.
                                Dim Str2 As String = "SELECT E_DATE, PGA, PGU FROM [" & svr & "].[dbo].[TBL_ASSIGN_PG] WHERE MEMBER_ID=@id And PT_VAL=@pt And PO_VAL=@pn"
                                Dim cmd2 As New SqlCommand(Str2, conns)
                                cmd2.Parameters.AddWithValue("@id", obj.txtID.Text.Trim)
                                cmd2.Parameters.AddWithValue("@pt", passType)
                                cmd2.Parameters.AddWithValue("@pn", passOption)
                                Dim reader2 As SqlDataReader = cmd2.ExecuteReader
                                Try
                                    If reader2.HasRows() Then
                                        While reader2.Read = True
                                            Dim allowedCount As Integer = 0
                                            Dim usedCount As Integer = 0
                                            If reader2.Item("PGA").ToString.Trim.Length > 0 Then
                                                allowedCount = reader2.Item("PGA").ToString.Trim
                                            End If

                                            If reader2.Item("PGU").ToString.Trim.Length > 0 Then
                                                usedCount = reader2.Item("PGU").ToString.Trim
                                            End If

                                            pu = usedCount

                                            ap = allowedCount - usedCount

                                            If ap <= 0 Then
                                                obj.ErrorStatusLabel.Text = "No guest visits remaining for this pass."
                                            End If

                                            RetrievePRecord = True

                                            reader2.Close()
                                            conns.Close()
                                            Return ap > 0
                                        End While
                                    End If
                                Catch
                                    obj.ErrorStatusLabel.Text = "Unable to retrieve pass data."
                                    RetrievePRecord = False
                                End Try

                                reader2.Close()
                                conns.Close()
                            End If
                            ' Unlike the Access branch, the fallback creates a new SqlConnection
                            ' from the same connection string instead of reopening the closed one.
                            If Not RetrievePRecord And obj.TextBox63.Text.Trim <> "" Then
                                conns = New SqlConnection(connstr)
                                conns.Open()
                                If conns.State = ConnectionState.Open Then

                                    Dim passText As String = obj.ComboBox56.Text.Trim
                                    Dim passType As String = passText.Split("-")(0)
                                    Dim passOption As String = passText.Split("-")(1)
                                    passType = passType.Trim
                                    passOption = passOption.Trim

                                    Dim passEndDate As String = ""

                                    Dim Str2 As String = "SELECT * FROM [" & svr & "].[dbo].[TBL_ASSIGN_PG] WHERE MEMBER_ID=@id And PT_VAL=@pt And PO_VAL=@pn"

                                    If obj.TextBox63.Text.Trim.Length > 0 Then
                                        ' The UNION half uses unqualified table names. These
                                        ' resolve through the connection's Initial Catalog, which
                                        ' is the same svr used to qualify the first half.
                                        Str2 = Str2 & " UNION Select * FROM TBL_ASSIGN_PG WHERE PO_VAL like '%Family%' AND MEMBER_ID IN (Select MEMBER_ID FROM TBL_MEMBERS WHERE RelID=@relid) AND PT_VAL=@pt AND PO_VAL=@pn"
                                    End If

                                    Dim cmd2 As New SqlCommand(Str2, conns)
                                    ' TextBox63 serves both as MEMBER_ID here and as RelID below.
                                    ' @pt and @pn appear in both halves of the UNION but are added
                                    ' once, since SqlClient reuses a named parameter.
                                    cmd2.Parameters.AddWithValue("@id", obj.TextBox63.Text.Trim)
                                    cmd2.Parameters.AddWithValue("@pt", passType)
                                    cmd2.Parameters.AddWithValue("@pn", passOption)
                                    If obj.TextBox63.Text.Trim.Length > 0 Then
                                        cmd2.Parameters.AddWithValue("@relid", obj.TextBox63.Text)
                                    End If
                                    Dim reader2 As SqlDataReader = cmd2.ExecuteReader
                                    Try
                                        If reader2.HasRows() Then
                                            While reader2.Read = True
                                                Dim allowedCount As Integer = 0
                                                Dim usedCount As Integer = 0
                                                If reader2.Item("PGA").ToString.Trim.Length > 0 Then
                                                    allowedCount = reader2.Item("PGA").ToString.Trim
                                                End If

                                                If reader2.Item("PGU").ToString.Trim.Length > 0 Then
                                                    usedCount = reader2.Item("PGU").ToString.Trim
                                                End If

                                                pu = usedCount

                                                ap = allowedCount - usedCount

                                                If ap <= 0 Then
                                                    obj.ErrorStatusLabel.Text = "No guest visits remaining for this pass."
                                                End If

                                                RetrievePRecord = True

                                                reader2.Close()
                                                conns.Close()
                                                Return ap > 0

                                            End While
                                        End If
                                    Catch
                                        obj.ErrorStatusLabel.Text = "Unable to retrieve pass data."
                                        RetrievePRecord = False
                                    End Try

                                    reader2.Close()
                                    conns.Close()

                                    ' No row in either half leaves ap at 0, so the function
                                    ' returns False.
                                    Return ap > 0

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any uncaught failure, such as a failed Open or a pass text without a hyphen, sets
            ' the generic message. The function then falls through to the final return.
            obj.ErrorStatusLabel.Text = "Unable to retrieve pass data."
            RetrievePRecord = False
        End Try
        ' This line is also reached when dtkey is empty, when the type is neither "A" nor "S", or
        ' when the first lookup missed and TextBox63 is blank. In those cases ap is normally still
        ' 0, so the result is False.
        Return ap > 0
    End Function

    ''' <summary>
    ''' Builds a string of size uppercase letters A to Z, lowercased when lowerCase is True. A size
    ''' of 0 or less skips the loop and returns an empty string.
    ''' </summary>
    Public Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String
        Dim builder As New System.Text.StringBuilder()
        Dim random As New Random()
        Dim ch As Char
        For i As Integer = 0 To size - 1
            ' NextDouble lies in [0, 1), so 26 times it plus 65, floored, falls between 65 and 90,
            ' the character codes of "A" to "Z". For example, 0.5 gives 78, which is "N".
            ch = Convert.ToChar(Convert.ToInt32(Math.Floor(26 * random.NextDouble() + 65)))
            builder.Append(ch)
        Next
        ' Lowercasing happens once on the finished string, so every letter ends up between "a" and
        ' "z".
        If lowerCase Then
            Return builder.ToString().ToLower()
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Random.Next treats max as exclusive, so the result runs from min to max minus one.
    ''' </summary>
    Private Function RandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        Dim random As New Random()
        Return random.Next(min, max)
    End Function

    ''' <summary>
    ''' Produces five lowercase letters followed by a six-digit number, for example "kqzab482913",
    ''' so the result is always 11 characters long.
    ''' </summary>
    Public Function GetRandomAux() As String
        Dim builder As New System.Text.StringBuilder()
        builder.Append(RandomString(5, True))
        ' With bounds 100000 and 999999, the number is between 100000 and 999998, so it always has
        ' exactly six digits.
        builder.Append(RandomNumber(100000, 999999))
        Return builder.ToString()
    End Function
End Module
