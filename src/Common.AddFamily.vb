' Saves a relative entered on the Main form as a new member row that is linked to the main member
' through a shared RelID. It writes either to an Access file through OleDb or to a SQL Server
' database through SqlClient. AddFamily picks the backend from the value Transform returns for
' My.Settings.dtkey and builds the connection from other transformed settings. On one open
' connection it then inserts into TBL_MEMBERS, reads the new identity and inserts the matching
' TBL_MEMBERS_SM row. If the main member has no RelID yet, a final update gives it its own ID, and
' txtID.Tag keeps that value for later calls.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Module Common

    ''' <summary>
    ''' Returns True only when every statement the chosen path runs affects at least one row: the
    ''' member insert, the TBL_MEMBERS_SM insert and, for a first relative, the self-link update.
    ''' </summary>
    Public Function AddFamily(frm As Main) As Boolean
        Try
            Dim added As Boolean = False

            ' REL_ID starts empty so that a missing Tag counts as a main member with no RelID yet.
            Dim REL_ID As String = ""
            Try
                ' When Tag is Nothing, ToString throws and the empty inner Catch leaves REL_ID as
                ' "", which sends the code down the first-relative path further on.
                REL_ID = frm.txtID.Tag.ToString.Trim
            Catch ex As Exception
            End Try

            ' An empty dtkey skips both backends, so the function returns False without touching
            ' any database.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' The transformed dtkey selects the backend: "A" takes the OleDb path and "S"
                ' takes the SqlClient path. Any other value leaves added False.
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                If dbKey.Trim = "A" Then
                    ' A blank dpkey gives an empty dbKey, and the next check then skips the Access
                    ' path entirely.
                    If My.Settings.dpkey.Trim.Length > 0 Then dbKey = Transform(My.Settings.dpkey, "123") Else dbKey = ""
                    If dbKey.Trim.Length > 0 Then
                        Dim dcn As New OleDbConnection
                        Using dcn
                        ' The transformed dpkey is the Access data source and is wrapped in double
                        ' quotes inside the connection string.
                        dcn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dbKey + """;Persist Security Info=False;"
                        dcn.Open()
                        If dcn.State = ConnectionState.Open Then

                            Dim sql As String = ""
                            Dim dobColumn As String = ""
                            Dim dobValue As String = ","
                            Dim dob As Date
                            ' The text "/  /" is treated as no date entered. Any other text is
                            ' parsed with the invariant culture, which reads month first, so
                            ' "03/04/2020" becomes March 4. A partial or invalid date throws, and
                            ' the outer Catch turns that into False.
                            If frm.MaskedTextBox7.Text.Trim <> "/  /" Then
                                dobColumn = "DOB,"
                                dob = Convert.ToDateTime(frm.MaskedTextBox7.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                                ' dobValue joins @enroll to @exp. With no date the values read
                                ' "@enroll,@exp". With a date they read "@enroll,@dob,@exp",
                                ' matching the DOB column that dobColumn inserts before EXP_DATE.
                                dobValue = ",@dob,"
                            End If
                            Dim linkMainMember As Boolean = False
                            ' An empty REL_ID means this is the main member's first family member.
                            ' The main member's own ID becomes the shared RelID. It is stored on
                            ' Tag once the self-link update succeeds, so later additions find it
                            ' there and skip that update.
                            If REL_ID.Trim.Length = 0 Then
                                REL_ID = frm.txtID.Text.Trim
                                linkMainMember = True
                            End If
                            ' Date.Today sets the enrollment time to midnight of today.
                            Dim enrollDate As Date = Date.Today
                            ' The expiry date has no blank check, so an empty or partial mask
                            ' throws here and the outer Catch returns False.
                            Dim expDate As Date = Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                            ' PictureBox4.Visible decides whether PHOTO_1 and @photo appear in the
                            ' insert. The later check on the same property must agree with this
                            ' one so that the placeholder count matches the parameters added.
                            If frm.PictureBox4.Visible Then
                                sql = "Insert Into TBL_MEMBERS (LNAME,FNAME,MI,ENROLL_DATE," & dobColumn & "EXP_DATE,MEMBER_AUTH,NOTES,EMAIL,HOME_PHONE,AUX_ID,RelID,PHOTO_1) Values(" +
                         "@lname,@fname,@mi," +
                         "@enroll" &
                         dobValue &
                         "@exp," +
                         "@auth,@notes,@email,@phone,@auxid,@relid,@photo)"
                            Else
                                sql = "Insert Into TBL_MEMBERS (LNAME,FNAME,MI,ENROLL_DATE," & dobColumn & "EXP_DATE,MEMBER_AUTH,NOTES,EMAIL,HOME_PHONE,AUX_ID,RelID) Values(" +
                         "@lname,@fname,@mi," +
                         "@enroll" &
                         dobValue &
                         "@exp," +
                         "@auth,@notes,@email,@phone,@auxid,@relid)"
                            End If
                            ' OleDb binds parameters by position, not by name. The Add calls must
                            ' follow the placeholder order in sql exactly, with @dob added between
                            ' @enroll and @exp.
                            Dim dcom As New OleDbCommand(sql, dcn)
                            dcom.Parameters.AddWithValue("@lname", frm.TextBox65.Text.Trim)
                            dcom.Parameters.AddWithValue("@fname", frm.TextBox67.Text.Trim)
                            dcom.Parameters.AddWithValue("@mi", frm.TextBox14.Text.Trim)
                            dcom.Parameters.Add("@enroll", OleDbType.Date).Value = enrollDate
                            If dobColumn.Length > 0 Then dcom.Parameters.Add("@dob", OleDbType.Date).Value = dob
                            dcom.Parameters.Add("@exp", OleDbType.Date).Value = expDate
                            dcom.Parameters.AddWithValue("@auth", frm.ComboBox37.Text.Trim)
                            dcom.Parameters.AddWithValue("@notes", frm.TextBox64.Text.Trim)
                            dcom.Parameters.AddWithValue("@email", frm.TextBox71.Text.Trim)
                            dcom.Parameters.AddWithValue("@phone", frm.MaskedTextBox4.Text.Trim)
                            dcom.Parameters.AddWithValue("@auxid", frm.TextBox116.Text.Trim)
                            dcom.Parameters.AddWithValue("@relid", REL_ID)
                            If frm.PictureBox4.Visible Then
                                ' The picture is re-encoded as JPEG into memory, and the resulting
                                ' bytes become the PHOTO_1 value.
                                Dim fs As New System.IO.MemoryStream
                                frm.PictureBox4.Image.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
                                Dim img() As Byte = fs.ToArray
                                dcom.Parameters.Add("@photo", OleDbType.Binary).Value = img
                            End If
                            ' If the insert affects no rows, nothing further runs and added stays
                            ' False.
                            Dim rowsAffected As Integer = dcom.ExecuteNonQuery
                            If rowsAffected > 0 Then
                                ' @@Identity reports the last identity generated on this
                                ' connection, so it must run on the same open dcn straight after
                                ' the insert.
                                sql = "Select @@Identity"
                                ' Clearing removes the insert's parameters so that the Select runs
                                ' with none and the next insert starts from an empty collection.
                                dcom.Parameters.Clear()
                                dcom.CommandText = sql
                                ' newMemberId is the new member's ID and is written straight into the values
                                ' of the next insert rather than passed as a parameter.
                                Dim newMemberId As String = dcom.ExecuteScalar

                                ' The four Add calls that follow must keep the order @perm, @rel,
                                ' @phone, @notes, because OleDb matches them to the placeholders
                                ' by position.
                                sql = "Insert Into TBL_MEMBERS_SM (MEMBER_ID,F_PERMISSION,F_RELATIONSHIP,F_PHONE,F_NOTES) Values(" +
                                      newMemberId & ",@perm,@rel,@phone,@notes)"

                                dcom.CommandText = sql
                                ' ComboBox37, MaskedTextBox4 and TextBox64 feed both tables, so
                                ' MEMBER_AUTH matches F_PERMISSION and the phone and notes values
                                ' are stored twice.
                                dcom.Parameters.AddWithValue("@perm", frm.ComboBox37.Text.Trim)
                                dcom.Parameters.AddWithValue("@rel", frm.TextBox63.Text.Trim)
                                dcom.Parameters.AddWithValue("@phone", frm.MaskedTextBox4.Text.Trim)
                                dcom.Parameters.AddWithValue("@notes", frm.TextBox64.Text.Trim)
                                rowsAffected = dcom.ExecuteNonQuery
                                If rowsAffected > 0 Then
                                    ' linkMainMember is set only when the main member had no RelID. The main
                                    ' member's row then gets RelID equal to its own ID, so the
                                    ' main member and the new relative share one RelID.
                                    If linkMainMember Then
                                        ' Example: if txtID shows 57, member 57 gets RelID 57, the
                                        ' same RelID the relative was just inserted with.
                                        sql = "Update TBL_MEMBERS Set RelID=@relid WHERE MEMBER_ID=@id"
                                        dcom.Parameters.Clear()
                                        dcom.CommandText = sql
                                        dcom.Parameters.AddWithValue("@relid", REL_ID)
                                        dcom.Parameters.AddWithValue("@id", frm.txtID.Text.Trim)
                                        rowsAffected = dcom.ExecuteNonQuery
                                        If rowsAffected > 0 Then
                                            added = True
                                            ' Tag is written only after the update succeeds. If
                                            ' the update affects no rows, added stays False, Tag
                                            ' stays empty and the next call tries the self-link
                                            ' again; the two rows inserted before it stay in
                                            ' place.
                                            frm.txtID.Tag = REL_ID
                                        End If
                                    Else
                                        added = True
                                    End If
                                End If
                            End If
                            ' Using disposes dcn even when an exception skips this Close.
                            dcn.Close()
                        End If
                        End Using
                    End If
                ElseIf dbKey.Trim = "S" Then
                    ' In the SQL Server path the transformed dpkey is the Data Source, that is,
                    ' the server.
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim.Length > 0 Then
                        Dim cnstr As String
                        Dim dbName As String = ""
                        ' The transformed dsvr is the catalog name, and the SQL statements below
                        ' also use it to qualify table names.
                        If My.Settings.dsvr.Trim.Length > 0 Then dbName = Transform(My.Settings.dsvr, "123") Else dbName = ""
                        Dim uid As String = ""
                        Dim pwd As String = ""
                        ' When the transformed daun is exactly "yes", the connection uses Windows
                        ' integrated security. Any other value, or an empty daun, uses the
                        ' transformed dun and dpwd, and each is left empty if its setting is
                        ' blank.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                cnstr = "Data Source=" + dbKey + ";Initial Catalog=" + dbName + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then uid = Transform(My.Settings.dun, "123")
                                If My.Settings.dpwd.Trim.Length > 0 Then pwd = Transform(My.Settings.dpwd, "123")
                                cnstr = "Data Source=" + dbKey + ";Initial Catalog=" + dbName + ";User ID=" + uid + ";Password=" + pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then uid = Transform(My.Settings.dun, "123")
                            If My.Settings.dpwd.Trim.Length > 0 Then pwd = Transform(My.Settings.dpwd, "123")
                            cnstr = "Data Source=" + dbKey + ";Initial Catalog=" + dbName + ";User ID=" + uid + ";Password=" + pwd
                        End If
                        If cnstr.Trim.Length > 0 Then
                            Dim dcn As New SqlConnection(cnstr)
                            Using dcn
                            dcn.Open()
                            ' If the connection does not reach Open, nothing runs and added stays
                            ' False.
                            If dcn.State = ConnectionState.Open Then

                                Dim sql As String = ""
                                Dim dobColumn As String = ""
                                Dim dobValue As String = ","
                                Dim dob As Date
                                ' This uses the same blank-date test and invariant-culture parsing
                                ' as the Access path, and a bad date again ends in the outer
                                ' Catch.
                                If frm.MaskedTextBox7.Text.Trim <> "/  /" Then
                                    dobColumn = "DOB,"
                                    dob = Convert.ToDateTime(frm.MaskedTextBox7.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                                    dobValue = ",@dob,"
                                End If
                                Dim linkMainMember As Boolean = False
                                ' As in the Access path, an empty REL_ID makes the main member's
                                ' own ID the shared RelID and marks the self-link update as
                                ' needed.
                                If REL_ID.Trim.Length = 0 Then
                                    REL_ID = frm.txtID.Text.Trim
                                    linkMainMember = True
                                End If
                                Dim enrollDate As Date = Date.Today
                                Dim expDate As Date = Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                                If frm.PictureBox4.Visible Then
                                    ' Example: with dbName "Club" the target becomes
                                    ' [Club].[dbo].[TBL_MEMBERS]. dobColumn and dobValue add DOB
                                    ' and @dob together or leave both out.
                                    sql = "Insert Into [" + dbName + "].[dbo].[TBL_MEMBERS] (LNAME,FNAME,MI,ENROLL_DATE," & dobColumn & "EXP_DATE,MEMBER_AUTH,NOTES,EMAIL,HOME_PHONE,AUX_ID,RelID,PHOTO_1) Values(" +
                                      "@lname,@fname,@mi," +
                                      "@enroll" &
                                      dobValue &
                                      "@exp," +
                                      "@auth,@notes,@email,@phone,@auxid,@relid,@photo)"

                                Else
                                    sql = "Insert Into [" + dbName + "].[dbo].[TBL_MEMBERS] (LNAME,FNAME,MI,ENROLL_DATE," & dobColumn & "EXP_DATE,MEMBER_AUTH,NOTES,EMAIL,HOME_PHONE,AUX_ID,RelID) Values(" +
                                      "@lname,@fname,@mi," +
                                      "@enroll" &
                                      dobValue &
                                      "@exp," +
                                      "@auth,@notes,@email,@phone,@auxid,@relid)"
                                End If
                                ' SqlClient matches parameters by name, but every placeholder in
                                ' sql still needs a parameter. That is why @dob and @photo are
                                ' added under the same conditions that put them into the
                                ' statement.
                                Dim dcom As New SqlCommand(sql, dcn)
                                dcom.Parameters.AddWithValue("@lname", frm.TextBox65.Text.Trim)
                                dcom.Parameters.AddWithValue("@fname", frm.TextBox67.Text.Trim)
                                dcom.Parameters.AddWithValue("@mi", frm.TextBox14.Text.Trim)
                                ' SQL Server parameters use SqlDbType.DateTime here, where the
                                ' Access path uses OleDbType.Date.
                                dcom.Parameters.Add("@enroll", SqlDbType.DateTime).Value = enrollDate
                                If dobColumn.Length > 0 Then dcom.Parameters.Add("@dob", SqlDbType.DateTime).Value = dob
                                dcom.Parameters.Add("@exp", SqlDbType.DateTime).Value = expDate
                                dcom.Parameters.AddWithValue("@auth", frm.ComboBox37.Text.Trim)
                                dcom.Parameters.AddWithValue("@notes", frm.TextBox64.Text.Trim)
                                dcom.Parameters.AddWithValue("@email", frm.TextBox71.Text.Trim)
                                dcom.Parameters.AddWithValue("@phone", frm.MaskedTextBox4.Text.Trim)
                                dcom.Parameters.AddWithValue("@auxid", frm.TextBox116.Text.Trim)
                                dcom.Parameters.AddWithValue("@relid", REL_ID)
                                If frm.PictureBox4.Visible Then
                                    Dim fs As New System.IO.MemoryStream
                                    frm.PictureBox4.Image.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
                                    Dim img() As Byte = fs.ToArray
                                    ' The JPEG bytes are sent as SqlDbType.Binary to match the
                                    ' @photo placeholder added when PictureBox4 is visible.
                                    dcom.Parameters.Add("@photo", SqlDbType.Binary).Value = img
                                End If
                                Dim rowsAffected As Integer = dcom.ExecuteNonQuery
                                If rowsAffected > 0 Then
                                    ' The identity query runs on the same open connection straight
                                    ' after the insert, as in the Access path.
                                    sql = "Select @@Identity"
                                    dcom.Parameters.Clear()
                                    dcom.CommandText = sql
                                    ' The identity is placed into the text of the next statement,
                                    ' as in the Access path.
                                    Dim newMemberId As String = dcom.ExecuteScalar

                                    ' The TBL_MEMBERS_SM insert takes the same database prefix as
                                    ' the member insert, so both rows land in the same catalog.
                                    sql = "Insert Into [" + dbName + "].[dbo].[TBL_MEMBERS_SM] (MEMBER_ID,F_PERMISSION,F_RELATIONSHIP,F_PHONE,F_NOTES) Values(" +
                                          newMemberId & ",@perm,@rel,@phone,@notes)"

                                    dcom.CommandText = sql
                                    dcom.Parameters.AddWithValue("@perm", frm.ComboBox37.Text.Trim)
                                    dcom.Parameters.AddWithValue("@rel", frm.TextBox63.Text.Trim)
                                    dcom.Parameters.AddWithValue("@phone", frm.MaskedTextBox4.Text.Trim)
                                    dcom.Parameters.AddWithValue("@notes", frm.TextBox64.Text.Trim)
                                    rowsAffected = dcom.ExecuteNonQuery
                                    If rowsAffected > 0 Then
                                        If linkMainMember Then
                                            ' Only runs for a first relative. It sets the main
                                            ' member's RelID to its own ID, and Tag records that
                                            ' only if the update affects a row.
                                            sql = "Update [" + dbName + "].[dbo].[TBL_MEMBERS] Set RelID=@relid WHERE MEMBER_ID=@id"
                                            dcom.Parameters.Clear()
                                            dcom.CommandText = sql
                                            dcom.Parameters.AddWithValue("@relid", REL_ID)
                                            dcom.Parameters.AddWithValue("@id", frm.txtID.Text.Trim)
                                            rowsAffected = dcom.ExecuteNonQuery
                                            If rowsAffected > 0 Then
                                                added = True
                                                frm.txtID.Tag = REL_ID
                                            End If
                                        Else
                                            added = True
                                        End If
                                    End If
                                End If
                                ' The Using block still disposes dcn if an exception skips this
                                ' Close.
                                dcn.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
            ' added stays False if the decoded setting is neither "A" nor "S", if the connection does
            ' not open, or if any statement affects no rows.
            Return added
        Catch
            ' Any exception in parsing, connecting, encoding the image or running SQL ends here as
            ' False. The caller cannot tell whether any rows were written before the failure.
            Return False
        End Try
    End Function

End Module
