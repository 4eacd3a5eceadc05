' Stand-in for the outside library CKExcelLB (CKExcelLB.Util.ExcelUtil.CEx), which no registry
' serves: ExcelSave writes a DataTable as an Excel 97-2003 (.xls) workbook, handing on to NPOI.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.CKExcelLB.Util.ExcelUtil

    Public Class CEx

        ''' <summary>
        ''' Shows the save dialog with fileName; on OK writes a header row of column names and a
        ''' row for each data row. Errors are reported in a message box.
        ''' </summary>
        Public Shared Sub ExcelSave(ByVal owner As IWin32Window, ByVal fileName As String _
                , ByVal dialog As SaveFileDialog, ByVal table As DataTable)
            dialog.FileName = fileName
            dialog.Filter = "Excel (*.xls)|*.xls"
            If dialog.ShowDialog(owner) <> DialogResult.OK Then Exit Sub

            Try
                Dim wb As New HSSFWorkbook
                Dim sh As ISheet = wb.CreateSheet("Sheet1")
                Dim rw As IRow = sh.CreateRow(0)
                For c As Integer = 0 To table.Columns.Count - 1
                    rw.CreateCell(c).SetCellValue(table.Columns(c).ColumnName)
                Next
                For r As Integer = 0 To table.Rows.Count - 1
                    rw = sh.CreateRow(r + 1)
                    For c As Integer = 0 To table.Columns.Count - 1
                        If Not IsDBNull(table.Rows(r)(c)) Then _
                                rw.CreateCell(c).SetCellValue(table.Rows(r)(c).ToString)
                    Next
                Next
                Using fs As New IO.FileStream(dialog.FileName, IO.FileMode.Create)
                    wb.Write(fs)
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Excel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
