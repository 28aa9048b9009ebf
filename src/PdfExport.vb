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
      PdfWriter.GetInstance(pdfDoc, fs)
      'Open the document
      pdfDoc.Open()

      'Define a table and its position
      Dim table As New PdfPTable(lv.Columns.Count)

      'Calculate total width of listview
      Dim lvTotalWidth As Single = 0
      Dim tcWidth(lv.Columns.Count - 1) As Single
      For i As Integer = 0 To lv.Columns.Count - 1
        ' Column widths are scaled by 4.5/6. For example, a 120-pixel column becomes 90.
        tcWidth(i) = ((lv.Columns.Item(i).Width * 4.5) / 6)
        lvTotalWidth += ((lv.Columns.Item(i).Width * 4.5) / 6)
      Next
      'Sets the total width of the table
      table.TotalWidth = (lvTotalWidth * 4.5) / 6
      'Fix the absolute width of the table
      table.LockedWidth = True

      'Make pdftable width fit listview columns widthstatic
      table.LockedWidth = False

      'Set column width
      table.SetWidths(tcWidth)

      'Set horizotal alignment
      table.HorizontalAlignment = Element.ALIGN_LEFT

      'Create cell with heading
      Dim cellHeader As New PdfPCell(New Phrase(hdr, New Font(Font.HELVETICA, 20, Font.BOLD, BaseColor.BLACK)))
      ' Spans all columns, has no border and is centred.
      With cellHeader
        .Colspan = lv.Columns.Count
        .Border = PdfPCell.NO_BORDER
        .HorizontalAlignment = Element.ALIGN_CENTER
      End With
      'Add cell with heading
      table.AddCell(cellHeader)

      'Create cell with empty space
      Dim cellspc As New PdfPCell(New Phrase(" ", New Font(Font.HELVETICA, 20, Font.BOLD, BaseColor.BLACK)))
      With cellspc
        .Colspan = lv.Columns.Count
        .Border = PdfPCell.NO_BORDER
        .HorizontalAlignment = Element.ALIGN_CENTER
      End With
      'Add cell with empty space
      table.AddCell(cellspc)

      'First add the columns of listview to the pdf table
      For i As Integer = 0 To lv.Columns.Count - 1
        'Create pdf cell object and pass column string to it
        Dim ptc As New PdfPCell(New Phrase(lv.Columns(i).Text, New Font(Font.HELVETICA, 8, Font.BOLD, BaseColor.WHITE)))
        'Set background color
        ptc.BackgroundColor = BaseColor.DarkGray
        'Add cell to pdf table
        table.AddCell(ptc)
      Next

      'Initialise page itemscount
      Dim pageCount As Integer = 0

      'Then add each item and their subitems as row to our pdf table
      For i As Integer = 0 To lv.Items.Count - 1
        'if item count per page reaches 40 generate new table
        If pageCount > 39 And pageCount < lv.Items.Count Then

          ' Finishes the current page with its footer and writes its table. It then starts a new
          ' page whose fresh table repeats the title and spacer.
          If i > 0 Then
            'sum of total records on the page
            Dim cellTotal As New PdfPCell(New Phrase("Total Records - " & lv.Items.Count.ToString, New Font(Font.HELVETICA, 8, Font.NORMAL, BaseColor.BLACK)))
            ' The count is all items in the list, not the rows on this page, so every page shows
            ' the same total.
            With cellTotal
              .Colspan = lv.Columns.Count
              .Border = PdfPCell.NO_BORDER
              .HorizontalAlignment = Element.ALIGN_CENTER
            End With
            'Add cell with total recordsfooter
            table.AddCell(cellTotal)

            'Add witemstopdfdocument
            pdfDoc.Add(table)

            'start new page
            pdfDoc.NewPage()
            'Define a table and its position
            Dim pageTable As New PdfPTable(lv.Columns.Count)
            ' Rows added after this go to the new page's table.
            table = pageTable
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
            pageTable.TotalWidth = lvTotalWidth1
            'Like the first page, the table takes its default share of the page width
            pageTable.LockedWidth = False

            'Set column width
            pageTable.SetWidths(tcWidth1)

            'Set horizotal alignment
            pageTable.HorizontalAlignment = Element.ALIGN_LEFT

            'Create cell with heading
            Dim cellHeader1 As New PdfPCell(New Phrase(hdr, New Font(Font.HELVETICA, 20, Font.BOLD, BaseColor.BLACK)))
            With cellHeader1
              .Colspan = lv.Columns.Count
              .Border = PdfPCell.NO_BORDER
              .HorizontalAlignment = Element.ALIGN_CENTER
            End With
            'Add cell with heading
            table.AddCell(cellHeader1)

            'Create cell with empty space
            Dim cellspc1 As New PdfPCell(New Phrase(" ", New Font(Font.HELVETICA, 20, Font.BOLD, BaseColor.BLACK)))
            With cellspc1
              .Colspan = lv.Columns.Count
              .Border = PdfPCell.NO_BORDER
              .HorizontalAlignment = Element.ALIGN_CENTER
            End With
            'Add cell with empty space
            table.AddCell(cellspc1)
          End If

          'add columns headers
          For c As Integer = 0 To lv.Columns.Count - 1
            'Create pdf cell object and pass column string to it
            Dim ptc As New PdfPCell(New Phrase(lv.Columns(c).Text, New Font(Font.HELVETICA, 8, Font.BOLD, BaseColor.WHITE)))
            'Set background color
            ptc.BackgroundColor = BaseColor.DarkGray
            'Add cell to pdf table
            table.AddCell(ptc)
          Next

          'reset pagecount
          pageCount = 0
        End If

        'Create pdf cell object and pass item text to it
        Dim pt As New PdfPCell(New Phrase(lv.Items(i).Text, New Font(Font.HELVETICA, 6, Font.NORMAL, BaseColor.BLACK)))
        'Set background color
        pt.BackgroundColor = BaseColor.WHITE
        ' Data cells are borderless, while heading cells keep the default border.
        pt.Border = PdfPCell.NO_BORDER
        'Add cell to pdf table
        table.AddCell(pt)
        Dim j As Integer
        ' SubItems starts at 1 because SubItems(0) is the item's own text, already added as the
        ' first cell. A column with no sub-item gets an empty cell, so every row fills the columns.
        For j = 1 To lv.Columns.Count - 1
          Dim pt1 As New PdfPCell(New Phrase(If(j < lv.Items(i).SubItems.Count, lv.Items(i).SubItems(j).Text, ""), New Font(Font.HELVETICA, 6, Font.NORMAL, BaseColor.BLACK)))
          pt1.BackgroundColor = BaseColor.WHITE
          pt1.Border = PdfPCell.NO_BORDER
          'Add cell to pdf table
          table.AddCell(pt1)
        Next
        ' Counts rows on the current page. When it reaches 40, the next row starts a new page and
        ' the count resets.
        pageCount += 1
      Next

      'sum of total records on the last
      Dim cellTotalLastPage As New PdfPCell(New Phrase("Total Records - " & lv.Items.Count.ToString, New Font(Font.HELVETICA, 8, Font.NORMAL, BaseColor.BLACK)))
      With cellTotalLastPage
        .Colspan = lv.Columns.Count
        .Border = PdfPCell.NO_BORDER
        .HorizontalAlignment = Element.ALIGN_CENTER
      End With
      'Add cell with total records footer
      table.AddCell(cellTotalLastPage)

      'Finally add the filled up table to pdf
      pdfDoc.Add(table)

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
