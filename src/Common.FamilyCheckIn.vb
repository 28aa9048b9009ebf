' Records a check-in visit for the member whose ID is in TextBox14's Tag. It writes to either an
' OLE DB file database or a SQL Server database, depending on decoded settings. The backend and
' every connection detail come from My.Settings values passed through Transform with the same
' second argument. In either backend a row with status IN is inserted into TBL_VISIT_HISTORY_A.
' Only when that insert reports an affected row is the member's LAST_VISIT_DATE in TBL_MEMBERS
' updated. The function returns True only after a successful insert, and False for every other
' outcome, including an exception.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Partial Module Common


    Public Function FamilyCheckIn(frm As Main) As Boolean
        Try
            ' Starting at False means every branch that does nothing (an unrecognised mode, a
            ' blank path or a blank server) returns False.
            FamilyCheckIn = False
            If Not String.IsNullOrEmpty(My.Settings.dtkey) Then
                Dim dbKey As String = Transform(My.Settings.dtkey, "123")
                ' A decoded dtkey of "A" selects an OLE DB file whose path comes from dpkey, and
                ' "S" selects SQL Server; any other value falls through and returns False.
                If dbKey.Trim = "A" Then
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dbKey = Transform(My.Settings.dpkey, "123")
                    Else
                        dbKey = ""
                    End If
                    ' A blank dpkey leaves dbKey empty, so no connection is attempted and the
                    ' result stays False.
                    If dbKey.Trim.Length > 0 Then
                        Dim DBCon As OleDbConnection
                        DBCon = New OleDbConnection
                        Using DBCon
                        ' The path is wrapped in double quotes with Chr(34) so that spaces or
                        ' semicolons in it stay inside the Data Source value.
                        DBCon.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dbKey & Chr(34) & ";Persist Security Info=False;"
                        DBCon.Open()

                        Dim visitStatus As String = "IN"
                        If DBCon.State = ConnectionState.Open Then

                            ' OLE DB binds ? placeholders by position, not by name, so the
                            ' AddWithValue calls below must stay in column order. VISIT_OUT is a
                            ' literal empty string and takes no parameter, so seven values fill
                            ' seven placeholders.
                            Dim cmd As New OleDbCommand("Insert Into TBL_VISIT_HISTORY_A (MEMBER_ID,CUSTOM_1,CUSTOM_2,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS,LOGIN) Values(?,?,?,?,'',?,?,?)", DBCon)
                            ' A Tag of Nothing throws here, and the Catch then returns False.
                            cmd.Parameters.AddWithValue("@MemberId", frm.TextBox14.Tag.ToString.Trim)
                            cmd.Parameters.AddWithValue("@Custom1", frm.ComboBox3.Text.Trim)
                            cmd.Parameters.AddWithValue("@Custom2", frm.ComboBox4.Text.Trim)
                            ' The check-in time is stored as text in the current culture's format,
                            ' not as a typed date.
                            cmd.Parameters.AddWithValue("@VisitIn", DateTime.Now.ToString)
                            cmd.Parameters.AddWithValue("@VisitNote", oNotes.Trim)
                            cmd.Parameters.AddWithValue("@VisitStatus", visitStatus)
                            ' If(wname, "") sends an empty string when wname is Nothing.
                            cmd.Parameters.AddWithValue("@Login", If(wname, ""))

                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            If rowsAffected > 0 Then
                                ' True is set before the member update runs. If that update
                                ' throws, the Catch turns the result back to False, although the
                                ' visit row is already inserted.
                                FamilyCheckIn = True
                                Dim cmd4 As New OleDbCommand("Update TBL_MEMBERS Set LAST_VISIT_DATE= ? Where MEMBER_ID= ?", DBCon)
                                ' Date.Today carries midnight as its time, so only the day is
                                ' recorded, again as culture-formatted text.
                                cmd4.Parameters.AddWithValue("@LastVisitDate", Date.Today.ToString)
                                ' The parameters are added date first, then member ID, matching
                                ' the order of the two ? marks.
                                cmd4.Parameters.AddWithValue("@MemberId", frm.TextBox14.Tag.ToString.Trim)
                                cmd4.ExecuteNonQuery()
                            End If
                            DBCon.Close()
                        End If
                        End Using
                    Else

                    End If

                ElseIf dbKey.Trim = "S" Then
                    dbKey = Transform(My.Settings.dpkey, "123")
                    If dbKey.Trim.Length > 0 Then
                        Dim Constr As String
                        Dim sqlcon As SqlConnection

                        Dim dbName As String = ""
                        ' dsvr supplies the catalog; when dsvr is blank, the Initial Catalog is
                        ' empty.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            dbName = Transform(My.Settings.dsvr, "123")
                        Else
                            dbName = ""
                        End If
                        Dim usr As String = ""
                        Dim pwd As String = ""
                        ' Integrated security is used only when daun is set and decodes to exactly
                        ' "yes". Otherwise, including when daun is blank, the user and password
                        ' come from dun and dpwd, each left empty if its setting is blank.
                        If My.Settings.daun.Trim().Length > 0 Then
                            If Transform(My.Settings.daun, "123") = "yes" Then
                                Constr = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";Integrated Security=SSPI"
                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    usr = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    pwd = Transform(My.Settings.dpwd, "123")
                                End If
                                Constr = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                            End If
                        Else
                            If My.Settings.dun.Trim.Length > 0 Then
                                usr = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                pwd = Transform(My.Settings.dpwd, "123")
                            End If
                            Constr = "Data Source=" & dbKey & ";Initial Catalog=" & dbName & ";User ID=" & usr & ";Password=" & pwd
                        End If
                        Dim visitStatus As String = "IN"


                        If Constr.Trim.Length > 0 Then
                            sqlcon = New SqlConnection(Constr)
                            Using sqlcon
                            sqlcon.Open()
                            If sqlcon.State = ConnectionState.Open Then

                                ' dbName is both the Initial Catalog and the database prefix of this
                                ' insert. The update below names no database and relies on Initial
                                ' Catalog.
                                Dim cmd As New SqlCommand("Insert Into [" & dbName & "].[dbo].[TBL_VISIT_HISTORY_A] (MEMBER_ID,CUSTOM_1,CUSTOM_2,VISIT_IN,VISIT_OUT,VISIT_NOTE,VISIT_STATUS,LOGIN) Values(@MemberId,@Custom1,@Custom2,@VisitIn,'',@VisitNote,@VisitStatus,@Login)", sqlcon)
                                ' SqlClient binds by name, so these values match the @ names in
                                ' the statement rather than relying on their order.
                                cmd.Parameters.AddWithValue("@MemberId", frm.TextBox14.Tag.ToString.Trim)
                                cmd.Parameters.AddWithValue("@Custom1", frm.ComboBox3.Text.Trim)
                                cmd.Parameters.AddWithValue("@Custom2", frm.ComboBox4.Text.Trim)
                                cmd.Parameters.AddWithValue("@VisitIn", DateTime.Now.ToString)
                                cmd.Parameters.AddWithValue("@VisitNote", oNotes.Trim)
                                cmd.Parameters.AddWithValue("@VisitStatus", visitStatus)
                                cmd.Parameters.AddWithValue("@Login", If(wname, ""))

                                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()

                                If rowsAffected > 0 Then
                                    FamilyCheckIn = True

                                    Dim cmd4 As New SqlCommand("Update TBL_MEMBERS Set LAST_VISIT_DATE= @LastVisitDate Where MEMBER_ID= @MemberId", sqlcon)
                                    cmd4.Parameters.AddWithValue("@LastVisitDate", Date.Today.ToString)
                                    cmd4.Parameters.AddWithValue("@MemberId", frm.TextBox14.Tag.ToString.Trim)
                                    cmd4.ExecuteNonQuery()
                                End If
                                sqlcon.Close()
                            End If
                            End Using
                        End If
                    Else

                    End If
                End If
            End If
        Catch
            ' Any exception, whether from decoding, connecting or either command, ends here with
            ' False.
            FamilyCheckIn = False
        End Try
    End Function


End Module
