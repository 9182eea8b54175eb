' Reads the five header values in column B, rows 1 to 5, of one worksheet and turns them into a
' single TextRow. The loop runs at most once with data. It ends when all five cells are empty, or
' right after one row is added. The rows it collects are copied from the ArrayList into a TextRow
' array, so callers get either one element or an empty array.
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Excel
Imports ExcelApp = Microsoft.Office.Interop.Excel

Partial Public Class DSR

    ' Untuk ambil data sheet untuk header (dinamis)
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, pSheetIndex As Integer) As TextRow()
        Dim lIsTextRowEmpty As Boolean = False
        Dim lList As ArrayList = New ArrayList
        Dim lrow As Integer

        ' The culture is set before any cell value is turned into text.
        WorkbookContentManager.SetCultureInfo("en-AU")
        While Not (lIsTextRowEmpty)
            Dim ProjectCode As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim ProjectName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim Location As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim BusinessUnit As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim ContactPerson As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' A row is kept if any one of the five cells has text. For example, if only B3 holds a
            ' location, a row is still built.
            If (ProjectCode = "" And
                ProjectName = "" And
                Location = "" And
                BusinessUnit = "" And
                ContactPerson = "") Then
                lIsTextRowEmpty = True
            End If

            If Not lIsTextRowEmpty Then
                Dim lrowdata As New TextRow
                ' The upper bound totalColumn + 5 gives totalColumn + 6 slots. Indices up to 35
                ' are written below, so totalColumn must be at least 30 or an assignment throws.
                ReDim lrowdata.cells(totalColumn + 5)
                lrowdata.cells(0) = ProjectCode
                lrowdata.cells(1) = ProjectName
                lrowdata.cells(2) = Location
                lrowdata.cells(3) = BusinessUnit
                lrowdata.cells(4) = ContactPerson
                ' Positions 5 through 35 are filled with empty strings. Only the first five hold
                ' values from the sheet.
                lrowdata.cells(5) = ""
                lrowdata.cells(6) = ""
                lrowdata.cells(7) = ""
                lrowdata.cells(8) = ""
                lrowdata.cells(9) = ""
                lrowdata.cells(10) = ""
                lrowdata.cells(11) = ""
                lrowdata.cells(12) = ""
                lrowdata.cells(13) = ""
                lrowdata.cells(14) = ""
                lrowdata.cells(15) = ""
                lrowdata.cells(16) = ""
                lrowdata.cells(17) = ""
                lrowdata.cells(18) = ""
                lrowdata.cells(19) = ""
                lrowdata.cells(20) = ""
                lrowdata.cells(21) = ""
                lrowdata.cells(22) = ""
                lrowdata.cells(23) = ""
                lrowdata.cells(24) = ""
                lrowdata.cells(25) = ""
                lrowdata.cells(26) = ""
                lrowdata.cells(27) = ""
                lrowdata.cells(28) = ""
                lrowdata.cells(29) = ""
                lrowdata.cells(30) = ""
                lrowdata.cells(31) = ""
                lrowdata.cells(32) = ""
                lrowdata.cells(33) = ""
                lrowdata.cells(34) = ""
                lrowdata.cells(35) = ""

                ' The TextRow returned by removeDescription replaces the one built above, and that
                ' result is what gets stored.
                lrowdata = lrowdata.removeDescription()
                lList.Add(lrowdata)
                ' This ends the loop after one row, so the same five cells are never read again.
                lIsTextRowEmpty = True
            End If

        End While

        Dim listData As TextRow() = Nothing
        ' If nothing was collected, an upper bound of -1 gives a zero-length array instead of
        ' Nothing.
        ReDim listData(lList.Count - 1)
        For lrow = 0 To lList.Count - 1
            listData(lrow) = lList(lrow)
        Next

        ' Set Return
        Return listData
    End Function


End Class
