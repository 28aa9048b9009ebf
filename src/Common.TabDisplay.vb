' Shows or hides the tracking tabs and the tracking-type choices on the main form, based on
' per-station display flags stored in either an Access file or a SQL Server database. A stored
' setting picks the back end, and the other stored settings supply the connection details; each
' setting is passed through Transform before use. Both branches run the same query shape and the
' same UI logic. On the first call that finds rows, every tab in TabControl2 is moved into the
' shared colRemovedTabs collection, and later calls rebuild the visible set from it. The onceflag
' and tracktabFlag module fields carry state between calls.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Microsoft
Imports DYMO.Label.Framework
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

Imports iTextSharp.tool.xml
Imports iTextSharp.tool.xml.html
Imports iTextSharp.tool.xml.pipeline.html
Imports iTextSharp.tool.xml.pipeline.css
Imports Newtonsoft.Json
Imports System.Net.Mime
Imports DirectShowLib
Imports System.Linq
Imports ZXing.Presentation
Imports System.Xml.Serialization

Partial Module Common

    ''' <summary>
    ''' The tabs in obj.TabControl2 are rebuilt only when the query returns at least one row for
    ''' this station; with no rows, they stay as the previous call left them. Any exception, whether
    ''' from the connection, the query or a conversion, ends the method with no message. Controls
    ''' already changed by then keep their new state.
    ''' </summary>
    Public Sub AdjustTabDisplay(obj As Main)
        Try
            ' With no dtkey setting stored, neither back end is chosen and the form is not
            ' touched.
            If String.IsNullOrEmpty(My.Settings.dtkey) = False Then
                ' The decoded value selects the branch. "A" means an Access file and "S" means SQL
                ' Server; any other value does nothing.
                Dim KeyType As String = Transform(My.Settings.dtkey, "123")
                If KeyType.Trim = "A" Then
                    Dim dpath As String = ""
                    ' An empty dpkey gives an empty path, and the following check then skips the
                    ' Access branch.
                    If My.Settings.dpkey.Trim.Length > 0 Then
                        dpath = Transform(My.Settings.dpkey, "123")
                    Else
                        dpath = ""
                    End If
                    If dpath.Trim.Length > 0 Then
                        Dim accessConnection As OleDbConnection
                        accessConnection = New OleDbConnection
                        ' The Using block disposes the connection even when Open or the query
                        ' throws into the outer Catch.
                        Using accessConnection
                        ' The path is wrapped in double quotes (Chr(34)) so a file path that
                        ' contains spaces or semicolons stays one Data Source value.
                        accessConnection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Chr(34) & dpath & Chr(34) & ";Persist Security Info=False;"
                        accessConnection.Open()
                        Dim dStatus As String = ""
                        If accessConnection.State = ConnectionState.Open Then
                            ' An empty wname setting falls back to the station name "Admin".
                            Dim stationName As String = "Admin"
                            If wname.Trim.Length > 0 Then
                                stationName = wname
                            End If
                            ' ALIKE makes Access treat % as a wildcard in every SQL mode, so the
                            ' pattern built below works. CONTACT, VEHICLE, MISC and OTHER come
                            ' from TBL_TRACK_DISPLAY; FAMILY, SCHEDULE, PASSES, ACTIVITY,
                            ' VIOLATION and EVENTTRACK come from the left-joined
                            ' TBL_TRACK_DISPLAY_SM row with the same WNAME.
                            Dim wQry As String = "SELECT TBL_TRACK_DISPLAY.ID AS ID,TBL_TRACK_DISPLAY_SM.ID AS ID2,TBL_TRACK_DISPLAY.WNAME, TBL_TRACK_DISPLAY_SM.FAMILY, TBL_TRACK_DISPLAY_SM.EVENTTRACK, TBL_TRACK_DISPLAY_SM.SCHEDULE, TBL_TRACK_DISPLAY_SM.ACTIVITY, TBL_TRACK_DISPLAY_SM.VIOLATION, TBL_TRACK_DISPLAY_SM.PASSES, TBL_TRACK_DISPLAY_SM.ASSET, TBL_TRACK_DISPLAY_SM.RETAIL, TBL_TRACK_DISPLAY.CONTACT, TBL_TRACK_DISPLAY.VEHICLE, TBL_TRACK_DISPLAY.MISC, TBL_TRACK_DISPLAY.OTHER, TBL_TRACK_DISPLAY.PRINT, TBL_TRACK_DISPLAY.OVERRIDE, TBL_TRACK_DISPLAY.HELP, TBL_TRACK_DISPLAY.AUX_ID, TBL_TRACK_DISPLAY.PROFILE FROM TBL_TRACK_DISPLAY LEFT JOIN TBL_TRACK_DISPLAY_SM ON TBL_TRACK_DISPLAY.[WNAME] = TBL_TRACK_DISPLAY_SM.[WNAME] WHERE TBL_TRACK_DISPLAY.WNAME ALIKE ?"
                            Dim command As OleDbCommand = New OleDbCommand(wQry, accessConnection)
                            ' OleDb binds parameters by position, so the "?" name only fills the
                            ' slot. The trailing % lets "Lobby" also match "Lobby2" and
                            ' "LobbyZBYCK1"; the exact-name check inside the loop then drops rows
                            ' such as "Lobby2".
                            command.Parameters.AddWithValue("?", stationName & "%")
                            Dim dReader As OleDbDataReader
                            dReader = command.ExecuteReader()
                            ' The tab reset happens only when rows exist, so an unknown station
                            ' never loses its tabs.
                            If (dReader.HasRows) Then
                                ' The flag is cleared once, before the loop. After any row sets it
                                ' to True it stays True, even for later rows.
                                tracktabFlag = False
                                ' onceflag is 0 only before the first reset, so the original tabs
                                ' are captured into colRemovedTabs once, in designer order and
                                ' keyed by tab name. Later calls only clear the control, because
                                ' capturing again would add the same tabs a second time.
                                If onceflag = 0 Then
                                    onceflag = 1
                                    ' ToList takes a snapshot of the pages, because removing pages
                                    ' while enumerating TabPages directly would change the
                                    ' collection during the loop.
                                    For Each tb As TabPage In obj.TabControl2.TabPages.Cast(Of TabPage).ToList()
                                        colRemovedTabs.Add(tb, tb.Name)
                                        obj.TabControl2.Controls.Remove(tb)
                                    Next
                                Else
                                    ' The tabs already stored in colRemovedTabs remain the source
                                    ' for the adds below; only the control is emptied here.
                                    For Each tb As TabPage In obj.TabControl2.TabPages.Cast(Of TabPage).ToList()
                                        obj.TabControl2.Controls.Remove(tb)
                                    Next
                                End If
                                ' Each matching row can only add tabs. So with several rows for
                                ' the same station, the visible tabs are the union over all rows,
                                ' while the combo box and visibility settings come from the last
                                ' matching row.
                                Do While dReader.Read
                                    Dim wname2 As String
                                    wname2 = Convert.ToString(dReader("WNAME"))
                                    ' WNAME is split on the literal "ZBYCK". For example,
                                    ' "LobbyZBYCK2" gives {"Lobby", "2"}, while plain "Lobby"
                                    ' gives {"Lobby"}. This local wname array hides the
                                    ' module-level wname string inside the loop.
                                    Dim wname() As String = wname2.Split(New String() {"ZBYCK"}, StringSplitOptions.None)
                                    ' Only rows whose base name equals the station name exactly
                                    ' take part, after trimming both sides.
                                    If wname(0).Trim = stationName.Trim Then
                                        Dim wcount As Integer = 0
                                        ' A numeric suffix is read only when there is exactly one
                                        ' separator. A non-numeric suffix makes Convert.ToInt32
                                        ' throw, which ends the method in the Catch.
                                        If wname.Count = 2 Then
                                            wcount = Convert.ToInt32(wname(1))
                                        End If
                                        ' Only a base row with no suffix, or a suffix of 0,
                                        ' restores the tab stored at position 1. For example,
                                        ' "LobbyZBYCK2" gives wcount 2, so that tab is skipped.
                                        If wcount = 0 Then
                                            tracktabFlag = True
                                            ' Positions 1 to 8 of colRemovedTabs are read in the
                                            ' order the tabs were captured on the first call. The
                                            ' Contains check stops a second matching row from
                                            ' adding the same page twice.
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(1)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(1))
                                            End If
                                        End If
                                        ' A False flag means the tab is shown. CONTACT maps to the
                                        ' tab stored at position 2, VEHICLE to 3, MISC to 4 and
                                        ' OTHER to 5.
                                        If Convert.ToBoolean(dReader("CONTACT")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(2)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(2))
                                            End If
                                        End If
                                        If Convert.ToBoolean(dReader("VEHICLE")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(3)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(3))
                                            End If
                                        End If
                                        If Convert.ToBoolean(dReader("MISC")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(4)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(4))
                                            End If
                                        End If
                                        If Convert.ToBoolean(dReader("OTHER")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(5)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(5))
                                            End If
                                        End If
                                        ' FAMILY, SCHEDULE and PASSES map to the tabs stored at
                                        ' positions 6, 7 and 8. These values come from the joined
                                        ' TBL_TRACK_DISPLAY_SM row.
                                        If Convert.ToBoolean(dReader("FAMILY")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(6)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(6))
                                            End If
                                        End If
                                        If Convert.ToBoolean(dReader("SCHEDULE")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(7)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(7))
                                            End If
                                        End If
                                        If Convert.ToBoolean(dReader("PASSES")) = False Then
                                            tracktabFlag = True
                                            If obj.TabControl2.Contains(colRemovedTabs.Item(8)) = False Then
                                                obj.TabControl2.TabPages.Add(colRemovedTabs.Item(8))
                                            End If
                                        End If
                                        ' The whole tab control is hidden when this station has no
                                        ' tab turned on, which means the suffix was non-zero and
                                        ' every flag was True.
                                        If tracktabFlag = True Then
                                            obj.TabControl2.Visible = True
                                        Else
                                            obj.TabControl2.Visible = False
                                        End If


                                        ' The list of tracking types is rebuilt from empty for
                                        ' each matching row, and the five group boxes are hidden
                                        ' until a type is chosen elsewhere.
                                        obj.ComboBox35.Items.Clear()
                                        obj.GroupBox17.Visible = False
                                        obj.GroupBox18.Visible = False
                                        obj.GroupBox19.Visible = False
                                        obj.GroupBox20.Visible = False
                                        obj.GroupBox21.Visible = False
                                        ' A False flag adds the matching entry. The entries are
                                        ' added in a fixed order: Attendance/Activity, then
                                        ' Violation, then Event/Course.
                                        If Convert.ToBoolean(dReader("ACTIVITY")) = False Then
                                            obj.ComboBox35.Items.Add("Attendance/Activity")
                                        End If
                                        If Convert.ToBoolean(dReader("VIOLATION")) = False Then
                                            obj.ComboBox35.Items.Add("Violation")
                                        End If
                                        If Convert.ToBoolean(dReader("EVENTTRACK")) = False Then
                                            obj.ComboBox35.Items.Add("Event/Course")
                                        End If
                                        ' The combo box is hidden when no tracking type is turned
                                        ' on for the station.
                                        If obj.ComboBox35.Items.Count > 0 Then
                                            obj.ComboBox35.Visible = True
                                        Else
                                            obj.ComboBox35.Visible = False
                                        End If

                                    End If

                                Loop
                            End If
                            ' The reader is closed explicitly because it is not inside a Using
                            ' block; the connection is disposed by its Using block anyway.
                            dReader.Close()
                            accessConnection.Close()
                        End If
                        End Using
                    End If
                ElseIf KeyType.Trim = "S" Then
                    ' Unlike the Access branch, dpkey is passed to Transform here without an
                    ' emptiness check. The result is used as the SQL Server Data Source.
                    Dim dpath As String = Transform(My.Settings.dpkey, "123")
                    If dpath.Trim.Length > 0 Then
                        Dim svrname As String = ""
                        ' The decoded dsvr value becomes the Initial Catalog and is also the
                        ' database name placed in the query.
                        If My.Settings.dsvr.Trim.Length > 0 Then
                            svrname = Transform(My.Settings.dsvr, "123")
                        Else
                            svrname = ""
                        End If

                        Dim UName As String = ""
                        Dim UPwd As String = ""

                        Dim SQLConString As String = ""
                        ' A daun setting that decodes to exactly "yes" selects Windows
                        ' authentication. Any other value, or an empty setting, builds a SQL login
                        ' from dun and dpwd.
                        If My.Settings.daun.Trim.Length > 0 Then
                            Dim authentication = Transform(My.Settings.daun, "123")
                            If authentication = "yes" Then
                                SQLConString = "Data Source=" & dpath & ";Initial Catalog=" & svrname & ";Integrated Security=SSPI"

                            Else
                                If My.Settings.dun.Trim.Length > 0 Then
                                    UName = Transform(My.Settings.dun, "123")
                                End If
                                If My.Settings.dpwd.Trim.Length > 0 Then
                                    UPwd = Transform(My.Settings.dpwd, "123")
                                End If

                                ' An empty dun or dpwd setting leaves the User ID or Password
                                ' empty in the string instead of leaving the key out.
                                SQLConString = "Data Source=" & dpath & ";Initial Catalog=" & svrname & ";User ID=" & UName & ";Password=" & UPwd

                            End If
                        Else
                            ' With no daun setting, the SQL login string is built the same way as
                            ' the non-"yes" case.
                            If My.Settings.dun.Trim.Length > 0 Then
                                UName = Transform(My.Settings.dun, "123")
                            End If
                            If My.Settings.dpwd.Trim.Length > 0 Then
                                UPwd = Transform(My.Settings.dpwd, "123")
                            End If
                            SQLConString = "Data Source=" & dpath & ";Initial Catalog=" & svrname & ";User ID=" & UName & ";Password=" & UPwd
                        End If

                        ' Every path above assigns a non-empty string, so this check passes
                        ' whenever this branch is reached.
                        If SQLConString.Trim.Length > 0 Then
                            Dim serverConnection As SqlConnection
                            serverConnection = New SqlConnection(SQLConString)
                            Using serverConnection
                            serverConnection.Open()
                            Dim dStatus As String = ""
                            ' From here, the station lookup, tab reset and per-row logic repeat
                            ' the Access branch step for step. A change to one branch needs the
                            ' same change in the other.
                            If serverConnection.State = ConnectionState.Open Then
                                Dim stationName As String = "Admin"
                                If wname.Trim.Length > 0 Then
                                    stationName = wname
                                End If
                                ' If maps a Nothing catalog name to "", and doubling ] escapes it
                                ' inside the [ ] identifier quotes. For example, "db]x" becomes
                                ' "db]]x", so the name cannot close the bracket early.
                                Dim dbIdent As String = If(svrname, "").Replace("]", "]]")
                                ' The database name cannot be passed as a parameter, so it is
                                ' placed into the text as an escaped identifier. The print column
                                ' is named PRINT_B here, where the Access query uses PRINT.
                                Dim wQry As String = "SELECT A.ID AS ID,B.ID AS ID2,A.WNAME, B.FAMILY, B.EVENTTRACK, B.SCHEDULE, B.ACTIVITY, B.VIOLATION, B.PASSES, B.ASSET, B.RETAIL, A.CONTACT, A.VEHICLE, A.MISC, A.OTHER, A.PRINT_B, A.OVERRIDE, A.HELP, A.AUX_ID, A.PROFILE FROM [" & dbIdent & "].[dbo].[TBL_TRACK_DISPLAY] A LEFT JOIN [" & dbIdent & "].[dbo].[TBL_TRACK_DISPLAY_SM] B ON A.[WNAME] = B.[WNAME] WHERE A.WNAME LIKE @wname"
                                Dim command As SqlCommand = New SqlCommand(wQry, serverConnection)
                                ' SqlClient binds by name, so "@wname" must match the placeholder
                                ' in the query. As with Access, the trailing % widens the match
                                ' and the loop narrows it again.
                                command.Parameters.AddWithValue("@wname", stationName & "%")
                                Dim dReader As SqlDataReader
                                dReader = command.ExecuteReader()
                                ' A station with no rows leaves the current tabs in place, as in
                                ' the Access branch.
                                If (dReader.HasRows) Then
                                    tracktabFlag = False
                                    ' The first reset on either back end sets onceflag, so
                                    ' switching back ends between calls does not capture the tabs
                                    ' again.
                                    If onceflag = 0 Then
                                        onceflag = 1
                                        For Each tb As TabPage In obj.TabControl2.TabPages.Cast(Of TabPage).ToList()
                                            colRemovedTabs.Add(tb, tb.Name)
                                            obj.TabControl2.Controls.Remove(tb)
                                        Next
                                    Else
                                        For Each tb As TabPage In obj.TabControl2.TabPages.Cast(Of TabPage).ToList()
                                            obj.TabControl2.Controls.Remove(tb)
                                        Next
                                    End If
                                    ' As in the Access branch, tabs accumulate over all matching
                                    ' rows, and the combo box reflects the last one.
                                    Do While dReader.Read
                                        Dim wname2 As String
                                        wname2 = Convert.ToString(dReader("WNAME"))
                                        Dim wname() As String = wname2.Split(New String() {"ZBYCK"}, StringSplitOptions.None)
                                        ' Rows matched only through the % wildcard, such as
                                        ' "Lobby2" for station "Lobby", are skipped here.
                                        If wname(0).Trim = stationName.Trim Then
                                            Dim wcount As Integer = 0
                                            If wname.Count = 2 Then
                                                wcount = Convert.ToInt32(wname(1))
                                            End If
                                            ' A suffix of 0 or no suffix restores the tab stored
                                            ' at position 1; "LobbyZBYCK3" does not.
                                            If wcount = 0 Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(1)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(1))
                                                End If
                                            End If
                                            ' The tabs stored at positions 2 to 8 follow the same
                                            ' mapping as the Access branch: CONTACT, VEHICLE,
                                            ' MISC, OTHER, FAMILY, SCHEDULE and PASSES, each shown
                                            ' when its flag is False.
                                            If Convert.ToBoolean(dReader("CONTACT")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(2)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(2))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("VEHICLE")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(3)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(3))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("MISC")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(4)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(4))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("OTHER")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(5)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(5))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("FAMILY")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(6)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(6))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("SCHEDULE")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(7)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(7))
                                                End If
                                            End If
                                            If Convert.ToBoolean(dReader("PASSES")) = False Then
                                                tracktabFlag = True
                                                If obj.TabControl2.Contains(colRemovedTabs.Item(8)) = False Then
                                                    obj.TabControl2.TabPages.Add(colRemovedTabs.Item(8))
                                                End If
                                            End If
                                            ' tracktabFlag is only ever set to True inside the
                                            ' loop, so the control becomes visible as soon as any
                                            ' matching row turns on a tab.
                                            If tracktabFlag = True Then
                                                obj.TabControl2.Visible = True
                                            Else
                                                obj.TabControl2.Visible = False
                                            End If


                                            ' The tracking-type list is reset and the five group
                                            ' boxes are hidden on each matching row.
                                            obj.ComboBox35.Items.Clear()
                                            obj.GroupBox17.Visible = False
                                            obj.GroupBox18.Visible = False
                                            obj.GroupBox19.Visible = False
                                            obj.GroupBox20.Visible = False
                                            obj.GroupBox21.Visible = False
                                            ' The False-means-shown rule and the entry order match
                                            ' the Access branch, so the combo box items are the
                                            ' same on either back end.
                                            If Convert.ToBoolean(dReader("ACTIVITY")) = False Then
                                                obj.ComboBox35.Items.Add("Attendance/Activity")
                                            End If
                                            If Convert.ToBoolean(dReader("VIOLATION")) = False Then
                                                obj.ComboBox35.Items.Add("Violation")
                                            End If
                                            If Convert.ToBoolean(dReader("EVENTTRACK")) = False Then
                                                obj.ComboBox35.Items.Add("Event/Course")
                                            End If
                                            ' With none of ACTIVITY, VIOLATION or EVENTTRACK
                                            ' turned on, the combo box stays hidden.
                                            If obj.ComboBox35.Items.Count > 0 Then
                                                obj.ComboBox35.Visible = True
                                            Else
                                                obj.ComboBox35.Visible = False
                                            End If

                                        End If

                                    Loop
                                End If
                                ' The reader is closed before the connection. If an exception
                                ' skips these lines, the Using block still disposes the
                                ' connection.
                                dReader.Close()
                                serverConnection.Close()
                            End If
                            End Using
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
