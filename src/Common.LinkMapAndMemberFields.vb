' Validates and builds a comma-separated link map of "left-right" field numbers, and reads the
' TBL_MEMBERS table to fill field lists, check whether an aux ID is already in use, and load one
' member joined with TBL_MEMBERS_SM. Each database routine decodes the same settings through
' Transform with "123". A decoded dtkey of "A" selects an ACE OLE DB file connection and "S"
' selects a SqlClient connection; any other value leaves the routine doing nothing. The list
' fillers put AUX_ID first as number 1, the field the "1-1" rule in ValidateLinks refers to. Link
' reports status codes, while the database routines swallow exceptions and fall back to an empty
' list, False or Nothing.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Module Common
#Region "Link Map"
    ''' <summary>
    ''' Checks the map in obj1 against the item counts of obj2 (left numbers) and obj3 (right
    ''' numbers), returning "" when it is valid or the first failing message otherwise. Example:
    ''' with 5 left items, 4 right items and text "1-1, 3-2", the entries "1-1" and " 3-2" are both
    ''' in range and each field is used once, so the result is "".
    ''' </summary>
    Public Function ValidateLinks(ByVal obj1 As System.Windows.Forms.TextBox, ByVal obj2 As System.Windows.Forms.ListBox, ByVal obj3 As System.Windows.Forms.ListBox) As String
        'validate link map
        Dim message As String
        Try
            Dim str As String = ""
            Dim index As Integer = 0
            Dim entries() As String
            Dim tmp() As String
            Dim leftField As Integer
            Dim rightField As Integer

            message = ""
            ' Only the outer whitespace is removed here; spaces inside an entry are handled by the
            ' Trim calls on each part further down.
            str = obj1.Text.Trim
            ' Splitting an empty text still yields one empty entry. Doubled commas yield blank
            ' entries that are counted in the check below but skipped by the loop.
            entries = str.Split(",")
            ' The check compares entry counts only. Ranges and repeats are tested per entry in the
            ' loop.
            If entries.Count > obj2.Items.Count Then
                message = "Number of link map entries cannot exceed " & obj2.Items.Count & "."
                Exit Try
            End If

            ' Wrapping in commas and removing all spaces makes this an exact token match. "2-3,
            ' 1-1" becomes ",2-3,1-1," and passes, while "11-1" or "1-12" alone do not.
            If Not ("," & str.Replace(" ", "") & ",").Contains(",1-1,") Then
                message = "It is required to map the Aux ID field to the first field(ID) of the CSV columns listbox."
                Exit Try
            End If

            ' Each non-blank entry is checked in turn. The first failure leaves the Try with its
            ' message set, so later entries are not examined.
            For index = 0 To UBound(entries)
                If entries(index).Trim.Length > 0 Then
                    ' An entry such as "1-2-3" gives three parts and is rejected. A part that is
                    ' empty or not numeric makes Convert.ToInt32 throw, which ends in the generic
                    ' catch message.
                    tmp = entries(index).Split("-")
                    If tmp.Count <> 2 Then
                        message = "Link map contains invalid entry."
                        Exit Try
                    End If
                    leftField = Convert.ToInt32(tmp(0).Trim)
                    rightField = Convert.ToInt32(tmp(1).Trim)
                    ' Both sides are 1-based because Link builds them from SelectedIndex + 1.
                    If leftField < 1 Or leftField > obj2.Items.Count Then
                        message = "The left hand part of the entries in the link map must be between 1 and " & obj2.Items.Count & "."
                        Exit Try
                    End If
                    If rightField < 1 Or rightField > obj3.Items.Count Then
                        message = "The right hand part of the entries in the link map must be between 1 and " & obj3.Items.Count & "."
                        Exit Try
                    End If
                    ' The entry text itself is used as a pattern over the whole map, and its match
                    ' count only decides which message is reported. An identical entry repeated,
                    ' as in "2-3,2-3", matches twice and takes the "duplicate entry" path.
                    Dim entryPattern As Regex = New Regex(entries(index), RegexOptions.IgnoreCase)
                    Dim matches As MatchCollection = entryPattern.Matches(str)

                    If matches.Count = 1 Then
                        ' SubStringCount is called with side flag 0 for the left number and 1 for
                        ' the right. Each number must count exactly once on its side, and
                        ' otherwise the field-reuse message is set.
                        If SubStringCount(str, leftField, 0) = 1 And SubStringCount(str, rightField, 1) = 1 Then
                            message = ""
                        Else
                            message = "The same field cannot be mapped multiple times in the link map."
                            Exit Try
                        End If
                    Else
                        ' This is the same test as above; only the message differs when the entry
                        ' text appears more than once.
                        If SubStringCount(str, leftField, 0) = 1 And SubStringCount(str, rightField, 1) = 1 Then
                            message = ""
                        Else
                            message = "Link map contains duplicate entry."
                            Exit Try
                        End If
                    End If
                    ' Besides the presence of "1-1", any entry whose left number is 1 must also
                    ' have 1 on the right.
                    If leftField = 1 Then
                        If rightField = 1 Then
                            message = ""
                        Else
                            message = "The Aux ID field should be mapped to the first field(ID) of the CSV columns listbox."
                            Exit Try
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any conversion or pattern error replaces a partly set message with this generic one.
            message = "An error occured while validating the link map.Invalid link map."
        End Try
        ' An empty string means the map passed every check.
        Return message
    End Function

    ''' <summary>
    ''' Appends the pair made from the current selections of obj2 and obj3 to the map in obj1. It
    ''' returns 0 when added, 1 when either field is already used, 2 when the exact pair is present,
    ''' 3 when a list has no selection, and 4 on an exception. Example: selected indices 2 and 0
    ''' give "3-1".
    ''' </summary>
    Public Function Link(ByVal obj1 As System.Windows.Forms.TextBox, ByVal obj2 As System.Windows.Forms.ListBox, ByVal obj3 As System.Windows.Forms.ListBox) As Integer
        Try
            ' The default of 0 is kept unless a later branch sets a failure code.
            Link = 0
            Dim str As String = obj1.Text.Trim
            If obj2.SelectedIndex > -1 And obj3.SelectedIndex > -1 Then
                ' Adding 1 turns the zero-based selections into the 1-based numbers that
                ' ValidateLinks expects.
                Dim lnk As String = (obj2.SelectedIndex + 1).ToString & "-" & (obj3.SelectedIndex + 1).ToString
                If str.Length > 0 Then
                    ' The same comma-wrapped, space-free token match as in ValidateLinks finds an
                    ' exact existing pair.
                    If Not ("," & str.Replace(" ", "") & ",").Contains("," & lnk & ",") Then
                        ' Both numbers must be unused on their own side, using the same 0/1 side
                        ' flags as ValidateLinks.
                        If SubStringCount(str, obj2.SelectedIndex + 1, 0) = 0 And SubStringCount(str, obj3.SelectedIndex + 1, 1) = 0 Then
                            ' The pair is appended without a space, and the trimmed text is
                            ' written back to the box.
                            str &= "," & lnk
                            obj1.Text = str
                        Else
                            Link = 1
                        End If
                    Else
                        Link = 2
                    End If
                Else
                    ' The first pair is taken as-is. The "1-1" requirement is only enforced later
                    ' by ValidateLinks.
                    obj1.Text = lnk
                End If
            Else
                Link = 3
            End If
        Catch
            Link = 4
        End Try
    End Function

    ''' <summary>
    ''' Fills lst with "NN - name" entries: AUX_ID first as "01", then each TBL_MEMBERS column
    ''' except aux_id and misc, compared trimmed and case-insensitively. Example: the columns
    ''' MEMBER_ID, AUX_ID, NAME give "01 - AUX_ID", "02 - MEMBER_ID", "03 - NAME". The list is not
    ''' cleared first, so a second call appends again. PadLeft only pads, so number 100 shows as
    ''' "100".
    ''' </summary>
    Public Sub PopulateExportFields(ByVal lst As System.Windows.Forms.ListBox)
        Try
            ' When dtkey is empty, no branch runs and lst is left untouched.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then

                ' The decoded value chooses the back end. "A" uses an OLE DB file connection, "S"
                ' uses SqlClient, and anything else adds nothing.
                Dim sdt As String = Transform(My.Settings.dtkey, "123")
                If sdt.Trim = "A" Then
                    Dim adr As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        ' In the "A" branch, decoded dpkey is the file path, quoted in the
                        ' connection string so that spaces in it survive.
                        adr = Transform(My.Settings.dpkey, "123")
                    Else
                        adr = ""
                    End If
                    If adr.Trim.Length > 0 Then
                        Dim ocn As New System.Data.OleDb.OleDbConnection
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & adr & """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            ' None of the returned rows are read. Only the column names of the
                            ' result are used.
                            Dim qrs As String = "SELECT * FROM TBL_MEMBERS WHERE MEMBER_ID=-1"
                            Dim ocm As New System.Data.OleDb.OleDbCommand(qrs, ocn)
                            Dim odr As System.Data.OleDb.OleDbDataReader = ocm.ExecuteReader
                            If odr.FieldCount > 0 Then
                                Dim indx As Integer = 1
                                ' AUX_ID is added only when the reader reports columns, and it
                                ' always takes number 01 ahead of the table's own columns.
                                lst.Items.Add(indx.ToString.PadLeft(2, "0") & " - " & "AUX_ID")
                                indx += 1
                                For i As Integer = 0 To odr.FieldCount - 1
                                    Dim fld As String = odr.GetName(i)
                                    ' The table's own AUX_ID column is skipped so it is not listed
                                    ' twice, and misc is left out of the list.
                                    If fld.Trim.ToLower <> "aux_id" And fld.Trim.ToLower <> "misc" Then
                                        lst.Items.Add(indx.ToString.PadLeft(2, "0") & " - " & fld)
                                        indx += 1
                                    End If
                                Next
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    Else
                    End If
                ElseIf sdt.Trim = "S" Then
                    Dim adr As String
                    ' In the "S" branch, decoded dpkey becomes the server Data Source, while dsvr
                    ' becomes both the Initial Catalog and the database part of the query name.
                    adr = Transform(My.Settings.dpkey, "123")
                    If adr.Trim.Length > 0 Then
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If

                        Dim un As String = ""
                        Dim pwd As String = ""
                        Dim cn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' Only a decoded daun of exactly "yes" (case-sensitive) selects
                            ' integrated security. Any other value, or an empty daun, uses the
                            ' decoded dun and dpwd, which stay "" when their settings are blank.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                        End If

                        ' Every branch above builds a string starting with "Data Source=", so this
                        ' test always passes.
                        If cn.Trim.Length > 0 Then
                            Dim scn As New SqlConnection(cn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' The catalog name is placed inside brackets to form a three-part
                                ' table name.
                                Dim qrs As String = "SELECT * FROM [" + svr + "].[dbo].[TBL_MEMBERS] WHERE MEMBER_ID=-1"
                                Dim scm As New SqlCommand(qrs, scn)
                                ' KeyInfo adds key details to the schema table, but only its
                                ' ColumnName field is read below.
                                Dim smr As SqlDataReader = scm.ExecuteReader(CommandBehavior.KeyInfo)
                                Dim indx As Integer = 1
                                ' AUX_ID is added as soon as the connection is open. If reading
                                ' the schema fails, the list keeps just this entry.
                                lst.Items.Add(indx.ToString.PadLeft(2, "0") & " - " & "AUX_ID")
                                indx += 1
                                ' The schema table is detached from the reader, so the loop can
                                ' run after the reader and the connection are closed.
                                Dim sdtb As DataTable = smr.GetSchemaTable
                                smr.Close()
                                scn.Close()
                                For Each row As DataRow In sdtb.Rows
                                    Dim columnName As String = row.Item("ColumnName").ToString()
                                    ' This applies the same aux_id/misc filter as the OLE DB
                                    ' branch.
                                    If columnName.Trim.ToLower <> "aux_id" And columnName.Trim.ToLower <> "misc" Then
                                        lst.Items.Add(indx.ToString.PadLeft(2, "0") & " - " & columnName)
                                        indx += 1
                                    End If
                                Next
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
    ''' Works like PopulateExportFields with two differences. Numbers are unpadded ("1 - AUX_ID"),
    ''' and member_id plus five named columns are also left out. Example: the columns MEMBER_ID,
    ''' AUX_ID, NAME, FINGER_PRINT give "1 - AUX_ID" and "2 - NAME". As there, lst is not cleared
    ''' first.
    ''' </summary>
    Public Sub PopulateMemberFields(ByVal lst As System.Windows.Forms.ListBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then

                Dim sdt As String = Transform(My.Settings.dtkey, "123")
                If sdt.Trim = "A" Then
                    Dim adr As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        adr = Transform(My.Settings.dpkey, "123")
                    Else
                        adr = ""
                    End If
                    If adr.Trim.Length > 0 Then
                        Dim ocn As New System.Data.OleDb.OleDbConnection
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & adr & """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            Dim qrs As String = "SELECT * FROM TBL_MEMBERS WHERE MEMBER_ID=-1"
                            Dim ocm As New System.Data.OleDb.OleDbCommand(qrs, ocn)
                            Dim odr As System.Data.OleDb.OleDbDataReader = ocm.ExecuteReader
                            If odr.FieldCount > 0 Then
                                Dim indx As Integer = 1
                                ' Without padding, entries read "1 - AUX_ID" through "10 - ..."
                                ' and beyond, unlike the two-digit form of the export list.
                                lst.Items.Add(indx.ToString & " - " & "AUX_ID")
                                indx += 1
                                For i As Integer = 0 To odr.FieldCount - 1
                                    Dim fld As String = odr.GetName(i)
                                    ' These five skips are exact, case-sensitive comparisons.
                                    ' Unlike the trimmed lower-case test below, a column named
                                    ' "custom_1" would still be listed.
                                    If fld = "FINGER_PRINT" Then Continue For
                                    If fld = "CUSTOM_1" Then Continue For
                                    If fld = "CUSTOM_2" Then Continue For
                                    If fld = "EMER_PHONE" Then Continue For
                                    If fld = "EMER_EXT" Then Continue For
                                    ' member_id is excluded here, although the export list keeps
                                    ' it.
                                    If fld.Trim.ToLower <> "member_id" And fld.Trim.ToLower <> "aux_id" And fld.Trim.ToLower <> "misc" Then
                                        lst.Items.Add(indx.ToString & " - " & fld)
                                        indx += 1
                                    End If
                                Next
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    Else
                    End If
                ElseIf sdt.Trim = "S" Then
                    Dim adr As String
                    ' As in the export list, decoded dpkey is the server and dsvr the catalog.
                    adr = Transform(My.Settings.dpkey, "123")
                    If adr.Trim.Length > 0 Then
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim un As String = ""
                        Dim pwd As String = ""
                        Dim cn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' Exactly "yes" selects integrated security; otherwise the SQL login
                            ' is built from dun and dpwd.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                        End If

                        If cn.Trim.Length > 0 Then
                            Dim scn As New SqlConnection(cn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                Dim qrs As String = "SELECT * FROM [" + svr + "].[dbo].[TBL_MEMBERS] WHERE MEMBER_ID=-1"
                                Dim scm As New SqlCommand(qrs, scn)
                                ' Only ColumnName is taken from the schema table; the rows are
                                ' never read.
                                Dim smr As SqlDataReader = scm.ExecuteReader(CommandBehavior.KeyInfo)
                                Dim indx As Integer = 1
                                lst.Items.Add(indx.ToString & " - " & "AUX_ID")
                                indx += 1
                                Dim sdtb As DataTable = smr.GetSchemaTable
                                smr.Close()
                                scn.Close()
                                For Each row As DataRow In sdtb.Rows
                                    Dim columnName As String = row.Item("ColumnName").ToString()
                                    ' These are the same five case-sensitive skips as in the OLE
                                    ' DB branch.
                                    If columnName = "FINGER_PRINT" Then Continue For
                                    If columnName = "CUSTOM_1" Then Continue For
                                    If columnName = "CUSTOM_2" Then Continue For
                                    If columnName = "EMER_PHONE" Then Continue For
                                    If columnName = "EMER_EXT" Then Continue For
                                    If columnName.Trim.ToLower <> "member_id" And columnName.Trim.ToLower <> "aux_id" And columnName.Trim.ToLower <> "misc" Then
                                        lst.Items.Add(indx.ToString & " - " & columnName)
                                        indx += 1
                                    End If
                                Next
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "Validations"
    ''' <summary>
    ''' Returns True only for a non-empty string made of the digits 0-9. "007" gives True, while "",
    ''' "-5", " 12" and "1.0" give False. Nothing has length 0 and also gives False. The length is
    ''' not limited, so very long digit strings pass.
    ''' </summary>
    Public Function IsNumericID(ByVal str As String) As Boolean
        Dim ln As Integer = Len(str)
        If ln > 0 Then
            For indx As Integer = 1 To ln
                ' Mid is 1-based, so the loop runs from 1 to the length, and each single character
                ' must fall in the range [0-9].
                If Not Mid(str, indx, 1) Like "[0-9]" Then Return False
            Next
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the aux ID is already held by a member. With the default i = -1, any row
    ''' having this AUX_ID counts. Otherwise i is a MEMBER_ID to ignore, so only other members
    ''' count. Example: if "A7" is held only by MEMBER_ID 12, then i = 12 gives False, i = -1 gives
    ''' True and i = 5 gives True. A blank id, unknown settings or any error give False.
    ''' </summary>
    Public Function ValidateAuxId(ByVal id As String, Optional ByVal i As Integer = -1) As Boolean
        Dim oret As Boolean
        Try
            oret = False
            ' A blank id returns False before any connection is made. A Nothing id throws on Trim
            ' and also ends as False.
            If id.Trim.Length = 0 Then Exit Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim sdt As String = Transform(My.Settings.dtkey, "123")
                If sdt.Trim = "A" Then
                    Dim adr As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        adr = Transform(My.Settings.dpkey, "123")
                    Else
                        adr = ""
                    End If
                    If adr.Trim.Length > 0 Then
                        Dim ocn As New System.Data.OleDb.OleDbConnection
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & adr & """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            ' OLE DB binds parameters by position at "?", so the name given below
                            ' is not matched.
                            Dim qrs As String = "SELECT * FROM TBL_MEMBERS WHERE AUX_ID=?"
                            Dim ocm As New System.Data.OleDb.OleDbCommand(qrs, ocn)
                            ocm.Parameters.AddWithValue("@AUX_ID", id)
                            Dim odr As System.Data.OleDb.OleDbDataReader = ocm.ExecuteReader

                            If odr.HasRows Then
                                ' The default i only needs to know whether a row exists, so no row
                                ' is read.
                                If i = -1 Then
                                    oret = True
                                Else
                                    Dim cnt As Integer = 0
                                    While odr.Read()
                                        ' Each matching row's MEMBER_ID is converted to Int32. A
                                        ' value that does not convert throws, and the result falls
                                        ' to False.
                                        Dim smbr As String = odr("MEMBER_ID").ToString  '--check more than one record exists with the same id
                                        If i <> Convert.ToInt32(smbr) Then cnt += 1
                                    End While
                                    ' Any match whose MEMBER_ID differs from i means the ID is
                                    ' used by another member.
                                    If cnt > 0 Then oret = True
                                End If
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    Else
                    End If

                ElseIf sdt.Trim = "S" Then
                    Dim adr As String
                    adr = Transform(My.Settings.dpkey, "123")
                    If adr.Trim.Length > 0 Then
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim un As String = ""
                        Dim pwd As String = ""
                        Dim cn As String
                        ' Connection settings are decoded the same way as in the list fillers.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                        End If
                        If cn.Trim.Length > 0 Then
                            Dim scn As New SqlConnection(cn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' SqlClient binds @AUX_ID by name, and the id is passed as a
                                ' parameter, not concatenated into the query.
                                Dim qrs As String = "SELECT * FROM [" + svr + "].[dbo].[TBL_MEMBERS] WHERE AUX_ID=@AUX_ID"
                                Dim scm As New SqlCommand(qrs, scn)
                                scm.Parameters.AddWithValue("@AUX_ID", id)
                                Dim smr As SqlDataReader = scm.ExecuteReader
                                If smr.HasRows Then
                                    ' The same rule as the OLE DB branch applies: i = -1 needs
                                    ' only a row, and otherwise rows from other members are
                                    ' counted.
                                    If i = -1 Then
                                        oret = True
                                    Else
                                        Dim cnt As Integer = 0
                                        While smr.Read()
                                            Dim smbr As String = smr("MEMBER_ID").ToString  '--check more than one record exists with the same id
                                            If i <> Convert.ToInt32(smbr) Then cnt += 1
                                        End While
                                        If cnt > 0 Then oret = True
                                    End If
                                End If
                                smr.Close()
                                scn.Close()
                            End If
                        End If
                    Else
                    End If
                End If
            End If
        Catch
            ' Errors report "not in use", the same result as a free ID.
            oret = False
        End Try
        Return oret
    End Function
#End Region

#Region "Tracks"
    ''' <summary>
    ''' Returns the member with the given MEMBER_ID, left-joined with TBL_MEMBERS_SM so a member
    ''' without an SM row still returns, with those columns empty. It returns Nothing when nothing
    ''' matches, the settings are empty or unknown, the id is not a valid Int32, or any step fails.
    ''' Example: id "42" with a matching member returns a table of that row; "abc" returns Nothing.
    ''' </summary>
    Public Function SearchTrackById(ByVal id As String) As DataTable
        Try
            ' Starting at Nothing means any branch that never assigns a table returns Nothing.
            SearchTrackById = Nothing
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim sdt As String = Transform(My.Settings.dtkey, "123")
                If sdt.Trim = "A" Then
                    Dim adr As String
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        adr = Transform(My.Settings.dpkey, "123")
                    Else
                        adr = ""
                    End If
                    If adr.Trim.Length > 0 Then
                        Dim ocn As New System.Data.OleDb.OleDbConnection
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & adr & """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            Dim qrs As String = "SELECT * FROM TBL_MEMBERS LEFT JOIN TBL_MEMBERS_SM ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE TBL_MEMBERS.MEMBER_ID=?"
                            Dim ocm As New System.Data.OleDb.OleDbCommand(qrs, ocn)
                            ' Convert.ToInt32 throws for non-numeric or out-of-range ids, and the
                            ' outer catch turns that into Nothing.
                            ocm.Parameters.AddWithValue("@MEMBER_ID", Convert.ToInt32(id))
                            Dim odr As System.Data.OleDb.OleDbDataReader = ocm.ExecuteReader
                            If odr.HasRows Then
                                Dim dtb As New DataTable
                                Try
                                    ' Load consumes the reader. A load failure is caught here so
                                    ' the reader and connection are still closed below.
                                    dtb.Load(odr)
                                    SearchTrackById = dtb
                                Catch
                                    SearchTrackById = Nothing
                                End Try
                            Else
                                SearchTrackById = Nothing
                            End If
                            ' The reader is closed before its connection.
                            odr.Close()
                            ocn.Close()
                        Else
                            SearchTrackById = Nothing
                        End If
                    Else
                    End If
                ElseIf sdt.Trim = "S" Then
                    Dim adr As String
                    adr = Transform(My.Settings.dpkey, "123")
                    If adr.Trim.Length > 0 Then
                        Dim svr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svr = Transform(My.Settings.dsvr, "123")
                        Else
                            svr = ""
                        End If
                        Dim un As String = ""
                        Dim pwd As String = ""
                        Dim cn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' Only a decoded daun of exactly "yes" selects integrated security, as
                            ' in the other routines.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    un = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                un = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            cn = "Data Source=" + adr + ";Initial Catalog=" + svr + ";User ID=" + un + ";Password=" + pwd
                        End If
                        If cn.Trim.Length > 0 Then
                            Dim scn As New SqlConnection(cn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' Both tables carry the catalog prefix, while the ON and WHERE
                                ' clauses use the bare table names.
                                Dim qrs As String = "SELECT * FROM [" + svr + "].[dbo].[TBL_MEMBERS] LEFT JOIN [" + svr + "].[dbo].[TBL_MEMBERS_SM] ON TBL_MEMBERS.MEMBER_ID=TBL_MEMBERS_SM.MEMBER_ID WHERE TBL_MEMBERS.MEMBER_ID=@MEMBER_ID"
                                Dim scm As New SqlCommand(qrs, scn)
                                ' The id is converted before execution, so a bad id fails here and
                                ' ends in the outer catch.
                                scm.Parameters.AddWithValue("@MEMBER_ID", Convert.ToInt32(id))
                                Dim smr As SqlDataReader = scm.ExecuteReader
                                If smr.HasRows Then
                                    Dim dtb As New DataTable
                                    Try
                                        ' This does the same as the OLE DB branch: load into a new
                                        ' table, or return Nothing if loading fails.
                                        dtb.Load(smr)
                                        SearchTrackById = dtb
                                    Catch
                                        SearchTrackById = Nothing
                                    End Try
                                Else
                                    SearchTrackById = Nothing
                                End If
                                smr.Close()
                                scn.Close()
                            Else
                                SearchTrackById = Nothing
                            End If
                        Else
                            SearchTrackById = Nothing
                        End If
                    Else
                    End If
                End If
            End If

        Catch
            ' Any exception, including connection failures, returns Nothing rather than raising.
            SearchTrackById = Nothing
        End Try
    End Function
#End Region

End Module
