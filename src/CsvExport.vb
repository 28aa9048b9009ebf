' Writes a ListView to a CSV file: one header line from the column captions, then one line per
' item built from its subitems, the first of which is the item's own text. Every value passes
' through CsvField. The whole text is built in memory before the file is opened, and any exception
' returns False.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Module CsvExport
    Public Function ExportToCsv(WorkingFile As String, lv As ListView) As Boolean
        Try
            Dim stb As New StringBuilder
            Dim strline As String = String.Empty
            For C As Integer = 0 To lv.Columns.Count - 1
                strline += String.Format("{0},", CsvField(lv.Columns(C).Text))
            Next

            ' Substring drops the trailing comma. With no columns, strline is empty, so Substring
            ' throws and the function returns False.
            stb.AppendLine(strline.Substring(0, strline.Length - 1))
            strline = String.Empty

            For Each lvi As ListViewItem In lv.Items
                For Each lvsi As ListViewItem.ListViewSubItem In lvi.SubItems
                    strline += String.Format("{0},", CsvField(lvsi.Text))
                Next

                stb.AppendLine(strline.Substring(0, strline.Length - 1))
                strline = String.Empty
            Next

            ' StreamWriter overwrites any existing file. Because WriteLine follows the AppendLine
            ' calls, the file ends with one extra blank line.
            Dim sw As New StreamWriter(WorkingFile)
            sw.WriteLine(stb.ToString())
            sw.Flush()
            sw.Dispose()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Quotes a value that holds a comma, a quote or a line break, doubling its quotes, so that it
    ''' stays one CSV field.
    ''' </summary>
    Private Function CsvField(ByVal value As String) As String
        If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
        Return """" & value.Replace("""", """""") & """"
    End Function

End Module
