' Reads one worksheet of a template into an array of TextRow objects. Five header values from
' column B, rows 1 to 5, are read once and repeated at the front of every output row. Then each
' sheet row from GetStartRow onward contributes its first 30 columns and its own row number.
' Reading stops at the first row whose 30 columns are all empty, and each row passes through
' removeDescription before it is kept. The result holds rows in sheet order and is empty when the
' first data row is blank.
Imports BelviRex.StringUtility
Imports BelviRex.SchemaManager

Partial Public Class DSR

#Region "Template - Data Read"


    ''' <summary>
    ''' pSheetIndex is passed unchanged to activeSheets.Item, so it follows the indexing of the
    ''' Excel Sheets collection, which starts at 1.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()

        Dim DRNO As String
        Dim done As Boolean = False
        ' Collects rows while their count is still unknown; it is copied into a fixed-size array
        ' once the loop ends.
        Dim rowsList As New ArrayList
        Dim headerRow1 As String
        Dim headerRow2 As String
        ' Marks the sheet row being read. It advances by one on each pass, and its value when a
        ' row is read is stored in slot 35 of that row.
        Dim startRow As Integer = GetStartRow()

        ' Set the culture to "en-AU"
        WorkbookContentManager.SetCultureInfo("en-AU")

        ' The header cells sit in column 2 of rows 1 to 5. They are read once, outside the loop,
        ' and copied into slots 0 to 4 of every row built below.
        headerRow1 = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(1, 2).Value)
        headerRow2 = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(2, 2).Value)
        DRNO = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(3, 2).Value)
        Dim instruction As String = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(4, 2).Value)
        Dim logo As String = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(5, 2).Value)

        ' Each pass reads one sheet row. A single fully blank row ends the read, so data below a
        ' blank gap is never returned.
        While (Not done)

            Dim cell1 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(startRow, 1).Value)
            Dim cell2 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(startRow, 2).value)
            Dim cell3 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(startRow, 3).Value)
            Dim cell4 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 4).value)
            Dim cell5 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 5).value)
            Dim cell6 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 6).value)
            Dim cell7 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 7).value)
            Dim cell8 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 8).value)
            Dim cell9 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 9).value)
            Dim cell10 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 10).value)
            Dim cell11 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 11).value)
            Dim cell12 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 12).value)
            Dim cell13 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 13).value)
            Dim cell14 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 14).value)
            Dim cell15 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 15).value)
            Dim cell16 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 16).value)
            Dim cell17 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 17).value)
            Dim cell18 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 18).value)
            Dim cell19 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 19).value)
            Dim cell20 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 20).value)
            Dim cell21 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 21).value)
            Dim cell22 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 22).value)
            Dim cell23 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 23).value)
            Dim cell24 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 24).value)
            Dim cell25 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 25).value)
            Dim cell26 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 26).value)
            Dim cell27 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 27).value)
            Dim cell28 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 28).value)
            Dim cell29 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 29).value)
            Dim cell30 As String = nullToEmptyString(activeSheets.Item(pSheetIndex).cells(startRow, 30).value)

            ' Only columns 1 to 30 decide whether a row is empty, and a cell counts as empty only
            ' when its string is exactly "". A row with content only beyond column 30 therefore
            ' also ends the loop. Because And is used rather than AndAlso, every comparison is
            ' evaluated.
            If cell1 = "" And cell2 = "" And cell3 = "" And cell4 = "" And cell5 = "" And cell6 = "" And cell7 = "" And _
              cell8 = "" And cell9 = "" And cell10 = "" And cell11 = "" And cell12 = "" And cell13 = "" And cell14 = "" And _
              cell15 = "" And cell16 = "" And cell17 = "" And cell18 = "" And cell19 = "" And cell20 = "" And cell21 = "" And _
              cell22 = "" And cell23 = "" And cell24 = "" And cell25 = "" And cell26 = "" And cell27 = "" And cell28 = "" And _
              cell29 = "" And cell30 = "" Then
                done = True
            End If
            If Not done Then
                Dim row As New TextRow
                ' The upper bound is totalColumn + 5, which gives totalColumn + 6 slots. The
                ' assignments below reach index 35, so totalColumn must be at least 30; with
                ' totalColumn = 30 the array spans exactly 0 to 35.
                ReDim row.cells(totalColumn + 5)
                row.cells(0) = headerRow1              '0
                row.cells(1) = headerRow2              '1
                row.cells(2) = DRNO                    '2
                row.cells(3) = instruction             '3
                row.cells(4) = logo                    '4
                row.cells(5) = cell1                   '5
                row.cells(6) = cell2                   '6
                row.cells(7) = cell3                   '7
                row.cells(8) = cell4                   '8
                row.cells(9) = cell5                   '9
                row.cells(10) = cell6                  '10
                row.cells(11) = cell7                  '11
                row.cells(12) = cell8                  '12
                row.cells(13) = cell9                  '13
                row.cells(14) = cell10                 '14
                row.cells(15) = cell11                 '15
                row.cells(16) = cell12                 '16
                row.cells(17) = cell13                 '17
                row.cells(18) = cell14                 '18
                row.cells(19) = cell15                 '19
                row.cells(20) = cell16                 '20
                row.cells(21) = cell17                 '21
                row.cells(22) = cell18                 '22
                row.cells(23) = cell19                 '23
                row.cells(24) = cell20                 '24
                row.cells(25) = cell21                 '25
                row.cells(26) = cell22                 '26
                row.cells(27) = cell23                 '27
                row.cells(28) = cell24                 '28
                row.cells(29) = cell25                 '29
                row.cells(30) = cell26                 '30
                row.cells(31) = cell27                 '31
                row.cells(32) = cell28                 '32
                row.cells(33) = cell29                 '33
                row.cells(34) = cell30                 '34
                ' Records which sheet row this entry came from as text, for example "7" for a row
                ' read from sheet row 7.
                row.cells(35) = startRow.ToString      '35
                ' Remove all the line descriptions
                row = row.removeDescription()
                ' The row returned by removeDescription replaced the one built above, so the
                ' stored object is that returned row.
                rowsList.Add(row)
            End If

            ' Incremented on every pass, including the final blank one, although that last value
            ' is not used after the loop.
            startRow = startRow + 1

        End While

        ' With no rows, rowsList.Count - 1 is -1, which declares a zero-length array, so the
        ' method returns an empty array rather than Nothing.
        Dim rowArray((rowsList.Count - 1)) As TextRow

        ' Copy the content of arraylist to Array
        For i As Integer = 0 To rowsList.Count - 1
            ' Item returns Object, and the assignment relies on implicit conversion to TextRow.
            ' This holds because only TextRow values are ever added to rowsList.
            rowArray(i) = rowsList.Item(i)
        Next

        Return rowArray

    End Function


#End Region

End Class
