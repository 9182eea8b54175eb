Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel

Partial Public Class DSR

#Region "Methods"

    ''' <summary>
    ''' Builds the entry sheet in the active workbook. It writes header details to A1:B5,
    ''' classification lists to hidden columns from 49 onward, and list validations to the coded
    ''' field columns. It then writes headings on contentHeaderRow for columns 1 to 30, autofits,
    ''' and locks rows. It can be rerun, because each rule is deleted before it is added again.
    ''' Errors inside the list and validation block are shown in a message box and the run goes on; any other error ends the run with
    ''' a message box.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        ' Must come before any cell write. The matching Lock_Rows calls sit at the end of the
        ' outer Try, so when the outer catch runs, those calls are skipped.
        WorkbookContentManager.UnLock_All()

        ' Read outside the Try, like the UnLock_All call above, so an exception while reading the
        ' add-in workbook's state is caught by neither handler here and goes straight to the
        ' caller, with the sheet already unlocked. The name serves only as the key for the index
        ' lookup inside the active workbook and is never written to a cell.
        Dim targetSheetName As String = Globals.ThisWorkbook.currentSheetName
        ' Every schema lookup below passes this same value: three attribute reads and seventeen
        ' list reads. The header values and all drop-down lists of one render therefore come from
        ' the same data file. It is read once, so a change to the add-in state during the run has
        ' no effect until the next render.
        Dim currentDataFileName As String = Globals.ThisWorkbook.currentDataFileName
        ' Starts at -1 and is replaced by the lookup before any sheet access. Every later cell,
        ' column and range call goes through xlSheets(targetSheetIndex), so the whole render lands
        ' on the single sheet that lookup picks. The index is not looked up again, even after the
        ' inner catch.
        Dim targetSheetIndex As Integer = -1

        ' 列の起点
        Dim startColumn As Integer = 50
        ' Cursor over the hidden list columns. The write pass advances it, it is reset, and the
        ' validation pass advances it again in the same order.
        Dim columnIndex As Integer = startColumn

        ' --------------------------
        ' エラーハンドリングの開始
        ' --------------------------
        Try
            ' Uses the active workbook, which need not be the add-in's own. With no active
            ' workbook the method does nothing and shows no message.
            Dim activeWorkBook As Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook

            ' The whole render sits inside this test. With no workbook open the Try ends at once:
            ' nothing is written, the rows are not locked again, and no message box appears.
            If Not activeWorkBook Is Nothing Then

                ' xlBook is a second name for the same workbook, and xlSheets is its Sheets
                ' collection. All later access goes through xlSheets with the index found below,
                ' never through the active sheet, so the sheet the user has selected does not
                ' decide where the template goes.
                Dim xlBook As Workbook = activeWorkBook
                Dim xlSheets As Sheets = xlBook.Sheets

                ' The index is used directly with Sheets, which Excel counts from 1.
                targetSheetIndex = WorkbookContentManager.GetSheetIndexByName(activeWorkBook, targetSheetName)

                ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                ' - スキーマのヘッダー情報を埋め込む
                ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Dim name As String = ""
                ' Bracketed because Type is a Visual Basic keyword; the brackets let it serve as a
                ' plain variable name that holds the schema's type attribute for cell B2.
                Dim [type] As String = ""
                ' Like name and [type], this starts empty and is replaced by the lookup before it
                ' is written, so the empty start value never reaches the sheet.
                Dim schemaVersion As String = ""

                ' フォーマット情報
                Dim OrganizationId_ValueList As String() = Nothing
                ' Each list array is read twice further down. Its items are written one per row
                ' into a hidden column, and its Length becomes the last row of that column's
                ' validation formula. Both uses read the same array, so in any one run the rows
                ' written and the rows the drop-down covers agree.
                Dim M_V0SIT_ValueList As String() = Nothing
                Dim M_V0FMT_ValueList As String() = Nothing
                Dim M_V0225_ValueList As String() = Nothing
                Dim M_V0053_ValueList As String() = Nothing
                Dim M_V0249_ValueList As String() = Nothing
                Dim M_Flag_ValueList As String() = Nothing
                Dim M_V0CPT_ValueList As String() = Nothing
                Dim M_V0053_ValueList2 As String() = Nothing
                Dim O_V0249_ValueList As String() = Nothing
                Dim O_V0BSS_ValueList As String() = Nothing
                Dim O_V0053_ValueList As String() = Nothing
                Dim O_V0UDT_ValueList As String() = Nothing
                Dim O_V0249_ValueList2 As String() = Nothing
                Dim M_Flag_ValueList2 As String() = Nothing
                Dim M_Flag_ValueList3 As String() = Nothing
                Dim M_Flag_ValueList4 As String() = Nothing
                Dim Y_V0SIT_ValueList As String() = Nothing

                ' ファイルのプロパティを取得する
                name = SchemaManager.GetAttributeValue(currentDataFileName, "name", "fixed")
                ' Same call shape as the name lookup, changing only the attribute name. The three
                ' results go to B1, B2 and B3, in the order they are fetched here.
                [type] = SchemaManager.GetAttributeValue(currentDataFileName, "type", "fixed")
                schemaVersion = SchemaManager.GetAttributeValue(currentDataFileName, "schemaVersion", "fixed")

                ' Codes shared by several fields (M_V0053, O_V0249, M_Flag) are fetched once per
                ' field, so every validated column gets its own hidden list column. The order of
                ' these calls matches the order of the list columns.
                M_V0SIT_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0SIT")
                M_V0FMT_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0FMT")
                M_V0225_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0225")
                M_V0053_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0053")
                M_V0249_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0249")
                M_Flag_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_Flag")
                M_V0CPT_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0CPT")
                ' Second read of the M_V0053 key into a separate array. The write pass puts this
                ' copy in column 57 and the validation pass points field column 13 at it, while
                ' the first copy in column 53 serves column 7.
                M_V0053_ValueList2 = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0053")
                O_V0249_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0249")
                O_V0BSS_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0BSS")
                O_V0053_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0053")
                O_V0UDT_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0UDT")
                ' Second read of the O_V0249 key. This copy ends up in column 62 for field column
                ' 24, while the first copy in column 58 serves column 17.
                O_V0249_ValueList2 = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0249")
                ' The M_Flag key is read four times in all: this line, the next two and the
                ' earlier M_Flag_ValueList. The four copies land in columns 55, 63, 64 and 65 and
                ' drive the flag fields in columns 10, 25, 26 and 27.
                M_Flag_ValueList2 = SchemaManager.GetClassificationValueList(currentDataFileName, "M_Flag")
                M_Flag_ValueList3 = SchemaManager.GetClassificationValueList(currentDataFileName, "M_Flag")
                M_Flag_ValueList4 = SchemaManager.GetClassificationValueList(currentDataFileName, "M_Flag")
                ' This array is filled from the key O_V0SIT. It is the last list written, so it
                ' goes to column 66 and backs the drop-down on column 30, the previous securities
                ' identification type field.
                Y_V0SIT_ValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0SIT")

                ' Header values go in column B, rows 1 to 3. Their titles in column A are written
                ' further down. The strip of rows 1 to 6 later removes the column 2 drop-down from
                ' these cells.
                xlSheets(targetSheetIndex).Cells(1, 2) = name
                ' The title labels for rows 1 to 3 are written to column A much later. Because the
                ' values go in first, they are already on the sheet even when a later step fails
                ' and the outer catch ends the run.
                xlSheets(targetSheetIndex).Cells(2, 2) = [type]
                xlSheets(targetSheetIndex).Cells(3, 2) = schemaVersion

                ' セルの書式を設定
                xlSheets(targetSheetIndex).Cells(4, 2) = ""
                ' Cleared on every run so that an organization ID from an earlier run does not
                ' carry over. The text format keeps leading zeros in the ID the user types.
                xlSheets(targetSheetIndex).Cells(4, 2).NumberFormat = "@"

                ' The text format must be set before the value is written. If the value were
                ' written first, Excel would turn the yyyy-MM-dd string into a date serial.
                xlSheets(targetSheetIndex).Cells(5, 2).NumberFormat = "@"
                ' The date comes from the local clock at render time. Rendering again in a later
                ' month therefore overwrites B5 with that month's end, and any value the user
                ' typed into B5 is replaced on every render.
                Dim monthEnd As DateTime = DateTimeUtility.LastDayOfMonth(Now())
                ' Builds yyyy-MM-dd text from the last day of the current month. "MM-dd" pads to
                ' two digits, so a September month end ends in -09-30.
                xlSheets(targetSheetIndex).Cells(5, 2) = monthEnd.Year.ToString() & "-" & monthEnd.ToString("MM-dd")

                ' 入力規則用のリストを書き出す
                Try
                    ' 2 - 1. OrganizationId_ValueList
                    If Not IsNothing(OrganizationId_ValueList) Then
                        ' The loop index starts at 0 but rows start at 1, hence cnt + 1. A
                        ' three-item list fills rows 1 to 3 of column 49, the same rows the B4
                        ' rule names. An empty array runs the loop zero times and writes nothing.
                        For cnt As Integer = 0 To OrganizationId_ValueList.Length - 1
                            ' Kept in column startColumn - 1 (49), one column left of the
                            ' classification lists. The B4 rule and the hiding loop both start
                            ' from that column.
                            xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex - 1) = OrganizationId_ValueList(cnt)
                        Next
                    End If

                    ' 2 - 2. M_V0SIT_ValueList
                    For cnt As Integer = 0 To M_V0SIT_ValueList.Length - 1
                        ' The first list goes into column startColumn (50) with no increment.
                        ' Every later block increments first, so the 17 lists fill columns 50 to
                        ' 66 in the order listed, each from row 1 down to its length. A Nothing
                        ' list throws here. The surrounding catch then skips every later list and
                        ' every validation, because all writes finish before the first rule is
                        ' added.
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0SIT_ValueList(cnt)
                    Next

                    ' 2 - 3. M_V0FMT_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 51. If this array were Nothing, the Length call would throw with the
                    ' cursor at 51. The inner catch would then skip every rule, and the hiding
                    ' loop would run from 49 to 51, with column 50 as the only list written in
                    ' this run.
                    For cnt As Integer = 0 To M_V0FMT_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0FMT_ValueList(cnt)
                    Next

                    ' 2 - 4. M_V0225_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 52, later the source for field column 6. Each block below follows the
                    ' same pattern: add one to the cursor, then write rows 1 to Length. An empty
                    ' array passes here without error and fails only when its rule is added.
                    For cnt As Integer = 0 To M_V0225_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0225_ValueList(cnt)
                    Next

                    ' 2 - 5. M_V0053_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 53 holds the first of the two M_V0053 copies; its rule goes on field
                    ' column 7.
                    For cnt As Integer = 0 To M_V0053_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0053_ValueList(cnt)
                    Next

                    ' 2 - 6. M_V0249_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 54, used by field column 8, the country of registration.
                    For cnt As Integer = 0 To M_V0249_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0249_ValueList(cnt)
                    Next

                    ' 2 - 7. M_Flag_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 55 holds the first M_Flag copy, used by field column 10.
                    For cnt As Integer = 0 To M_Flag_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_Flag_ValueList(cnt)
                    Next

                    ' 2 - 8. M_V0CPT_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 56, used by field column 12, the coupon rate type.
                    For cnt As Integer = 0 To M_V0CPT_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0CPT_ValueList(cnt)
                    Next

                    ' 2 - 9. M_V0053_ValueList2
                    columnIndex = columnIndex + 1
                    ' Column 57 holds the second M_V0053 copy. Writing the same codes again in
                    ' their own column keeps one list column for each validated field, so the
                    ' validation pass can move the cursor exactly one step per rule.
                    For cnt As Integer = 0 To M_V0053_ValueList2.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_V0053_ValueList2(cnt)
                    Next

                    ' 2 - 10. O_V0249_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 58 holds the first O_V0249 copy, for field column 17.
                    For cnt As Integer = 0 To O_V0249_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = O_V0249_ValueList(cnt)
                    Next

                    ' 2 - 11. O_V0BSS_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 59, for field column 18.
                    For cnt As Integer = 0 To O_V0BSS_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = O_V0BSS_ValueList(cnt)
                    Next

                    ' 2 - 12. O_V0053_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 60, for field column 19.
                    For cnt As Integer = 0 To O_V0053_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = O_V0053_ValueList(cnt)
                    Next

                    ' 2 - 13. O_V0UDT_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 61, for field column 21.
                    For cnt As Integer = 0 To O_V0UDT_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = O_V0UDT_ValueList(cnt)
                    Next

                    ' 2 - 14. O_V0249_ValueList2
                    columnIndex = columnIndex + 1
                    ' Column 62 holds the second O_V0249 copy, for field column 24.
                    For cnt As Integer = 0 To O_V0249_ValueList2.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = O_V0249_ValueList2(cnt)
                    Next

                    ' 2 - 15. M_Flag_ValueList2
                    columnIndex = columnIndex + 1
                    ' Column 63 holds the second M_Flag copy, for field column 25.
                    For cnt As Integer = 0 To M_Flag_ValueList2.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_Flag_ValueList2(cnt)
                    Next

                    ' 2 - 16. M_Flag_ValueList3
                    columnIndex = columnIndex + 1
                    ' Column 64 holds the third M_Flag copy, for field column 26.
                    For cnt As Integer = 0 To M_Flag_ValueList3.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_Flag_ValueList3(cnt)
                    Next

                    ' 2 - 17. M_Flag_ValueList4
                    columnIndex = columnIndex + 1
                    ' Column 65 holds the fourth M_Flag copy, for field column 27. The four M_Flag
                    ' arrays are fetched separately, so a change to the M_Flag codes reaches all
                    ' four columns on the next render.
                    For cnt As Integer = 0 To M_Flag_ValueList4.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = M_Flag_ValueList4(cnt)
                    Next

                    ' 2 - 18. Y_V0SIT_ValueList
                    columnIndex = columnIndex + 1
                    ' Column 66 is the last list column. Adding an eighteenth list takes a new
                    ' block here and a matching validation block at the same position in the pass
                    ' below. The hiding loop needs no change because it ends wherever the cursor
                    ' ends.
                    For cnt As Integer = 0 To Y_V0SIT_ValueList.Length - 1
                        xlSheets(targetSheetIndex).Cells(cnt + 1, columnIndex) = Y_V0SIT_ValueList(cnt)
                    Next

                    ' Restarts the cursor at the first list column for the validation pass. That
                    ' pass must step through the list columns in exactly the order the write pass
                    ' used above, one step per field column. Otherwise a field would point at
                    ' another field's codes. When all 17 lists are written, the cursor ends at
                    ' column 66, and the hiding loop further down relies on that.
                    columnIndex = startColumn

                    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' ここからセルに入力規則をかける
                    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                    ' 50 - 2. M_V0SIT_ValueList
                    Dim cell As Range = xlSheets(targetSheetIndex).columns(2)
                    ' Excel will not add a rule where one already exists, so the old rule is
                    ' cleared first. This is what lets the template be rendered again on the same
                    ' sheet.
                    cell.Validation.Delete()
                    ' The rule covers all of column 2, so every data row shares one drop-down, and
                    ' the absolute reference keeps it fixed as rows are added. Example: a
                    ' three-item list in column 50 gives =$X$1:$X$3, where X is the letter the
                    ' helper returns for 50. An empty list gives a range ending at row 0, which is
                    ' not a valid row, so Add fails and the catch skips all later rules. Only the
                    ' first Length rows are read, so leftover values below them from an earlier,
                    ' longer run are ignored.
                    cell.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0SIT_ValueList.Length.ToString() _
                                                    & "")
                    cell.ColumnWidth = 20

                    ' 50 - 3. M_V0FMT_ValueList
                    columnIndex = columnIndex + 1

                    ' The target field column is a fixed number in each block, while the list
                    ' column comes from the cursor. To move a field, change this number and leave
                    ' the cursor steps alone.
                    Dim cell1 As Range = xlSheets(targetSheetIndex).columns(3)
                    cell1.Validation.Delete()
                    ' Same rule as for column 2 with the cursor one step on, so Formula1 names
                    ' column 51 from row 1 down to the M_V0FMT length. Each rule takes its last
                    ' row from its own array, so lists of different lengths each get an exact
                    ' range.
                    cell1.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0FMT_ValueList.Length.ToString() _
                                                    & "")
                    cell1.ColumnWidth = 20
                    ' Only this block calls AutoFit right after setting the width, so column 3 is
                    ' fitted to its contents at this point. The other validated columns keep width
                    ' 20 until the final autofit loop.
                    cell1.AutoFit()

                    ' 50 - 6. M_V0225_ValueList
                    columnIndex = columnIndex + 1

                    ' Columns 4 and 5 get no rule, so their fields take free text. The cursor
                    ' moves one step per rule, not per field column, so skipped field columns use
                    ' up no list columns: column 6 reads list column 52.
                    Dim cell2 As Range = xlSheets(targetSheetIndex).columns(6)
                    cell2.Validation.Delete()
                    cell2.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0225_ValueList.Length.ToString() _
                                                    & "")
                    cell2.ColumnWidth = 20

                    ' 50 - 7. M_V0053_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 7 reads list column 53. Rules are added in rising field-column order.
                    ' If Add fails here, columns 2, 3 and 6 keep their rules, columns 7 onward get
                    ' none, and the hiding loop stops at 53, so columns 54 to 66 stay visible.
                    Dim cell3 As Range = xlSheets(targetSheetIndex).columns(7)
                    cell3.Validation.Delete()
                    cell3.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0053_ValueList.Length.ToString() _
                                                    & "")
                    cell3.ColumnWidth = 20

                    ' 50 - 8. M_V0249_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 8 reads list column 54. Column 9, the issue date, has no list and
                    ' takes free input in the text format set later.
                    Dim cell4 As Range = xlSheets(targetSheetIndex).columns(8)
                    cell4.Validation.Delete()
                    cell4.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0249_ValueList.Length.ToString() _
                                                    & "")
                    cell4.ColumnWidth = 20

                    ' 50 - 10. M_Flag_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 10 reads list column 55, the first M_Flag copy. Column 11, the
                    ' maturity date, is skipped like column 9.
                    Dim cell5 As Range = xlSheets(targetSheetIndex).columns(10)
                    cell5.Validation.Delete()
                    cell5.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_Flag_ValueList.Length.ToString() _
                                                    & "")
                    cell5.ColumnWidth = 20

                    ' 50 - 12. M_V0CPT_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 12 reads list column 56. As in every block, the Delete before the Add
                    ' removes any rule on the column, whether it came from an earlier render or
                    ' was set by hand.
                    Dim cell6 As Range = xlSheets(targetSheetIndex).columns(12)
                    cell6.Validation.Delete()
                    cell6.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0CPT_ValueList.Length.ToString() _
                                                    & "")
                    cell6.ColumnWidth = 20

                    ' 50 - 13. M_V0053_ValueList2
                    columnIndex = columnIndex + 1

                    ' Column 13 reads list column 57, the second M_V0053 copy. It holds the same
                    ' codes as column 53, which backs column 7, so the two currency fields offer
                    ' the same choices from separate ranges.
                    Dim cell7 As Range = xlSheets(targetSheetIndex).columns(13)
                    cell7.Validation.Delete()
                    cell7.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_V0053_ValueList2.Length.ToString() _
                                                    & "")
                    cell7.ColumnWidth = 20

                    ' 50 - 17. O_V0249_ValueList
                    columnIndex = columnIndex + 1

                    ' The field columns jump from 13 to 17, so columns 14, 15 and 16 have no rule.
                    ' Column 17 reads list column 58, the first O_V0249 copy.
                    Dim cell8 As Range = xlSheets(targetSheetIndex).columns(17)
                    cell8.Validation.Delete()
                    cell8.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & O_V0249_ValueList.Length.ToString() _
                                                    & "")
                    cell8.ColumnWidth = 20

                    ' 50 - 18. O_V0BSS_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 18 reads list column 59.
                    Dim cell9 As Range = xlSheets(targetSheetIndex).columns(18)
                    cell9.Validation.Delete()
                    cell9.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & O_V0BSS_ValueList.Length.ToString() _
                                                    & "")
                    cell9.ColumnWidth = 20

                    ' 50 - 19. O_V0053_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 19 reads list column 60, which is filled from O_V0053, a different
                    ' key from the M_V0053 lists behind columns 7 and 13.
                    Dim cell10 As Range = xlSheets(targetSheetIndex).columns(19)
                    cell10.Validation.Delete()
                    cell10.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & O_V0053_ValueList.Length.ToString() _
                                                    & "")
                    cell10.ColumnWidth = 20

                    ' 50 - 21. O_V0UDT_ValueList
                    columnIndex = columnIndex + 1

                    ' Column 21 reads list column 61. Column 20, the guarantee amount, has no
                    ' rule, and neither do columns 22 and 23 after it.
                    Dim cell11 As Range = xlSheets(targetSheetIndex).columns(21)
                    cell11.Validation.Delete()
                    cell11.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & O_V0UDT_ValueList.Length.ToString() _
                                                    & "")
                    cell11.ColumnWidth = 20

                    ' 50 - 24. O_V0249_ValueList2
                    columnIndex = columnIndex + 1

                    ' Column 24 reads list column 62, the second O_V0249 copy, so it offers the
                    ' same codes as column 17.
                    Dim cell12 As Range = xlSheets(targetSheetIndex).columns(24)
                    cell12.Validation.Delete()
                    cell12.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & O_V0249_ValueList2.Length.ToString() _
                                                    & "")
                    cell12.ColumnWidth = 20

                    ' 50 - 25. M_Flag_ValueList2
                    columnIndex = columnIndex + 1

                    ' Columns 25, 26 and 27 read list columns 63, 64 and 65, each its own M_Flag
                    ' copy. Together with column 10, these are the four flag fields in the
                    ' headings.
                    Dim cell13 As Range = xlSheets(targetSheetIndex).columns(25)
                    cell13.Validation.Delete()
                    cell13.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_Flag_ValueList2.Length.ToString() _
                                                    & "")
                    cell13.ColumnWidth = 20

                    ' 50 - 26. M_Flag_ValueList3
                    columnIndex = columnIndex + 1

                    Dim cell14 As Range = xlSheets(targetSheetIndex).columns(26)
                    cell14.Validation.Delete()
                    cell14.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_Flag_ValueList3.Length.ToString() _
                                                    & "")
                    cell14.ColumnWidth = 20

                    ' 50 - 27. M_Flag_ValueList4
                    columnIndex = columnIndex + 1

                    Dim cell15 As Range = xlSheets(targetSheetIndex).columns(27)
                    cell15.Validation.Delete()
                    cell15.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & M_Flag_ValueList4.Length.ToString() _
                                                    & "")
                    cell15.ColumnWidth = 20

                    ' 50 - 30. Y_V0SIT_ValueList
                    columnIndex = columnIndex + 1

                    ' The last rule: column 30 reads list column 66, and columns 28 and 29 take
                    ' free text. After this Add succeeds, the cursor stays at 66 and is not moved
                    ' again.
                    Dim cell16 As Range = xlSheets(targetSheetIndex).columns(30)
                    cell16.Validation.Delete()
                    cell16.Validation.Add(Type:=XlDVType.xlValidateList, _
                                        AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                        Operator:=XlFormatConditionOperator.xlBetween, _
                                        Formula1:="=$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$1:$" _
                                                    & WorkbookContentManager.ColumnIndexToColumnLetter(columnIndex) _
                                                    & "$" _
                                                    & Y_V0SIT_ValueList.Length.ToString() _
                                                    & "")
                    cell16.ColumnWidth = 20
                Catch ex As Exception
                    ' The message shows the exception text. After it, the method carries on: the
                    ' strip loop, the headings, the hiding, the autofit and the locking still run,
                    ' and the rules added before the failure stay on the sheet.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                ' ----------------------------------------------
                ' セルに入力規則が掛かっている場合の規則を削除
                ' ----------------------------------------------
                For i = 0 To 30
                    ' The whole-column rules above also cover rows 1 to 6, including the header
                    ' values in column B. This strips any rule from those rows so the header cells
                    ' take free input. It must run after the column rules and before the
                    ' organization ID rule on B4, because B4 lies inside this range and would lose
                    ' its rule again.
                    xlSheets(targetSheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(i) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(i) & "6").Validation.Delete()
                Next

                ' 組織IDのセルに入力規則をかける
                If Not IsNothing(OrganizationId_ValueList) Then
                    ' The strip loop above has already removed rules from B1:B6, so this Delete
                    ' normally finds nothing, and Add always starts from a cell with no rule.
                    xlSheets(targetSheetIndex).Cells(4, 2).Validation.Delete()
                    ' Points at the list kept in column startColumn - 1. Its row count comes from
                    ' the same array, so the column and the length must stay in step with the
                    ' write loop at the top of the inner block.
                    xlSheets(targetSheetIndex).Cells(4, 2).Validation.Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(startColumn - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(startColumn - 1) & "$" & OrganizationId_ValueList.Length.ToString() & "")
                End If

                ' ヘッダー部のセル
                Dim nameTitle As Range = xlSheets(targetSheetIndex).Cells(1, 1)
                ' B4 gets no handle here, so it keeps the cleared, text-formatted value and any
                ' list rule added above.
                Dim typeTitle As Range = xlSheets(targetSheetIndex).Cells(2, 1)
                ' Title handles for rows 1 to 5 of column A. Each title gets its label, fill and
                ' border below. Together with the value handles, these are the only header-block
                ' cells formatted.
                Dim schemaVersionTitle As Range = xlSheets(targetSheetIndex).Cells(3, 1)
                Dim organizationIdTitle As Range = xlSheets(targetSheetIndex).Cells(4, 1)
                Dim dataSetDateTitle As Range = xlSheets(targetSheetIndex).Cells(5, 1)
                ' These value handles point at the cells written near the top of the method. Only
                ' alignment, fill, border and rule removal are applied through them, so the values
                ' fetched earlier are left as they are.
                Dim nameValue As Range = xlSheets(targetSheetIndex).Cells(1, 2)
                Dim typeValue As Range = xlSheets(targetSheetIndex).Cells(2, 2)
                Dim schemaVersionValue As Range = xlSheets(targetSheetIndex).Cells(3, 2)
                ' B5 gets format, alignment and rule removal below but no fill or border, so it
                ' looks different from B1 to B3.
                Dim dataSetDateValue As Range = xlSheets(targetSheetIndex).Cells(5, 2)

                ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                ' - スキーマの属性情報を埋め込む
                ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Dim rowIndex As Integer = -1

                ' 項目ヘッダー行
                rowIndex = Globals.ThisWorkbook.contentHeaderRow

                ' Column numbers here must match the validation targets above. For example, column
                ' 2 is validated against the first list (M_V0SIT), and column 30 against the last
                ' one.
                Dim securitiesCode As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 1)
                Dim securitiesIdentificationType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 2)
                Dim financialMarketInstrumentType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 3)
                Dim debtSecuritiesName As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 4)
                Dim issuerId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 5)
                Dim issuerUniqueIdType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 6)
                Dim currencyId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 7)
                Dim countryIdOfRegistration As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 8)
                Dim issueDate As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 9)
                Dim perpetualBondFlag As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 10)
                Dim maturityDate As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 11)
                Dim couponRateType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 12)
                Dim couponCurrencyId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 13)
                Dim couponRate As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 14)
                Dim couponRateMargin As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 15)
                Dim guarantorName As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 16)
                Dim guarantorCountryId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 17)
                Dim businessSectorOfGuarantor As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 18)
                Dim guaranteeCurrencyId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 19)
                Dim guaranteeAmount As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 20)
                Dim underlyingType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 21)
                Dim underlyingName As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 22)
                Dim underlyingOwnerName As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 23)
                Dim underlyingCountryId As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 24)
                Dim convertibleBondFlag As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 25)
                Dim structuredBondFlag As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 26)
                Dim securitizationBondFlag As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 27)
                Dim description As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 28)
                Dim previousSecuritiesCode As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 29)
                ' Column 30 is the last field column. The strip loop and the autofit loop both
                ' stop at 30, so a field added past column 30 needs a new handle here and both
                ' loop bounds raised.
                Dim previousSecuritiesIdentificationType As Range = xlSheets(targetSheetIndex).Cells(rowIndex, 30)


                ' *********************************************************************
                ' スキーマの項目属性情報を埋め込む
                ' 見出しには色を付ける
                ' 名前

                nameTitle.Value = "Name"
                ' Heading cells sit on contentHeaderRow, which the rows 1 to 6 strip above does
                ' not reach unless it is 6 or less. Deleting here keeps the column drop-downs off
                ' the headings themselves. The same call follows every heading below.
                nameTitle.Validation.Delete()
                ' All five title cells get fill 36 and border 48, and the three value cells B1 to
                ' B3 get fill 15 and border 2. A new header row should use the same numbers to
                ' match.
                nameTitle.Interior.ColorIndex = 36
                nameTitle.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                nameTitle.Borders.ColorIndex = 48
                nameTitle.ColumnWidth = 16

                nameValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                nameValue.Interior.ColorIndex = 15
                nameValue.Borders.ColorIndex = 2
                ' B1 already lost its rule in the strip loop, and this Delete repeats that. The
                ' same holds for the Delete calls on B2, B3 and B5 below.
                nameValue.Validation.Delete()

                ' 種別
                typeTitle.Value = "Type"
                typeTitle.Validation.Delete()
                typeTitle.Interior.ColorIndex = 36
                typeTitle.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                typeTitle.Borders.ColorIndex = 48

                typeValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                typeValue.Validation.Delete()
                typeValue.Interior.ColorIndex = 15
                typeValue.Borders.ColorIndex = 2

                ' スキーマバージョン
                schemaVersionTitle.Value = "Schema version"
                schemaVersionTitle.Validation.Delete()
                schemaVersionTitle.Interior.ColorIndex = 36
                schemaVersionTitle.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                schemaVersionTitle.Borders.ColorIndex = 48

                schemaVersionValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                schemaVersionValue.Validation.Delete()
                schemaVersionValue.Interior.ColorIndex = 15
                schemaVersionValue.Borders.ColorIndex = 2

                ' データ提出者
                organizationIdTitle.Value = "Organization Id"
                organizationIdTitle.Validation.Delete()
                organizationIdTitle.Interior.ColorIndex = 36
                organizationIdTitle.HorizontalAlignment = XlHAlign.xlHAlignLeft
                organizationIdTitle.Borders.ColorIndex = 48

                ' データセット日付
                dataSetDateTitle.Value = "Data Set Date"
                dataSetDateTitle.Validation.Delete()
                dataSetDateTitle.Interior.ColorIndex = 36
                dataSetDateTitle.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                dataSetDateTitle.Borders.ColorIndex = 48

                ' B5 already has this text format from before the date was written. Setting it
                ' again does not change the stored date text.
                dataSetDateValue.NumberFormat = "@"
                dataSetDateValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                dataSetDateValue.Validation.Delete()

                ' Text format on the whole column keeps codes with leading zeros and date-like
                ' entries as typed. Without it, Excel would turn them into numbers or date
                ' serials. It affects values typed afterwards and does not rewrite values already
                ' stored as numbers.
                securitiesCode.EntireColumn.NumberFormat = "@"
                ' Every heading goes through MergeString with the same arguments 25 and 0, so all
                ' thirty headings are built the same way. A new heading should use the same call
                ' to match.
                securitiesCode.Value = StringUtility.MergeString("Securities Code", 25, 0)
                securitiesCode.Validation.Delete()
                securitiesCode.Interior.ColorIndex = 36
                securitiesCode.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                securitiesCode.Borders.ColorIndex = 48

                ' The column 2 format also covers the header values in B1 to B5. Those cells were
                ' written earlier and keep their stored values, while anything typed there
                ' afterwards is kept as text.
                securitiesIdentificationType.EntireColumn.NumberFormat = "@"
                securitiesIdentificationType.Value = StringUtility.MergeString("Securities Identification Type", 25, 0)
                securitiesIdentificationType.Validation.Delete()
                securitiesIdentificationType.Interior.ColorIndex = 36
                securitiesIdentificationType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                securitiesIdentificationType.Borders.ColorIndex = 48

                financialMarketInstrumentType.EntireColumn.NumberFormat = "@"
                financialMarketInstrumentType.Value = StringUtility.MergeString("Financial Market Instrument Type", 25, 0)
                financialMarketInstrumentType.Validation.Delete()
                financialMarketInstrumentType.Interior.ColorIndex = 36
                financialMarketInstrumentType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                financialMarketInstrumentType.Borders.ColorIndex = 48

                ' Column 4 gets text format and a heading but no list rule, so any value may be
                ' typed. The same holds for columns 1, 5, 9, 11, 14, 15, 16, 20, 22, 23, 28 and
                ' 29: thirteen free columns beside the seventeen validated ones.
                debtSecuritiesName.EntireColumn.NumberFormat = "@"
                debtSecuritiesName.Value = StringUtility.MergeString("Debt Securities Name", 25, 0)
                debtSecuritiesName.Validation.Delete()
                debtSecuritiesName.Interior.ColorIndex = 36
                debtSecuritiesName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                debtSecuritiesName.Borders.ColorIndex = 48

                issuerId.EntireColumn.NumberFormat = "@"
                issuerId.Value = StringUtility.MergeString("Issuer Id", 25, 0)
                issuerId.Validation.Delete()
                issuerId.Interior.ColorIndex = 36
                issuerId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                issuerId.Borders.ColorIndex = 48

                issuerUniqueIdType.EntireColumn.NumberFormat = "@"
                issuerUniqueIdType.Value = StringUtility.MergeString("Issuer Unique Id Type", 25, 0)
                issuerUniqueIdType.Validation.Delete()
                issuerUniqueIdType.Interior.ColorIndex = 36
                issuerUniqueIdType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                issuerUniqueIdType.Borders.ColorIndex = 48

                currencyId.EntireColumn.NumberFormat = "@"
                currencyId.Value = StringUtility.MergeString("Currency Id", 25, 0)
                currencyId.Validation.Delete()
                currencyId.Interior.ColorIndex = 36
                currencyId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                currencyId.Borders.ColorIndex = 48

                countryIdOfRegistration.EntireColumn.NumberFormat = "@"
                countryIdOfRegistration.Value = StringUtility.MergeString("Country Id of Registration", 25, 0)
                countryIdOfRegistration.Validation.Delete()
                countryIdOfRegistration.Interior.ColorIndex = 36
                countryIdOfRegistration.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                countryIdOfRegistration.Borders.ColorIndex = 48

                issueDate.EntireColumn.NumberFormat = "@"
                issueDate.Value = StringUtility.MergeString("Issue Date", 25, 0)
                issueDate.Validation.Delete()
                issueDate.Interior.ColorIndex = 36
                issueDate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                issueDate.Borders.ColorIndex = 48

                perpetualBondFlag.EntireColumn.NumberFormat = "@"
                perpetualBondFlag.Value = StringUtility.MergeString("Perpetual Bond Flag", 25, 0)
                perpetualBondFlag.Validation.Delete()
                perpetualBondFlag.Interior.ColorIndex = 36
                perpetualBondFlag.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                perpetualBondFlag.Borders.ColorIndex = 48

                maturityDate.EntireColumn.NumberFormat = "@"
                maturityDate.Value = StringUtility.MergeString("Maturity Date", 25, 0)
                maturityDate.Validation.Delete()
                maturityDate.Interior.ColorIndex = 36
                maturityDate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                maturityDate.Borders.ColorIndex = 48

                couponRateType.EntireColumn.NumberFormat = "@"
                couponRateType.Value = StringUtility.MergeString("Coupon Rate Type", 25, 0)
                couponRateType.Validation.Delete()
                couponRateType.Interior.ColorIndex = 36
                couponRateType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                couponRateType.Borders.ColorIndex = 48

                couponCurrencyId.EntireColumn.NumberFormat = "@"
                couponCurrencyId.Value = StringUtility.MergeString("Coupon Currency Id", 25, 0)
                couponCurrencyId.Validation.Delete()
                couponCurrencyId.Interior.ColorIndex = 36
                couponCurrencyId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                couponCurrencyId.Borders.ColorIndex = 48

                ' Coupon Rate in column 14 is text formatted like every other field column, so
                ' rates typed here are stored as strings.
                couponRate.EntireColumn.NumberFormat = "@"
                couponRate.Value = StringUtility.MergeString("Coupon Rate", 25, 0)
                couponRate.Validation.Delete()
                couponRate.Interior.ColorIndex = 36
                couponRate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                couponRate.Borders.ColorIndex = 48

                couponRateMargin.EntireColumn.NumberFormat = "@"
                couponRateMargin.Value = StringUtility.MergeString("Coupon Rate Margin", 25, 0)
                couponRateMargin.Validation.Delete()
                couponRateMargin.Interior.ColorIndex = 36
                ' Columns 15 and 16 right-align their headings, while every other heading in the
                ' row is left aligned.
                couponRateMargin.HorizontalAlignment = XlHAlign.xlHAlignRight
                couponRateMargin.Borders.ColorIndex = 48

                guarantorName.EntireColumn.NumberFormat = "@"
                guarantorName.Value = StringUtility.MergeString("Guarantor Name", 25, 0)
                guarantorName.Validation.Delete()
                guarantorName.Interior.ColorIndex = 36
                guarantorName.Cells.HorizontalAlignment = XlHAlign.xlHAlignRight
                guarantorName.Borders.ColorIndex = 48

                guarantorCountryId.EntireColumn.NumberFormat = "@"
                guarantorCountryId.Value = StringUtility.MergeString("Guarantor Country Id", 25, 0)
                guarantorCountryId.Validation.Delete()
                guarantorCountryId.Interior.ColorIndex = 36
                guarantorCountryId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                guarantorCountryId.Borders.ColorIndex = 48

                businessSectorOfGuarantor.EntireColumn.NumberFormat = "@"
                businessSectorOfGuarantor.Value = StringUtility.MergeString("Business Sector of Guarantor", 25, 0)
                businessSectorOfGuarantor.Validation.Delete()
                businessSectorOfGuarantor.Interior.ColorIndex = 36
                businessSectorOfGuarantor.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                businessSectorOfGuarantor.Borders.ColorIndex = 48

                guaranteeCurrencyId.EntireColumn.NumberFormat = "@"
                guaranteeCurrencyId.Value = StringUtility.MergeString("Guarantee Currency Id", 25, 0)
                guaranteeCurrencyId.Validation.Delete()
                guaranteeCurrencyId.Interior.ColorIndex = 36
                guaranteeCurrencyId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                guaranteeCurrencyId.Borders.ColorIndex = 48

                ' Guarantee Amount in column 20 gets no list rule and the text format, so amounts
                ' typed here are stored as strings.
                guaranteeAmount.EntireColumn.NumberFormat = "@"
                guaranteeAmount.Value = StringUtility.MergeString("Guarantee Amount", 25, 0)
                guaranteeAmount.Validation.Delete()
                guaranteeAmount.Interior.ColorIndex = 36
                guaranteeAmount.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                guaranteeAmount.Borders.ColorIndex = 48

                underlyingType.EntireColumn.NumberFormat = "@"
                underlyingType.Value = StringUtility.MergeString("Underlying Type", 25, 0)
                underlyingType.Validation.Delete()
                underlyingType.Interior.ColorIndex = 36
                underlyingType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                underlyingType.Borders.ColorIndex = 48

                underlyingName.EntireColumn.NumberFormat = "@"
                underlyingName.Value = StringUtility.MergeString("Underlying Name", 25, 0)
                underlyingName.Validation.Delete()
                underlyingName.Interior.ColorIndex = 36
                underlyingName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                underlyingName.Borders.ColorIndex = 48

                underlyingOwnerName.EntireColumn.NumberFormat = "@"
                underlyingOwnerName.Value = StringUtility.MergeString("Underlying Owner Name", 25, 0)
                underlyingOwnerName.Validation.Delete()
                underlyingOwnerName.Interior.ColorIndex = 36
                underlyingOwnerName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                underlyingOwnerName.Borders.ColorIndex = 48

                underlyingCountryId.EntireColumn.NumberFormat = "@"
                underlyingCountryId.Value = StringUtility.MergeString("Underlying Country Id", 25, 0)
                underlyingCountryId.Validation.Delete()
                underlyingCountryId.Interior.ColorIndex = 36
                underlyingCountryId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                underlyingCountryId.Borders.ColorIndex = 48

                convertibleBondFlag.EntireColumn.NumberFormat = "@"
                convertibleBondFlag.Value = StringUtility.MergeString("Convertible Bond Flag", 25, 0)
                convertibleBondFlag.Validation.Delete()
                convertibleBondFlag.Interior.ColorIndex = 36
                convertibleBondFlag.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                convertibleBondFlag.Borders.ColorIndex = 48

                structuredBondFlag.EntireColumn.NumberFormat = "@"
                structuredBondFlag.Value = StringUtility.MergeString("Structured Bond Flag", 25, 0)
                structuredBondFlag.Validation.Delete()
                structuredBondFlag.Interior.ColorIndex = 36
                structuredBondFlag.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                structuredBondFlag.Borders.ColorIndex = 48

                securitizationBondFlag.EntireColumn.NumberFormat = "@"
                securitizationBondFlag.Value = StringUtility.MergeString("Securitization Bond Flag", 25, 0)
                securitizationBondFlag.Validation.Delete()
                securitizationBondFlag.Interior.ColorIndex = 36
                securitizationBondFlag.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                securitizationBondFlag.Borders.ColorIndex = 48

                ' Description in column 28 and the two previous-securities columns after it are
                ' the last three fields. Of these, only column 30 has a list rule.
                description.EntireColumn.NumberFormat = "@"
                description.Value = StringUtility.MergeString("Description", 25, 0)
                description.Validation.Delete()
                description.Interior.ColorIndex = 36
                description.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                description.Borders.ColorIndex = 48

                previousSecuritiesCode.EntireColumn.NumberFormat = "@"
                previousSecuritiesCode.Value = StringUtility.MergeString("Previous Securities Code", 25, 0)
                previousSecuritiesCode.Validation.Delete()
                previousSecuritiesCode.Interior.ColorIndex = 36
                previousSecuritiesCode.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                previousSecuritiesCode.Borders.ColorIndex = 48

                previousSecuritiesIdentificationType.EntireColumn.NumberFormat = "@"
                ' The last heading, column 30. Its drop-down reads list column 66, so its codes
                ' come from the O_V0SIT key.
                previousSecuritiesIdentificationType.Value = StringUtility.MergeString("Previous Securities Identification Type", 25, 0)
                previousSecuritiesIdentificationType.Validation.Delete()
                previousSecuritiesIdentificationType.Interior.ColorIndex = 36
                previousSecuritiesIdentificationType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                ' The next steps hide the list columns, autofit columns 1 to 30 and lock the rows.
                ' All three run after the headings are written, so the autofit sees the finished
                ' heading text.
                previousSecuritiesIdentificationType.Borders.ColorIndex = 48

                ' ----------------------------
                ' 入力規則用のリスト列を非表示にする
                ' ----------------------------
                For i = startColumn - 1 To columnIndex
                    ' Hides from startColumn - 1 (49) to wherever the validation pass stopped.
                    ' That is 66 when all lists succeed, or an earlier column if the inner catch
                    ' cut the pass short. List validation still reads hidden cells, so the
                    ' drop-downs keep working.
                    xlSheets(targetSheetIndex).Columns(i).Hidden = True
                Next

                ' ---------------------------------------
                ' 全ての列の幅を自動調整する
                ' ---------------------------------------
                For i = 1 To 30
                    ' Runs after all headings and values are written, so the widths fit them. It
                    ' replaces the fixed widths of 16 and 20 set earlier for these columns. The
                    ' hidden list columns lie outside 1 to 30 and are not resized.
                    xlSheets(targetSheetIndex).Columns(i).AutoFit()
                Next

                ' ヘッダー行までをロックする
                WorkbookContentManager.Lock_Rows(True, 1, rowIndex)
                ' Runs after the full-range call so that its setting for rows 4 to rowIndex - 2 is
                ' the one that remains. Example: with a heading row of 8, rows 1 to 8 get the
                ' first setting, and rows 4 to 6 are then set again by this call.
                WorkbookContentManager.Lock_Rows(False, 4, rowIndex - 2)

                ' ロックしたセルが目に見えるようにする
                ' ※エクセルの仕様として、エクセルが認識する最後のセルしかロックを表示できない
                xlSheets(targetSheetIndex).Range("A8:A8").Select()
            End If
        Catch ex As Exception
            ' The list and validation block has its own catch. Only failures outside it reach this
            ' message, such as the sheet lookup, the header writes, the headings or the locking.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region


End Class
