' Lays out an Excel sheet for entering DF_RPI data, reads the filled sheet back into TextRow
' arrays, turns them into DF_RPI XML and checks the result. RenderTemplate writes header values,
' hidden code-list columns with dropdown validation pointing at them, and column labels.
' GetDataHeader and GetDataContent read rows of 23 cells: five header values, seventeen content
' values and, for content rows, the sheet row number. GenerateXml groups those rows by provider
' role and end investor, while GenerateXml_byValidation makes one group per row. ValidateXML and
' ValidationEventHandler append schema errors to schemaValidationErrors, and
' CustomValidateExcelContent appends rule failures to customValidationErrors.
Imports System.Windows.Forms
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml.Schema
Imports System.Linq
Imports BelviRex.ClsRPI
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core


Public Class RPI
    ''' <summary>
    ''' Number of content columns the template labels, columns 1 to 17 of the header row.
    ''' GetDataHeader sizes a row with totalColumn + 5 as the upper bound, and 17 + 5 = 22 gives
    ''' cells 0 to 22. That is five header values, seventeen content values and one slot for the
    ''' sheet row number. GetDataContent allocates the same 23 cells with ReDim cells(22).
    ''' </summary>
    Public Shared totalColumn As Integer = 17

    ''' <summary>
    ''' Lays out the current sheet in three passes. The first writes header values and code lists,
    ''' the second adds dropdown validation tied to those lists, and the third adds labels, styling,
    ''' hidden list columns and row locking. When there is no active workbook nothing is done and no
    ''' message is shown. Any exception outside the inner Try is shown in a message box and ends the
    ''' method without rethrowing, so cells already written stay as they are.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        ' Runs before the first cell write, and the Lock_Rows calls are the last steps of the
        ' method, so every change in between happens after this call.
        Call WorkbookContentManager.UnLock_All()

        Dim _currentSheetName As String = Globals.ThisWorkbook.currentSheetName
        ' Selects the schema that SchemaManager reads the header values and code lists from; every
        ' SchemaManager call below passes this name.
        Dim _currentDatafileName As String = Globals.ThisWorkbook.currentDataFileName
        Dim _sheetIndex As Integer = -1
        Dim _tempRowIndex As Integer
        ' This is a column number, not a row: the loops below pass it as the column argument of
        ' Cells(row, column). The six code lists go to columns 50 to 55, one list per column.
        ' _tempRowIndex walks across them twice, once to write the lists and once to point
        ' validation at them.
        Dim _rowIndex As Integer = 50
        _tempRowIndex = _rowIndex

        Try

            Dim activeWorkbook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            ' Without an active workbook the whole layout is skipped, and the caller gets no
            ' message or error.
            If Not (activeWorkbook Is Nothing) Then
                Dim _workbook As Excel.Workbook = activeWorkbook
                Dim activeSheets As Excel.Sheets = _workbook.Sheets
                ' Every write below goes through activeSheets(_sheetIndex), the sheet found by
                ' Globals.ThisWorkbook.currentSheetName, and not through whichever sheet is
                ' displayed.
                _sheetIndex = WorkbookContentManager.GetSheetIndexByName(activeWorkbook, _currentSheetName)
                Dim _name As String = ""
                Dim _type As String = ""
                Dim _schemaVersion As String = ""

                'Generate Header
                Dim _providerRoleAndResponsibilityArr() As String = Nothing
                ' The three header values are read through SchemaManager.GetAttributeValue with
                ' "fixed" as the third argument. They are written to column 2 of rows 1 to 3,
                ' where GetDataHeader and GetDataContent read them back as cells 0 to 2.
                _name = SchemaManager.GetAttributeValue(_currentDatafileName, "name", "fixed")
                _type = SchemaManager.GetAttributeValue(_currentDatafileName, "type", "fixed")
                _schemaVersion = SchemaManager.GetAttributeValue(_currentDatafileName, "schemaVersion", "fixed")
                ' All six code lists are fetched before the first cell write, so an exception from
                ' SchemaManager reaches the outer Catch before the sheet has changed. The
                ' end-investor id type list and the unique id type list are read with the same
                ' classification code, so those two list columns hold the same values.
                Dim _roleAndResponsibilityArr() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "M_V0PRR")
                Dim _endInvestorIdTypeArr() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "O_V0225")
                Dim _endInvestorTypeArr() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "O_V0EIT")
                Dim _endInvestorUniqueIdTypeArr() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "O_V0225")
                Dim _fundUniqueIdType() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "M_V0249")
                Dim _currencyArr() As String = SchemaManager.GetClassificationValueList(_currentDatafileName, "M_V0053")

                ' Column 2 of rows 1 to 5 is the header block: name, type, schema version,
                ' organization id and data set date, in that order. It maps to cells 0 to 4 of
                ' every TextRow and to the row numbers 1 to 5 that CustomValidateExcelContent and
                ' ValidationEventHandler report for header errors.
                activeSheets(_sheetIndex).Cells(1, 2) = _name
                activeSheets(_sheetIndex).Cells(2, 2) = _type
                activeSheets(_sheetIndex).Cells(3, 2) = _schemaVersion
                activeSheets(_sheetIndex).Cells(4, 2) = "" 'leave blank

                ' Text format is set before values are written, so Excel keeps the date string
                ' exactly as typed instead of converting it to a date. The organization id keeps
                ' any leading zeros for the same reason.
                activeSheets(_sheetIndex).Cells(4, 2).NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(5, 2).NumberFormat = "@"
                Dim currentDate As New Date
                currentDate = DateTimeUtility.LastDayOfMonth(Now)
                ' The default data set date is the last day of the current month from
                ' DateTimeUtility.LastDayOfMonth. It is written as the year, a hyphen, then the
                ' month and day as two digits each, in yyyy-MM-dd form.
                activeSheets(_sheetIndex).Cells(5, 2) = currentDate.Year.ToString() & "-" & currentDate.ToString("MM-dd")

                ' Failures while writing lists or adding validation are caught by this block. The
                ' message is shown and the method goes on to the labels, so the sheet still gets
                ' its header layout. _tempRowIndex then stays at the column reached when the
                ' failure happened, and that value also decides how many columns the hiding loop
                ' covers.
                Try
                    If Not (IsNothing(_providerRoleAndResponsibilityArr)) Then

                        For i As Integer = 0 To _providerRoleAndResponsibilityArr.Length - 1
                            activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex - 1) = _providerRoleAndResponsibilityArr(i)
                        Next
                    End If
                    ' Each list runs down one column from row 1: entry i lands in row i + 1, so a
                    ' list of n codes fills rows 1 to n. The first list sits in column 50.
                    ' _tempRowIndex steps one column right before each following list and ends at
                    ' column 55 for the currency list.
                    For i As Integer = 0 To _roleAndResponsibilityArr.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _roleAndResponsibilityArr(i)
                    Next

                    _tempRowIndex = _tempRowIndex + 1
                    For i As Integer = 0 To _endInvestorIdTypeArr.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _endInvestorIdTypeArr(i)
                    Next

                    _tempRowIndex = _tempRowIndex + 1
                    For i As Integer = 0 To _endInvestorTypeArr.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _endInvestorTypeArr(i)
                    Next

                    _tempRowIndex = _tempRowIndex + 1
                    For i As Integer = 0 To _endInvestorUniqueIdTypeArr.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _endInvestorUniqueIdTypeArr(i)
                    Next

                    _tempRowIndex = _tempRowIndex + 1
                    For i As Integer = 0 To _fundUniqueIdType.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _fundUniqueIdType(i)
                    Next

                    _tempRowIndex = _tempRowIndex + 1
                    For i As Integer = 0 To _currencyArr.Length - 1
                        activeSheets(_sheetIndex).Cells(i + 1, _tempRowIndex) = _currencyArr(i)
                    Next

                    ' The reset to 50 lets the validation steps below walk the same columns in the
                    ' same order as the writes above, so each dropdown points at the list written
                    ' for it. A list added or moved above needs its matching validation step moved
                    ' too, or a dropdown would read the wrong column.
                    _tempRowIndex = _rowIndex

                    ' The column's existing rule is removed first because Validation.Add fails on
                    ' a range that already has validation. This also lets RenderTemplate run again
                    ' on a sheet it has already laid out.
                    activeSheets(_sheetIndex).columns(1).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(1).Validation
                        ' The list source is an absolute range in the list column, from row 1 to
                        ' the list length. For example, with three role codes the formula is "=$",
                        ' then the letter ColumnIndexToColumnLetter gives for column 50, "$1:$",
                        ' the same letter and "3". With xlValidAlertStop, Excel rejects an entry
                        ' that is not in the list.
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _roleAndResponsibilityArr.Length.ToString() & "")
                    End With
                    ' A width of 20 is set here, but the AutoFit loop over columns 1 to 29 near
                    ' the end runs after every width set in this block. The widths that remain are
                    ' therefore the ones AutoFit computes.
                    activeSheets(_sheetIndex).columns(1).ColumnWidth = 20
                    activeSheets(_sheetIndex).columns(1).AutoFit()

                    ' Each further step moves to the next list column and targets one sheet
                    ' column: column 51 feeds column 3, 52 feeds 5, 53 feeds 7, 54 feeds 10 and 55
                    ' feeds 11. Each formula's range length comes from the array written to that
                    ' same list column above.
                    _tempRowIndex = _tempRowIndex + 1
                    activeSheets(_sheetIndex).columns(3).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(3).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _endInvestorIdTypeArr.Length.ToString() & "")
                    End With
                    activeSheets(_sheetIndex).columns(3).ColumnWidth = 20


                    _tempRowIndex = _tempRowIndex + 1
                    activeSheets(_sheetIndex).columns(5).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(5).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _endInvestorTypeArr.Length.ToString() & "")
                    End With
                    activeSheets(_sheetIndex).columns(5).ColumnWidth = 20

                    _tempRowIndex = _tempRowIndex + 1
                    activeSheets(_sheetIndex).columns(7).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(7).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _endInvestorUniqueIdTypeArr.Length.ToString() & "")
                    End With
                    activeSheets(_sheetIndex).columns(7).ColumnWidth = 20


                    _tempRowIndex = _tempRowIndex + 1
                    activeSheets(_sheetIndex).columns(10).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(10).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _fundUniqueIdType.Length.ToString() & "")
                    End With
                    activeSheets(_sheetIndex).columns(10).ColumnWidth = 20

                    ' After this step _tempRowIndex is 55, and the hiding loop near the end uses
                    ' it as its last column.
                    _tempRowIndex = _tempRowIndex + 1
                    activeSheets(_sheetIndex).columns(11).Validation.Delete()
                    With activeSheets(_sheetIndex).columns(11).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_tempRowIndex) & "$" & _currencyArr.Length.ToString() & "")
                    End With
                    activeSheets(_sheetIndex).columns(11).ColumnWidth = 20
                Catch ex As Exception
                    'Unable to set validation
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                ' Removes validation from rows 1 to 6 for the column indexes 0 to 30, as converted
                ' by ColumnIndexToColumnLetter; this covers columns 1, 3, 5, 7, 10 and 11. The
                ' whole-column rules added above also covered the header block, so after this loop
                ' those dropdowns remain only from row 7 down.
                For i = 0 To 30
                    activeSheets(_sheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(i) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(i) & "6").Validation.Delete()
                Next

                If Not (IsNothing(_providerRoleAndResponsibilityArr)) Then
                    'Set validation through xml
                    'Must first remove
                    activeSheets(_sheetIndex).Cells(4, 2).Validation.Delete()
                    With activeSheets(_sheetIndex).Cells(4, 2).Validation
                        .Add(Type:=Excel.XlDVType.xlValidateList, _
                          AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                          Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                          Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(_rowIndex - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(_rowIndex - 1) & "$" & _providerRoleAndResponsibilityArr.Length.ToString() & "")
                    End With
                End If

                ' This is the row that holds the column labels, taken from
                ' Globals.ThisWorkbook.contentHeaderRow. It also bounds both Lock_Rows calls at
                ' the end of the method.
                Dim _headerRow As Integer = Globals.ThisWorkbook.contentHeaderRow

                ' The labels for the five header rows go in column 1, and each gets the same fill,
                ' alignment and border with any validation removed. The value cells in column 2
                ' get their own fill and border on rows 1 to 3. The code gives no fill or border
                ' to rows 4 and 5 of column 2.
                activeSheets(_sheetIndex).Cells(1, 1).Value = "Name"
                activeSheets(_sheetIndex).Cells(1, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(1, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(1, 1).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(1, 1).Borders.ColorIndex = 48
                activeSheets(_sheetIndex).Cells(1, 1).ColumnWidth = 16

                activeSheets(_sheetIndex).Cells(1, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(1, 2).Interior.ColorIndex = 15
                activeSheets(_sheetIndex).Cells(1, 2).Borders.ColorIndex = 2
                activeSheets(_sheetIndex).Cells(1, 2).Validation.Delete()

                activeSheets(_sheetIndex).Cells(2, 1).Value = "Type"
                activeSheets(_sheetIndex).Cells(2, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(2, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(2, 1).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(2, 1).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(2, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(2, 2).Validation.Delete()
                activeSheets(_sheetIndex).Cells(2, 2).Interior.ColorIndex = 15
                activeSheets(_sheetIndex).Cells(2, 2).Borders.ColorIndex = 2


                activeSheets(_sheetIndex).Cells(3, 1).Value = "Schema version"
                activeSheets(_sheetIndex).Cells(3, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(3, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(3, 1).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(3, 1).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(3, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(3, 2).Validation.Delete()

                activeSheets(_sheetIndex).Cells(3, 2).Interior.ColorIndex = 15
                activeSheets(_sheetIndex).Cells(3, 2).Borders.ColorIndex = 2

                activeSheets(_sheetIndex).Cells(4, 1).Value = "Organization Id"
                activeSheets(_sheetIndex).Cells(4, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(4, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(4, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(4, 1).Borders.ColorIndex = 48


                activeSheets(_sheetIndex).Cells(5, 1).Value = "Data Set Date"
                activeSheets(_sheetIndex).Cells(5, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(5, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(5, 1).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(5, 1).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(5, 2).NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(5, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(5, 2).Validation.Delete()

                ' Every content column from 1 to 17 is set to text format, so entries typed later
                ' keep their typed form. For example, a code typed as 007 stays "007" instead of
                ' becoming the number 7. Each label passes through StringUtility.MergeString with
                ' 25 and 0 before it is written.
                activeSheets(_sheetIndex).Cells(_headerRow, 1).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 1).Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 1).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 1).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 1).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 1).Borders.ColorIndex = 48

                ' The label order from column 1 to 17 is the order in which GetDataContent reads
                ' the same columns and stores them as cells 5 to 21. Moving a column here
                ' therefore means changing the reader and every cells index in GenerateXml and
                ' CustomValidateExcelContent.
                activeSheets(_sheetIndex).Cells(_headerRow, 2).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 2).Value = StringUtility.MergeString("End Investor Id", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 2).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 2).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 2).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 2).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 3).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 3).Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 3).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 3).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 3).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 3).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 4).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 4).Value = StringUtility.MergeString("End Investor Name", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 4).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 4).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 4).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 4).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 5).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 5).Value = StringUtility.MergeString("End Investor Type", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 5).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 5).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 5).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 5).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 6).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 6).Value = StringUtility.MergeString("Fund Id", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 6).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 6).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 6).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 6).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 7).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 7).Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 7).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 7).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 7).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 7).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 8).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 8).Value = StringUtility.MergeString("Fund Name", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 8).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 8).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 8).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 8).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 9).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 9).Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 9).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 9).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 9).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 9).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 10).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 10).Value = StringUtility.MergeString("Country Id", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 10).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 10).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 10).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 10).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 11).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 11).Value = StringUtility.MergeString("Currency Id", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 11).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 11).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 11).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 11).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 12).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 12).Value = StringUtility.MergeString("Cumulative Interest Income Amount", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 12).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 12).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 12).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 12).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 13).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 13).Value = StringUtility.MergeString("Cumulative Dividend Amount", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 13).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 13).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 13).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 13).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 14).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 14).Value = StringUtility.MergeString("Cumulative Gain or Loss Amount", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 14).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 14).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 14).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 14).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 15).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 15).Value = StringUtility.MergeString("Cumulative Derivative's Income or Expense Amount", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 15).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 15).Interior.ColorIndex = 36
                ' Columns 15 and 16 are right aligned; every other label in this row is left
                ' aligned.
                activeSheets(_sheetIndex).Cells(_headerRow, 15).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                activeSheets(_sheetIndex).Cells(_headerRow, 15).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 16).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 16).Value = StringUtility.MergeString("Cumulative Other Income or Expense Amount", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 16).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 16).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 16).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                activeSheets(_sheetIndex).Cells(_headerRow, 16).Borders.ColorIndex = 48

                activeSheets(_sheetIndex).Cells(_headerRow, 17).EntireColumn.NumberFormat = "@"
                activeSheets(_sheetIndex).Cells(_headerRow, 17).Value = StringUtility.MergeString("Description", 25, 0)
                activeSheets(_sheetIndex).Cells(_headerRow, 17).Validation.Delete()
                activeSheets(_sheetIndex).Cells(_headerRow, 17).Interior.ColorIndex = 36
                activeSheets(_sheetIndex).Cells(_headerRow, 17).Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                activeSheets(_sheetIndex).Cells(_headerRow, 17).Borders.ColorIndex = 48

                ' Hides the list columns. Starting at _rowIndex - 1 gives column 49, and after all
                ' six validation steps _tempRowIndex is 55, so columns 49 to 55 are hidden. The
                ' dropdown formulas still read their lists from these hidden columns.
                For i As Integer = _rowIndex - 1 To _tempRowIndex
                    activeSheets(_sheetIndex).Columns(i).Hidden = True
                Next

                ' This AutoFit pass comes after every explicit width set above, so it decides the
                ' final widths of columns 1 to 29.
                For i As Integer = 1 To 29
                    activeSheets(_sheetIndex).Columns(i).AutoFit()
                Next
                ' The two calls run in this order: first with True over rows 1 to _headerRow, then
                ' with False over rows 4 to _headerRow - 2. The second call works on rows that the
                ' first call also covered, starting at the organization id and data set date rows,
                ' and it is applied after the first.
                WorkbookContentManager.Lock_Rows(True, 1, _headerRow)
                WorkbookContentManager.Lock_Rows(False, 4, _headerRow - 2)
                activeSheets(_sheetIndex).Range("A8:A8").Select()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the five header cells and returns them as one TextRow whose content cells are
    ''' empty strings. It returns an empty array when all five header cells are empty. The While
    ''' body runs once either way, because both outcomes set reachEmpty to True, so callers get 0 or
    ''' 1 rows laid out like a GetDataContent row.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim reachEmpty As Boolean = False
        Dim arr As New ArrayList
        ' The culture is set before any cell value is read, as in GetDataContent.
        WorkbookContentManager.SetCultureInfo("en-AU")

        While reachEmpty = False
            Dim _name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim _type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim _schemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim _organizationId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim _dataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' The header counts as missing only when all five values are empty. A sheet with only
            ' a name still yields a row, and CustomValidateExcelContent then reports the other
            ' four values as missing.
            If (_name = "") And (_type = "") And (_schemaVersion = "") And (_organizationId = "") And (_dataSetDate = "") Then
                reachEmpty = True
            End If

            If (reachEmpty = False) Then
                Dim tr As New TextRow

                ' Cells 5 to 22 are filled with empty strings. When GenerateXml gets this as its
                ' only row, those cells join to an empty string, and only the header is written.
                ReDim tr.cells(totalColumn + 5)
                tr.cells(0) = _name
                tr.cells(1) = _type
                tr.cells(2) = _schemaVersion
                tr.cells(3) = _organizationId
                tr.cells(4) = _dataSetDate
                tr.cells(5) = ""
                tr.cells(6) = ""
                tr.cells(7) = ""
                tr.cells(8) = ""
                tr.cells(9) = ""
                tr.cells(10) = ""
                tr.cells(11) = ""
                tr.cells(12) = ""
                tr.cells(13) = ""
                tr.cells(14) = ""
                tr.cells(15) = ""
                tr.cells(16) = ""
                tr.cells(17) = ""
                tr.cells(18) = ""
                tr.cells(19) = ""
                tr.cells(20) = ""
                tr.cells(21) = ""
                tr.cells(22) = ""
                tr = tr.removeDescription()
                arr.Add(tr)
                reachEmpty = True
            End If
        End While
        ' An empty ArrayList gives New TextRow(-1) {}, which in VB is a zero-length array, so
        ' callers get an empty array rather than Nothing. The copy loop turns each ArrayList item
        ' back into a TextRow slot.
        Dim result As TextRow() = New TextRow(arr.Count - 1) {}

        For i As Integer = 0 To arr.Count - 1
            result(i) = arr(i)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Reads content rows from SchemaManager.GetStartRow() downward, one TextRow per sheet row. It
    ''' stops at the first row whose 17 content columns are all empty, so a gap in the data ends the
    ''' list and rows below it are not read. The five header values are read again on every pass, so
    ''' every TextRow carries the same header in cells 0 to 4.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim reachEmpty As Boolean = False
        Dim _startRow As Integer = SchemaManager.GetStartRow()
        Dim arr As New ArrayList

        WorkbookContentManager.SetCultureInfo("en-AU")

        While reachEmpty = False
            Dim name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim schemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim organizationId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim dataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' Sheet columns 1 to 17 are read into locals in the order the template labels them,
            ' and they become cells 5 to 21 below.
            Dim providerRoleAndResponsibility As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(_startRow, 1).Value)
            Dim endInvestorId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(_startRow, 2).Value)
            Dim endInvestorUniqueIdType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(_startRow, 3).value)
            Dim endInvestorName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 4).value)
            Dim endInvestorType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 5).value)
            Dim fundId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 6).value)
            Dim fundUniqueIdType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 7).value)
            Dim fundName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 8).value)
            Dim fundManagementOrBrokerCompany As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 9).value)
            Dim countryId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 10).value)
            Dim currencyId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 11).value)
            Dim cumulativeInterestIncomeAmount As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 12).value)
            Dim cumulativeDividendAmount As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 13).value)
            Dim cumulativeGainOrLossAmount As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 14).value)
            Dim cumulativeDerivativesIncomeOrExpenseAmount As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 15).value)
            Dim cumulativeOtherIncomeOrExpenseAmount As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 16).value)
            Dim description As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(_startRow, 17).value)

            'Find the row that is empty and break the while loop with reachEmpty = True
            If (providerRoleAndResponsibility = "") And (endInvestorId = "") And (endInvestorUniqueIdType = "") _
                And (endInvestorName = "") And (endInvestorType = "") And (fundId = "") And (fundUniqueIdType = "") _
                And (fundName = "") And (fundManagementOrBrokerCompany = "") And (countryId = "") _
                And (currencyId = "") And (cumulativeInterestIncomeAmount = "") And (cumulativeDividendAmount = "") And (cumulativeGainOrLossAmount = "") _
                And (cumulativeDerivativesIncomeOrExpenseAmount = "") And (cumulativeOtherIncomeOrExpenseAmount = "") _
                And (description = "") Then

                ' Only the 17 content columns decide when to stop; the header values repeat on
                ' every pass and could never end the loop. A row with any single content cell
                ' filled, even only a description, is kept.
                reachEmpty = True
            End If

            If (reachEmpty = False) Then ' If current row is not empty, get the content
                Dim tr As New TextRow

                ReDim tr.cells(22)
                tr.cells(0) = name
                tr.cells(1) = type
                tr.cells(2) = schemaVersion
                tr.cells(3) = organizationId
                tr.cells(4) = dataSetDate

                tr.cells(5) = providerRoleAndResponsibility
                tr.cells(6) = endInvestorId
                tr.cells(7) = endInvestorUniqueIdType
                tr.cells(8) = endInvestorName
                tr.cells(9) = endInvestorType
                tr.cells(10) = fundId
                tr.cells(11) = fundUniqueIdType
                tr.cells(12) = fundName
                tr.cells(13) = fundManagementOrBrokerCompany
                tr.cells(14) = countryId
                tr.cells(15) = currencyId
                tr.cells(16) = cumulativeInterestIncomeAmount
                tr.cells(17) = cumulativeDividendAmount
                tr.cells(18) = cumulativeGainOrLossAmount
                tr.cells(19) = cumulativeDerivativesIncomeOrExpenseAmount
                tr.cells(20) = cumulativeOtherIncomeOrExpenseAmount
                tr.cells(21) = description
                ' Cell 22 records the sheet row as text. For example, if GetStartRow returns 8,
                ' the third row read is tagged "10". GenerateXml copies this into LineNo, and
                ' ValidationEventHandler reads it back from the serialized LineNo attribute to
                ' report schema errors against that sheet row.
                tr.cells(22) = _startRow.ToString
                tr = tr.removeDescription()
                arr.Add(tr)
            End If
            _startRow = _startRow + 1
        End While
        ' Same conversion as in GetDataHeader: no data rows gives a zero-length array, not
        ' Nothing.
        Dim result As TextRow() = New TextRow(arr.Count - 1) {}

        For i As Integer = 0 To arr.Count - 1
            result(i) = arr(i)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds a DF_RPI object from the rows and returns it as XML text. The header comes from the
    ''' first row alone. The content is nested three levels deep: record groups per provider role,
    ''' end investor groups inside them, and one data detail per row inside each investor. Returns
    ''' Nothing when the first row lacks a header value, and rethrows any exception raised while
    ''' building, so no XML comes out in that case.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String
        Dim dataTransferFileObj As New DF_RPI
        Dim isEmptyRecord As Boolean = False

        Try
            ' Only the first row is examined. It either sets the header and leaves with Exit For,
            ' or makes the method return Nothing. Each of cells 0 to 4 must be non-empty after
            ' Trim, so a header made of spaces counts as missing. An empty textRows array skips
            ' this loop and reaches serialization with no header set and an empty content array.
            For Each textRow As TextRow In textRows
                If (textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" And textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" And textRow.cells(4).Trim <> "") Then
                    ' Header values come from this first row even if later rows carry different
                    ' ones. GetDataContent copies the same header into every row, so for sheet
                    ' input they match.
                    dataTransferFileObj.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString)
                    dataTransferFileObj.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString)
                    dataTransferFileObj.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString)

                    dataTransferFileObj.CommonHeader = New DataSetCommonHeader
                    dataTransferFileObj.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString)
                    dataTransferFileObj.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString)

                    dataTransferFileObj.DF_RPI_Header = New DF_RPIDF_RPI_Header

                    ' The file is treated as header only when there is exactly one row and cells 5
                    ' to 22 join to an empty string, which is how GetDataHeader fills them. VB's
                    ' And evaluates both sides, so the concatenation runs for every first row and
                    ' needs all 23 cells to exist. A shorter row raises an exception, which is
                    ' rethrown.
                    Dim singleRow As Boolean = textRows.Length = 1

                    If singleRow And (textRow.cells(5).ToString + textRow.cells(6).ToString + textRow.cells(7).ToString + textRow.cells(8).ToString + textRow.cells(9).ToString + textRow.cells(10).ToString + textRow.cells(11).ToString + textRow.cells(12).ToString + textRow.cells(13).ToString + textRow.cells(14).ToString + textRow.cells(15).ToString + textRow.cells(16).ToString + textRow.cells(17).ToString + textRow.cells(18).ToString + textRow.cells(19).ToString + textRow.cells(20).ToString + textRow.cells(21).ToString + textRow.cells(22).ToString = "") Then
                        isEmptyRecord = True
                    End If
                    Exit For
                Else
                    Return Nothing
                End If
            Next
            If (isEmptyRecord = False) Then
                ' Both remembered keys start empty and are updated at the end of each pass, so
                ' each row is compared only with the row just before it.
                Dim _ProviderRoleAndResponsibility As String = ""
                Dim _EndInvestorId As String = ""
                Dim _tempProviderRoleAndResponsibility As String = ""
                Dim _tempEndInvestorId As String = ""
                Dim dataLength As Integer = textRows.Length

                ' Each array gets dataLength + 1 slots because a VB array bound is the upper
                ' index. That is enough even when every row opens its own group or investor. Slots
                ' that are never used stay Nothing.
                Dim RPIContentRecordGroup(dataLength) As DF_RPIContentRecordGroup
                Dim RPIContentRecordGroupEndInvestorGroupDetails(dataLength) As DF_RPIContentRecordGroupEndInvestorGroupDetails
                Dim RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(dataLength) As DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                Dim _RPIContentRecordGroupCounter As Integer = 0
                Dim _RPIContentRecordGroupEndInvestorGroupDetailsCounter As Integer = 0
                Dim _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter As Integer = 0

                ' Example with four rows whose role and investor key are (R1, X), (R1, X), (R1,
                ' Y), (R2, Y). Row 1 opens group 0 with investor 0 and detail 0. Row 2 matches
                ' both keys and adds detail 1 under investor 0. Row 3 changes the investor and
                ' opens investor 1. Row 4 changes the role and opens group 1. Equal keys must sit
                ' next to each other to share a group; a role that comes back later opens a new
                ' group.
                For Each textRow As TextRow In textRows
                    _tempProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                    _tempEndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString) & StringUtility.nullToEmptyString(textRow.cells(7).ToString) & StringUtility.nullToEmptyString(textRow.cells(8).ToString) & StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                    ' This branch is taken for the first row only, while no group exists yet.
                    ' It fills slot _RPIContentRecordGroupCounter without advancing the counter.
                    If IsNothing(RPIContentRecordGroup(0)) Then
                        'First Loop
                        RPIContentRecordGroup(_RPIContentRecordGroupCounter) = New DF_RPIContentRecordGroup
                        With RPIContentRecordGroup(_RPIContentRecordGroupCounter)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)

                            RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetails
                            With RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .CountryId = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .CumulativeGainOrLossAmount = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .CumulativeDerivativesIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .CumulativeOtherIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                End With
                                .DataGroupInfo = RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                            End With
                            ' .DataGroupInfo and .EndInvestorGroupInfo hold references to the
                            ' arrays. Details that later rows add to the same arrays therefore
                            ' appear under this investor and group without being assigned again.
                            .EndInvestorGroupInfo = RPIContentRecordGroupEndInvestorGroupDetails
                        End With
                    ElseIf _ProviderRoleAndResponsibility <> _tempProviderRoleAndResponsibility Then
                        'If Different 
                        _RPIContentRecordGroupCounter = _RPIContentRecordGroupCounter + 1
                        ' A new role takes the next group slot and restarts both inner counters at
                        ' 0, because the new group's investor and detail lists start empty.
                        _RPIContentRecordGroupEndInvestorGroupDetailsCounter = 0
                        _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = 0
                        RPIContentRecordGroup(_RPIContentRecordGroupCounter) = New DF_RPIContentRecordGroup

                        With RPIContentRecordGroup(_RPIContentRecordGroupCounter)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                            ' A new array is created instead of clearing the old one because the
                            ' previous group still holds the old array through its
                            ' EndInvestorGroupInfo. Reusing it would overwrite that group's
                            ' investors. The detail array below is replaced for the same reason.
                            RPIContentRecordGroupEndInvestorGroupDetails = New DF_RPIContentRecordGroupEndInvestorGroupDetails(dataLength) {}
                            RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetails
                            With RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(dataLength) {}
                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .CountryId = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .CumulativeGainOrLossAmount = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .CumulativeDerivativesIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .CumulativeOtherIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                End With
                                .DataGroupInfo = RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                            End With
                            .EndInvestorGroupInfo = RPIContentRecordGroupEndInvestorGroupDetails
                        End With
                    ElseIf _EndInvestorId <> _tempEndInvestorId Then
                        'If Different
                        _RPIContentRecordGroupEndInvestorGroupDetailsCounter = _RPIContentRecordGroupEndInvestorGroupDetailsCounter + 1
                        ' A new investor under the same role takes the next slot of the current
                        ' investor array, which the current group already references. It starts
                        ' its own detail array at slot 0, so the previous investor keeps its
                        ' details.
                        _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = 0

                        With RPIContentRecordGroup(_RPIContentRecordGroupCounter)
                            RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetails
                            With RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(dataLength) {}
                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .CountryId = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .CumulativeGainOrLossAmount = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .CumulativeDerivativesIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .CumulativeOtherIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                End With
                                .DataGroupInfo = RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                            End With
                            .EndInvestorGroupInfo = RPIContentRecordGroupEndInvestorGroupDetails
                        End With
                    Else
                        'General Loop
                        _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter + 1
                        ' Same role and same investor key: the row only adds the next detail slot.
                        ' The nested With blocks assign the arrays already held, so the group and
                        ' investor keep the same references.
                        With RPIContentRecordGroup(_RPIContentRecordGroupCounter)
                            With RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                                RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .CountryId = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .CumulativeGainOrLossAmount = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .CumulativeDerivativesIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .CumulativeOtherIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                End With
                                .DataGroupInfo = RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                            End With
                            .EndInvestorGroupInfo = RPIContentRecordGroupEndInvestorGroupDetails
                        End With
                    End If

                    ' The keys are stored after the branch so that the next row compares with this
                    ' one. The first-row branch relies on this to seed both keys.
                    _ProviderRoleAndResponsibility = _tempProviderRoleAndResponsibility
                    _EndInvestorId = _tempEndInvestorId
                Next

                ' Compacts the group array to its filled slots. Groups fill slots from 0 upward
                ' without gaps, so the filled slots are exactly 0 to count - 1, and copying by
                ' position keeps their order. For example, three rows with two roles fill slots 0
                ' and 1 out of four, and DF_RPI_Content gets a two-element array.
                Dim _validPeriodCounter As Integer = 0
                For Each obj As DF_RPIContentRecordGroup In RPIContentRecordGroup
                    If Not IsNothing(obj) Then _validPeriodCounter += 1
                Next

                Dim _tempPeriod() As DF_RPIContentRecordGroup = New DF_RPIContentRecordGroup(_validPeriodCounter - 1) {}
                _validPeriodCounter = 0

                For Each obj As DF_RPIContentRecordGroup In RPIContentRecordGroup
                    If Not IsNothing(obj) Then
                        _tempPeriod(_validPeriodCounter) = RPIContentRecordGroup(_validPeriodCounter)
                        _validPeriodCounter = _validPeriodCounter + 1
                    End If
                Next

                dataTransferFileObj.DF_RPI_Content = _tempPeriod
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Serialization runs only after the object is built. By default, XmlSerializer writes
        ' xmlns:xsi and xmlns:xsd declarations on the root element, and the two Replace calls
        ' delete exactly those attribute texts while leaving the spaces before them. The result
        ' string is built before the Using block disposes the Utf8StringWriter.
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(dataTransferFileObj.GetType())
        Dim xmlString As New StringBuilder()
        Using stringWriter As StringWriter = New Utf8StringWriter()
            xmlSerializer.Serialize(stringWriter, dataTransferFileObj)
            xmlString.Append(stringWriter.ToString())
            Return xmlString.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function

    ''' <summary>
    ''' Builds the same DF_RPI shape as GenerateXml but without grouping. Every row becomes its own
    ''' record group holding one end investor and one data detail, each carrying that row's LineNo.
    ''' There is no header-only case, so a single row with empty content still yields one group of
    ''' empty strings. The Nothing return for a missing header and the serialization are the same as
    ''' in GenerateXml.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String
        Dim dataTransferFileObj As New DF_RPI

        Try
            For Each textRow As TextRow In textRows
                ' Same first-row header test as GenerateXml: a blank or space-only value in cells
                ' 0 to 4 makes the method return Nothing.
                If (textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" And textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" And textRow.cells(4).Trim <> "") Then
                    dataTransferFileObj.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString)
                    dataTransferFileObj.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString)
                    dataTransferFileObj.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString)

                    dataTransferFileObj.CommonHeader = New DataSetCommonHeader
                    dataTransferFileObj.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString)
                    dataTransferFileObj.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString)

                    dataTransferFileObj.DF_RPI_Header = New DF_RPIDF_RPI_Header

                    Exit For
                Else
                    Return Nothing
                End If
            Next

            Dim dataLength As Integer = textRows.Length

            Dim RPIContentRecordGroup(dataLength) As DF_RPIContentRecordGroup
            Dim RPIContentRecordGroupEndInvestorGroupDetails(dataLength) As DF_RPIContentRecordGroupEndInvestorGroupDetails
            Dim RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(dataLength) As DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
            Dim _RPIContentRecordGroupCounter As Integer = 0
            Dim _RPIContentRecordGroupEndInvestorGroupDetailsCounter As Integer = 0
            Dim _RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter As Integer = 0

            For Each textRow As TextRow In textRows
                'First Loop
                RPIContentRecordGroup(_RPIContentRecordGroupCounter) = New DF_RPIContentRecordGroup
                With RPIContentRecordGroup(_RPIContentRecordGroupCounter)
                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)

                    ' ReDim with the counter, which stays 0, creates a new one-element array for
                    ' every row. Without it, all groups would share one array, and each row would
                    ' overwrite the investor of every earlier group. The detail array is
                    ' reallocated below for the same reason.
                    ReDim RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                    RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetails
                    With RPIContentRecordGroupEndInvestorGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsCounter)
                        .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                        .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                        .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                        ReDim RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                        RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                        With RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                            .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                            .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                            .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                            .CountryId = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                            .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                            .CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                            .CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                            .CumulativeGainOrLossAmount = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                            .CumulativeDerivativesIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                            .CumulativeOtherIncomeOrExpenseAmount = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                            .Description = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                            .LineNo = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                        End With
                        .DataGroupInfo = RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                    End With
                    .EndInvestorGroupInfo = RPIContentRecordGroupEndInvestorGroupDetails
                End With
                ' Only the group counter moves. The investor and detail counters stay 0 because
                ' each row's arrays have a single slot.
                _RPIContentRecordGroupCounter = _RPIContentRecordGroupCounter + 1
            Next

            ' Slots 0 to textRows.Length - 1 are all filled and the last slot stays Nothing, so
            ' the compacted array holds exactly one group per row.
            Dim _validPeriodCounter As Integer = 0
            For Each obj As DF_RPIContentRecordGroup In RPIContentRecordGroup
                If Not IsNothing(obj) Then _validPeriodCounter += 1
            Next

            Dim _tempPeriod() As DF_RPIContentRecordGroup = New DF_RPIContentRecordGroup(_validPeriodCounter - 1) {}
            _validPeriodCounter = 0

            For Each obj As DF_RPIContentRecordGroup In RPIContentRecordGroup
                If Not IsNothing(obj) Then
                    _tempPeriod(_validPeriodCounter) = RPIContentRecordGroup(_validPeriodCounter)
                    _validPeriodCounter = _validPeriodCounter + 1
                End If
            Next

            dataTransferFileObj.DF_RPI_Content = _tempPeriod
        Catch ex As Exception
            Throw ex
        End Try

        Dim xmlSerializer As XmlSerializer = New XmlSerializer(dataTransferFileObj.GetType())
        Dim xmlString As New StringBuilder()
        Using stringWriter As StringWriter = New Utf8StringWriter()
            xmlSerializer.Serialize(stringWriter, dataTransferFileObj)
            xmlString.Append(stringWriter.ToString())
            Return xmlString.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function

    ''' <summary>
    ''' Both error fields are shared strings that these methods only append to; nothing here resets
    ''' them, so new entries add to whatever the field already held. An entry is
    ''' SystemConstant.RowSeparator, a sheet row number, SystemConstant.ColumnSeparator and a
    ''' message. Schema entries also carry the failing node's XML and its parent's XML. A field that
    ''' is still Nothing acts as an empty string with the &amp; and = used here.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Parses the XML text, attaches the XSD and validates the whole document, sending each problem
    ''' to ValidationEventHandler. Because a handler is supplied, XmlDocument.Validate reports
    ''' errors through it instead of throwing on the first one, so every schema error is collected.
    ''' Malformed XML makes LoadXml throw, and that exception reaches the caller.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        ' The schema path is SchemaDirectory, then Globals.ThisWorkbook.tempDataFileName, then
        ' ".xsd". The backslash is added only when the directory lacks one, so the directory and
        ' file name neither run together nor get a doubled separator.
        Dim _SchemaDirectory = SystemConstant.SchemaDirectory().Trim
        If Not _SchemaDirectory.EndsWith("\") Then
            _SchemaDirectory = _SchemaDirectory & "\"
        End If

        xsdPath = _SchemaDirectory & Globals.ThisWorkbook.tempDataFileName & ".xsd"

        Using xsdReader As XmlReader = XmlReader.Create(xsdPath)
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(strXML)

            xmlDoc.Schemas.Add("", xsdReader)
            xmlDoc.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub

    ''' <summary>
    ''' Checks the five header values first and stops there if any error exists. Only then does it
    ''' check each row's required fields by provider role, and its two cumulative amounts. Each
    ''' failure is appended to customValidationErrors with the sheet row it belongs to.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())

        ' Starts at the row where GetDataContent begins reading and advances once per TextRow.
        ' GetDataContent stops at the first blank row, so its rows are contiguous and this counter
        ' gives each one's sheet row. For example, with a start row of 8, an error in the third
        ' TextRow is reported for row 10.
        Dim startTransferRow As Integer = SchemaManager.GetStartRow()

        Dim ProviderRoleAndResponsibility As String = ""
        Dim EndInvestorId As String = ""
        Dim EndInvestorUniqueIdType As String = ""
        Dim EndInvestorName As String = ""
        Dim EndInvestorType As String = ""
        Dim FundId As String = ""
        Dim FundUniqueIdType As String = ""
        Dim FundName As String = ""
        Dim FundManagementOrBrokerCompany As String = ""
        Dim CumulativeInterestIncomeAmount As String = ""
        Dim CumulativeDividendAmount As String = ""

        ' Header errors are reported against sheet rows 1 to 5, where RenderTemplate puts name,
        ' type, schema version, organization id and data set date. Every TextRow from
        ' GetDataContent carries the same header, so the loop stops after the first row that
        ' produces an error. If customValidationErrors already holds text on entry, the loop also
        ' stops after the first row, and the content checks below are skipped.
        For Each textRow As TextRow In textRows
            If StringUtility.nullToEmptyString(textRow.cells(0).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString() & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(1).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString() & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(2).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString() & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(3).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString() & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(4).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString() & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            If customValidationErrors <> "" Then
                Exit For
            End If
        Next
        If customValidationErrors = "" Then
            For Each textRow As TextRow In textRows
                ' The locals are declared outside the loop. If reading a cell throws, that field
                ' and the ones after it keep the previous row's values, and the empty Catch lets
                ' the checks run anyway.
                Try
                    ' Only cells 5 to 13, 16 and 17 are read for these checks. Country, currency,
                    ' the other three amounts and the description take no part.
                    ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                    EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                    EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                    EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                    EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                    FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                    FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                    FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                    FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                    CumulativeInterestIncomeAmount = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                    CumulativeDividendAmount = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                Catch ex As Exception
                    'Do nothing
                End Try

                ' Required fields depend on the role code in cell 5. Code 0703600004 requires end
                ' investor id, unique id type and name. Code 0703600005 requires those three plus
                ' end investor type. Code 0703600003 requires end investor type, fund id, fund
                ' unique id type, fund name and fund management company. Code 0703600002 requires
                ' the fund management company. A row with no role, or with any other code, gets no
                ' required-field checks.
                If (ProviderRoleAndResponsibility <> "") Then
                    If (EndInvestorId = "") And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If

                    If (EndInvestorUniqueIdType = "") And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If

                    If (EndInvestorName = "") And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If

                    If (EndInvestorType = "") And (ProviderRoleAndResponsibility = "0703600003" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If

                    If (FundId = "") And (ProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If

                    If (FundUniqueIdType = "") And (ProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If

                    If (FundName = "") And (ProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data."
                    End If

                    If (FundManagementOrBrokerCompany = "") And (ProviderRoleAndResponsibility = "0703600002" Or ProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003, Fund Management Company/Broker Company must have data."
                    End If
                End If

                Try
                    ' VB And evaluates both sides, so an empty amount also reaches
                    ' Convert.ToDecimal and throws; the empty catch is what keeps an empty
                    ' amount free of errors. Only values readable as decimals are judged. "0",
                    ' "-5" and "-12.50" are reported, while text that is not a number throws
                    ' and passes without an entry.
                    If (CumulativeInterestIncomeAmount <> "") And (Convert.ToDecimal(CumulativeInterestIncomeAmount) <= 0) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "Cumulative Interest Income Amount Must be More than 0."
                    End If
                Catch ex As Exception
                    'Do nothing
                End Try

                Try
                    If (CumulativeDividendAmount <> "") And (Convert.ToDecimal(CumulativeDividendAmount) <= 0) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & startTransferRow.ToString() & SystemConstant.ColumnSeparator & "Cumulative Dividend Amount Must be More than 0."
                    End If
                Catch ex As Exception
                    'Do nothing
                End Try

                ' The row counter moves only after all checks, so every message from one TextRow
                ' names the same sheet row.
                startTransferRow = startTransferRow + 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns one schema validation event into an entry in schemaValidationErrors. The row comes
    ''' from the LineNo attribute in the parent element's XML when there is one, otherwise from the
    ''' header field names, and stays empty when neither matches. Any exception inside drops the
    ''' entry without a message, for example when the event has no source node and OuterXml is read
    ''' from Nothing.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Dim ctr As Integer = 0
        Dim detailRowNumber As String

        Try
            Dim xe As XmlSchemaValidationException = e.Exception
            ' For XmlDocument.Validate, the source object is the XmlNode that failed. Its OuterXml
            ' and its parent's are kept as text, both for the row search and for the entry itself.
            Dim SourceXMLDocument As XmlNode = DirectCast(xe.SourceObject, XmlNode)
            Dim strSourceErrorXML As String = SourceXMLDocument.OuterXml
            Dim ParentXMLDocument As XmlNode = SourceXMLDocument.ParentNode
            ' When the failing node is the root element, its parent is the document, which is not
            ' an XmlElement. The parent text is then empty, and the row has to come from the
            ' header fallback.
            Dim strParentErrorXML As String = If(TypeOf ParentXMLDocument Is XmlElement, ParentXMLDocument.OuterXml, "")
            detailRowNumber = ""

            'First, get the row number by the following script
            'Then, if it is not get the row number return 0, find it by another method
            If (strParentErrorXML.IndexOf("LineNo") <> 0) Then
                Try
                    ' For example, parent text containing LineNo="12"> gives result1 starting at
                    ' LineNo="12">, result2 starting at 12">, and result3 = "12", the text up to
                    ' the first quote followed by >. The value is read correctly when LineNo is
                    ' the last attribute before its tag closes. With no LineNo=" text, Substring
                    ' throws and the empty Catch leaves detailRowNumber empty.
                    Dim result1 As String = strParentErrorXML.Substring(strParentErrorXML.IndexOf("LineNo="""))
                    Dim result2 As String = result1.Replace("LineNo=""", "")
                    Dim result3 As String = result2.Substring(0, result2.IndexOf("""" & ">"))

                    detailRowNumber = result3
                Catch ex As Exception
                    'Do nothings
                End Try
            End If

            ' Fallback for nodes without LineNo, matched against the upper-cased source XML. NAME
            ' gives row 1, TYPE row 2, SCHEMAVERSION row 3, ORGANIZATIONID row 4 and DATASETDATE
            ' row 5, the header rows RenderTemplate lays out. The tests run in that order and
            ' match anywhere in the text, so any source containing NAME, such as a name="..."
            ' attribute, is reported as row 1 before the later names are tried.
            If (detailRowNumber = "") Then
                If strSourceErrorXML.ToUpper.IndexOf("NAME") > -1 Then
                    detailRowNumber = "1"
                ElseIf strSourceErrorXML.ToUpper.IndexOf("TYPE") > -1 Then
                    detailRowNumber = "2"
                ElseIf strSourceErrorXML.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    detailRowNumber = "3"
                ElseIf strSourceErrorXML.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    detailRowNumber = "4"
                ElseIf strSourceErrorXML.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    detailRowNumber = "5"
                End If
            End If
            ' After the row separator, the entry has four fields split by
            ' SystemConstant.ColumnSeparator: the row number, which may be empty, the validator's
            ' message, the failing node's XML and the parent element's XML. Entries accumulate in
            ' the order Validate raises them.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & detailRowNumber & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & strSourceErrorXML & SystemConstant.ColumnSeparator & strParentErrorXML
        Catch ex As Exception
            'Do nothings
        End Try
    End Sub
End Class
