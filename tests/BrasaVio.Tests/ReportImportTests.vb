Imports System.IO

Public Class ReportImportTests

    ''' <summary>
    ''' Items read like 'n - NAME'. The text after the first dash is compared, and the 1-based
    ''' position is returned (-1 when absent), matching the numbers the link map uses.
    ''' </summary>
    Private Shared Function Field(list As ListBox, name As String) As Integer
        For i As Integer = 0 To list.Items.Count - 1
            If list.Items(i).ToString.Split("-"c)(1).Trim = name Then Return i + 1
        Next
        Return -1
    End Function

    Private Shared Function Folder() As String
        ' A new GUID per call gives each test its own empty folder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "brasavio-test-files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Filters the report on TabPage2 to today's dates and the class 'Adult', then runs it with
    ''' Button323.
    ''' </summary>
    Private Shared Function RunReport(frm As Main) As Main
        frm.TabControl1.SelectedTab = frm.TabPage2
        frm.DateTimePicker301.Value = Date.Today
        frm.DateTimePicker302.Value = Date.Today
        frm.ComboBox22.Text = "Adult"
        frm.Button323.PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub ReportWithTwoFiltersListsTheMatchingVisits()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim adult As String = StandIn.Member(frm, "Grown", cls:="Adult")
        frm.Button9.PerformClick()
        StandIn.Member(frm, "Young", cls:="Youth")
        frm.Button9.PerformClick()
        ' Only the adult gets a visit, dated yesterday with an empty VISIT_OUT. The Adult filter
        ' gives one row, and clearing the class below gives two.
        StandIn.Scalar("INSERT INTO [BrasaVio].[dbo].[TBL_VISIT_HISTORY_A] (MEMBER_ID, VISIT_IN, VISIT_OUT) VALUES (" & adult & ", '" & Date.Now.AddDays(-1).ToString() & "', '')")
        RunReport(frm)
        Assert.Equal("1 row(s).", frm.ErrorStatusLabel.Text)
        Assert.Equal("Grown", frm.ListView1.Items(0).SubItems(1).Text)
        ' The column headers are the raw field names.
        Assert.Equal("LNAME", frm.ListView1.Columns(1).Text)
        frm.ComboBox22.Text = ""
        frm.Button323.PerformClick()
        Assert.Equal(2, frm.ListView1.Items.Count)
    End Sub

    <Fact>
    Public Sub ReportSavedAsCsvAndPdf()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        StandIn.Member(frm, "Pdfson, Jr", cls:="Adult")
        frm.Button9.PerformClick()
        RunReport(frm)
        Dim dir As String = Folder()
        frm.TextBox306.Text = Path.Combine(dir, "report.csv")
        frm.Button325.PerformClick()
        Assert.Equal("The report is saved.", frm.ErrorStatusLabel.Text)
        Dim csv As String() = File.ReadAllLines(Path.Combine(dir, "report.csv"))
        Assert.StartsWith("MEMBER_ID,LNAME,FNAME", csv(0))
        ' A value that holds a comma is quoted, so 'Pdfson, Jr' appears between commas in quotes.
        Assert.Contains(",""Pdfson, Jr"",Ann,", csv(1))
        frm.TextBox305.Text = "Visits today"
        frm.TextBox306.Text = Path.Combine(dir, "report.pdf")
        frm.Button326.PerformClick()
        Assert.Equal("The report is saved.", frm.ErrorStatusLabel.Text)
        Dim pdf As Byte() = File.ReadAllBytes(Path.Combine(dir, "report.pdf"))
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(pdf, 0, 4))
        Dim content As String = PdfText(pdf)
        Assert.Contains("Pdfson", content)
        Assert.Contains("Visits today", content)
    End Sub

    ''' <summary>The text of a PDF's content streams, inflated where they are compressed.</summary>
    Private Shared Function PdfText(pdf As Byte()) As String
        ' Code page 28591 maps each byte to exactly one character, so offsets in raw equal offsets
        ' in pdf.
        Dim raw As String = Text.Encoding.GetEncoding(28591).GetString(pdf)
        Dim all As New Text.StringBuilder(raw)
        Dim at As Integer = raw.IndexOf("stream" & vbLf)
        Do While at >= 0
            ' Adding 7 skips the six letters of 'stream' and its line feed.
            Dim start As Integer = at + 7
            Dim finish As Integer = raw.IndexOf("endstream", start)
            Try
                ' Skipping two bytes passes over the zlib header, so DeflateStream gets the raw
                ' deflate data up to 'endstream'.
                Using z As New IO.Compression.DeflateStream(New MemoryStream(pdf, start + 2, finish - start - 2), IO.Compression.CompressionMode.Decompress)
                    all.Append(New StreamReader(z, Text.Encoding.GetEncoding(28591)).ReadToEnd())
                End Using
            Catch
            End Try
            ' Adding 9 skips 'endstream', so its own 'stream' plus line feed is not taken as a new
            ' stream start.
            at = raw.IndexOf("stream" & vbLf, finish + 9)
        Loop
        Return all.ToString()
    End Function

    Private Shared Sub WriteCsv(dir As String, ParamArray lines As String())
        ' Lines are joined with line feeds and end with one. The 30x40 face.jpg is written next to
        ' the CSV so that a PHOTO entry naming it can be found.
        File.WriteAllText(Path.Combine(dir, "members.csv"), String.Join(vbLf, lines) & vbLf)
        Using face As New Bitmap(30, 40)
            face.Save(Path.Combine(dir, "face.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    Private Shared Function Import(frm As Main, dir As String, Optional map As String = Nothing) As String
        frm.TabControl1.SelectedTab = frm.TabPage3
        frm.TextBox302.Text = Path.Combine(dir, "members.csv")
        frm.Button317.PerformClick()
        ' Each pair is database-field position then CSV column, e.g. FNAME's position paired with
        ' column 2. The default map links field 1 (Aux ID) to ID, then FIRST, LAST and PHOTO.
        frm.TextBox303.Text = If(map, "1-1," & Field(frm.ListBox303, "FNAME") & "-2," & Field(frm.ListBox303, "LNAME") & "-3," & Field(frm.ListBox303, "PHOTO_1") & "-4")
        frm.Button319.PerformClick()
        Return frm.ErrorStatusLabel.Text
    End Function

    <Fact>
    Public Sub ImportAddsNewMembersWithPhotosAndUpdatesExistingOnes()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim dir As String = Folder()
        ' The ids are given in lower case, and the query below finds 'A100', so they are stored
        ' upper-case.
        WriteCsv(dir, "ID,FIRST,LAST,PHOTO", "a100,Cy,Old,face.jpg", "b200,Di,New,")
        Assert.Equal("Added 2, failed 0, updated 0.", Import(frm, dir))
        ' The import fills the 12/31/2099 expiry and an enroll date no later than now.
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE AUX_ID='A100' AND PHOTO_1 IS NOT NULL AND EXP_DATE >= '12/31/2099' AND ENROLL_DATE <= GETDATE()")))
        Assert.Equal(2L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS_SM]")))
        ' Here a100 already exists and is updated, the blank line is skipped, and c300 is added:
        ' 'Added 1, failed 0, updated 1.'.
        WriteCsv(dir, "ID,FIRST,LAST,PHOTO", "a100,Cy,Older,face.jpg", "", "c300,Ed,Third,")
        Assert.Equal("Added 1, failed 0, updated 1.", Import(frm, dir))
        Assert.Equal("Older", StandIn.Scalar("SELECT LNAME FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE AUX_ID='A100'"))
        Assert.Equal(3L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS]")))
        WriteCsv(dir, "ID,FIRST,LAST,PHOTO", "d400,Fay,Abroad,")
        ' The add under en-GB must still store the expiry month-first.
        StandIn.DayFirst(Sub() Assert.Equal("Added 1, failed 0, updated 0.", Import(frm, dir)))
        Assert.Equal(1L, StandIn.Count("TBL_MEMBERS] WHERE AUX_ID='D400' AND EXP_DATE='12/31/2099' AND ENROLL_DATE <= GETDATE()"))
    End Sub

    <Fact>
    Public Sub ImportRulesForTheLinkMapAndRequiredColumns()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim dir As String = Folder()
        WriteCsv(dir, "ID,FIRST,LAST,PHOTO", "a100,,Nameless,")
        ' '2-2' has no pair for field 1, and '11-1' ties column 1 to field 11, so both fail the
        ' Aux ID rule.
        Assert.Equal("It is required to map the Aux ID field to the first field(ID) of the CSV columns listbox.", Import(frm, dir, "2-2"))
        Assert.Equal("It is required to map the Aux ID field to the first field(ID) of the CSV columns listbox.", Import(frm, dir, "11-1"))
        ' CSV column 1 appears in two pairs.
        Assert.Equal("The same field cannot be mapped multiple times in the link map.", Import(frm, dir, "1-1,2-1"))
        Assert.StartsWith("The link map may only hold digits", Import(frm, dir, "1-1;2-2"))
        ' Row a100 has an empty FIRST, so the whole file is refused.
        Assert.Equal("The CSV could not be loaded: every row needs its card number, first and last name.", Import(frm, dir))
        frm.TextBox303.Text = "12-34"
        frm.ListBox303.SelectedIndex = 1
        frm.ListBox304.SelectedIndex = 2
        ' Button318 appends the selected pair, here 2-3 from indexes 1 and 2, after the text
        ' already there without checking it, so '12-34' is kept.
        frm.Button318.PerformClick()
        Assert.Equal("12-34,2-3", frm.TextBox303.Text)
        frm.Button318.PerformClick()
        Assert.Equal("This pair is already linked.", frm.ErrorStatusLabel.Text)
    End Sub

    <Fact>
    Public Sub ExportWritesTheMembersAndTheirPhotos()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Dim dir As String = Folder()
        WriteCsv(dir, "ID,FIRST,LAST,PHOTO", "a100,Cy,Pic,face.jpg")
        Import(frm, dir)
        Dim id As String = CStr(StandIn.Scalar("SELECT MEMBER_ID FROM [BrasaVio].[dbo].[TBL_MEMBERS]"))
        frm.TabControl1.SelectedTab = frm.TabPage4
        ' Field is 1-based, so 1 is taken off for SelectedIndex.
        frm.ListBox305.SelectedIndex = Field(frm.ListBox305, "MEMBER_ID") - 1
        frm.Button320.PerformClick()
        ' After Button340 and the two additions below, the export holds only LNAME and PHOTO_1, so
        ' the MEMBER_ID chosen first is not among its columns.
        frm.Button340.PerformClick()
        For Each name As String In {"LNAME", "PHOTO_1"}
            ' Clearing first leaves only the new field selected when Button320 adds it.
            frm.ListBox305.ClearSelected()
            frm.ListBox305.SelectedIndex = Field(frm.ListBox305, name) - 1
            frm.Button320.PerformClick()
        Next
        Dim out As String = Folder()
        frm.TextBox304.Text = out
        frm.Button322.PerformClick()
        Assert.Equal("1 member(s) exported.", frm.ErrorStatusLabel.Text)
        ' Every value is quoted, and the photo cell names the file written as <MEMBER_ID>.jpg.
        Assert.Equal({"""LNAME"",""PHOTO_1""", """Pic"",""" & id & ".jpg"""}, File.ReadAllLines(Path.Combine(out, "members.csv")))
        Assert.True(File.Exists(Path.Combine(out, id & ".jpg")))
    End Sub

End Class
