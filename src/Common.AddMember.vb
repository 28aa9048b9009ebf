' Saves the member shown on the main form as a new row in TBL_MEMBERS. The row goes either to a
' database file opened through the ACE OLE DB provider or to a SQL Server database, chosen by a
' setting read through Transform. AddTrack builds the connection from stored settings and picks
' one of four insert statements by which photo slots are filled. It then calls
' AddMemberParameters, which adds each field through AddMemberParameter, and appends the photo
' bytes last, so values follow the placeholder order. The new member's identity is written back to
' the form's ID box, and any exception makes the save return False.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports iTextSharp.text.pdf
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.html
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Net.Mail
Partial Module Common

#Region "imports"


    ''' <summary>
    ''' Adds Track
    ''' </summary>
    Public Function AddTrack(ByVal frm As Main) As Boolean
        ' Every failure inside this block returns False rather than raising, including unreadable
        ' settings, a failed connection, an unparsable date, an image that cannot be saved and a
        ' rejected insert.
        Try
            ' False is the default. It stays when the mode setting is empty, when it is neither
            ' "A" nor "S", or when the database location setting is empty.
            AddTrack = False
            ' With no mode setting stored, no connection is attempted.
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim val As String = Transform(My.Settings.dtkey, "123")

                ' "A" takes the OLE DB path with a file path as data source. "S" takes the
                ' SqlClient path further down. Both paths use the same insert columns and
                ' parameter builder.
                If val.Trim = "A" Then
                    ' An empty stored location leaves val empty, so the check below skips the
                    ' whole insert.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        val = Transform(My.Settings.dpkey, "123")
                    Else
                        val = ""
                    End If
                    If val.Trim.Length > 0 Then
                        Dim cn As New OleDb.OleDbConnection
                        Using cn
                        ' The file path is wrapped in double quotes (Chr(34)), so a path
                        ' containing spaces or a semicolon stays one Data Source value in the
                        ' connection string.
                        cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & val & Chr(34) & ";" &
                                    "Persist Security Info=False;"
                        cn.Open()

                        ' The insert runs only on an open connection. Otherwise AddTrack keeps
                        ' False.
                        If cn.State = ConnectionState.Open Then
                            Dim query As String = ""
                            Dim dobColumn = ""
                            Dim dobValue As String = ","
                            Dim dob As Object = Nothing
                            ' An empty date mask trims to "/  /". With a date, the column list
                            ' gains "DOB," and the values read "@fname,@dob,@enroll". Without one,
                            ' dobValue is a lone comma and they read "@fname,@enroll".
                            If frm.txtDob.Text.Trim <> "/  /" Then
                                dobColumn = "DOB,"
                                ' The mask holds month-first text, read the same under any
                                ' culture. A partly filled mask throws and the save returns False.
                                dob = Convert.ToDateTime(frm.txtDob.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                                dobValue = ",@dob,"
                            End If
                            ' Two flags choose the statement: a visible imgClient2 adds
                            ' PHOTO_1/@photo, and an image in PictureBox2 adds PHOTO_2/@photo2.
                            ' For example, visible with no second image gives a column list ending
                            ' "RELID,PHOTO_1" and values ending "@relid,@photo".
                            If frm.imgClient2.Visible Then
                                If frm.PictureBox2.Image IsNot Nothing Then
                                    query = "Insert Into TBL_MEMBERS (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                               "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                              "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                              "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_1,PHOTO_2) Values(" &
                                             "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                             "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                             "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                             "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo,@photo2)"

                                Else
                                    query = "Insert Into TBL_MEMBERS (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                               "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                              "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                              "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_1) Values(" &
                                             "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                             "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                             "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                             "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo)"

                                End If
                            Else
                                If frm.PictureBox2.Image IsNot Nothing Then
                                    query = "Insert Into TBL_MEMBERS (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                              "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                             "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                             "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_2) Values(" &
                                            "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                            "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                            "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                            "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo2)"
                                Else
                                    query = "Insert Into TBL_MEMBERS (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                            "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                           "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                           "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID) Values(" &
                                          "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                          "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                          "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                          "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid)"
                                End If

                            End If

                            ' The ACE provider binds parameters by position, not by name, so
                            ' values must be added in exactly the column order of the chosen
                            ' query. The date of birth, the fields, then the photos.
                            Dim cmd As New OleDbCommand(query, cn)
                            ' All text and date fields are added here, before any photo, because
                            ' the photo placeholders come last in every query variant.
                            AddMemberParameters(cmd, frm, dob)
                            ' This test must match the one used to pick the query. If it added
                            ' @photo when the query has no such placeholder, or skipped it when it
                            ' has one, the parameter count would no longer match. Visibility alone
                            ' decides, so a visible box with no image makes Save throw and the
                            ' save returns False.
                            If frm.imgClient2.Visible Then
                                Dim stream As New MemoryStream()
                                ' Whatever format the picture was loaded in, it is re-encoded as
                                ' JPEG and stored as a byte array.
                                frm.imgClient2.Image.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
                                Dim data As Byte() = stream.ToArray()
                                cmd.Parameters.Add("@photo", OleDbType.Binary).Value = data
                            End If

                            ' Appended after @photo, matching PHOTO_2 being the final column
                            ' whenever both photos are present.
                            If frm.PictureBox2.Image IsNot Nothing Then
                                Dim stream As New MemoryStream()
                                frm.PictureBox2.Image.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
                                Dim data As Byte() = stream.ToArray()
                                cmd.Parameters.Add("@photo2", OleDbType.Binary).Value = data
                            End If
                            ' Rows affected by the insert, used below as the success test.
                            Dim result = cmd.ExecuteNonQuery()

                            ' @@IDENTITY returns the last autonumber generated on this connection.
                            ' It must run on the same connection and before it closes to fetch the
                            ' new member's ID.
                            Dim cmd2 As New OleDbCommand("SELECT @@IDENTITY", cn)
                            Dim MemberID As Integer = cmd2.ExecuteScalar
                            ' The new ID is shown on the form before the success check. The form
                            ' therefore receives it whenever the identity query succeeds.
                            frm.txtID.Text = MemberID

                            ' Success here is judged by rows inserted, not by the identity value.
                            If result > 0 Then
                                AddTrack = True
                            End If
                            cn.Close()
                        End If
                        End Using
                    End If
                ElseIf val.Trim = "S" Then
                    ' On the SQL Server path, the transformed location setting becomes the Data
                    ' Source, and dsvr below supplies the catalog.
                    val = Transform(My.Settings.dpkey, "123")
                    Dim connString As String
                    If val.Trim.Length > 0 Then
                        Dim dbName As String = ""
                        ' An empty dsvr leaves dbName empty. The catalog in the connection string
                        ' and the table prefix in the query are then empty.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If

                        Dim dbUser As String = ""
                        Dim dbPassword As String = ""
                        ' When daun transforms to "yes", Windows integrated security is used. Any
                        ' other value, or an empty daun, falls back to a user ID and password
                        ' taken from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                connString = "Data Source=" & val & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                ' Each credential is read only when its setting is non-empty. A
                                ' missing one stays as an empty string in the connection string.
                                If My.Settings.dun.Trim.Length > 0 Then
                                    dbUser = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dbPassword = Transform(My.Settings.dpwd, "123")
                                End If
                                connString = "Data Source=" & val & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword

                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                dbUser = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dbPassword = Transform(My.Settings.dpwd, "123")
                            End If
                            connString = "Data Source=" & val & ";Initial Catalog=" & dbName & ";User ID=" & dbUser & ";Password=" & dbPassword
                        End If

                        If connString.Trim.Length > 0 Then
                            Dim connection As New SqlConnection(connString)
                            Using connection
                            connection.Open()
                            ' As on the OLE DB path, nothing is inserted unless the connection
                            ' reports Open.
                            If connection.State = ConnectionState.Open Then
                                Dim query As String = ""
                                Dim dobColumn = ""
                                Dim dobValue As String = ","
                                Dim dob As Object = Nothing
                                ' The date of birth is handled exactly as on the OLE DB path: same
                                ' mask test, same invariant-culture parse, same placeholder
                                ' layout.
                                If frm.txtDob.Text.Trim <> "/  /" Then
                                    dobColumn = "DOB,"
                                    dob = Convert.ToDateTime(frm.txtDob.Text.Trim, Globalization.CultureInfo.InvariantCulture)
                                    dobValue = ",@dob,"
                                End If

                                ' Only this path fills an empty aux field, from GetRandomAux. It
                                ' writes the value into TextBox40 before AddMemberParameters reads
                                ' it, so the form shows the stored value.
                                If frm.TextBox40.Text.Trim = "" Then
                                    frm.TextBox40.Text = GetRandomAux()
                                End If

                                ' The same four-way choice of photo columns as the OLE DB path,
                                ' decided by the same two tests used when the photo parameters are
                                ' added below.
                                If frm.imgClient2.Visible Then
                                    If frm.PictureBox2.Image IsNot Nothing Then
                                        ' The table name is qualified with the configured catalog.
                                        ' "Select Scope_Identity()" runs in the same batch, so the
                                        ' scalar result is the identity created by this insert in
                                        ' this scope.
                                        query = "Insert Into [" & dbName & "].[dbo].[TBL_MEMBERS] (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                                           "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                                          "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                                          "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_1,PHOTO_2) Values(" &
                                                      "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                                      "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                                      "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                                      "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo,@photo2);Select Scope_Identity()"
                                    Else
                                        query = "Insert Into [" & dbName & "].[dbo].[TBL_MEMBERS] (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                                           "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                                          "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                                          "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_1) Values(" &
                                                      "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                                      "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                                      "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                                      "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo);Select Scope_Identity()"
                                    End If
                                Else
                                    If frm.PictureBox2.Image IsNot Nothing Then
                                        query = "Insert Into [" & dbName & "].[dbo].[TBL_MEMBERS] (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                                           "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                                          "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                                         "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID,PHOTO_2) Values(" &
                                                     "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                                     "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                                     "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                                     "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid,@photo2);Select Scope_Identity()"
                                    Else
                                        query = "Insert Into [" & dbName & "].[dbo].[TBL_MEMBERS] (AUX_ID,LNAME,FNAME," & dobColumn & "ENROLL_DATE,MEMBER_AUTH,MI,GENDER," &
                                           "ADDRESS1,ADDRESS2,CITY,STATE,ZIP,HOME_PHONE,ALT_PHONE,WORK_PHONE,WORK_EXT,EMER_CONTACT," &
                                          "CLASS,EMAIL,COMPANY_NAME,NOTES,EXP_DATE,DRIVERS_LICENSE,SOCIAL_SECURITY,CAR_MAKE,CAR_MODEL,CAR_YEAR," &
                                         "CAR_COLOR,CAR_LICENSE,CUSTOM_1,CUSTOM_2,BOX_1,BOX_2,LIST_1,LIST_2,COUNTRY,RELID) Values(" &
                                                     "@aux,@lname,@fname" & dobValue & "@enroll,@auth,@mi,@gender,@address1," &
                                                     "@address2,@city,@state,@zip,@homephone,@altphone,@workphone,@workext,@emer," &
                                                     "@class,@email,@company,@notes,@exp,@license,@ssn,@make,@model,@year," &
                                                     "@color,@plate,@custom1,@custom2,@box1,@box2,@list1,@list2,@country,@relid);Select Scope_Identity()"
                                    End If

                                End If

                                ' SqlClient binds by parameter name, but the shared builder still
                                ' adds the parameters in column order.
                                Dim cmd As New SqlCommand(query, connection)
                                AddMemberParameters(cmd, frm, dob)
                                If frm.imgClient2.Visible Then
                                    Dim stream As New MemoryStream()
                                    frm.imgClient2.Image.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
                                    Dim data As Byte() = stream.ToArray()
                                    ' The JPEG bytes go in as a SqlDbType.Binary parameter,
                                    ' following the same visibility test that chose PHOTO_1.
                                    cmd.Parameters.Add("@photo", SqlDbType.Binary).Value = data
                                End If

                                If frm.PictureBox2.Image IsNot Nothing Then
                                    Dim stream As New MemoryStream()
                                    frm.PictureBox2.Image.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
                                    Dim data As Byte() = stream.ToArray()
                                    cmd.Parameters.Add("@photo2", SqlDbType.Binary).Value = data
                                End If
                                ' ExecuteScalar returns the Scope_Identity value from the batch,
                                ' converted to Integer. A value that cannot convert ends in the
                                ' Catch with False.
                                Dim result As Integer = cmd.ExecuteScalar

                                ' The new identity is shown in the ID box before the success
                                ' check.
                                frm.txtID.Text = result

                                ' Unlike the OLE DB path, success means a positive identity came
                                ' back, not a row count.
                                If result > 0 Then
                                    AddTrack = True
                                End If
                                connection.Close()
                            End If
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            AddTrack = False
        End Try
    End Function

    ''' <summary>
    ''' Adds the member's values in the order of the insert's placeholders.
    ''' </summary>
    Private Sub AddMemberParameters(ByVal cmd As IDbCommand, ByVal frm As Main, ByVal dob As Object)
        ' Order matters for the ACE provider: aux, names, optional DOB, enroll date, then the
        ' remaining fields, ending with relid. The caller appends the photos after relid.
        AddMemberParameter(cmd, "@aux", frm.TextBox40.Text.Trim)
        ' Only the names are trimmed. Apostrophes in the names and notes are turned into spaces,
        ' so "O'Neil" is stored as "O Neil".
        AddMemberParameter(cmd, "@lname", frm.txtLname.Text.Trim.Replace("'", " "))
        AddMemberParameter(cmd, "@fname", frm.txtFname.Text.Trim.Replace("'", " "))
        ' The DOB parameter is added only when the caller parsed a date. This keeps the parameter
        ' count equal to the placeholders when the query leaves out ",@dob,".
        If dob IsNot Nothing Then
            AddMemberParameter(cmd, "@dob", dob)
        End If
        ' The enroll date and the expiry date are required. An empty or partly filled mask throws
        ' in Convert.ToDateTime, and AddTrack returns False.
        AddMemberParameter(cmd, "@enroll", Convert.ToDateTime(frm.MaskedTextBox3.Text.Trim, Globalization.CultureInfo.InvariantCulture))
        ' The remaining fields are stored exactly as typed, including any leading or trailing
        ' spaces, and empty boxes become empty strings rather than nulls.
        AddMemberParameter(cmd, "@auth", frm.ComboBox10.Text)
        AddMemberParameter(cmd, "@mi", frm.TextBox24.Text)
        AddMemberParameter(cmd, "@gender", frm.ComboBox7.Text)
        AddMemberParameter(cmd, "@address1", frm.TextBox8.Text)
        AddMemberParameter(cmd, "@address2", frm.TextBox9.Text)
        AddMemberParameter(cmd, "@city", frm.TextBox10.Text)
        AddMemberParameter(cmd, "@state", frm.TextBox11.Text)
        AddMemberParameter(cmd, "@zip", frm.TextBox12.Text)
        AddMemberParameter(cmd, "@homephone", frm.TextBox23.Text)
        AddMemberParameter(cmd, "@altphone", frm.TextBox25.Text)
        AddMemberParameter(cmd, "@workphone", frm.TextBox27.Text)
        AddMemberParameter(cmd, "@workext", frm.TextBox29.Text)
        AddMemberParameter(cmd, "@emer", frm.TextBox28.Text)
        AddMemberParameter(cmd, "@class", frm.ComboBox8.Text)
        AddMemberParameter(cmd, "@email", frm.TextBox26.Text)
        AddMemberParameter(cmd, "@company", frm.TextBox7.Text)
        AddMemberParameter(cmd, "@notes", frm.RichTextBox1.Text.Replace("'", " "))
        ' Parsed with the invariant culture, like the other dates, so the month-first mask text
        ' reads the same on any machine.
        AddMemberParameter(cmd, "@exp", Convert.ToDateTime(frm.MaskedTextBox2.Text.Trim, Globalization.CultureInfo.InvariantCulture))
        AddMemberParameter(cmd, "@license", frm.TextBox3.Text)
        AddMemberParameter(cmd, "@ssn", frm.TextBox4.Text)
        AddMemberParameter(cmd, "@make", frm.TextBox19.Text)
        AddMemberParameter(cmd, "@model", frm.TextBox18.Text)
        AddMemberParameter(cmd, "@year", frm.TextBox17.Text)
        AddMemberParameter(cmd, "@color", frm.TextBox16.Text)
        AddMemberParameter(cmd, "@plate", frm.TextBox20.Text)
        AddMemberParameter(cmd, "@custom1", frm.ComboBox3.Text)
        AddMemberParameter(cmd, "@custom2", frm.ComboBox4.Text)
        AddMemberParameter(cmd, "@box1", frm.TextBox5.Text)
        AddMemberParameter(cmd, "@box2", frm.TextBox6.Text)
        AddMemberParameter(cmd, "@list1", frm.ComboBox5.Text)
        AddMemberParameter(cmd, "@list2", frm.ComboBox6.Text)
        AddMemberParameter(cmd, "@country", frm.ComboBox29.Text)
        ' relid is the last field parameter. Moving it or adding fields here requires the same
        ' change in all eight column and value lists of AddTrack.
        AddMemberParameter(cmd, "@relid", frm.TextBox63.Text)
    End Sub

    ''' <summary>
    ''' Built against IDbCommand so the same code fills both OleDbCommand and SqlCommand. No DbType
    ''' is set, so each provider infers the type from the runtime type of the value, such as String
    ''' or DateTime.
    ''' </summary>
    Private Sub AddMemberParameter(ByVal cmd As IDbCommand, ByVal name As String, ByVal value As Object)
        Dim p As IDbDataParameter = cmd.CreateParameter()
        p.ParameterName = name
        p.Value = value
        cmd.Parameters.Add(p)
    End Sub

#End Region

End Module
