Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Net
Imports System.Data.OleDb

Partial Module Common

    Public paintflag As Integer = 1
    Public hidefromProfileflag As Boolean = False
    Public aflag As Boolean = False
    Public tickFlag As Integer = 0
    Public keyFlag As Integer = 0
    Public choiceFlag As Integer = 0

    Public profileCount As Integer = 0

    ''' <summary>
    ''' The array is declared with an upper bound of 5000, so it holds 5001 slots (0 through 5000)
    ''' and never grows by itself; profileCount is the matching counter.
    ''' </summary>
    Public profilearray(5000) As Profile

    Public profileCountF As Integer = 0

    ''' <summary>
    ''' The bound is fixed at 5000 as well, giving 5001 slots; profileCountF is its matching
    ''' counter.
    ''' </summary>
    Public profilearrayF(5000) As FProfile

    Public evcsCount As Integer = 0
    ''' <summary>
    ''' This array has 25001 slots (0 through 25000), five times the size of the profile and
    ''' workstation arrays next to it.
    ''' </summary>
    Public evcsarray(25000) As EvCs
    Public wrkstnCount As Integer = 0
    Public wrkstnarray(5000) As Workstation

    Public colRemovedTabs As New Collection

    Public onceflag As Integer = 0

    Public visitid As String = ""
    Public oNotes As String = ""
    Public c1def As String = ""
    Public c2def As String = ""
    Public ClassDef As String
    Public StatusDef As String
    Public Act1Def As String
    Public Act2Def As String
    Public ExpDef As String
    Public List1Def As String
    Public List2Def As String

    ''' <summary>
    ''' num_rows and num_cols hold upper bounds (last index), not counts. ReadCSVFile sets them,
    ''' LoadData and PopulateCSVColumns read them, and a failed read resets both to 0.
    ''' </summary>
    Public num_cols As Long = 0
    Public num_rows As Long = 0

    ''' <summary>
    ''' Both bounds are 0 when the module starts, so this begins as a single cell; ReadCSVFile
    ''' ReDims it to the real size of the file.
    ''' </summary>
    Public strfilearray(num_rows, num_cols) As String
    ''' <summary>
    ''' This is sized from num_rows at module start, so it holds one element until LoadData ReDims
    ''' it. Each entry is an INSERT statement followed by "|"-separated extra values.
    ''' </summary>
    Public sqlinsarray(num_rows) As String
    Public sqlinsarraycount As Integer = 0

    Public dall As Boolean = False
    Public dadmin As Boolean = False
    Public dreports As Boolean = False
    Public dimpexp As Boolean = False
    Public wname As String = ""

    Public tracktabFlag As Boolean = False

    ''' <summary>
    ''' LoadData fills this in step with sqlinsarray, so entry n of both arrays describes the same
    ''' CSV row; sqluparraycount always moves with sqlinsarraycount.
    ''' </summary>
    Public sqluparray(num_rows) As String
    Public sqluparraycount As Integer = 0
    Public Scrollresults As Integer = 0
    Public smaexpdate As String = ""
    Public istrial As Boolean = False
    Public ap As Integer = 0
    Public pu As Integer = 0

    Public TabChoice As String = "Membership"
    Public ACheckIn As Boolean = False
    Public ACheckOut As Boolean = False
    ''' <summary>
    ''' With no As clause this field is typed Object and can hold any value.
    ''' </summary>
    Public CursorChoice

    ''' <summary>
    ''' File.Exists returns False for a directory, so this accepts only an existing file. Any
    ''' exception is swallowed and also reported as False.
    ''' </summary>
    Public Function ValidateLocation(ByVal sLoc As String) As Boolean
        Try
            If IO.File.Exists(sLoc) Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On Error Resume Next means that if GetAttr fails, for example on a missing path, the
    ''' assignment is skipped and the function keeps its default False. It returns True only when
    ''' the Directory bit is set.
    ''' </summary>
    Public Function ValidateLocation2(ByVal sLoc As String) As Boolean
        On Error Resume Next
        ValidateLocation2 = (GetAttr(sLoc) And FileAttribute.Directory) = FileAttribute.Directory
    End Function

    'Action : Perform XOR OPeration
    'Used : Transform(sDes, key)
    Public Function Transform(ByVal text As String, ByVal key As String) As String
        ' Initializes the return value as empty string.
        Dim rvalue As String = ""

        'Initializes L to the length of source.
        Dim L As Integer = Len(text)

        ' Mid and Asc are 1-based, so Temp runs from 1 to L. XOR-ing twice with the same key
        ' restores the text, so one call both encodes and decodes. An empty text returns "".
        For Temp = 1 To L
            ' Set i to be the index for the next key character. This index
            ' "rotates" from 1 through len(key).
            Dim i As Integer = Temp Mod Len(key)
            ' Worked example for a 3-character key: Temp 3 gives Mod 0, which is corrected to 3,
            ' and Temp 4 gives 1. The key therefore repeats as 1,2,3,1,2,3 along the text.
            If i = 0 Then i = Len(key)

            'Appends source(k) XOR key(i) to the return value.
            'The result of the Xor operator is determined according
            'to the following truth table:
            '  A B A Xor B
            '  ---------------
            '  F F F
            '  F T T
            '  T F T
            '  T T F
            rvalue = rvalue & Chr(Asc(Mid(key, i, 1)) Xor Asc(Mid(text, Temp, 1)))
        Next Temp

        'Returns the return value.
        Return rvalue
    End Function

    ''' <summary>
    ''' Reads opscfg.txt from the shared Common Documents folder, where each non-blank line is
    ''' name=encoded value. Each value is decoded with Transform and the same fixed key used by
    ''' SetConfigurationSettings, stored into the matching My.Settings entry by name, and then all
    ''' settings are persisted.
    ''' </summary>
    Public Sub GetConfigurationSettings()
        If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt") Then
            Dim cfgReader As IO.StreamReader = IO.File.OpenText(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt")
            ' Environment.NewLine is passed where Split expects a Char, so only its first
            ' character is used. Following lines can then keep a leading line feed, which the Trim
            ' calls below remove before parsing.
            Dim AllLines As String() = cfgReader.ReadToEnd.Split(Environment.NewLine)
            cfgReader.Close()
            Dim ss As String()

            For i As Integer = 0 To UBound(AllLines)
                If AllLines(i).Trim().Length > 0 Then

                    ss = AllLines(i).Trim.Split("="c)
                    ' Lines with no "=" or with more than one "=" split into a count other than 2
                    ' and are skipped silently.
                    If ss.Count = 2 Then
                        Try
                            ' Assigning by name throws when the setting does not exist or rejects
                            ' the string value; the empty Catch skips that line and keeps the
                            ' rest.
                            My.Settings(ss(0).Trim()) = Transform(ss(1).Trim(), "123")
                        Catch
                        End Try
                    End If
                End If
            Next

            ' Without Save the decoded values would live only in memory for this run.
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Rewrites opscfg.txt from scratch. It encodes every setting whose value is not blank as
    ''' name=value with the same key GetConfigurationSettings uses to decode, so the two methods
    ''' round-trip. Blank settings are left out, so reading the file back leaves those settings
    ''' unchanged.
    ''' </summary>
    Public Sub SetConfigurationSettings()
        If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt") Then IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt")
        ' The False argument opens the file for overwrite rather than append. The delete above
        ' already guarantees a fresh file.
        Dim writer As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\opscfg.txt", False)
        For Each item As System.Configuration.SettingsPropertyValue In My.Settings.PropertyValues
            If item.PropertyValue.ToString().Trim.Length > 0 Then
                writer.WriteLine(item.Name & "=" & Transform(item.PropertyValue.ToString(), "123"))
            End If
        Next
        writer.Close()
    End Sub

    ''' <summary>
    ''' Downloads a JSON reply and returns True only when its "result" field, read late-bound from
    ''' the deserialized object, equals "true" after trimming. Any network, parse or lookup
    ''' exception returns False.
    ''' </summary>
    Public Function CheckConnection() As Boolean
        Try
            Using wb As New WebClient()
                Dim json As String = wb.DownloadString("http://licensing.example/api/PT/Ping")
                Dim response = JsonConvert.DeserializeObject(Of Object)(json)
                ' The vbCrLf prefix is removed again by Trim on the next line, so it does not
                ' affect the comparison here.
                Dim apiResponse As String = vbCrLf & response("result")
                If apiResponse.Trim = "true" Then
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the given key and the value from getMacAddress as query parameters and returns the
    ''' reply's "result" field as a string. Unlike CheckConnection, the leading vbCrLf is kept in
    ''' the returned value, so callers receive it. Any failure returns an empty string.
    ''' </summary>
    Public Function GetExpDate(ByVal key As String) As String
        Dim rstring As String = ""
        Try
            Dim macstr As String = getMacAddress()
            Dim actkey As String = key
            Using wb As New WebClient()
                Dim json As String = wb.DownloadString("http://licensing.example/api/PT/ExpDate?actkey=" & actkey & "&devid=" & macstr)
                Dim response = JsonConvert.DeserializeObject(Of Object)(json)
                Dim apiResponse As String = vbCrLf & response("result")
                rstring = apiResponse
                Return rstring
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if an ACE OLEDB connection to the file at filestr can be opened. The path
    ''' is wrapped in double quotes inside Data Source so that spaces in it do not break the
    ''' connection string. Open failures throw and become False.
    ''' </summary>
    Public Function TestDBAB(ByVal filestr As String) As Boolean
        Try
            Dim ODbCnn As New OleDb.OleDbConnection
            ODbCnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=""" & filestr & """;Persist Security Info=False;"
            ODbCnn.Open()
            If ODbCnn.State = ConnectionState.Open Then
                ODbCnn.Close()
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a SQL Server connection string and reports whether it opens. With windowsLogin True,
    ''' integrated security is used and user and password are ignored; otherwise they are placed in
    ''' the string as given. Any failure returns False.
    ''' </summary>
    Public Function TestDBSB(ByVal server As String, ByVal windowsLogin As Boolean, ByVal database As String, ByVal user As String, ByVal password As String) As Boolean
        Try
            Dim connStr As String
            If windowsLogin = True Then
                connStr = ("Data Source=" & server & ";Initial Catalog=" & database & ";Integrated Security=SSPI")
            Else
                connStr = ("Data Source=" & server & ";Initial Catalog=" & database & ";User ID=" & user & ";Password=" & password)
            End If
            Dim cn As New SqlClient.SqlConnection(connStr)
            cn.Open()
            If cn.State = ConnectionState.Open Then
                cn.Close()
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts only digits, "-" and ",", the characters of a column mapping such as "1-3,2-5" that
    ''' LoadData and SubStringCount parse. Blank text passes as True. An exception, such as reading
    ''' a missing box, returns False.
    ''' </summary>
    Public Function ValidateChars(ByVal obj1 As TextBox) As Boolean
        Try
            ValidateChars = True
            Dim tstr As String = obj1.Text.Trim
            If tstr.Length > 0 Then
                For i As Integer = 0 To tstr.Length - 1
                    ' Each character is checked on its own, so sequences like "--" or ",," still
                    ' pass. They fail later, when the pairs are converted to numbers.
                    Select Case tstr(i)
                        Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "-"c, ","c
                        Case Else
                            Return False
                    End Select
                Next
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads a comma-separated file into strfilearray, with the header in row 0 and data rows after
    ''' it. num_rows and num_cols end as the last used indexes. Any row whose field count differs
    ''' from the header aborts the load with both counters set to 0, and so does any exception.
    ''' </summary>
    Public Sub ReadCSVFile(ByVal strfilename As String)
        ' The split happens only at commas followed by an even number of double quotes up to the
        ' end of the line, that is, commas outside a quoted field. Example: a,"b,c",d splits into
        ' a, "b,c" and d.
        Dim r_regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(",(?=(?:[^\""]*\""[^\""]*\"")*(?![^\""]*\""))")
        Dim strfilecontent As String()
        Dim carray As String()
        Try
            If IO.File.Exists(strfilename) Then
                Using streader As IO.StreamReader = IO.File.OpenText(strfilename)
                ' As in GetConfigurationSettings, the split effectively happens on the carriage
                ' return, so later lines may start with a line feed. The field Trim below removes
                ' it.
                strfilecontent = streader.ReadToEnd().Split(Environment.NewLine)
                ' This counts every piece, including blank lines and a trailing empty piece after
                ' the last line break. The loop corrects it by decrementing once for each blank
                ' line.
                num_rows = UBound(strfilecontent)
                ' The header row fixes the expected column count. It is split before apostrophes
                ' are replaced, unlike the data rows.
                carray = r_regex.Split(strfilecontent(0))
                num_cols = UBound(carray)
                ' This is sized for all pieces before blank lines are known, so trailing rows may
                ' stay empty. k packs non-blank lines together. Example: "h", "r1" and a final
                ' empty piece give UBound 2; one blank line brings num_rows to 1, and rows 0 and 1
                ' are filled.
                ReDim strfilearray(num_rows, num_cols)
                Dim k As Integer = 0
                For i As Integer = 0 To num_rows
                    If strfilecontent(i).Trim.Length > 0 Then
                        ' Apostrophes become spaces, so no apostrophe reaches the single-quoted
                        ' SQL literals that LoadData builds from these cells.
                        carray = r_regex.Split(strfilecontent(i).Replace("'", " "))
                        Dim tnc As Long = UBound(carray)
                        ' A mismatch stops the whole load. Rows already copied stay in
                        ' strfilearray, but zeroed counters make PopulateCSVColumns show at most
                        ' one header cell and LoadData return False at once.
                        If Not tnc = num_cols Then
                            num_cols = 0
                            num_rows = 0
                            streader.Close()
                            Exit Sub
                        Else
                            For j As Integer = 0 To tnc
                                ' One surrounding pair of double quotes is removed and the inside
                                ' is trimmed. Example: "  Smith  " in quotes becomes Smith. A
                                ' field with a quote on only one side keeps it.
                                If Left(carray(j).Trim(), 1) = Chr(34) And Right(carray(j).Trim(), 1) = Chr(34) Then
                                    carray(j) = Trim(Mid(carray(j).Trim(), 2, Len(carray(j).Trim()) - 2))
                                End If
                                strfilearray(k, j) = carray(j).Trim()
                            Next
                            k += 1
                        End If
                    Else
                        num_rows = num_rows - 1
                    End If
                Next
                streader.Close()
                End Using
            End If
        Catch ex As Exception
            ' Any failure, including a missing column in a short row, leaves both counters at 0,
            ' the state LoadData treats as "nothing loaded".
            num_cols = 0
            num_rows = 0
        End Try
    End Sub

    ''' <summary>
    ''' Turns every data row of strfilearray into one INSERT string in sqlinsarray and one UPDATE
    ''' string in sqluparray, both keyed by AUX_ID, with matching indexes. lkstr holds pairs
    ''' "to-from": to is the 1-based position of a member field in obj2, from is the 1-based CSV
    ''' column. Any failure clears both counts and returns False, so a caller never sees a partial
    ''' set.
    ''' </summary>
    Public Function LoadData(ByVal lkstr As String, ByVal obj2 As ListBox, ByVal obj3 As TextBox) As Boolean
        Try
            LoadData = True
            If lkstr.Trim.Length = 0 Then
                sqlinsarraycount = 0
                Return False
            End If
            If num_rows > 0 Then
                Dim tstr As String = obj3.Text.Trim()
                ' Keeps the folder part of the CSV path, including the trailing backslash, because
                ' photo file names in the CSV are looked up relative to it. A path with no
                ' backslash gives LastIndexOf -1, so tstr becomes "" and the lookup falls back to
                ' the current directory.
                tstr = tstr.Substring(0, tstr.LastIndexOf("\") + 1)
                sqlinsarraycount = 0
                sqluparraycount = 0
                ReDim sqlinsarray(num_rows)
                ReDim sqluparray(num_rows)
                ' Row 0 holds the header, so data starts at 1. The loop ends at num_rows, the last
                ' packed row left by ReadCSVFile.
                For i As Integer = 1 To num_rows
                    Dim fname As String = ""
                    Dim lname As String = ""
                    Dim photosqlstring As String = ""
                    Dim mauth As String = ""
                    Dim hphone As String = ""
                    Dim address1 As String = ""
                    Dim address2 As String = ""
                    Dim city As String = ""
                    Dim state As String = ""
                    Dim zip As String = ""
                    Dim cclass As String = ""
                    Dim email As String = ""
                    Dim notes As String = ""
                    Dim fstring As String = ""
                    Dim vstring As String = ""
                    Dim enrdate As String = ""
                    Dim expdate As String = ""
                    Dim aux_id As String = ""
                    Dim photo_1 As String = ""
                    Dim photo_2 As String = ""

                    ' The mapping is parsed again for every row. A malformed pair throws inside
                    ' the Try and fails the whole load.
                    Dim tarray As String() = lkstr.Split(","c)
                    For j As Integer = 0 To UBound(tarray)
                        Dim garray As String() = tarray(j).Split("-"c)
                        Dim tocol As Integer = Convert.ToInt32(garray(0).Trim) 'memb info col
                        Dim fmcol As Integer = Convert.ToInt32(garray(1).Trim) 'csv col
                        ' obj2 items have the form "n - NAME", and the part after the first "-" is
                        ' the member field name. Example: "3 - FNAME" gives FNAME.
                        Dim memb_col As String = obj2.Items(tocol - 1).ToString().Split(New Char() {"-"c})(1).Trim()
                        Dim csv_col As String = strfilearray(i, fmcol - 1).Trim
                        ' Matching uses Contains, and fname, lname and aux_id are checked in
                        ' separate Ifs. Each of them also reaches the generic branch at the end of
                        ' the chain below, which adds it to the INSERT field list. A blank value
                        ' in any of these three required fields rejects the whole file, not just
                        ' the row.
                        If memb_col.ToLower.Contains("fname") Then
                            If csv_col.Trim.Length = 0 Then
                                sqlinsarraycount = 0
                                Return False
                            ElseIf csv_col.Trim.Length > 0 Then
                                fname = csv_col.Trim
                            End If
                        End If
                        If memb_col.ToLower.Contains("lname") Then
                            If csv_col.Trim.Length = 0 Then
                                sqlinsarraycount = 0
                                Return False
                            ElseIf csv_col.Trim.Length > 0 Then
                                lname = csv_col.Trim
                            End If
                        End If
                        If memb_col.ToLower.Contains("aux_id") Then
                            If csv_col.Trim.Length = 0 Then
                                sqlinsarraycount = 0
                                Return False
                            Else
                                aux_id = csv_col.Trim.ToUpper
                            End If
                        End If

                        ' A photo is recorded only if the file exists next to the CSV. Photo
                        ' columns never enter fstring or vstring here; they are added later as
                        ' parameter placeholders.
                        If memb_col.ToLower.Contains("photo_1") Then
                            If csv_col.Trim.Length > 0 Then
                                If IO.File.Exists(tstr & csv_col.Trim) Then
                                    photo_1 = csv_col.Trim
                                End If
                            End If
                        ElseIf memb_col.ToLower.Contains("photo_2") Then
                            If csv_col.Trim.Length > 0 Then
                                If IO.File.Exists(tstr & csv_col.Trim) Then
                                    photo_2 = csv_col.Trim
                                End If
                            End If
                        Else
                            ' A blank status, or any value other than the four listed, becomes
                            ' Active. Because this If is separate, the normalized value then falls
                            ' through to the generic branch, which quotes it into the INSERT.
                            If memb_col.ToLower.Contains("member_auth") Then
                                If csv_col.Trim.Length = 0 Then
                                    csv_col = "Active"
                                Else
                                    If Not (csv_col.ToLower = "active") And Not (csv_col.ToLower = "inactive") And Not (csv_col.ToLower = "restricted") And Not (csv_col.ToLower = "suspended") Then
                                        csv_col = "Active"
                                    End If
                                End If
                                mauth = csv_col.Trim
                            End If
                            ' Setting dtkey decides the date syntax. When it decodes to "A", the
                            ' date is written as MM/dd/yyyy between # marks; otherwise it is the
                            ' sortable "s" pattern (yyyy-MM-ddTHH:mm:ss) in single quotes. A value
                            ' that Convert.ToDateTime cannot parse in the current culture throws
                            ' and fails the load.
                            If memb_col.ToLower.Contains("enroll_date") Then
                                If csv_col.Trim.Length = 0 Then
                                    enrdate = CStr(Date.Today)
                                Else
                                    enrdate = csv_col
                                End If
                                fstring &= memb_col & ","
                                If Transform(My.Settings.dtkey, "123") = "A" Then
                                    vstring &= "#" & Convert.ToDateTime(enrdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,"
                                Else
                                    vstring &= "'" & Convert.ToDateTime(enrdate).ToString("s") & "',"
                                End If
                            Else
                                If memb_col.ToLower.Contains("exp_date") Then
                                    If csv_col.Trim.Length = 0 Then
                                        ' A blank expiry date gets the fixed far-future default,
                                        ' which is also used when the column is not mapped at all.
                                        expdate = CStr(#12/31/2099#)
                                    Else
                                        expdate = csv_col
                                    End If
                                    fstring &= memb_col & ","
                                    If Transform(My.Settings.dtkey, "123") = "A" Then
                                        vstring &= "#" & Convert.ToDateTime(expdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,"
                                    Else
                                        vstring &= "'" & Convert.ToDateTime(expdate).ToString("s") & "',"
                                    End If
                                Else
                                    ' Each optional text field below is added only when non-blank,
                                    ' so the INSERT leaves unfilled columns out. The value is also
                                    ' kept in its own variable for the UPDATE, where a blank value
                                    ' is written as an empty string. The Contains tests run in
                                    ' this order, so a name matching two of them takes the first.
                                    If memb_col.ToLower.Contains("home_phone") Then
                                        If csv_col.Trim.Length > 0 Then
                                            hphone = csv_col.Trim
                                            fstring &= memb_col & ","
                                            vstring &= "'" & csv_col & "',"
                                        End If
                                    Else
                                        If memb_col.ToLower.Contains("address1") Then
                                            If csv_col.Trim.Length > 0 Then
                                                address1 = csv_col.Trim
                                                fstring &= memb_col & ","
                                                vstring &= "'" & csv_col & "',"
                                            End If
                                        Else
                                            If memb_col.ToLower.Contains("address2") Then
                                                If csv_col.Trim.Length > 0 Then
                                                    address2 = csv_col.Trim
                                                    fstring &= memb_col & ","
                                                    vstring &= "'" & csv_col & "',"
                                                End If
                                            Else
                                                If memb_col.ToLower.Contains("city") Then
                                                    If csv_col.Trim.Length > 0 Then
                                                        city = csv_col.Trim
                                                        fstring &= memb_col & ","
                                                        vstring &= "'" & csv_col & "',"
                                                    End If
                                                Else
                                                    If memb_col.ToLower.Contains("state") Then
                                                        If csv_col.Trim.Length > 0 Then
                                                            state = csv_col.Trim
                                                            fstring &= memb_col & ","
                                                            vstring &= "'" & csv_col & "',"
                                                        End If
                                                    Else
                                                        If memb_col.ToLower.Contains("zip") Then
                                                            If csv_col.Trim.Length > 0 Then
                                                                zip = csv_col.Trim
                                                                fstring &= memb_col & ","
                                                                vstring &= "'" & csv_col & "',"
                                                            End If
                                                        Else
                                                            If memb_col.ToLower.Contains("class") Then
                                                                If csv_col.Trim.Length > 0 Then
                                                                    cclass = csv_col.Trim
                                                                    fstring &= memb_col & ","
                                                                    vstring &= "'" & csv_col & "',"
                                                                End If
                                                            Else
                                                                If memb_col.ToLower.Contains("email") Then
                                                                    If csv_col.Trim.Length > 0 Then
                                                                        email = csv_col.Trim
                                                                        fstring &= memb_col & ","
                                                                        vstring &= "'" & csv_col & "',"
                                                                    End If
                                                                Else
                                                                    If memb_col.ToLower.Contains("notes") Then
                                                                        If csv_col.Trim.Length > 0 Then
                                                                            notes = csv_col.Trim
                                                                            fstring &= memb_col & ","
                                                                            vstring &= "'" & csv_col & "',"
                                                                        End If
                                                                    Else
                                                                        ' Fields not named above land here. The name is
                                                                        ' added only for a non-blank value, and the value
                                                                        ' branches below add something only in that same
                                                                        ' case, so fstring and vstring stay aligned.
                                                                        If csv_col.Trim.Length > 0 Then
                                                                            fstring &= memb_col & ","
                                                                        End If
                                                                        ' Any other column whose name contains "_date" or
                                                                        ' "dob" gets the same date literal format as the
                                                                        ' enroll and expiry dates.
                                                                        If memb_col.ToLower.Contains("_date") Or memb_col.ToLower.Contains("dob") Then
                                                                            If csv_col.Trim.Length > 0 Then
                                                                                If Transform(My.Settings.dtkey, "123") = "A" Then
                                                                                    vstring &= "#" & Convert.ToDateTime(csv_col).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#,"
                                                                                Else
                                                                                    vstring &= "'" & Convert.ToDateTime(csv_col).ToString("s") & "',"
                                                                                End If
                                                                            End If
                                                                        ElseIf memb_col.ToLower.Contains("aux_id") Then
                                                                            If csv_col.Trim.Length > 0 Then vstring &= "'" & csv_col.Trim.ToUpper & "',"
                                                                        Else
                                                                            If csv_col.Trim.Length > 0 Then vstring &= "'" & csv_col & "',"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' A row where every mapped cell was blank, or where only photos were mapped,
                    ' leaves these strings empty and rejects the whole load. Otherwise the
                    ' trailing commas are removed.
                    If fstring.Trim.Length > 0 And vstring.Trim.Length > 0 Then
                        fstring = fstring.Substring(0, Len(fstring) - 1)
                        vstring = vstring.Substring(0, Len(vstring) - 1)
                        ' Enroll and expiry dates are always present in the INSERT: today and the
                        ' far-future default are added when their columns were not mapped.
                        If Not fstring.ToLower.Contains("enroll_date") Then
                            enrdate = CStr(Date.Today)
                            fstring &= ",ENROLL_DATE"
                            If Transform(My.Settings.dtkey, "123") = "A" Then
                                vstring &= ",#" & Convert.ToDateTime(enrdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"
                            Else
                                vstring &= ",'" & Convert.ToDateTime(enrdate).ToString("s") & "'"
                            End If
                        End If

                        If Not fstring.ToLower.Contains("exp_date") Then
                            expdate = CStr(#12/31/2099#)
                            fstring &= ",EXP_DATE"
                            If Transform(My.Settings.dtkey, "123") = "A" Then
                                vstring &= ",#" & Convert.ToDateTime(expdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"
                            Else
                                vstring &= ",'" & Convert.ToDateTime(expdate).ToString("s") & "'"
                            End If
                        End If
                        ' Placeholders are numbered by presence, so if only photo_2 exists it is
                        ' bound as @photo1. The file names are appended after "|" in the same
                        ' order, so whoever runs the statement can match them to parameters by
                        ' position.
                        If photo_1.Trim.Length > 0 Then
                            photosqlstring = "@photo1"
                            fstring &= ",PHOTO_1"
                            vstring &= ",@photo1"
                        End If
                        If photo_2.Trim.Length > 0 Then
                            fstring &= ",PHOTO_2"
                            vstring &= If(photo_1.Trim.Length > 0, ",@photo2", ",@photo1")
                        End If

                        ' Mode "A" uses the bare table name and #-dates. Any other mode qualifies
                        ' the table with the decoded dsvr setting in brackets and uses "s" dates.
                        ' In both modes the INSERT carries "|" plus aux_id after the SQL.
                        If Transform(My.Settings.dtkey, "123") = "A" Then
                            sqlinsarray(sqlinsarraycount) = "Insert Into TBL_MEMBERS (" & fstring & ") " & "Values(" & vstring & ")" & "|" & aux_id
                            ' The UPDATE sets every text field, blanks included, and matches on
                            ' AUX_ID. PHOTO_1 is set only when photo_1 exists, and PHOTO_2 is
                            ' never part of the UPDATE.
                            If photo_1.Trim.Length > 0 Then sqluparray(sqluparraycount) = "Update TBL_MEMBERS Set FNAME = '" & fname & "', LNAME = '" & lname & "', NOTES = '" & notes & "', EMAIL = '" & email & "', CLASS = '" & cclass & "', ZIP = '" & zip & "', STATE = '" & state & "', CITY = '" & city & "', ADDRESS1 = '" & address1 & "', ADDRESS2 = '" & address2 & "', HOME_PHONE = '" & hphone & "', ENROLL_DATE = #" & Convert.ToDateTime(enrdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#, EXP_DATE = #" & Convert.ToDateTime(expdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#, MEMBER_AUTH = '" & mauth & "', PHOTO_1 =(" & photosqlstring & ")" & " Where AUX_ID ='" & aux_id & "'" Else sqluparray(sqluparraycount) = "Update TBL_MEMBERS Set FNAME = '" & fname & "', LNAME = '" & lname & "', NOTES = '" & notes & "', EMAIL = '" & email & "', CLASS = '" & cclass & "', ZIP = '" & zip & "', STATE = '" & state & "', CITY = '" & city & "', ADDRESS1 = '" & address1 & "', ADDRESS2 = '" & address2 & "', HOME_PHONE = '" & hphone & "', ENROLL_DATE = #" & Convert.ToDateTime(enrdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#, EXP_DATE = #" & Convert.ToDateTime(expdate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#, MEMBER_AUTH = '" & mauth & "'" & " Where AUX_ID ='" & aux_id & "'"
                        Else
                            sqlinsarray(sqlinsarraycount) = "Insert Into [" & Transform(My.Settings.dsvr, "123") & "].[dbo].[TBL_MEMBERS] (" & fstring & ") " & "Values(" & vstring & ")" & "|" & aux_id
                            If photo_1.Trim.Length > 0 Then sqluparray(sqluparraycount) = "Update [" & Transform(My.Settings.dsvr, "123") & "].[dbo].[TBL_MEMBERS] Set FNAME = '" & fname & "', LNAME = '" & lname & "', NOTES = '" & notes & "', EMAIL = '" & email & "', CLASS = '" & cclass & "', ZIP = '" & zip & "', STATE = '" & state & "', CITY = '" & city & "', ADDRESS1 = '" & address1 & "', ADDRESS2 = '" & address2 & "', HOME_PHONE = '" & hphone & "', ENROLL_DATE = '" & Convert.ToDateTime(enrdate).ToString("s") & "', EXP_DATE = '" & Convert.ToDateTime(expdate).ToString("s") & "', MEMBER_AUTH = '" & mauth & "', PHOTO_1 =(" & photosqlstring & ")" & " Where AUX_ID ='" & aux_id & "'" Else sqluparray(sqluparraycount) = "Update [" & Transform(My.Settings.dsvr, "123") & "].[dbo].[TBL_MEMBERS] Set FNAME = '" & fname & "', LNAME = '" & lname & "', NOTES = '" & notes & "', EMAIL = '" & email & "', CLASS = '" & cclass & "', ZIP = '" & zip & "', STATE = '" & state & "', CITY = '" & city & "', ADDRESS1 = '" & address1 & "', ADDRESS2 = '" & address2 & "', HOME_PHONE = '" & hphone & "', ENROLL_DATE = '" & Convert.ToDateTime(enrdate).ToString("s") & "', EXP_DATE = '" & Convert.ToDateTime(expdate).ToString("s") & "', MEMBER_AUTH = '" & mauth & "'" & " Where AUX_ID ='" & aux_id & "'"
                        End If

                        ' Example: with both photos, the INSERT string ends
                        ' "|aux_id|photo_1|photo_2" and the UPDATE string ends "|photo_1". With
                        ' only photo_2, the INSERT ends "|aux_id|photo_2" and the UPDATE gets no
                        ' extra part.
                        If photo_1.Trim.Length > 0 Then
                            sqlinsarray(sqlinsarraycount) = sqlinsarray(sqlinsarraycount) & "|" & photo_1
                            sqluparray(sqluparraycount) = sqluparray(sqluparraycount) & "|" & photo_1
                        End If
                        If photo_2.Trim.Length > 0 Then sqlinsarray(sqlinsarraycount) = sqlinsarray(sqlinsarraycount) & "|" & photo_2
                        ' Both counts advance together, so entry n of both arrays always describes
                        ' the same CSV row.
                        sqlinsarraycount += 1
                        sqluparraycount += 1
                    Else
                        sqlinsarraycount = 0
                        sqluparraycount = 0
                        Return False
                    End If
                Next
            Else
                sqlinsarraycount = 0
                sqluparraycount = 0
                Return False
            End If
        Catch
            sqlinsarraycount = 0
            sqluparraycount = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists each header cell as "n - header", with the 1-based n that LoadData expects as the from
    ''' part of a mapping pair. Errors are swallowed, and items already added stay in the list.
    ''' </summary>
    Public Sub PopulateCSVColumns(ByVal obj1 As ListBox)
        Try
            Dim i As Integer = 0
            For i = 0 To num_cols
                obj1.Items.Add((i + 1).ToString & " - " & strfilearray(0, i))
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts the pairs in a "to-from" mapping whose to part (flag 0) or from part (flag 1) equals
    ''' ii; any other flag gives 0. Example: "1-3,2-3" with ii 3 and flag 1 returns 2. There is no
    ''' Try here, so an empty or malformed mapping throws to the caller.
    ''' </summary>
    Public Function SubStringCount(ByVal StringToCheck As String, ByVal ii As Integer, ByVal flag As Integer) As Integer
        Dim cnt As Integer = 0
        Dim tarray As String() = StringToCheck.Split(","c)
        For j As Integer = 0 To UBound(tarray)
            Dim garray As String() = tarray(j).Split("-"c)
            Dim tocol As Integer = Convert.ToInt32(garray(0).Trim) 'memb info col
            Dim fmcol As Integer = Convert.ToInt32(garray(1).Trim) 'csv col
            If flag = 0 Then
                If ii = tocol Then cnt += 1
            ElseIf flag = 1 Then
                If ii = fmcol Then cnt += 1
            End If
        Next
        Return cnt
    End Function

End Module
