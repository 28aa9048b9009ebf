' Fills controls on the main form and a given combo box with label captions and pick-list values
' read from a database. The backend is chosen by the string that Common.Transform returns for
' My.Settings.dtkey with the argument "123": "A" opens an OLE DB connection to a file path, and
' "S" opens a SqlClient connection built from several other settings. Each routine opens one
' connection and reuses one command for a fixed sequence of queries, closing each reader before
' running the next. Any exception ends the routine silently, leaving controls with whatever they
' held at that point.
Imports System.Data.OleDb
Imports System.Drawing.Imaging
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Newtonsoft
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail
Imports System.Net.Mime

Partial Module Common
    ''' <summary>
    ''' Sets the captions of Label37, Label34, Label36, Label35, Label202 and Label203 and refills
    ''' ComboBox8, ComboBox5, ComboBox6, ComboBox47 and ComboBox48 on the given Main form. The "A"
    ''' and "S" branches run the same queries in the same order and differ only in how they connect
    ''' and how table names are qualified. Because the whole body sits in a Try with an empty Catch,
    ''' a failure partway through leaves earlier controls updated and later ones unchanged.
    ''' </summary>
    Public Sub RetrieveLabelsAndValues(ByVal obj As Main)
        Try
            ' An empty or missing dtkey setting means no backend is configured, so the routine
            ' returns without touching the form.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim datasource As String = Common.Transform(My.Settings.dtkey, "123")

                ' The comparison uses the trimmed, case-sensitive result, so " A " selects this
                ' branch but "a" selects neither branch and nothing is loaded.
                If datasource.Trim() = "A" Then

                    ' Here datasource is reused to hold the database file path. A blank dpkey
                    ' leaves it empty, and the next check then skips the connection entirely.
                    If My.Settings.dpkey.Trim.Length > 0 Then datasource = Common.Transform(My.Settings.dpkey, "123") Else datasource = ""


                    If datasource.Trim.Length > 0 Then

                        Dim accessCon As New OleDbConnection

                        ' The path is wrapped in double quotes inside the connection string so
                        ' that a path containing spaces or semicolons is kept as one Data Source
                        ' value.
                        accessCon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=""" + datasource & """;" & "Persist Security Info=False;"


                        accessCon.Open()

                        If accessCon.State = ConnectionState.Open Then

                            Dim query As String

                            query = "SELECT BOX_1,BOX_2,LIST_1,LIST_2 FROM TBL_LABEL_TEXT"

                            Dim sqlcmd As New OleDbCommand(query, accessCon)
                            ' The single command object is reused for every later query by
                            ' changing CommandText. This works only because each reader is closed
                            ' before the next ExecuteReader on the same connection.
                            Dim sqlReader As OleDbDataReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                ' All rows are read, and each row overwrites the captions, so with
                                ' several rows in TBL_LABEL_TEXT the last row returned decides the
                                ' text. With no rows the labels keep their current captions.
                                While sqlReader.Read()
                                    ' A value that is empty or only whitespace falls back to a
                                    ' fixed caption. For example, BOX_1 = "   " trims to length 0,
                                    ' so Label37 shows "Box 1", while BOX_1 = " Left " is shown
                                    ' untrimmed as " Left ". A database null converts to an empty
                                    ' string and also falls back.
                                    If sqlReader.Item("BOX_1").ToString().Trim().Length > 0 Then obj.Label37.Text = sqlReader.Item("BOX_1").ToString() Else obj.Label37.Text = "Box 1"
                                    If sqlReader.Item("BOX_2").ToString().Trim().Length > 0 Then obj.Label34.Text = sqlReader.Item("BOX_2").ToString() Else obj.Label34.Text = "Box 2"
                                    If sqlReader.Item("LIST_1").ToString().Trim().Length > 0 Then obj.Label36.Text = sqlReader.Item("LIST_1").ToString() Else obj.Label36.Text = "List 1"
                                    If sqlReader.Item("LIST_2").ToString().Trim().Length > 0 Then obj.Label35.Text = sqlReader.Item("LIST_2").ToString() Else obj.Label35.Text = "List 2"

                                End While
                            End If
                            ' This reader must be closed before the next ExecuteReader, otherwise
                            ' the reused command would fail and the empty Catch would end the
                            ' routine.
                            sqlReader.Close()

                            query = "SELECT LIST_3,LIST_4 FROM TBL_LABEL_TEXT_SM"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox8.Items.Add("")
                                While sqlReader.Read()
                                    ' LIST_3 feeds Label202 and LIST_4 feeds Label203, using the
                                    ' same rule of fallback on blank with the last row winning.
                                    If sqlReader.Item("LIST_3").ToString().Trim().Length > 0 Then obj.Label202.Text = sqlReader.Item("LIST_3").ToString() Else obj.Label202.Text = "List 3"
                                    If sqlReader.Item("LIST_4").ToString().Trim().Length > 0 Then obj.Label203.Text = sqlReader.Item("LIST_4").ToString() Else obj.Label203.Text = "List 4"

                                End While
                            End If
                            sqlReader.Close()

                            ' Each pick list follows the same pattern: clear the combo, then add a
                            ' leading blank entry only if the table has rows, then one entry per
                            ' row. For example, TBL_CLASSIFICATION rows "High" and "Low" give the
                            ' items "", "High", "Low", while an empty table leaves the combo with
                            ' no items at all.
                            obj.ComboBox8.Items.Clear()
                            query = "Select CLASS_VAL From TBL_CLASSIFICATION"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                ' The leading empty item gives the user a way to choose no value.
                                ' It is added only when at least one row exists.
                                obj.ComboBox8.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox8.Items.Add(sqlReader.Item("CLASS_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()

                            ' ComboBox5 is filled from TBL_LIST_1 and ComboBox6 from TBL_LIST_2.
                            ' Values are added as strings in the order the reader returns them,
                            ' with no sorting and no removal of duplicates.
                            obj.ComboBox5.Items.Clear()
                            query = "Select LIST_VAL From TBL_LIST_1"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox5.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox5.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()

                            obj.ComboBox6.Items.Clear()
                            query = "Select LIST_VAL From TBL_LIST_2"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox6.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox6.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()

                            ' ComboBox47 is filled from TBL_LIST_4. The next block fills
                            ' ComboBox48 from TBL_LIST_3, so the numbering of tables and combos
                            ' does not run in parallel.
                            obj.ComboBox47.Items.Clear()
                            query = "Select LIST_VAL From TBL_LIST_4"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox47.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox47.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()

                            obj.ComboBox48.Items.Clear()
                            query = "Select LIST_VAL From TBL_LIST_3"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox48.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox48.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()


                            ' The connection is closed only on this path. An exception raised
                            ' after Open jumps straight to the empty Catch.
                            accessCon.Close()
                        End If
                    End If

                ElseIf datasource.Trim() = "S" Then

                    ' In this branch dpkey holds the server name. Unlike the "A" branch, Transform
                    ' is called even when the setting is blank, and a blank result skips loading.
                    datasource = Common.Transform(My.Settings.dpkey, "123")


                    If datasource.Trim.Length > 0 Then

                        Dim ConnectionString As String

                        Dim dbName As String = ""

                        ' dbName, taken from dsvr, is used twice: as the Initial Catalog and as
                        ' the database qualifier in every table name below. A blank dsvr leaves
                        ' both empty.
                        If My.Settings.dsvr.Trim.Length > 0 Then dbName = Common.Transform(My.Settings.dsvr, "123") Else dbName = ""

                        Dim dbUser As String = ""
                        Dim dbPassword As String = ""
                        ' The choice of authentication works as follows. If daun is blank, user
                        ' and password are used. If daun transforms exactly to "yes", integrated
                        ' Windows authentication (SSPI) is used and dun and dpwd are ignored. Any
                        ' other result, including "Yes", falls back to user and password.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                ' A blank dun or dpwd setting leaves the matching value empty,
                                ' which produces "User ID=;" or "Password=" with nothing after it
                                ' in the connection string.
                                If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                            End If
                        Else
                            ' This is the same user and password handling as the non-"yes" case,
                            ' used here when daun is not set at all.
                            If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                            ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                        End If


                        ' The string always contains the literal keys, so this check passes
                        ' whenever the branch is reached.
                        If ConnectionString.Trim.Length > 0 Then

                            Dim Con As New SqlClient.SqlConnection(ConnectionString)

                            Con.Open()

                            If Con.State = ConnectionState.Open Then

                                Dim query As String

                                ' Any "]" in the database name is doubled before bracket-quoting,
                                ' so the name stays a single identifier. For example, the name a]b
                                ' becomes [a]]b].[dbo].[TBL_LABEL_TEXT].
                                query = "SELECT BOX_1,BOX_2,LIST_1,LIST_2 FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LABEL_TEXT]"

                                Dim sqlcmd As New SqlClient.SqlCommand(query, Con)
                                Dim sqlReader As SqlClient.SqlDataReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    While sqlReader.Read()
                                        ' This uses the same caption rule as the OLE DB branch:
                                        ' blank or whitespace falls back to the default text, and
                                        ' the last row read wins.
                                        If sqlReader.Item("BOX_1").ToString().Trim().Length > 0 Then obj.Label37.Text = sqlReader.Item("BOX_1").ToString() Else obj.Label37.Text = "Box 1"
                                        If sqlReader.Item("BOX_2").ToString().Trim().Length > 0 Then obj.Label34.Text = sqlReader.Item("BOX_2").ToString() Else obj.Label34.Text = "Box 2"
                                        If sqlReader.Item("LIST_1").ToString().Trim().Length > 0 Then obj.Label36.Text = sqlReader.Item("LIST_1").ToString() Else obj.Label36.Text = "List 1"
                                        If sqlReader.Item("LIST_2").ToString().Trim().Length > 0 Then obj.Label35.Text = sqlReader.Item("LIST_2").ToString() Else obj.Label35.Text = "List 2"

                                    End While
                                End If
                                ' The SqlClient connection likewise allows only one open reader at
                                ' a time, so this Close must come before the command is reused.
                                sqlReader.Close()

                                query = "SELECT LIST_3,LIST_4 FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LABEL_TEXT_SM]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox8.Items.Add("")
                                    While sqlReader.Read()
                                        If sqlReader.Item("LIST_3").ToString().Trim().Length > 0 Then obj.Label202.Text = sqlReader.Item("LIST_3").ToString() Else obj.Label202.Text = "List 3"
                                        If sqlReader.Item("LIST_4").ToString().Trim().Length > 0 Then obj.Label203.Text = sqlReader.Item("LIST_4").ToString() Else obj.Label203.Text = "List 4"

                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox8.Items.Clear()
                                ' Every table here is qualified with the dbo schema of the
                                ' configured database. A table under a different schema would
                                ' raise an error, and the routine would stop silently.
                                query = "Select CLASS_VAL FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_CLASSIFICATION]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox8.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox8.Items.Add(sqlReader.Item("CLASS_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox5.Items.Clear()
                                ' The same clear, blank-first and one-entry-per-row pattern is
                                ' used for ComboBox5 from TBL_LIST_1.
                                query = "Select LIST_VAL FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LIST_1]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox5.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox5.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox6.Items.Clear()
                                query = "Select LIST_VAL FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LIST_2]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox6.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox6.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox47.Items.Clear()
                                ' ComboBox47 comes from TBL_LIST_4 and ComboBox48 from TBL_LIST_3,
                                ' the same mapping as in the OLE DB branch.
                                query = "Select LIST_VAL FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LIST_4]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox47.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox47.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox48.Items.Clear()
                                query = "Select LIST_VAL FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LIST_3]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox48.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox48.Items.Add(sqlReader.Item("LIST_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                ' This is reached only if every query succeeded. Otherwise control
                                ' leaves through the empty Catch.
                                Con.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Sets the captions of Label23 and Label24 and refills ComboBox3 and ComboBox4 on the given
    ''' Main form, using the same backend selection and connection rules as RetrieveLabelsAndValues.
    ''' Errors are swallowed by the empty Catch, so a missing column or table stops the routine
    ''' without any message.
    ''' </summary>
    Public Sub RetrieveCustomLabelsAndValues(ByVal obj As Main)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim datasource As String = Common.Transform(My.Settings.dtkey, "123")

                ' Only the exact trimmed values "A" and "S" lead anywhere. Any other configured
                ' value makes the call do nothing.
                If datasource.Trim() = "A" Then

                    If My.Settings.dpkey.Trim.Length > 0 Then datasource = Common.Transform(My.Settings.dpkey, "123") Else datasource = ""


                    If datasource.Trim.Length > 0 Then

                        Dim accessCon As New OleDbConnection

                        accessCon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=""" + datasource & """;" & "Persist Security Info=False;"


                        accessCon.Open()

                        If accessCon.State = ConnectionState.Open Then

                            Dim query As String

                            ' The CUSTOM_1 and CUSTOM_2 columns are read from the same
                            ' TBL_LABEL_TEXT table that holds the box and list captions.
                            query = "SELECT CUSTOM_1,CUSTOM_2 FROM TBL_LABEL_TEXT"

                            Dim sqlcmd As New OleDbCommand(query, accessCon)
                            Dim sqlReader As OleDbDataReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                While sqlReader.Read()
                                    ' Blank values fall back to "Custom 1" and "Custom 2", and
                                    ' with several rows the last one read decides the captions.
                                    ' For example, a CUSTOM_1 of "" gives Label23 the caption
                                    ' "Custom 1".
                                    If sqlReader.Item("CUSTOM_1").ToString().Trim().Length > 0 Then obj.Label23.Text = sqlReader.Item("CUSTOM_1").ToString() Else obj.Label23.Text = "Custom 1"
                                    If sqlReader.Item("CUSTOM_2").ToString().Trim().Length > 0 Then obj.Label24.Text = sqlReader.Item("CUSTOM_2").ToString() Else obj.Label24.Text = "Custom 2"
                                End While
                            End If
                            sqlReader.Close()

                            ' ComboBox3 is cleared even if the query then fails. It gets a leading
                            ' blank only when TBL_CUSTOM_1 has rows.
                            obj.ComboBox3.Items.Clear()
                            query = "Select CUSTOM_VAL From TBL_CUSTOM_1"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox3.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox3.Items.Add(sqlReader.Item("CUSTOM_VAL").ToString())
                                End While
                            End If
                            ' Closing here frees the connection for the next query on the reused
                            ' command.
                            sqlReader.Close()

                            ' ComboBox4 is filled from TBL_CUSTOM_2 in the same way. An empty
                            ' table leaves it with no items.
                            obj.ComboBox4.Items.Clear()
                            query = "Select CUSTOM_VAL From TBL_CUSTOM_2"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                obj.ComboBox4.Items.Add("")
                                While sqlReader.Read()
                                    obj.ComboBox4.Items.Add(sqlReader.Item("CUSTOM_VAL").ToString())
                                End While
                            End If
                            sqlReader.Close()

                            accessCon.Close()
                        End If
                    End If

                ElseIf datasource.Trim() = "S" Then

                    ' This is the server branch, built exactly as in RetrieveLabelsAndValues.
                    datasource = Common.Transform(My.Settings.dpkey, "123")


                    If datasource.Trim.Length > 0 Then

                        Dim ConnectionString As String

                        Dim dbName As String = ""

                        If My.Settings.dsvr.Trim.Length > 0 Then dbName = Common.Transform(My.Settings.dsvr, "123") Else dbName = ""

                        Dim dbUser As String = ""
                        Dim dbPassword As String = ""
                        If My.Settings.daun.Trim.Length > 0 Then
                            ' Only an exact "yes" selects SSPI. Any other non-blank value uses the
                            ' dun and dpwd settings.
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                            ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                        End If


                        If ConnectionString.Trim.Length > 0 Then

                            Dim Con As New SqlClient.SqlConnection(ConnectionString)

                            Con.Open()

                            If Con.State = ConnectionState.Open Then

                                Dim query As String

                                ' The same bracket escaping is applied to the database name as in
                                ' the other routine, for example a]b becomes [a]]b].
                                query = "SELECT CUSTOM_1,CUSTOM_2 FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_LABEL_TEXT]"

                                Dim sqlcmd As New SqlClient.SqlCommand(query, Con)
                                Dim sqlReader As SqlClient.SqlDataReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    While sqlReader.Read()
                                        ' This is the same fallback rule for the custom captions
                                        ' on the SqlClient path.
                                        If sqlReader.Item("CUSTOM_1").ToString().Trim().Length > 0 Then obj.Label23.Text = sqlReader.Item("CUSTOM_1").ToString() Else obj.Label23.Text = "Custom 1"
                                        If sqlReader.Item("CUSTOM_2").ToString().Trim().Length > 0 Then obj.Label24.Text = sqlReader.Item("CUSTOM_2").ToString() Else obj.Label24.Text = "Custom 2"
                                    End While
                                End If
                                sqlReader.Close()

                                ' ComboBox3 is cleared before the query runs, so a failure after
                                ' this line leaves it empty.
                                obj.ComboBox3.Items.Clear()
                                query = "Select CUSTOM_VAL From [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_CUSTOM_1]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox3.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox3.Items.Add(sqlReader.Item("CUSTOM_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                obj.ComboBox4.Items.Clear()
                                query = "Select CUSTOM_VAL From [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_CUSTOM_2]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    obj.ComboBox4.Items.Add("")
                                    While sqlReader.Read()
                                        obj.ComboBox4.Items.Add(sqlReader.Item("CUSTOM_VAL").ToString())
                                    End While
                                End If
                                sqlReader.Close()

                                ' This is reached only on full success. An exception skips it.
                                Con.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Appends event types and departments to the given combo box, each tagged with a suffix that
    ''' shows its source table. The combo is not cleared first, so a second call adds every entry
    ''' again. No blank entry is added. Backend selection and error handling are the same as in the
    ''' other two routines.
    ''' </summary>
    Public Sub RetrieveTypes(ByVal obj As ComboBox)
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim datasource As String = Common.Transform(My.Settings.dtkey, "123")

                ' The value is trimmed and compared case-sensitively against "A" and "S". Anything
                ' else loads nothing.
                If datasource.Trim() = "A" Then


                    If My.Settings.dpkey.Trim.Length > 0 Then datasource = Common.Transform(My.Settings.dpkey, "123") Else datasource = ""

                    If datasource.Trim.Length > 0 Then

                        Dim accessCon As New OleDbConnection
                        accessCon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=""" + datasource & """;" & "Persist Security Info=False;"

                        accessCon.Open()
                        If accessCon.State = ConnectionState.Open Then

                            Dim query As String

                            ' Event types are added first, so they come before all department
                            ' entries in the combo's item order.
                            query = "Select EVENT_TYPE From TBL_EVENT_TYPE"
                            Dim sqlcmd As New OleDbCommand(query, accessCon)

                            Dim sqlReader As OleDbDataReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                While sqlReader.Read()
                                    ' Each event type gets "[E]" appended with no space, so a row
                                    ' "Fire" is listed as "Fire[E]". Code that reads the selected
                                    ' item must strip this suffix to recover the stored value.
                                    obj.Items.Add(sqlReader.Item("EVENT_TYPE").ToString() & "[E]")
                                End While
                            End If
                            ' The reader must be closed before the reused command runs the
                            ' department query.
                            sqlReader.Close()


                            query = "Select DEPT_VAL From TBL_DEPARTMENT"
                            sqlcmd.CommandText = query
                            sqlReader = sqlcmd.ExecuteReader

                            If sqlReader.HasRows Then
                                While sqlReader.Read()
                                    ' Departments get "[C]" appended, so "Finance" is listed as
                                    ' "Finance[C]". The suffix is what tells an entry from
                                    ' TBL_DEPARTMENT apart from an event type with the same text.
                                    obj.Items.Add(sqlReader.Item("DEPT_VAL").ToString() & "[C]")
                                End While
                            End If

                            sqlReader.Close()

                            ' The connection is closed only on success. An exception goes straight
                            ' to the empty Catch.
                            accessCon.Close()
                        End If
                    End If


                ElseIf datasource.Trim() = "S" Then
                    ' In this branch dpkey holds the SQL server name, and a blank result skips
                    ' loading.
                    datasource = Common.Transform(My.Settings.dpkey, "123")


                    If datasource.Trim.Length > 0 Then

                        Dim ConnectionString As String

                        Dim dbName As String = ""

                        If My.Settings.dsvr.Trim.Length > 0 Then dbName = Common.Transform(My.Settings.dsvr, "123") Else dbName = ""

                        Dim dbUser As String = ""
                        Dim dbPassword As String = ""
                        ' The rule is the same as elsewhere: an exact "yes" from daun gives SSPI,
                        ' and a blank daun or any other value uses dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                                ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then dbUser = Common.Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then dbPassword = Common.Transform(My.Settings.dpwd, "123")
                            ConnectionString = "Data Source=" & datasource & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                        End If

                        If ConnectionString.Trim.Length > 0 Then
                            Dim Con As New SqlClient.SqlConnection(ConnectionString)

                            Con.Open()
                            If Con.State = ConnectionState.Open Then

                                Dim query As String

                                ' The database name from dsvr is bracket-quoted with any "]"
                                ' doubled. An empty dsvr produces "[].[dbo]", which the server
                                ' rejects, and the empty Catch hides that error.
                                query = "SELECT EVENT_TYPE FROM [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_EVENT_TYPE]"
                                Dim sqlcmd As New SqlClient.SqlCommand(query, Con)

                                Dim sqlReader As SqlClient.SqlDataReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    While sqlReader.Read()
                                        ' The suffix rule here matches the OLE DB path, so both
                                        ' backends produce identical item text for the same data.
                                        obj.Items.Add(sqlReader.Item("EVENT_TYPE").ToString() & "[E]")
                                    End While
                                End If
                                sqlReader.Close()


                                query = "Select DEPT_VAL From [" & dbName.Replace("]", "]]") & "].[dbo].[TBL_DEPARTMENT]"
                                sqlcmd.CommandText = query
                                sqlReader = sqlcmd.ExecuteReader

                                If sqlReader.HasRows Then
                                    While sqlReader.Read()
                                        ' Department rows get the "[C]" suffix and are appended
                                        ' after all event types.
                                        obj.Items.Add(sqlReader.Item("DEPT_VAL").ToString() & "[C]")
                                    End While
                                End If

                                sqlReader.Close()
                                ' This runs only when both queries succeed. Earlier failures leave
                                ' the connection to the empty Catch.
                                Con.Close()
                            End If
                        End If
                    End If
                End If

            End If

        Catch

        End Try
    End Sub

End Module
