Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Cryptography
Imports DYMO.Label.Framework
Imports iTextSharp.text.pdf.parser
Partial Module Common

    ''' <summary>
    ''' Imports the rows queued in Common.sqlinsarray and Common.sqluparray and returns the counts
    ''' as "added*failed*updated", for example "5*1*2". Index n of both arrays refers to the same
    ''' row. Each insert entry is split on "|" into insert SQL, aux id and up to two photo file
    ''' names. Each update entry is split into update SQL and an optional photo file name. Photo
    ''' names are resolved against the folder of the path in obj3. When dtkey is empty or decodes to
    ''' neither "A" nor "S", nothing runs and "0*0*0" is returned.
    ''' </summary>
    Function InsertImportedData(ByVal obj3 As TextBox) As String
        ' The counters are declared outside the Try so the outer Catch can still report the work
        ' done before an exception.
        Dim addedCount, failedCount, updatedCount As Integer
        addedCount = 0
        failedCount = 0
        updatedCount = 0
        Try
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' dtkey is reused: it first holds the decoded store type, then it is overwritten
                ' with the decoded dpkey path.
                Dim dtkey As String = Common.Transform(My.Settings.dtkey, "123")
                If dtkey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dtkey = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        dtkey = ""
                    End If
                    If dtkey.Trim.Length > 0 Then
                        Dim connImp As New OleDb.OleDbConnection
                        Using connImp
                        connImp.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + dtkey + """;Persist Security Info=False;"
                        connImp.Open()
                        If connImp.State = ConnectionState.Open Then
                            Dim imgpath As String = obj3.Text.Trim
                            ' Cuts the import file path back to its folder and keeps the trailing
                            ' backslash, so "C:\data\members.csv" gives "C:\data\". With no
                            ' backslash, LastIndexOf returns -1, the cut length is 0, and photo
                            ' names resolve against the current directory.
                            imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                            ' The timestamp is taken once before the loop, so every WriteLogToFile
                            ' call in this run passes the same value. "hh" with "tt" gives a
                            ' 12-hour time with an AM/PM marker.
                            Dim current_date As String = Date.Now.ToString("MM-dd-yyyy-hh-mm-ss-tt")
                            ' sqlinsarraycount bounds the loop, so sqlinsarray and sqluparray must
                            ' each hold at least that many entries. A count of zero skips the loop
                            ' and returns "0*0*0".
                            For n As Integer = 0 To Common.sqlinsarraycount - 1
                                ' An entry with no "|" has no instmt(1) and throws on the next
                                ' line, which ends the whole loop in the outer Catch.
                                Dim instmt = Common.sqlinsarray(n).Split("|")
                                ' A True result sends the row to its statement in sqluparray(n)
                                ' instead of running the insert.
                                If Common.ValidateAuxId(instmt(1).Trim, -1) Then  'check the aux id already exists
                                    'update
                                    If Common.sqluparray(n).Split("|").Count > 1 Then
                                        ' This branch runs when sqluparray(n) carries a photo file
                                        ' name after the "|". The file is read whole and bound as
                                        ' the only parameter of the update.
                                        If connImp.State = ConnectionState.Open Then
                                            imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                            Dim instmtu = Common.sqluparray(n).Split("|")
                                            Dim qupdate = instmtu(0).Trim
                                            Dim comm2 As New OleDb.OleDbCommand(qupdate, connImp)
                                            Dim fstr1 As FileStream
                                            ' A missing or locked photo file throws here. Update
                                            ' rows have no per-row Try, so the exception ends the
                                            ' import in the outer Catch instead of counting one
                                            ' failure.
                                            fstr1 = New FileStream(imgpath + instmtu(1).Trim, FileMode.Open, FileAccess.Read)
                                            ' The array's upper bound is Length - 1, so it holds
                                            ' exactly Length bytes. For example, a 2048-byte file
                                            ' gives indices 0 to 2047.
                                            Dim Imagedata1(fstr1.Length - 1) As Byte
                                            fstr1.Read(Imagedata1, 0, CType(fstr1.Length, Integer))

                                            fstr1.Close()

                                            comm2.Parameters.Add("@photo1", OleDb.OleDbType.Binary).Value = Imagedata1

                                            comm2.ExecuteNonQuery()
                                            ' Updates are counted per statement run, not per row
                                            ' affected, so an update that matches no rows still
                                            ' adds one.
                                            updatedCount = updatedCount + 1
                                        End If
                                    Else
                                        If connImp.State = ConnectionState.Open Then
                                            imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                            Dim instmtu = Common.sqluparray(n).Split("|")
                                            Dim qupdate = instmtu(0).Trim
                                            Dim comm2 As New OleDb.OleDbCommand(qupdate, connImp)
                                            ' Without a photo name, the update statement runs with
                                            ' no parameters.
                                            comm2.ExecuteNonQuery()
                                            updatedCount = updatedCount + 1
                                        End If
                                    End If

                                Else
                                    'insert
                                    Dim qins = instmt(0).Trim
                                    Dim comm As New OleDb.OleDbCommand(qins, connImp)
                                    ' instmt(2) and instmt(3), when present, are read as photo
                                    ' files from the import folder and added as @photo1 and then
                                    ' @photo2. That order is the order OleDb binds them to the
                                    ' insert's markers.
                                    If instmt.Count > 2 Then
                                        Dim fstr1 As FileStream
                                        ' The photo files are read before the per-row Try, so a
                                        ' missing file ends the loop instead of being counted as
                                        ' one failed row.
                                        fstr1 = New FileStream(imgpath + instmt(2).Trim, FileMode.Open, FileAccess.Read)
                                        Dim Imagedata1(fstr1.Length - 1) As Byte
                                        fstr1.Read(Imagedata1, 0, CType(fstr1.Length, Integer))

                                        fstr1.Close()

                                        comm.Parameters.Add("@photo1", OleDb.OleDbType.Binary).Value = Imagedata1
                                    End If
                                    If instmt.Count > 3 Then
                                        Dim fstr2 As FileStream
                                        fstr2 = New FileStream(imgpath + instmt(3).Trim, FileMode.Open, FileAccess.Read)
                                        Dim Imagedata2(fstr2.Length - 1) As Byte
                                        fstr2.Read(Imagedata2, 0, CType(fstr2.Length, Integer))

                                        fstr2.Close()

                                        comm.Parameters.Add("@photo2", OleDb.OleDbType.Binary).Value = Imagedata2
                                    End If
                                    ' Only the database work sits inside this Try. A failure here
                                    ' counts one failed row, passes the 1-based row number n + 1
                                    ' to WriteLogToFile, and the loop moves on to the next entry.
                                    Try
                                        Dim impcount As Integer = comm.ExecuteNonQuery
                                        ' When the member insert affects no rows, the row is added
                                        ' to none of the three counts and nothing is logged.
                                        If impcount > 0 Then
                                            ' The same command and open connection are reused, so
                                            ' @@Identity reads the identity value generated for
                                            ' the member row just inserted on this connection.
                                            qins = "Select @@Identity"
                                            comm.CommandText = qins
                                            Dim newMemberId As String
                                            ' ExecuteScalar returns an Object, which is converted
                                            ' to String here. The next statement puts the ID into
                                            ' its text instead of binding it.
                                            newMemberId = comm.ExecuteScalar

                                            ' Links the aux id to the new member in
                                            ' TBL_MEMBERS_SM. For example, identity 42 and aux id
                                            ' "ab12" give Values(@auxid,42) with "ab12" bound to
                                            ' @auxid.
                                            qins = "Insert Into TBL_MEMBERS_SM (AUX_ID,MEMBER_ID) Values(@auxid," + newMemberId + ")"
                                            comm.CommandText = qins
                                            ' Clearing drops @photo1 and @photo2. Because OleDb
                                            ' binds by position, a leftover photo parameter would
                                            ' otherwise fill the @auxid marker.
                                            comm.Parameters.Clear()
                                            comm.Parameters.AddWithValue("@auxid", instmt(1).Trim)
                                            impcount = comm.ExecuteNonQuery
                                            ' A row counts as added only when both the member
                                            ' insert and the link insert affect rows. A link
                                            ' insert of zero rows counts as failed, and the member
                                            ' row stays in place.
                                            If impcount > 0 Then
                                                addedCount = addedCount + 1
                                            Else
                                                failedCount = failedCount + 1
                                                WriteLogToFile(current_date, n + 1)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        failedCount = failedCount + 1
                                        WriteLogToFile(current_date, n + 1)
                                    End Try
                                End If

                            Next
                            connImp.Close()
                        End If
                        End Using
                    End If
                ElseIf dtkey.Trim = "S" Then
                    ' In this branch dpkey is decoded with no check that the setting is blank. A
                    ' decoded value that trims to empty skips the import and returns "0*0*0".
                    dtkey = Common.Transform(My.Settings.dpkey, "123")
                    If dtkey.Trim.Length > 0 Then
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            ' dbName is used both as Initial Catalog and as the database prefix of
                            ' the link insert below.
                            dbName = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim dun As String = ""
                        Dim dpwd As String = ""
                        Dim connstring As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                connstring = "Data Source=" + dtkey + ";Initial Catalog=" + dbName + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    dun = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connstring = "Data Source=" + dtkey + ";Initial Catalog=" + dbName + ";User ID=" + dun + ";Password=" + dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                dun = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connstring = "Data Source=" + dtkey + ";Initial Catalog=" + dbName + ";User ID=" + dun + ";Password=" + dpwd
                        End If
                        ' Every branch above starts the string with "Data Source=", so this test
                        ' always passes and the connection is always attempted.
                        If connstring.Trim.Length > 0 Then
                            Dim connImp As SqlClient.SqlConnection
                            connImp = New SqlClient.SqlConnection(connstring)
                            Using connImp
                            ' A failed open goes to the outer Catch. With no rows done yet, it
                            ' logs row 1 and reports every entry as failed, so 10 queued entries
                            ' give "0*10*0".
                            connImp.Open()
                            If connImp.State = ConnectionState.Open Then
                                Dim imgpath As String = obj3.Text.Trim
                                imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                Dim current_date As String = Date.Now.ToString("MM-dd-yyyy-hh-mm-ss-tt")
                                For n As Integer = 0 To Common.sqlinsarraycount - 1
                                    Dim instmt = Common.sqlinsarray(n).Split("|")
                                    ' The insert or update decision, the entry layout and the
                                    ' counting follow the same rules as in the Access branch.
                                    If Common.ValidateAuxId(instmt(1).Trim, -1) Then  'check the aux id already exists
                                        'update
                                        If Common.sqluparray(n).Split("|").Count > 1 Then
                                            If connImp.State = ConnectionState.Open Then
                                                imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                                Dim instmtu = Common.sqluparray(n).Split("|")
                                                Dim qupdate = instmtu(0).Trim
                                                Dim comm2 As New SqlClient.SqlCommand(qupdate, connImp)
                                                Dim fstr1 As FileStream
                                                ' As in the Access branch, a missing photo file here
                                                ' ends the whole import in the outer Catch.
                                                fstr1 = New FileStream(imgpath + instmtu(1).Trim, FileMode.Open, FileAccess.Read)
                                                Dim Imagedata1(fstr1.Length - 1) As Byte
                                                fstr1.Read(Imagedata1, 0, CType(fstr1.Length, Integer))

                                                fstr1.Close()

                                                ' SqlClient binds by name, so the update text must
                                                ' use the marker @photo1 exactly.
                                                comm2.Parameters.Add("@photo1", SqlDbType.Binary).Value = Imagedata1

                                                comm2.ExecuteNonQuery()
                                                updatedCount = updatedCount + 1
                                            End If
                                        Else
                                            If connImp.State = ConnectionState.Open Then
                                                imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                                Dim instmtu = Common.sqluparray(n).Split("|")
                                                Dim qupdate = instmtu(0).Trim
                                                Dim comm2 As New SqlClient.SqlCommand(qupdate, connImp)
                                                ' With no photo name, the update runs as plain text
                                                ' and still counts as one update.
                                                comm2.ExecuteNonQuery()
                                                updatedCount = updatedCount + 1
                                            End If
                                        End If
                                    Else
                                        'insert
                                        Dim qins = instmt(0).Trim
                                        Dim comm As New SqlClient.SqlCommand(qins, connImp)
                                        If instmt.Count > 2 Then
                                            Dim fstr1 As FileStream
                                            fstr1 = New FileStream(imgpath + instmt(2).Trim, FileMode.Open, FileAccess.Read)
                                            Dim Imagedata1(fstr1.Length - 1) As Byte
                                            fstr1.Read(Imagedata1, 0, CType(fstr1.Length, Integer))

                                            fstr1.Close()

                                            ' Here @photo1 and @photo2 bind by name in the insert
                                            ' text, so the order they are added in does not decide
                                            ' which marker each one fills.
                                            comm.Parameters.Add("@photo1", SqlDbType.Binary).Value = Imagedata1
                                        End If
                                        If instmt.Count > 3 Then
                                            Dim fstr2 As FileStream
                                            fstr2 = New FileStream(imgpath + instmt(3).Trim, FileMode.Open, FileAccess.Read)
                                            Dim Imagedata2(fstr2.Length - 1) As Byte
                                            fstr2.Read(Imagedata2, 0, CType(fstr2.Length, Integer))

                                            fstr2.Close()

                                            comm.Parameters.Add("@photo2", SqlDbType.Binary).Value = Imagedata2
                                        End If
                                        Try
                                            Dim impcount As Integer = comm.ExecuteNonQuery
                                            If impcount > 0 Then
                                                qins = "Select @@Identity"
                                                comm.CommandText = qins
                                                Dim newMemberId As String
                                                ' On SQL Server, @@Identity belongs to the
                                                ' connection's session, and this command reuses the
                                                ' same connection, so it is read straight after the
                                                ' member insert.
                                                newMemberId = comm.ExecuteScalar

                                                ' The link table carries the dbName prefix, the same
                                                ' database as Initial Catalog. The new ID goes into
                                                ' the text, and only @auxid is bound.
                                                qins = "Insert Into [" + dbName + "].[dbo].[TBL_MEMBERS_SM] (AUX_ID,MEMBER_ID) Values(@auxid," + newMemberId + ")"
                                                comm.CommandText = qins
                                                ' Clearing leaves @auxid as the only parameter sent
                                                ' with the link insert.
                                                comm.Parameters.Clear()
                                                comm.Parameters.AddWithValue("@auxid", instmt(1).Trim)
                                                impcount = comm.ExecuteNonQuery
                                                If impcount > 0 Then
                                                    addedCount = addedCount + 1
                                                Else
                                                    failedCount = failedCount + 1
                                                    WriteLogToFile(current_date, n + 1)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' Row numbers passed to the log are 1-based, so the
                                            ' first queued entry is logged as 1.
                                            failedCount = failedCount + 1
                                            WriteLogToFile(current_date, n + 1)
                                        End Try
                                    End If
                                Next
                                connImp.Close()

                            End If
                            End Using
                        End If
                    End If
                End If

            End If
            ' The parts are joined with "*" in the order added, failed, updated. Entries whose
            ' member insert affected no rows fall into none of them, so the parts can sum to less
            ' than sqlinsarraycount.
            Return addedCount.ToString + "*" + failedCount.ToString + "*" + updatedCount.ToString
        Catch ex As Exception
            ' The row that failed and the rows after it are not imported, so they count as failed.
            WriteLogToFile(Date.Now.ToString("MM-dd-yyyy-hh-mm-ss-tt"), addedCount + failedCount + updatedCount + 1)
            ' Take 10 entries with 3 added, 1 failed and 2 updated before the exception. Row 7 is
            ' logged, and failed becomes 10 - 3 - 2 = 5, which already includes the one counted
            ' earlier.
            failedCount = Common.sqlinsarraycount - addedCount - updatedCount
            Return addedCount.ToString + "*" + failedCount.ToString + "*" + updatedCount.ToString
        End Try

    End Function

    ''' <summary>
    ''' Writes the TBL_MEMBERS columns listed in lst to a quoted, comma-separated file at txt's path
    ''' and returns the number of data rows written. Non-empty photo_1 and photo_2 values are saved
    ''' as JPEG files beside the output, and the cell holds the file name instead of the bytes. Any
    ''' exception shows its message and returns 0, even when part of the file was already written.
    ''' </summary>
    Function ExportData(ByVal lst As ListBox, ByVal txt As TextBox) As Integer
        Try
            Dim exportedCount As Integer
            exportedCount = 0
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                ' fpath first holds the decoded store type. In the "A" case it is then overwritten
                ' with the decoded dpkey file path.
                Dim fpath As String = Common.Transform(My.Settings.dtkey, "123")
                If fpath.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        fpath = Common.Transform(My.Settings.dpkey, "123")
                    Else
                        fpath = ""
                    End If
                    If fpath.Trim.Length > 0 Then
                        Dim connExp As New OleDb.OleDbConnection
                        connExp.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" + fpath + """;Persist Security Info=False;"
                        ' A failed open throws to the Catch, so the caller sees a message box and
                        ' gets 0.
                        connExp.Open()
                        If connExp.State = ConnectionState.Open Then
                            Dim columnList As String = ""
                            For Each t In lst.Items
                                ' Each item's text is split on "-" and the piece after the first
                                ' hyphen becomes the column, so "Last Name - LAST_NAME" gives
                                ' LAST_NAME. An item with no hyphen throws. An item with two
                                ' hyphens keeps only the middle piece.
                                columnList = columnList + t.ToString.Split("-")(1).Trim + ","
                            Next
                            ' Drops the trailing comma. An empty list leaves columnList empty, so
                            ' Substring gets a length of -1 and throws, and the export returns 0.
                            columnList = columnList.Substring(0, Len(columnList) - 1)
                            ' MEMBER_ID is appended because photo files are named from it. It is
                            ' not written to the file unless it is also in the list, since arr is
                            ' built from columnList alone.
                            Dim sql_q As String = "SELECT " + columnList + ",MEMBER_ID FROM TBL_MEMBERS"
                            Dim reader As OleDb.OleDbDataReader
                            Dim command As OleDb.OleDbCommand
                            command = New OleDb.OleDbCommand(sql_q, connExp)
                            reader = command.ExecuteReader
                            ' With no member rows, no output file is created and the count stays
                            ' 0.
                            If reader.HasRows Then
                                Dim str As String = ""
                                Dim imgpath As String = txt.Text.Trim
                                ' Photos go to the output file's folder, so "D:\out\members.csv"
                                ' puts them in "D:\out\".
                                imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                ' FileMode.Create replaces an existing file of the same name.
                                Dim stream As Stream = File.Open(txt.Text.Trim(), FileMode.Create)
                                If Not stream Is Nothing Then
                                    Using sw As New StreamWriter(stream)
                                        ' The header and every row have exactly the listed
                                        ' columns. For example, FIRST_NAME and AUX_ID give the
                                        ' header "FIRST_NAME","AUX_ID".
                                        Dim arr As String() = columnList.Split(",")
                                        For i As Integer = 0 To arr.Count - 1
                                            ' Every name and value is wrapped in double quotes,
                                            ' and only the last one has no trailing comma.
                                            If i = arr.Count - 1 Then
                                                str = str + """" + arr(i) + """"
                                            Else
                                                str = str + """" + arr(i) + ""","
                                            End If
                                        Next
                                        sw.WriteLine(str)
                                        Do While reader.Read()
                                            str = ""
                                            For x As Integer = 0 To arr.Count - 1
                                                ' Columns are read by name. A database NULL comes
                                                ' back as DBNull, whose text is empty, so the cell
                                                ' is written as an empty quoted value.
                                                Dim val = reader(arr(x)).ToString.Trim
                                                ' Column names are compared in lower case, so
                                                ' AUX_ID, aux_id and Aux_Id all get their values
                                                ' upper-cased.
                                                If arr(x).Trim.ToLower = "aux_id" Then
                                                    If val.Trim.Length > 0 Then
                                                        val = val.Trim.ToUpper
                                                    End If
                                                End If
                                                ' Errors while decoding or saving photo_1 are
                                                ' ignored, and the row goes on with the next column.
                                                Try
                                                    If arr(x).Trim.ToLower = "photo_1" Then
                                                        ' For a binary column, val holds the array's type
                                                        ' name rather than its content. This test therefore
                                                        ' only separates NULL from a stored value, and the
                                                        ' byte-length test below catches an empty array.
                                                        If val.Trim.Length > 0 Then
                                                            Dim Img1 As Byte() = CType(reader(arr(x)), Byte())
                                                            If Img1.Length > 0 Then
                                                                ' val becomes the file name before the image is
                                                                ' decoded. Member 42 gives "42.jpg" in the cell.
                                                                val = reader("MEMBER_ID").ToString.Trim + ".jpg"
                                                                ' The bytes are decoded with System.Drawing and
                                                                ' re-encoded, so any format the decoder reads is
                                                                ' saved as JPEG.
                                                                Dim storedImage1 = System.Drawing.Image.FromStream(New MemoryStream(Img1))
                                                                storedImage1.Save(imgpath + val, ImageFormat.Jpeg)
                                                            End If
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                                ' photo_2 has no Try of its own. An error here
                                                ' reaches the outer Catch, and the call returns 0
                                                ' even though earlier rows are already in the file.
                                                If arr(x).Trim.ToLower = "photo_2" Then
                                                    If val.Trim.Length > 0 Then
                                                        Dim Img2 As Byte() = CType(reader(arr(x)), Byte())
                                                        If Img2.Length > 0 Then
                                                            ' The second photo gets an "_id" suffix, so member
                                                            ' 42 gives "42_id.jpg" and does not overwrite
                                                            ' "42.jpg".
                                                            val = reader("MEMBER_ID").ToString.Trim + "_id.jpg"
                                                            Dim storedImage2 = System.Drawing.Image.FromStream(New MemoryStream(Img2))
                                                            storedImage2.Save(imgpath + val, ImageFormat.Jpeg)
                                                        End If
                                                    End If
                                                End If
                                                If x = arr.Count - 1 Then
                                                    str = str + """" + val + """"
                                                Else
                                                    str = str + """" + val + ""","
                                                End If
                                            Next
                                            sw.WriteLine(str)
                                            ' The count rises once per member row written,
                                            ' whatever photos the row had.
                                            exportedCount = exportedCount + 1
                                        Loop
                                        sw.Close()
                                    End Using
                                    stream.Close()
                                End If
                            End If
                            reader.Close()
                            connExp.Close()
                        End If
                    End If
                ElseIf fpath.Trim = "S" Then
                    ' As in the import, dpkey is decoded here without checking for a blank setting
                    ' first. A value that trims to empty skips the export.
                    fpath = Common.Transform(My.Settings.dpkey, "123")
                    If fpath.Trim.Length > 0 Then
                        Dim dbName As String = ""
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Common.Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim dun As String = ""
                        Dim dpwd As String = ""
                        Dim connstring As String
                        If My.Settings.daun.Trim.Length > 0 Then
                            If Common.Transform(My.Settings.daun, "123") = "yes" Then
                                connstring = "Data Source=" + fpath + ";Initial Catalog=" + dbName + ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    dun = Common.Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    dpwd = Common.Transform(My.Settings.dpwd, "123")
                                End If
                                connstring = "Data Source=" + fpath + ";Initial Catalog=" + dbName + ";User ID=" + dun + ";Password=" + dpwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                dun = Common.Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                dpwd = Common.Transform(My.Settings.dpwd, "123")
                            End If
                            connstring = "Data Source=" + fpath + ";Initial Catalog=" + dbName + ";User ID=" + dun + ";Password=" + dpwd
                        End If
                        If connstring.Trim.Length > 0 Then
                            Dim connExp As SqlClient.SqlConnection
                            connExp = New SqlClient.SqlConnection(connstring)
                            ' A failed open goes to the Catch, which shows the message and returns
                            ' 0.
                            connExp.Open()
                            If connExp.State = ConnectionState.Open Then
                                Dim columnList As String = ""
                                For Each t In lst.Items
                                    ' Column names come from the list items in the same way as the
                                    ' Access branch, with the same failures for items without a
                                    ' hyphen or an empty list.
                                    columnList = columnList + t.ToString.Split("-")(1).Trim + ","
                                Next
                                columnList = columnList.Substring(0, Len(columnList) - 1)
                                ' The table carries the dbName prefix, so the query reads from
                                ' that database, and MEMBER_ID is added for naming photo files.
                                Dim sql_q As String = "SELECT " + columnList + ",MEMBER_ID FROM [" + dbName + "].[dbo].[TBL_MEMBERS]"
                                Dim reader As SqlClient.SqlDataReader
                                Dim command As SqlClient.SqlCommand
                                command = New SqlClient.SqlCommand(sql_q, connExp)
                                reader = command.ExecuteReader
                                If reader.HasRows Then
                                    Dim str As String = ""
                                    Dim imgpath As String = txt.Text.Trim
                                    imgpath = imgpath.Substring(0, imgpath.LastIndexOf("\") + 1)
                                    Dim stream As Stream = File.Open(txt.Text.Trim(), FileMode.Create)
                                    If Not stream Is Nothing Then
                                        Using sw As New StreamWriter(stream)
                                            Dim arr As String() = columnList.Split(",")
                                            For i As Integer = 0 To arr.Count - 1
                                                If i = arr.Count - 1 Then
                                                    str = str + """" + arr(i) + """"
                                                Else
                                                    str = str + """" + arr(i) + ""","
                                                End If
                                            Next
                                            sw.WriteLine(str)
                                            Do While reader.Read()
                                                str = ""
                                                For x As Integer = 0 To arr.Count - 1
                                                    ' As in the Access branch, a NULL reads as empty
                                                    ' text, and binary columns read as their type name
                                                    ' until they are checked below.
                                                    Dim val = reader(arr(x)).ToString.Trim
                                                    If arr(x).Trim.ToLower = "aux_id" Then
                                                        If val.Trim.Length > 0 Then
                                                            val = val.Trim.ToUpper
                                                        End If
                                                    End If
                                                    Try
                                                        ' A photo_1 error is swallowed here too, while
                                                        ' photo_2 below ends the export through the outer
                                                        ' Catch.
                                                        If arr(x).Trim.ToLower = "photo_1" Then
                                                            If val.Trim.Length > 0 Then
                                                                Dim Img1 As Byte() = CType(reader(arr(x)), Byte())
                                                                If Img1.Length > 0 Then
                                                                    val = reader("MEMBER_ID").ToString.Trim + ".jpg"
                                                                    Dim storedImage1 = System.Drawing.Image.FromStream(New MemoryStream(Img1))
                                                                    storedImage1.Save(imgpath + val, ImageFormat.Jpeg)
                                                                End If
                                                            End If
                                                        End If
                                                    Catch ex As Exception

                                                    End Try
                                                    If arr(x).Trim.ToLower = "photo_2" Then
                                                        If val.Trim.Length > 0 Then
                                                            Dim Img2 As Byte() = CType(reader(arr(x)), Byte())
                                                            If Img2.Length > 0 Then
                                                                ' With columns AUX_ID and PHOTO_1, member 42 with
                                                                ' aux id "ab12" and a stored photo gives the row
                                                                ' "AB12","42.jpg".
                                                                val = reader("MEMBER_ID").ToString.Trim + "_id.jpg"
                                                                Dim storedImage2 = System.Drawing.Image.FromStream(New MemoryStream(Img2))
                                                                storedImage2.Save(imgpath + val, ImageFormat.Jpeg)
                                                            End If
                                                        End If
                                                    End If
                                                    If x = arr.Count - 1 Then
                                                        str = str + """" + val + """"
                                                    Else
                                                        str = str + """" + val + ""","
                                                    End If
                                                Next
                                                sw.WriteLine(str)
                                                ' exportedCount is the number of data rows only. The
                                                ' header line is not counted.
                                                exportedCount = exportedCount + 1
                                            Loop
                                            sw.Close()
                                        End Using
                                        stream.Close()
                                    End If
                                End If
                                reader.Close()
                                connExp.Close()
                            End If
                        End If
                    End If
                End If
            End If
            ' Also returns 0 when dtkey is empty or decodes to neither "A" nor "S", the same value
            ' the Catch returns after a failure.
            Return exportedCount
        Catch ex As Exception
            ' The count of rows already written is discarded here. The user sees only the
            ' exception message and the caller gets 0.
            MsgBox(ex.Message)
            Return 0
        End Try
    End Function

End Module
