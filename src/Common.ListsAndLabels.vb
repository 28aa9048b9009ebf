' Reads and writes member points and label and list text, in either an Access file through OleDb
' or a SQL Server database. The choice comes from the dtkey setting after it passes through
' Transform: "A" selects Access, "S" selects SQL Server, and any other value does nothing. Each
' routine repeats the same settings lookup. dpkey gives the Access file path or the SQL Server
' data source, dsvr gives the catalog that also prefixes SQL Server table names, and daun, dun and
' dpwd choose between integrated and user/password login. UpdateMPoint writes one member's POINTS
' value, while RetrieveLOV, RetrieveLabel and RetrieveMiscLabel copy query results straight into
' the ListBox, TextBox or Main form controls they are given. Every routine swallows exceptions, so
' a failure shows only as a False result or as an unchanged, cleared or partly filled control.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports RawInput
Imports iTextSharp
Imports PdfLib
Imports Microsoft.Win32

Partial Module Common
    ''' <summary>
    ''' Writes pt into POINTS for the member whose numeric id matches. Blank or non-numeric ids
    ''' return before any connection is made. Returns True only when a row changed, so any exception
    ''' or missing row gives False.
    ''' </summary>
    Public Function UpdateMPoint(id As String, pt As String) As Boolean
        Try
            ' The id is trimmed for both the blank check and the parse, so " 42 " is accepted as
            ' member 42; leaving here keeps the function's default False result.
            If id.Trim.Length = 0 Then Exit Function
            Dim memberId As Long
            ' A value such as "12a", or a number beyond the Long range, fails TryParse and returns
            ' False before any database work.
            If Not Long.TryParse(id.Trim, memberId) Then Exit Function
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' The branch is chosen on the setting after it passes through Transform; only "A"
                ' or "S", with surrounding spaces ignored, leads to a query.
                Dim dtkey = Transform(My.Settings.dtkey, "123")
                If dtkey.Trim = "A" Then
                    'Access
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        ' In the Access branch dpkey is the database file path, which is wrapped
                        ' in quotes inside the ACE connection string.
                        dtkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dtkey = ""
                    End If
                    ' An empty dpkey setting leaves dtkey blank, so the update is skipped and
                    ' False is returned.
                    If dtkey.Trim.Length > 0 Then
                        Dim ocn As New OleDbConnection
                        ' Using disposes the connection even when the update throws, because the
                        ' empty Catch below would otherwise leave it open.
                        Using ocn

                        Dim ocm As OleDbCommand
                        Dim sql As String
                        Dim rst As Integer

                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dtkey + """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            sql = "Update TBL_MEMBERS_SM Set POINTS=? WHERE MEMBER_ID=?"
                            ocm = New OleDbCommand(sql, ocn)
                            ' OleDb binds ? placeholders by position, not by name, so pt must be
                            ' added before the id; swapping these two calls would write the id
                            ' into POINTS. A Nothing pt is stored as an empty string.
                            ocm.Parameters.AddWithValue("@pt", If(pt, ""))
                            ocm.Parameters.AddWithValue("@id", memberId)
                            rst = ocm.ExecuteNonQuery
                            ' ExecuteNonQuery returns the affected row count, so True means at
                            ' least one row matched; if two rows share the id, the count is 2 and
                            ' the result is still True.
                            UpdateMPoint = rst > 0
                            ocn.Close()
                        End If
                        End Using
                    End If
                ElseIf dtkey.Trim = "S" Then
                    'SQL Server
                    dtkey = Transform(My.Settings.dpkey, "123")
                    ' In the SQL Server branch dpkey, after Transform, becomes the Data Source
                    ' server rather than a file path.
                    If dtkey.Trim.Length > 0 Then
                        Dim scn As SqlConnection
                        Dim scm As SqlCommand
                        Dim sql As String
                        Dim rst As Integer
                        Dim dbsvr As String = ""
                        ' dsvr supplies the Initial Catalog and is reused below as the database
                        ' part of the three-part table name.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dbsvr = ""
                        End If
                        Dim dbun As String = ""
                        Dim dbpw As String = ""
                        Dim sqlcn As String
                        ' Integrated Security is used only when daun transforms to exactly "yes",
                        ' compared case-sensitively. An empty daun or any other value falls back
                        ' to the dun/dpwd login, so both fallback branches build the same string.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";Integrated Security=SSPI"
                            Else
                                ' A blank dun or dpwd setting leaves the user or password empty in
                                ' the string; the keys are still written.
                                If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                            sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                        End If
                        If sqlcn.Trim.Length > 0 Then
                            scn = New SqlConnection(sqlcn)
                            Using scn
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' SqlClient matches @pt and @id by name, so the order of the two
                                ' Add calls does not matter here, unlike in the OleDb branch.
                                sql = "Update [" + dbsvr + "].[dbo].[TBL_MEMBERS_SM] Set POINTS=@pt WHERE MEMBER_ID=@id"
                                scm = New SqlCommand(sql, scn)
                                scm.Parameters.AddWithValue("@pt", If(pt, ""))
                                scm.Parameters.AddWithValue("@id", memberId)
                                rst = scm.ExecuteNonQuery
                                UpdateMPoint = rst > 0
                                scn.Close()
                            End If
                            End Using
                        End If
                    Else
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Fills lst with the fld column of every row in tbl, from whichever database the settings
    ''' select. fld must name a single column, because the same string is both the SELECT list and
    ''' the key read from each row. tbl and fld are inserted into the SQL text directly, so they
    ''' must be valid identifiers for the chosen database.
    ''' </summary>
    Public Sub RetrieveLOV(tbl As String, fld As String, lst As ListBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtkey = Transform(My.Settings.dtkey, "123")
                If dtkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dtkey = ""
                    End If

                    If dtkey.Trim.Length > 0 Then
                        ' A list named ListBox18 keeps its current items and gets the new rows
                        ' appended, while every other list is emptied first. Clearing happens
                        ' before the connection opens, so a failed open leaves the list empty.
                        If Not lst.Name = "ListBox18" Then
                            lst.Items.Clear()
                        End If
                        Dim ocn As New OleDbConnection
                        Dim ocm As OleDbCommand
                        Dim odr As OleDbDataReader, sql As String
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dtkey + """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            ' Access takes the table name unqualified; the SQL Server branch
                            ' prefixes it with the catalog.
                            sql = "SELECT " & fld & " FROM " & tbl
                            ocm = New OleDbCommand(sql, ocn)
                            odr = ocm.ExecuteReader
                            If odr.HasRows Then
                                Do While odr.Read
                                    ' Null values become empty strings through ToString and still
                                    ' add a blank item. Items follow whatever row order the
                                    ' database returns, because the query has no ORDER BY.
                                    lst.Items.Add(odr.Item(fld).ToString)
                                Loop
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    End If
                ElseIf dtkey.Trim = "S" Then
                    'SQL Server
                    dtkey = Transform(My.Settings.dpkey, "123")
                    If dtkey.Trim.Length > 0 Then
                        ' Same ListBox18 rule as the Access branch, again applied before the
                        ' connection is attempted.
                        If Not lst.Name = "ListBox18" Then
                            lst.Items.Clear()
                        End If
                        Dim scn As SqlConnection
                        Dim scm As SqlCommand
                        Dim sdr As SqlDataReader, sql As String
                        Dim dbsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dbsvr = ""
                        End If
                        Dim dbun As String = ""
                        Dim dbpw As String = ""
                        Dim sqlcn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                            sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                        End If
                        If sqlcn.Trim.Length > 0 Then
                            scn = New SqlConnection(sqlcn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' The table is qualified as [catalog].[dbo].[tbl], with the
                                ' catalog taken from dsvr.
                                sql = "SELECT " & fld & " FROM [" + dbsvr + "].[dbo].[" & tbl & "]"
                                scm = New SqlCommand(sql, scn)
                                sdr = scm.ExecuteReader
                                If sdr.HasRows Then
                                    Do While sdr.Read
                                        ' Each row adds one item, so duplicate values in the
                                        ' column give duplicate list entries.
                                        lst.Items.Add(sdr.Item(fld).ToString)
                                    Loop
                                End If
                                sdr.Close()
                                scn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Puts one value from tbl's fld column into txt, using the same settings-driven choice of
    ''' database as the other routines. When the query returns no rows, the box keeps its old text.
    ''' </summary>
    Public Sub RetrieveLabel(tbl As String, fld As String, txt As TextBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtkey = Transform(My.Settings.dtkey, "123")
                If dtkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dtkey = ""
                    End If
                    If dtkey.Trim.Length > 0 Then
                        Dim ocn As New OleDbConnection
                        Dim ocm As OleDbCommand
                        Dim odr As OleDbDataReader, sql As String
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dtkey + """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            sql = "SELECT " & fld & " FROM " & tbl
                            ocm = New OleDbCommand(sql, ocn)
                            odr = ocm.ExecuteReader
                            If odr.HasRows Then
                                Do While odr.Read
                                    ' Every row overwrites the text, so the last row returned
                                    ' wins; for example, rows "A" then "B" leave "B" in the box.
                                    txt.Text = odr.Item(fld).ToString
                                Loop
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    End If
                ElseIf dtkey.Trim = "S" Then
                    'SQL Server
                    dtkey = Transform(My.Settings.dpkey, "123")
                    If dtkey.Trim.Length > 0 Then
                        Dim scn As SqlConnection
                        Dim scm As SqlCommand
                        Dim sdr As SqlDataReader, sql As String
                        Dim dbsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dbsvr = ""
                        End If
                        Dim dbun As String = ""
                        Dim dbpw As String = ""
                        Dim sqlcn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                            sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                        End If
                        If sqlcn.Trim.Length > 0 Then
                            scn = New SqlConnection(sqlcn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                ' The table is qualified with the dsvr catalog, as in RetrieveLOV.
                                sql = "SELECT " & fld & " FROM [" + dbsvr + "].[dbo].[" & tbl & "]"
                                scm = New SqlCommand(sql, scn)
                                sdr = scm.ExecuteReader
                                If sdr.HasRows Then
                                    Do While sdr.Read
                                        ' As in the Access branch, only the last row's value
                                        ' remains, and a null value shows as empty text.
                                        txt.Text = sdr.Item(fld).ToString
                                    Loop
                                End If
                                sdr.Close()
                                scn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Loads caption text into fixed text boxes on the given Main form. The query and the target
    ''' boxes are chosen by tbl and fld together, as noted at each branch below.
    ''' </summary>
    Public Sub RetrieveMiscLabel(tbl As String, fld As String, obj As Main)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dtkey = Transform(My.Settings.dtkey, "123")
                If dtkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtkey = Transform(My.Settings.dpkey, "123")
                    Else
                        dtkey = ""
                    End If
                    If dtkey.Trim.Length > 0 Then
                        Dim ocn As New OleDbConnection
                        Dim ocm As OleDbCommand
                        Dim odr As OleDbDataReader, sql As String
                        ocn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dtkey + """;Persist Security Info=False;"
                        ocn.Open()
                        If ocn.State = ConnectionState.Open Then
                            sql = ""
                            ' Only tbl "TBL_LABEL_TEXT" uses fld; any other tbl value ignores both
                            ' tbl and fld and runs the fixed join instead.
                            If tbl = "TBL_LABEL_TEXT" Then
                                sql = "SELECT " & fld & " FROM " & tbl
                            Else
                                ' LEFT JOIN keeps the ID 1 row of TBL_LABEL_TEXT even without a
                                ' matching TBL_LABEL_TEXT_SM row; LIST_3 and LIST_4 are then null
                                ' and show as empty text.
                                sql = "SELECT TBL_LABEL_TEXT.BOX_2, TBL_LABEL_TEXT_SM.LIST_3, TBL_LABEL_TEXT_SM.LIST_4 FROM TBL_LABEL_TEXT LEFT JOIN TBL_LABEL_TEXT_SM ON TBL_LABEL_TEXT.[ID] = TBL_LABEL_TEXT_SM.[ID] WHERE TBL_LABEL_TEXT.[ID]=1"
                            End If
                            ocm = New OleDbCommand(sql, ocn)
                            odr = ocm.ExecuteReader
                            If odr.HasRows Then
                                Do While odr.Read
                                    If tbl = "TBL_LABEL_TEXT" Then
                                        ' fld is compared as exact text, so "CUSTOM_1, CUSTOM_2"
                                        ' with a space goes to the other branch. That branch needs
                                        ' BOX_1, LIST_1 and LIST_2 in fld, as in
                                        ' "BOX_1,LIST_1,LIST_2". A missing column makes Item
                                        ' throw, and the exception is swallowed; boxes set before
                                        ' the failing column keep their new text.
                                        If fld = "CUSTOM_1,CUSTOM_2" Then
                                            obj.TextBox73.Text = odr.Item("CUSTOM_1").ToString
                                            obj.TextBox75.Text = odr.Item("CUSTOM_2").ToString
                                        Else
                                            ' When several rows come back, each pass overwrites
                                            ' these boxes, so the last row's values remain.
                                            obj.TextBox87.Text = odr.Item("BOX_1").ToString
                                            obj.TextBox79.Text = odr.Item("LIST_1").ToString
                                            obj.TextBox78.Text = odr.Item("LIST_2").ToString
                                        End If
                                    Else
                                        ' The join filters on ID 1, so at most one row per
                                        ' matching SM record fills these three boxes.
                                        obj.TextBox86.Text = odr.Item("BOX_2").ToString
                                        obj.TextBox89.Text = odr.Item("LIST_3").ToString
                                        obj.TextBox88.Text = odr.Item("LIST_4").ToString
                                    End If
                                Loop
                            End If
                            odr.Close()
                            ocn.Close()
                        End If
                    End If
                ElseIf dtkey.Trim = "S" Then
                    'SQL Server
                    dtkey = Transform(My.Settings.dpkey, "123")
                    If dtkey.Trim.Length > 0 Then
                        Dim scn As SqlConnection
                        Dim scm As SqlCommand
                        Dim sdr As SqlDataReader, sql As String
                        Dim dbsvr As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbsvr = Transform(My.Settings.dsvr, "123")
                        Else
                            dbsvr = ""
                        End If
                        Dim dbun As String = ""
                        Dim dbpw As String = ""
                        Dim sqlcn As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                                sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbun = Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbpw = Transform(My.Settings.dpwd, "123")
                            sqlcn = "Data Source=" + dtkey + ";Initial Catalog=" + dbsvr + ";User ID=" + dbun + ";Password=" + dbpw
                        End If
                        If sqlcn.Trim.Length > 0 Then
                            scn = New SqlConnection(sqlcn)
                            scn.Open()
                            If scn.State = ConnectionState.Open Then
                                sql = ""
                                If tbl = "TBL_LABEL_TEXT" Then
                                    ' With tbl "TBL_LABEL_TEXT" the query is qualified with the
                                    ' dsvr catalog; the fld column list is placed in it unchanged.
                                    sql = "SELECT " & fld & " FROM [" + dbsvr + "].[dbo].[" & tbl & "]"
                                Else
                                    ' Same fixed join as the Access branch, written with aliases A
                                    ' and B and with both tables qualified by the dsvr catalog.
                                    sql = "SELECT A.BOX_2, B.LIST_3, B.LIST_4 FROM [" + dbsvr + "].[dbo].[TBL_LABEL_TEXT] A LEFT JOIN [" + dbsvr + "].[dbo].[TBL_LABEL_TEXT_SM] B ON A.[ID] = B.[ID] WHERE A.[ID]=1"
                                End If
                                scm = New SqlCommand(sql, scn)
                                sdr = scm.ExecuteReader
                                If sdr.HasRows Then
                                    Do While sdr.Read
                                        If tbl = "TBL_LABEL_TEXT" Then
                                            ' The exact-text match on fld follows the same rule as
                                            ' the Access branch, including the need for BOX_1,
                                            ' LIST_1 and LIST_2 in any other fld value.
                                            If fld = "CUSTOM_1,CUSTOM_2" Then
                                                obj.TextBox73.Text = sdr.Item("CUSTOM_1").ToString
                                                obj.TextBox75.Text = sdr.Item("CUSTOM_2").ToString
                                            Else
                                                obj.TextBox87.Text = sdr.Item("BOX_1").ToString
                                                obj.TextBox79.Text = sdr.Item("LIST_1").ToString
                                                obj.TextBox78.Text = sdr.Item("LIST_2").ToString
                                            End If
                                        Else
                                            ' Columns missing from a null SM match come back as
                                            ' DBNull, which ToString turns into empty text, so
                                            ' these boxes are cleared rather than left unchanged.
                                            obj.TextBox86.Text = sdr.Item("BOX_2").ToString
                                            obj.TextBox89.Text = sdr.Item("LIST_3").ToString
                                            obj.TextBox88.Text = sdr.Item("LIST_4").ToString
                                        End If
                                    Loop
                                End If
                                sdr.Close()
                                scn.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
