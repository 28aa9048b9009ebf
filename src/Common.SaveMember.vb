Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Partial Module Common
    ' ******************************************************************************************************
    ' Update the member record
    ' ******************************************************************************************************
    Function UpdateTrack(ByVal frm As Main) As Boolean
        Try
            ' Stays False until the sub-record step succeeds. A main update that changes a row
            ' still returns False if the TBL_MEMBERS_SM update or add then fails.
            Dim bUpdated As Boolean = False
            'the member id is numeric and is written into the statements as a number
            Dim member_id As Long = Long.Parse(frm.txtID.Text.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture)


            ' With no dtkey setting, the function skips all database work and returns the initial
            ' False.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then

                ' The value Transform returns for the stored setting picks the backend. "A" runs
                ' the Access branch and "S" runs the SQL Server branch. Any other value skips both
                ' branches, and the function returns False.
                Dim db_type As String = Transform(My.Settings.dtkey, "123")

                If db_type.Trim = "A" Then
                    '=============================================
                    ' Access database
                    '=============================================
                    Dim db_path As String
                    ' An empty dpkey setting leaves db_path empty, so the check below skips the
                    ' whole Access branch.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        db_path = Transform(My.Settings.dpkey, "123")
                    Else
                        db_path = ""
                    End If

                    ' Without a usable path, no connection is opened and the function returns
                    ' False.
                    If db_path.Trim.Length > 0 Then
                        Dim conn As New OleDb.OleDbConnection 'connect to the database
                        Dim sSQL As String 'holder for sql statement
                        ' The path is wrapped in double quotes inside the connection string, so
                        ' spaces or semicolons in it do not split the key/value pairs.
                        conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & db_path & """;Persist Security Info=False;"
                        ' Open throws if the file or the ACE provider cannot be used. Control then
                        ' goes to the Catch, which returns False.
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            sSQL = ""
                            ' sdob holds the DOB assignment together with its surrounding commas.
                            ' This lets every statement variant drop it between FNAME and
                            ' ENROLL_DATE unchanged.
                            Dim sdob As String = ","
                            If frm.txtDob.Text.Trim <> "/  /" Then
                                ' The date box is parsed with the invariant culture and rewritten
                                ' as an Access date literal. For example, "03/15/1990" becomes
                                ' ",DOB=#03/15/1990#,". Text that does not parse as a date throws,
                                ' and the Catch returns False.
                                sdob = ",DOB=#" & Convert.ToDateTime(frm.txtDob.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,"
                            ElseIf frm.txtDob.Text.Trim = "/  /" Then
                                ' A blank masked date trims to "/  /". This branch writes
                                ' DOB=NULL, which clears any stored birth date.
                                sdob = ",DOB=NULL,"
                            End If
                            '=============================================
                            ' Store the member images
                            '=============================================
                            If frm.imgClient2.Visible = True Then
                                ' Four statement variants are chosen from two flags. When
                                ' imgClient2 is visible, PHOTO_1 is set from @photo. When
                                ' PictureBox2 holds an image, PHOTO_2 is set from @photo2. With
                                ' both flags, both columns are set; with neither, no photo column
                                ' is touched. The parameter code after the command is created
                                ' follows the same two flags, so each placeholder in the text gets
                                ' a value.
                                If frm.PictureBox2.Image IsNot Nothing Then
                                    ' Both photos are written. Apostrophes in LNAME, FNAME and
                                    ' NOTES become spaces, so "O'Brien" is stored as "O Brien".
                                    ' Every other text value has its apostrophes doubled, so
                                    ' "Joe's" is written as 'Joe''s' and stored as Joe's.
                                    ' MaskedTextBox3 and MaskedTextBox2 are always parsed as
                                    ' dates, so a blank enroll or expiry date throws and the Catch
                                    ' returns False.
                                    sSQL = "Update TBL_MEMBERS Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_1=@photo,PHOTO_2=@photo2 WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                Else
                                    ' Only PHOTO_1 is set. PHOTO_2 keeps its stored value because
                                    ' PictureBox2 has no image.
                                    sSQL = "Update TBL_MEMBERS Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_1=@photo WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                End If
                            Else
                                ' imgClient2 is hidden, so PHOTO_1 keeps its stored value. Only
                                ' PHOTO_2 is set, and only when PictureBox2 holds an image;
                                ' otherwise only the text and date columns are updated.
                                If frm.PictureBox2.Image IsNot Nothing Then
                                    '----------------------------------------
                                    ' Save to sub
                                    '----------------------------------------
                                    sSQL = "Update TBL_MEMBERS Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_2=@photo2 WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                Else
                                    '----------------------------------------
                                    ' Do not save to sub
                                    '----------------------------------------
                                    sSQL = "Update TBL_MEMBERS Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE=#" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "' WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                End If
                            End If

                            ' The command is built from the finished statement text first. The
                            ' photo parameters are attached to it afterwards, before it runs.
                            Dim cmd As New OleDb.OleDbCommand(sSQL, conn)

                            ' This test mirrors the flag that put @photo into the statement, so
                            ' the parameter exists exactly when the placeholder does.
                            If frm.imgClient2.Visible = True Then
                                ' The stream only holds the encoded image until ToArray copies it
                                ' out.
                                Dim ms1 As New MemoryStream
                                ' The image is re-encoded as JPEG whatever format it was loaded
                                ' in. Those encoded bytes are what get stored in the database and
                                ' in the cache.
                                frm.imgClient2.Image.Save(ms1, System.Drawing.Imaging.ImageFormat.Jpeg)
                                ' ToArray returns exactly the written bytes, so data.Length is the
                                ' encoded JPEG size that the limit below tests.
                                Dim data As Byte() = ms1.ToArray
                                ' OleDb binds parameters by position, not by name. @photo must
                                ' therefore be added before @photo2 to match the order of PHOTO_1
                                ' and PHOTO_2 in the SET list.
                                cmd.Parameters.Add("@photo", OleDbType.Binary).Value = data

                                ' The limit applies to the encoded size. At 1,000,001 bytes or
                                ' more, the message is shown and the connection is closed before
                                ' anything is written; exactly 1,000,000 bytes is accepted.
                                If data.Length > 1000000 Then
                                    MsgBox("This image is too large. Images must be less than 1 Mb.")
                                    conn.Close()
                                    ' Exit Function in a Boolean function returns False here,
                                    ' because no return value has been assigned.
                                    Exit Function
                                Else
                                    '=========================================================================
                                    ' Save to array also
                                    '=========================================================================
                                    If profileCount > 1 Then
                                        ' When more than one profile is loaded, the new image is
                                        ' also copied into profilearray. The slot comes from the
                                        ' first space-separated token of Label12, with leading "("
                                        ' characters removed, converted by CInt. A token CInt
                                        ' cannot convert, or a slot outside the array, throws and
                                        ' the Catch returns False.
                                        Dim Client_Index As String = frm.Label12.Text.Trim.Split(" ")(0)
                                        'find and remove the numbers from the name - Example (1)
                                        Client_Index = Client_Index.TrimStart("(")
                                        Client_Index = Client_Index.Trim
                                        Dim Index As Integer = CInt(Client_Index)
                                        ' When Scrollresults is 1, the label number is lowered by
                                        ' one to give the slot, so a token "(4" gives index 3. Any
                                        ' other Scrollresults value uses the number itself, so
                                        ' index 4.
                                        If Scrollresults = 1 Then
                                            Index = CInt(Client_Index) - 1
                                        End If
                                        ' The cache is written before the update runs. It
                                        ' therefore holds the new image even when the update below
                                        ' matches no row.
                                        profilearray(Index).Image1 = data
                                    End If
                                End If
                            End If

                            ' This test mirrors the flag that put @photo2 into the statement. When
                            ' imgClient2 is also visible, this parameter is added second, as
                            ' positional binding needs.
                            If frm.PictureBox2.Image IsNot Nothing Then
                                Dim ms2 As New MemoryStream
                                frm.PictureBox2.Image.Save(ms2, System.Drawing.Imaging.ImageFormat.Jpeg)
                                Dim data As Byte() = ms2.ToArray
                                ' Added after any @photo parameter, matching the order of the
                                ' photo columns in the statement text.
                                cmd.Parameters.Add("@photo2", OleDbType.Binary).Value = data

                                ' Uses the same slot rule as the first image, but stores into
                                ' Image2 instead of Image1.
                                If profileCount > 1 Then
                                    '=========================================================================
                                    ' Save to array also
                                    '=========================================================================
                                    Dim Client_Index As String = frm.Label12.Text.Trim.Split(" ")(0)
                                    'find and remove the numbers from the name - Example (1)
                                    Client_Index = Client_Index.TrimStart("(")
                                    Client_Index = Client_Index.Trim
                                    Dim Index As Integer = CInt(Client_Index)
                                    If Scrollresults = 1 Then
                                        Index = CInt(Client_Index) - 1
                                    End If
                                    profilearray(Index).Image2 = data
                                End If
                            End If
                            ' ExecuteNonQuery returns the number of affected rows. It is 0 when no
                            ' row has the MEMBER_ID typed in txtID; the sub-record step is then
                            ' skipped and False is returned.
                            Dim intRes As Integer = cmd.ExecuteNonQuery 'run the update command and return the number of records updated
                            If intRes > 0 Then 'check that the update completed
                                '----------------------------------------
                                ' Check for sub-record
                                '----------------------------------------
                                If QuerySubTrack(frm.txtID.Text.Trim) = True Then
                                    '=============================================
                                    ' Update sub-record
                                    '=============================================
                                    sSQL = "Update TBL_MEMBERS_SM Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',PASS_NO='" & frm.TextBox43.Text.Trim.Replace("'", "''") & "',SUSPEND_B='" & frm.MaskedTextBox5.Text.Trim.Replace("'", "''") & "',SUSPEND_E='" & frm.MaskedTextBox6.Text.Trim.Replace("'", "''") & "',LIST_3='" & frm.ComboBox48.Text.Replace("'", "''") & "',LIST_4='" & frm.ComboBox47.Text.Replace("'", "''") & "' WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                    ' The sub-record update runs on a second connection while the
                                    ' first connection is still open.
                                    Dim conn1 As New OleDb.OleDbConnection 'connect to the database
                                    ' The connection string is rebuilt from the same db_path, so
                                    ' both connections open the same Access file.
                                    conn1.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & db_path & """;Persist Security Info=False;"
                                    conn1.Open()
                                    Dim cmd1 As New OleDb.OleDbCommand(sSQL, conn1)
                                    ' The affected-row count decides the result. Only an update
                                    ' that changes at least one TBL_MEMBERS_SM row sets bUpdated.
                                    Dim intRes1 As Integer = cmd1.ExecuteNonQuery 'run the update command and return the number of records updated
                                    If intRes1 > 0 Then
                                        bUpdated = True
                                    End If
                                    ' Only the second connection is closed here. The first one is
                                    ' closed after the sub-record step finishes.
                                    conn1.Close()
                                Else
                                    '=============================================
                                    ' Add sub-record
                                    '=============================================
                                    Dim PASS As String = frm.TextBox43.Text.Trim.Replace("'", "''")
                                    ' The sub-record values get the same trimming and apostrophe
                                    ' doubling as the update statement. The list texts below are
                                    ' also trimmed on this path.
                                    Dim SUSP_B As String = frm.MaskedTextBox5.Text.Trim.Replace("'", "''")
                                    Dim SUSP_E As String = frm.MaskedTextBox6.Text.Trim.Replace("'", "''")
                                    Dim LIST_3 As String = frm.ComboBox48.Text.Trim.Replace("'", "''")
                                    Dim LIST_4 As String = frm.ComboBox47.Text.Trim.Replace("'", "''")
                                    ' AddSubTrack receives one string of values in column order,
                                    ' missing only the opening quote before the AUX_ID value and
                                    ' the closing quote after LIST_4. For example, with AUX_ID A1,
                                    ' member id 42 and every other box empty, the string is
                                    ' A1',42,'','','','','. The member id here is the number
                                    ' parsed at the start, not the raw text.
                                    If AddSubTrack(frm.TextBox40.Text.Trim.Replace("'", "''") & "'," & member_id.ToString(CultureInfo.InvariantCulture) & ",'" & PASS & "','" & SUSP_B & "','" & SUSP_E & "','" & LIST_3 & "','" & LIST_4) = True Then
                                        ' Only a True result from AddSubTrack marks the save as
                                        ' complete.
                                        bUpdated = True
                                    End If
                                End If
                            End If

                            ' Reached on the normal path only. An exception thrown earlier jumps
                            ' straight to the Catch.
                            conn.Close()
                        End If
                    Else
                        'do nothing 
                    End If
                ElseIf db_type.Trim = "S" Then
                    '=============================================
                    ' SQL Server database
                    '=============================================
                    Dim db_path As String
                    ' Here db_path becomes the connection's Data Source. An empty value skips the
                    ' SQL Server branch, and the function returns False.
                    db_path = Transform(My.Settings.dpkey, "123")
                    If db_path.Trim.Length > 0 Then
                        Dim db_server As String

                        '----------------------------------------
                        ' Get the server name
                        '----------------------------------------
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            ' db_server is used both as the Initial Catalog and as the first part
                            ' of each three-part table name, for example
                            ' [db_server].[dbo].[TBL_MEMBERS].
                            db_server = Transform(My.Settings.dsvr, "123")
                        Else
                            ' An empty dsvr leaves the catalog empty, so the table names start
                            ' with [].
                            db_server = ""
                        End If

                        'now setup variables for the user name, password and authentication
                        Dim db_user As String = ""
                        ' db_conn is assigned in each of the three branches below before it is
                        ' read.
                        Dim db_pass As String = ""
                        Dim db_conn As String

                        If My.Settings.daun.Trim.Length > 0 Then
                            ' Only the exact lowercase text "yes" selects integrated Windows
                            ' authentication (SSPI). "Yes", "YES" or any other value uses the
                            ' stored user name and password.
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                'make sure the connection is set to integrated security 
                                db_conn = "Data Source=" & db_path & ";Initial Catalog=" & db_server & ";Integrated Security=SSPI"
                            Else
                                ' Each credential stays empty when its setting is empty. The
                                ' connection string then carries an empty User ID or Password.
                                If My.Settings.dun.Trim.Length > 0 Then
                                    db_user = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    db_pass = Transform(My.Settings.dpwd, "123")
                                End If
                                ' Builds the connection string with a user name and password, in
                                ' the same shape as the no-daun case below.
                                db_conn = "Data Source=" & db_path & ";Initial Catalog=" & db_server & ";" & "User ID=" & db_user & ";Password=" & db_pass
                            End If
                        Else
                            ' With no daun setting, a user name and password are always used,
                            ' exactly as when daun is set to something other than "yes".
                            If My.Settings.dun.Trim.Length > 0 Then
                                db_user = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                db_pass = Transform(My.Settings.dpwd, "123")
                            End If
                            db_conn = "Data Source=" & db_path & ";Initial Catalog=" & db_server & ";" & "User ID=" & db_user & ";Password=" & db_pass
                        End If

                        If db_conn.Trim.Length > 0 Then
                            Dim conn As New SqlClient.SqlConnection 'connect to the database
                            Dim sSQL As String 'holder for sql statement

                            conn.ConnectionString = db_conn
                            ' Open throws on a wrong server, catalog or login. Control then goes
                            ' to the Catch, which returns False.
                            conn.Open()
                            If conn.State = ConnectionState.Open Then
                                sSQL = ""
                                ' DOB is handled as in the Access branch, except the date is
                                ' written as a quoted string instead of a #...# literal.
                                Dim sdob As String = ","
                                If frm.txtDob.Text.Trim <> "/  /" Then
                                    ' The "s" format gives a sortable ISO 8601 value. For example,
                                    ' "03/15/1990" becomes '1990-03-15T00:00:00', which SQL Server
                                    ' reads the same under any language or date-format setting.
                                    sdob = ",DOB='" & Convert.ToDateTime(frm.txtDob.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',"
                                ElseIf frm.txtDob.Text.Trim = "/  /" Then
                                    ' A blank masked date clears the stored birth date.
                                    sdob = ",DOB=NULL,"
                                End If

                                '=============================================
                                ' Store the member images
                                '=============================================
                                If frm.imgClient2.Visible = True Then
                                    ' The photo columns are chosen four ways, as in the Access
                                    ' branch, from imgClient2's visibility and PictureBox2's
                                    ' image. Here both PHOTO_1 and PHOTO_2 are written.
                                    If frm.PictureBox2.Image IsNot Nothing Then
                                        '----------------------------------------
                                        ' Save to sub
                                        '----------------------------------------
                                        sSQL = "Update [" & db_server & "].[dbo].[TBL_MEMBERS] Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE='" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE='" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_1=@photo,PHOTO_2=@photo2 WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                    Else
                                        ' Only PHOTO_1 is set. The enroll and expiry dates use the
                                        ' same "s" format as DOB, so a blank date box throws and
                                        ' the Catch returns False.
                                        sSQL = "Update [" & db_server & "].[dbo].[TBL_MEMBERS] Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE='" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE='" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_1=@photo WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                    End If
                                Else
                                    ' imgClient2 is hidden. PHOTO_2 is set only when PictureBox2
                                    ' holds an image; otherwise no photo column is written.
                                    If frm.PictureBox2.Image IsNot Nothing Then
                                        '----------------------------------------
                                        ' Save to sub
                                        '----------------------------------------
                                        sSQL = "Update [" & db_server & "].[dbo].[TBL_MEMBERS] Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE='" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE='" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "',PHOTO_2=@photo2 WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                    Else
                                        '----------------------------------------
                                        ' Do not save to sub
                                        '----------------------------------------
                                        sSQL = "Update [" & db_server & "].[dbo].[TBL_MEMBERS] Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',LNAME='" & frm.txtLname.Text.Trim.Replace("'", " ") & "',FNAME='" & frm.txtFname.Text.Trim.Replace("'", " ") & "'" & sdob & "ENROLL_DATE='" & Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',MEMBER_AUTH='" & frm.ComboBox10.Text.Replace("'", "''") & "',MI='" & frm.TextBox24.Text.Replace("'", "''") & "',GENDER='" & frm.ComboBox7.Text.Replace("'", "''") & "',ADDRESS1='" & frm.TextBox8.Text.Replace("'", "''") & "',ADDRESS2='" & frm.TextBox9.Text.Replace("'", "''") & "',CITY='" & frm.TextBox10.Text.Replace("'", "''") & "',STATE='" & frm.TextBox11.Text.Replace("'", "''") & "',ZIP='" & frm.TextBox12.Text.Replace("'", "''") & "',HOME_PHONE='" & frm.TextBox23.Text.Replace("'", "''") & "',ALT_PHONE='" & frm.TextBox25.Text.Replace("'", "''") & "',WORK_PHONE='" & frm.TextBox27.Text.Replace("'", "''") & "',WORK_EXT='" & frm.TextBox29.Text.Replace("'", "''") & "',RELID='" & frm.TextBox63.Text.Replace("'", "''") & "',EMER_CONTACT='" & frm.TextBox28.Text.Replace("'", "''") & "',CLASS='" & frm.ComboBox8.Text.Replace("'", "''") & "',EMAIL='" & frm.TextBox26.Text.Replace("'", "''") & "',COMPANY_NAME='" & frm.TextBox7.Text.Replace("'", "''") & "',NOTES='" & frm.RichTextBox1.Text.Replace("'", " ") & "',EXP_DATE='" & Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture).ToString("s") & "',DRIVERS_LICENSE='" & frm.TextBox3.Text.Replace("'", "''") & "',SOCIAL_SECURITY='" & frm.TextBox4.Text.Replace("'", "''") & "',CAR_MAKE='" & frm.TextBox19.Text.Replace("'", "''") & "',CAR_MODEL='" & frm.TextBox18.Text.Replace("'", "''") & "',CAR_YEAR='" & frm.TextBox17.Text.Replace("'", "''") & "',CAR_COLOR='" & frm.TextBox16.Text.Replace("'", "''") & "',CAR_LICENSE='" & frm.TextBox20.Text.Replace("'", "''") & "',CUSTOM_1='" & frm.ComboBox3.Text.Replace("'", "''") & "',CUSTOM_2='" & frm.ComboBox4.Text.Replace("'", "''") & "',BOX_1='" & frm.TextBox5.Text.Replace("'", "''") & "',BOX_2='" & frm.TextBox6.Text.Replace("'", "''") & "',LIST_1='" & frm.ComboBox5.Text.Replace("'", "''") & "',LIST_2='" & frm.ComboBox6.Text.Replace("'", "''") & "',COUNTRY='" & frm.ComboBox29.Text.Replace("'", "''") & "' WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                    End If
                                End If

                                ' SqlCommand binds parameters by name, so the names added below
                                ' must match @photo and @photo2 exactly as they appear in the
                                ' statement text.
                                Dim cmd As New SqlClient.SqlCommand(sSQL, conn)

                                ' This test mirrors the flag that put @photo into the statement.
                                If frm.imgClient2.Visible = True Then
                                    Dim ms1 As New MemoryStream
                                    ' The image is re-encoded as JPEG, as in the Access branch.
                                    ' The resulting bytes feed both the parameter and the cache.
                                    frm.imgClient2.Image.Save(ms1, System.Drawing.Imaging.ImageFormat.Jpeg)
                                    Dim data As Byte() = ms1.ToArray
                                    cmd.Parameters.Add("@photo", SqlDbType.Binary).Value = data

                                    ' The same 1,000,000-byte limit on the encoded JPEG applies as
                                    ' in the Access branch. Leaving here writes nothing.
                                    If data.Length > 1000000 Then
                                        MsgBox("This image is too large. Images must be less than 1 Mb.")
                                        conn.Close()
                                        ' Exit Function returns False, since no return value has
                                        ' been assigned.
                                        Exit Function
                                    Else
                                        '=========================================================================
                                        ' Save to array also
                                        '=========================================================================
                                        If profileCount > 1 Then
                                            ' The slot rule matches the Access branch: the first
                                            ' Label12 token without leading "(", converted with
                                            ' CInt, minus one when Scrollresults is 1.
                                            Dim Client_Index As String = frm.Label12.Text.Trim.Split(" ")(0)
                                            'find and remove the numbers from the name - Example (1)
                                            Client_Index = Client_Index.TrimStart("(")
                                            Client_Index = Client_Index.Trim
                                            Dim Index As Integer = CInt(Client_Index)
                                            If Scrollresults = 1 Then
                                                Index = CInt(Client_Index) - 1
                                            End If
                                            ' The cache entry changes before the update runs, so
                                            ' it keeps the new image even if no row matches.
                                            profilearray(Index).Image1 = data
                                        End If
                                    End If
                                End If

                                ' This test mirrors the @photo2 placeholder choice. With name
                                ' binding, the order in which the two parameters are added does
                                ' not matter here.
                                If frm.PictureBox2.Image IsNot Nothing Then
                                    Dim ms2 As New MemoryStream
                                    frm.PictureBox2.Image.Save(ms2, System.Drawing.Imaging.ImageFormat.Jpeg)
                                    Dim data As Byte() = ms2.ToArray
                                    cmd.Parameters.Add("@photo2", SqlDbType.Binary).Value = data

                                    ' Uses the same slot rule as the first image, storing into
                                    ' Image2.
                                    If profileCount > 1 Then
                                        '=========================================================================
                                        ' Save to array also
                                        '=========================================================================
                                        Dim Client_Index As String = frm.Label12.Text.Trim.Split(" ")(0)
                                        'find and remove the numbers from the name - Example (1)
                                        Client_Index = Client_Index.TrimStart("(")
                                        Client_Index = Client_Index.Trim
                                        Dim Index As Integer = CInt(Client_Index)
                                        If Scrollresults = 1 Then
                                            Index = CInt(Client_Index) - 1
                                        End If
                                        profilearray(Index).Image2 = data
                                    End If
                                End If

                                ' Returns the affected-row count. A count of 0 means no member row
                                ' matched, the sub-record step is skipped and False is returned.
                                Dim intRes As Integer = cmd.ExecuteNonQuery 'run the update command and return the number of records updated
                                If intRes > 0 Then 'check that the update completed
                                    '----------------------------------------
                                    ' Check for sub-record
                                    '----------------------------------------
                                    If QuerySubTrack(frm.txtID.Text.Trim) = True Then
                                        '=============================================
                                        ' Update sub-record
                                        '=============================================
                                        sSQL = "Update [" & db_server & "].[dbo].[TBL_MEMBERS_SM] Set AUX_ID='" & frm.TextBox40.Text.Trim.Replace("'", "''") & "',PASS_NO='" & frm.TextBox43.Text.Trim.Replace("'", "''") & "',SUSPEND_B='" & frm.MaskedTextBox5.Text.Trim.Replace("'", "''") & "',SUSPEND_E='" & frm.MaskedTextBox6.Text.Trim.Replace("'", "''") & "',LIST_3='" & frm.ComboBox48.Text.Replace("'", "''") & "',LIST_4='" & frm.ComboBox47.Text.Replace("'", "''") & "' WHERE MEMBER_ID=" & frm.txtID.Text.Trim
                                        ' A second SqlConnection with the same connection string
                                        ' runs the sub-record update while conn stays open.
                                        Dim conn1 As New SqlClient.SqlConnection 'connect to the database
                                        conn1.ConnectionString = db_conn
                                        conn1.Open()
                                        Dim cmd1 As New SqlClient.SqlCommand(sSQL, conn1)
                                        Dim intRes1 As Integer = cmd1.ExecuteNonQuery 'run the update command and return the number of records updated
                                        ' Only a changed TBL_MEMBERS_SM row sets bUpdated.
                                        If intRes1 > 0 Then
                                            bUpdated = True
                                        End If
                                        ' Only the second connection is closed here; conn is
                                        ' closed below.
                                        conn1.Close()
                                    Else
                                        '=============================================
                                        ' Add sub-record
                                        '=============================================
                                        Dim PASS As String = frm.TextBox43.Text.Trim.Replace("'", "''")
                                        ' The values get the same trimming and apostrophe doubling
                                        ' as in the Access branch.
                                        Dim SUSP_B As String = frm.MaskedTextBox5.Text.Trim.Replace("'", "''")
                                        Dim SUSP_E As String = frm.MaskedTextBox6.Text.Trim.Replace("'", "''")
                                        Dim LIST_3 As String = frm.ComboBox48.Text.Trim.Replace("'", "''")
                                        Dim LIST_4 As String = frm.ComboBox47.Text.Trim.Replace("'", "''")
                                        ' Passes the same partly quoted value string as the Access
                                        ' branch. How the row is inserted is left to AddSubTrack.
                                        If AddSubTrack(frm.TextBox40.Text.Trim.Replace("'", "''") & "'," & member_id.ToString(CultureInfo.InvariantCulture) & ",'" & PASS & "','" & SUSP_B & "','" & SUSP_E & "','" & LIST_3 & "','" & LIST_4) = True Then
                                            bUpdated = True
                                        End If
                                    End If
                                End If

                                ' Reached on the normal path only.
                                conn.Close()
                            End If
                        Else
                            'do nothing 
                        End If
                    End If
                End If
            End If
            ' Reached on every path that neither throws nor exits early. It is True only when a
            ' sub-record update or add succeeded after a main update that changed a row.
            Return bUpdated

        Catch ex As Exception
            ' Any exception ends here as False with no message. Sources include parsing the member
            ' id or a date, building the Label12 slot, opening a connection and running a
            ' statement.
            Return False

        End Try
    End Function


End Module
