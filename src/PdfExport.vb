Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf


Module PdfExport

  'Pdf export
  Public Function ExportToPdf(ByVal WorkingFile As String, ByVal lv As ListView, ByVal hdr As String) As Boolean
    ' Any exception during the export ends here and returns False.
    Try
      ExportToPdf = False

      'Create document and PDF writer instances
      Dim fs As New FileStream(WorkingFile, FileMode.Create)
      Using fs

      ' Landscape A4 with 10-point margins on every side.
      Dim pdfDoc As New Document(PageSize.A4.Rotate(), 10, 10, 10, 10)
      Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDoc, fs)
      'Open the document
      pdfDoc.Open()

      'Define a table and its position
      Dim tbll As New PdfPTable(lv.Columns.Count)

      'Calculate total width of listview
      Dim lvTotalWidth As Single = 0
      Dim tcWidth(lv.Columns.Count - 1) As Single
      For i As Integer = 0 To lv.Columns.Count - 1
        ' Column widths are scaled by 4.5/6. For example, a 120-pixel column becomes 90.
        tcWidth(i) = ((lv.Columns.Item(i).Width * 4.5) / 6)
        lvTotalWidth += ((lv.Columns.Item(i).Width * 4.5) / 6)
      Next
      'Sets the total width of the table
      tbll.TotalWidth = (lvTotalWidth * 4.5) / 6
      'Fix the absolute width of the table
      tbll.LockedWidth = True

      'Make pdftable width fit listview columns widthstatic
      tbll.LockedWidth = False

      'Set column width
      tbll.SetWidths(tcWidth)

      'Set horizotal alignment
      tbll.HorizontalAlignment = 0

      'Create cell with heading
      Dim cellHeader As New PdfPCell(New Phrase(hdr, New Font(Font.HELVETICA, 20, 1, BaseColor.BLACK)))
      ' Spans all columns, has no border and is centred.
      With cellHeader
        .Colspan = lv.Columns.Count
        .Border = 0
        .HorizontalAlignment = 1
      End With
      'Add cell with heading
      tbll.AddCell(cellHeader)

      'Create cell with empty space
      Dim cellspc As New PdfPCell(New Phrase(" ", New Font(Font.HELVETICA, 20, 1, BaseColor.BLACK)))
      With cellspc
        .Colspan = lv.Columns.Count
        .Border = 0
        .HorizontalAlignment = 1
      End With
      'Add cell with empty space
      tbll.AddCell(cellspc)

      'First add the columns of listview to the pdf table
      For i As Integer = 0 To lv.Columns.Count - 1
        'Create pdf cell object and pass column string to it
        Dim ptc As New PdfPCell(New Phrase(lv.Columns(i).Text, New Font(Font.HELVETICA, 8, 1, BaseColor.WHITE)))
        'Set background color
        ptc.BackgroundColor = BaseColor.DarkGray
        'Add cell to pdf table
        tbll.AddCell(ptc)
      Next

      'Initialise page itemscount
      Dim pageCount As Integer = 0
      Dim firstPage As Boolean = True

      'Then add each item and their subitems as row to our pdf table
      For i As Integer = 0 To lv.Items.Count - 1
        'if item count per page reaches 40 generate new table
        If pageCount > 39 And pageCount < lv.Items.Count Then

          ' Finishes the current page with its footer and writes its table. It then starts a new
          ' page whose fresh table repeats the title and spacer.
          If i > 0 Then
            'sum of total records on the page
            Dim cellTotal As New PdfPCell(New Phrase("Total Records - " & lv.Items.Count.ToString, New Font(Font.HELVETICA, 08, 0, BaseColor.BLACK)))
            ' The count is all items in the list, not the rows on this page, so every page shows
            ' the same total.
            With cellTotal
              .Colspan = lv.Columns.Count
              .Border = 0
              .HorizontalAlignment = 1
            End With
            'Add cell with total recordsfooter
            tbll.AddCell(cellTotal)

            'Add witemstopdfdocument
            pdfDoc.Add(tbll)

            'start new page
            pdfDoc.NewPage()
            'Define a table and its position
            Dim tbll1 As New PdfPTable(lv.Columns.Count)
            ' Rows added after this go to the new page's table.
            tbll = tbll1
            'Calculate total width of listview
            Dim lvTotalWidth1 As Single = 0
            Dim tcWidth1(lv.Columns.Count - 1) As Single
            For c As Integer = 0 To lv.Columns.Count - 1
              ' Later pages scale widths by 5/6 instead. For example, a 120-pixel column becomes
              ' 100. Only the ratios count, since the width is not locked.
              tcWidth1(c) = ((lv.Columns.Item(c).Width * 5) / 6)
              lvTotalWidth1 += ((lv.Columns.Item(c).Width * 5) / 6)
            Next
            'Sets the total width of the table
            tbll1.TotalWidth = lvTotalWidth1
            'Like the first page, the table takes its default share of the page width
            tbll1.LockedWidth = False

            'Set column width
            tbll1.SetWidths(tcWidth1)

            'Set horizotal alignment
            tbll1.HorizontalAlignment = 0

            'Create cell with heading
            Dim cellHeader1 As New PdfPCell(New Phrase(hdr, New Font(Font.HELVETICA, 20, 1, BaseColor.BLACK)))
            With cellHeader1
              .Colspan = lv.Columns.Count
              .Border = 0
              .HorizontalAlignment = 1
            End With
            'Add cell with heading
            tbll.AddCell(cellHeader1)

            'Create cell with empty space
            Dim cellspc1 As New PdfPCell(New Phrase(" ", New Font(Font.HELVETICA, 20, 1, BaseColor.BLACK)))
            With cellspc1
              .Colspan = lv.Columns.Count
              .Border = 0
              .HorizontalAlignment = 1
            End With
            'Add cell with empty space
            tbll.AddCell(cellspc1)
          End If

          'add columns headers
          For c As Integer = 0 To lv.Columns.Count - 1
            'Create pdf cell object and pass column string to it
            Dim ptc As New PdfPCell(New Phrase(lv.Columns(c).Text, New Font(Font.HELVETICA, 8, 1, BaseColor.WHITE)))
            'Set background color
            ptc.BackgroundColor = BaseColor.DarkGray
            'Add cell to pdf table
            tbll.AddCell(ptc)
          Next

          'reset pagecount
          pageCount = 0
        End If

        'Create pdf cell object and pass item text to it
        Dim pt As New PdfPCell(New Phrase(lv.Items(i).Text, New Font(Font.HELVETICA, 06, 0, BaseColor.BLACK)))
        'Set background color
        pt.BackgroundColor = BaseColor.WHITE
        ' Data cells are borderless, while heading cells keep the default border.
        pt.Border = 0
        'Add cell to pdf table
        tbll.AddCell(pt)
        Dim j As Integer
        ' SubItems starts at 1 because SubItems(0) is the item's own text, already added as the
        ' first cell. A column with no sub-item gets an empty cell, so every row fills the columns.
        For j = 1 To lv.Columns.Count - 1
          Dim pt1 As New PdfPCell(New Phrase(If(j < lv.Items(i).SubItems.Count, lv.Items(i).SubItems(j).Text, ""), New Font(Font.HELVETICA, 06, 0, BaseColor.BLACK)))
          pt1.BackgroundColor = BaseColor.WHITE
          pt1.Border = 0
          'Add cell to pdf table
          tbll.AddCell(pt1)
        Next
        ' Counts rows on the current page. When it reaches 40, the next row starts a new page and
        ' the count resets.
        pageCount += 1
      Next

      'sum of total records on the last
      Dim cellTotalLastPage As New PdfPCell(New Phrase("Total Records - " & lv.Items.Count.ToString, New Font(Font.HELVETICA, 08, 0, BaseColor.BLACK)))
      With cellTotalLastPage
        .Colspan = lv.Columns.Count
        .Border = 0
        .HorizontalAlignment = 1
      End With
      'Add cell with total records footer
      tbll.AddCell(cellTotalLastPage)

      'Finally add the filled up table to pdf
      pdfDoc.Add(tbll)

      'Close the document
      pdfDoc.Close()

      ' True is set only after the document has been closed without error.
      ExportToPdf = True
      End Using
    Catch ex As Exception
      ExportToPdf = False
    End Try
  End Function
End Module
