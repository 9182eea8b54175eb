' Builds an Excel entry sheet for a fund and securities data set, reads the filled sheet back,
' turns it into XML and checks it. RenderTemplate writes the fixed header values and the schema's
' classification lists into hidden columns, then binds drop-down validation on the entry columns
' to those lists. GetDataHeader and GetDataContent read the sheet into TextRow arrays. GenerateXml
' or GenerateXml_byValidation serialize those rows through the ClsFFR classes. ValidateXML,
' ValidationEventHandler and CustomValidateExcelContent then append row-tagged errors to the two
' shared strings, using the sheet row carried as LineNo.
Option Explicit On

Imports System.Text
Imports Microsoft.Office.Interop.Excel
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports System.IO


''' <summary>
''' Every member is Shared, so the error strings below are one process-wide state that every
''' validation run appends to; nothing in this class ever resets them, so a caller has to clear them
''' before each run.
''' </summary>
Public Class FFR
    ''' <summary>
    ''' Filled only by ValidationEventHandler, one entry per schema error: RowSeparator, sheet row,
    ''' then message, node XML and parent XML, each after a ColumnSeparator.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Filled only by CustomValidateExcelContent as RowSeparator, sheet row, ColumnSeparator,
    ''' message; while still Nothing it compares equal to "" in Visual Basic, which that method
    ''' relies on.
    ''' </summary>
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Sizes every TextRow built here: ReDim cells(totalColumn + 5) gives upper bound 17, so 18
    ''' slots, indices 0 to 17, matching the cell layout GetDataContent fills.
    ''' </summary>
    Public Shared totalColumn As Integer = 12

    ''' <summary>
    ''' Prepares the current sheet for entry: header values in B1 to B5, classification lists from
    ''' column 50 onward, list validation on the entry columns, header labels and styling, hidden
    ''' list columns, then locking and selection. Any exception outside the inner list block is
    ''' shown in a message box, not thrown.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        ' The sheet is unlocked first so the cell writes, validation changes and column hiding
        ' below are not rejected by protection; Lock_Rows at the end locks again.
        Call WorkbookContentManager.UnLock_All()

        ' Both values come from workbook state set elsewhere; sheetName picks the target sheet and
        ' dataFileName picks the schema read by SchemaManager.
        Dim sheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim dataFileName As String = Globals.ThisWorkbook.currentDataFileName

        ' Stays -1 only if no active workbook exists, in which case the whole body is skipped.
        Dim contentHeaderIndex As Integer = -1

        ' First hidden column holding a classification list; the lists take columns 50 to 56 in
        ' the order they are written below, and column 49 is the one left of them.
        Dim contentReturneeColumnIndex As Integer = 50

        ' Moves right one column per list while writing, and is reset to 50 before validation so
        ' each validated column is paired with the list written in the same order.
        Dim currentColumnIndex As Integer = contentReturneeColumnIndex

        Try
            Dim pActiveWorkbook As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not pActiveWorkbook Is Nothing Then
                Dim activeSheets As Sheets

                Dim activeWorkbook As Microsoft.Office.Interop.Excel.Workbook = pActiveWorkbook
                activeSheets = activeWorkbook.Sheets
                ' Every Cells and Columns call below goes through this index; if the lookup
                ' returns an index that does not exist, the indexer throws and the outer catch
                ' shows the message.
                contentHeaderIndex = WorkbookContentManager.GetSheetIndexByName(pActiveWorkbook, sheetName)

                '===
                Dim cellName As String = ""
                Dim cellVersion As String = ""
                Dim cellType As String = ""

                Dim arrSecuritiesIdentificationTypeValues() As String = Nothing

                ' Reads the fixed values of the name, type and schemaVersion attributes from the
                ' schema, which become the header values in B1 to B3.
                cellName = SchemaManager.GetAttributeValue(dataFileName, "name", "fixed")
                cellType = SchemaManager.GetAttributeValue(dataFileName, "type", "fixed")
                cellVersion = SchemaManager.GetAttributeValue(dataFileName, "schemaVersion", "fixed")

                ' Each array holds the allowed values for one coded field; each code argument
                ' selects one classification list in the schema. A list that comes back as Nothing
                ' makes its .Length call below throw inside the inner try.
                Dim arrSecuritiesIdentificationBasisValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0SIT")
                Dim arrFinancialMarketInstrumentTypeValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0FMT")
                Dim arrFundNameValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0225")
                Dim arrCountryIdOfRegistrationValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0053")
                Dim arrCurrencyIdValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0249")
                Dim arrInvestmentPolicyValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "M_V0IVP")
                Dim arrPreviousSecuritiesIdentificationTypeValues As String() = SchemaManager.GetClassificationValueList(dataFileName, "O_V0SIT")

                ' The header area is rows 1 to 5 of column B; GetDataContent and GetDataHeader
                ' read these same five cells back, and CustomValidateExcelContent reports their
                ' errors as rows 1 to 5.
                activeSheets(contentHeaderIndex).Cells(1, 2) = cellName
                activeSheets(contentHeaderIndex).Cells(2, 2) = cellType
                activeSheets(contentHeaderIndex).Cells(3, 2) = cellVersion
                ' B4 is cleared and set to text so the user's entry there stays a string, not a
                ' number Excel reformats.
                activeSheets(contentHeaderIndex).Cells(4, 2) = ""
                activeSheets(contentHeaderIndex).Cells(4, 2).NumberFormat = "@"
                ' Text format is applied to B5 before the value is written so Excel keeps the
                ' composed date string as text instead of turning it into a date serial.
                activeSheets(contentHeaderIndex).Cells(5, 2).NumberFormat = "@"
                Dim Result As Date
                ' The value comes from DateTimeUtility.LastDayOfMonth applied to the current time.
                Result = DateTimeUtility.LastDayOfMonth(Now())
                ' Written as the year, a dash, then two-digit month and day, so the cell holds a
                ' year-MM-dd string.
                activeSheets(contentHeaderIndex).Cells(5, 2) = Result.Year.ToString & "-" & Result.ToString("MM-dd")
                '=======

                '===
                '=== Fill In Column Info (SHEET)
                '===
                Try

                    'arrSecuritiesIdentificationTypeValues
                    '===
                    If Not IsNothing(arrSecuritiesIdentificationTypeValues) Then
                        For rowCount As Integer = 0 To arrSecuritiesIdentificationTypeValues.Length - 1
                            activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex - 1) = arrSecuritiesIdentificationTypeValues(rowCount)
                        Next
                    End If
                    '===


                    'SecuritiesIdentificationBasis
                    '===
                    For rowCount As Integer = 0 To arrSecuritiesIdentificationBasisValues.Length - 1
                        ' Values go down from row 1, one per row; a list of 4 values fills rows 1
                        ' to 4 of column 50, which is the exact range the validation on column 2
                        ' later points to.
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrSecuritiesIdentificationBasisValues(rowCount)
                    Next
                    ' Each list advances the column by one, giving 50 for this list, then 51, 52,
                    ' 53, 54, 55 and 56 for the following ones.
                    currentColumnIndex += 1
                    '===

                    'FinancialMarketInstrumentType
                    '===
                    For rowCount As Integer = 0 To arrFinancialMarketInstrumentTypeValues.Length - 1
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrFinancialMarketInstrumentTypeValues(rowCount)
                    Next
                    currentColumnIndex += 1
                    '===


                    'arrFundNameValues
                    '===
                    For rowCount As Integer = 0 To arrFundNameValues.Length - 1
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrFundNameValues(rowCount)
                    Next
                    currentColumnIndex += 1
                    '===

                    'arrCountryIdOfRegistrationValues
                    '===
                    For rowCount As Integer = 0 To arrCountryIdOfRegistrationValues.Length - 1
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrCountryIdOfRegistrationValues(rowCount)
                    Next
                    currentColumnIndex += 1
                    '===

                    'arrCurrencyIdValues
                    '===
                    For rowCount As Integer = 0 To arrCurrencyIdValues.Length - 1
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrCurrencyIdValues(rowCount)
                    Next
                    currentColumnIndex += 1
                    '===

                    'arrInvestmentPolicyValues
                    '===
                    For rowCount As Integer = 0 To arrInvestmentPolicyValues.Length - 1
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrInvestmentPolicyValues(rowCount)
                    Next
                    currentColumnIndex += 1
                    '===


                    'arrPreviousSecuritiesIdentificationTypeValues
                    '===
                    For rowCount As Integer = 0 To arrPreviousSecuritiesIdentificationTypeValues.Length - 1
                        ' The last list has no increment after it, so it stays in column 56.
                        activeSheets(contentHeaderIndex).Cells(rowCount + 1, currentColumnIndex) = arrPreviousSecuritiesIdentificationTypeValues(rowCount)
                    Next
                    '===


                    currentColumnIndex = contentReturneeColumnIndex


                    '=== Validation lists and column widths
                    'Column 2
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(2), Microsoft.Office.Interop.Excel.Range)
                        ' Existing validation is removed first because Excel's Validation.Add
                        ' fails on a range that already carries validation, which would send
                        ' control to the catch and skip every later column.
                        .Validation.Delete()
                        With .Validation
                            ' Formula1 is an absolute reference to the filled part of one list
                            ' column: with currentColumnIndex 50 and 4 values it spans rows 1 to 4
                            ' of column 50, so the drop-down offers exactly those values and stop
                            ' alerts reject others.
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrSecuritiesIdentificationBasisValues.Length.ToString() & "")
                        End With
                        ' Widths set here are recalculated by the AutoFit loop over columns 1 to
                        ' 30 further down.
                        .ColumnWidth = 20
                    End With
                    currentColumnIndex += 1
                    '===


                    'Column 3
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(3), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrFinancialMarketInstrumentTypeValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                        ' AutoFit right after setting the width sizes column 3 to its content at
                        ' once.
                        .AutoFit()
                    End With
                    currentColumnIndex += 1
                    '===

                    'Column 6
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(6), Microsoft.Office.Interop.Excel.Range)
                        ' Column 6 is bound to the third list, column 52, because
                        ' currentColumnIndex has been advanced twice since the reset.
                        .Validation.Delete()

                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrFundNameValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                    End With

                    currentColumnIndex += 1
                    '===

                    'Column 7
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(7), Microsoft.Office.Interop.Excel.Range)
                        ' Column 7 is bound to column 53, the fourth list.
                        .Validation.Delete()

                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrCountryIdOfRegistrationValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                    End With
                    currentColumnIndex += 1
                    '===

                    'Column 8
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(8), Microsoft.Office.Interop.Excel.Range)
                        ' Column 8 is bound to column 54, the fifth list.
                        .Validation.Delete()

                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrCurrencyIdValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                    End With
                    currentColumnIndex += 1
                    '===

                    'Column 9
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(9), Microsoft.Office.Interop.Excel.Range)
                        ' Column 9 is bound to column 55, the sixth list.
                        .Validation.Delete()

                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrInvestmentPolicyValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                    End With
                    currentColumnIndex += 1
                    '===

                    'Column 12
                    '===
                    With CType(activeSheets(contentHeaderIndex).columns(12), Microsoft.Office.Interop.Excel.Range)
                        ' Column 12 is bound to column 56, the last list, the one read with the
                        ' O_V0SIT code.
                        .Validation.Delete()

                        With .Validation
                            .Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween _
                            , Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentColumnIndex) & "$" & arrPreviousSecuritiesIdentificationTypeValues.Length.ToString() & "")
                        End With
                        .ColumnWidth = 20
                    End With
                Catch ex As Exception
                    ' A failure here, such as a list coming back as Nothing, only shows a message;
                    ' the labels, hiding and locking below still run, but columns after the
                    ' failing step get no list or validation.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End Try

                ' The validation above covers whole columns, including the header area; this
                ' removes it again from rows 1 to 6 of the first columns so header values and
                ' titles accept free text.
                For columnCount As Integer = 0 To 30
                    activeSheets(contentHeaderIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(columnCount) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(columnCount) & "6").Validation.Delete()
                Next

                If Not IsNothing(arrSecuritiesIdentificationTypeValues) Then
                    activeSheets(contentHeaderIndex).Cells(4, 2).Validation.Delete()
                    activeSheets(contentHeaderIndex).Cells(4, 2).Validation.Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(contentReturneeColumnIndex - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(contentReturneeColumnIndex - 1) & "$" & arrSecuritiesIdentificationTypeValues.Length.ToString() & "")
                End If
                '===

                Dim lastLeftColumnRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(1, 1)
                ' Column A of rows 1 to 5 holds the header labels and column B their values; the
                ' ranges are taken once and styled below.
                Dim secondLastLeftColumnRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(2, 1)

                Dim thirdLastLeftColumnRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(3, 1)
                Dim fourthLastLeftColumnRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(4, 1)
                Dim fifthLastLeftColumnRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(5, 1)

                ' No value range is taken for B4, so that cell keeps its plain text format without
                ' the value styling rows 1 to 3 get.
                Dim lastLeftColumnValueRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(1, 2)
                Dim secondLastLeftColumnValueRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(2, 2)
                Dim thirdLastLeftColumnValueRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(3, 2)
                Dim fifthLastLeftColumnValueRange As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(5, 2)

                ' Row of the column titles, read from workbook state; it also bounds the rows
                ' locked below.
                Dim ContentHeaderRow As Integer = Globals.ThisWorkbook.contentHeaderRow

                ' The twelve title cells map one to one onto columns 1 to 12, the same columns
                ' GetDataContent reads for each data row.
                Dim SecuritiesCodeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 1)
                Dim SecuritiesIdentificationTypeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 2)
                Dim FinancialMarketInstrumentTypeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 3)
                Dim FundNameHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 4)
                Dim AssetManagementUniqueIdHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 5)
                Dim AssetManagementUniqueIdTypeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 6)
                Dim CurrencyIdHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 7)
                Dim CountryIdOfRegistrationHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 8)
                Dim InvestmentPolicyHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 9)
                Dim DescriptionHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 10)
                Dim PreviousSecuritiesCodeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 11)
                Dim PreviousSecuritiesIdentificationTypeHeader As Microsoft.Office.Interop.Excel.Range = activeSheets(contentHeaderIndex).Cells(ContentHeaderRow, 12)


                ' Each label cell gets its text, loses any validation left from the whole-column
                ' rules, and gets the label colour, alignment and border; value cells get a
                ' different fill and border.
                lastLeftColumnRange.Value = "Name"
                lastLeftColumnRange.Validation.Delete()

                lastLeftColumnRange.Interior.ColorIndex = 36

                lastLeftColumnRange.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                lastLeftColumnRange.Borders.ColorIndex = 48

                lastLeftColumnRange.ColumnWidth = 16

                lastLeftColumnValueRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                lastLeftColumnValueRange.Interior.ColorIndex = 15
                lastLeftColumnValueRange.Borders.ColorIndex = 2
                lastLeftColumnValueRange.Validation.Delete()

                secondLastLeftColumnRange.Value = "Type"
                secondLastLeftColumnRange.Validation.Delete()

                secondLastLeftColumnRange.Interior.ColorIndex = 36
                secondLastLeftColumnRange.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                secondLastLeftColumnRange.Borders.ColorIndex = 48

                secondLastLeftColumnValueRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                secondLastLeftColumnValueRange.Validation.Delete()
                secondLastLeftColumnValueRange.Interior.ColorIndex = 15
                secondLastLeftColumnValueRange.Borders.ColorIndex = 2


                thirdLastLeftColumnRange.Value = "Schema version"
                thirdLastLeftColumnRange.Validation.Delete()
                thirdLastLeftColumnRange.Interior.ColorIndex = 36
                thirdLastLeftColumnRange.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                thirdLastLeftColumnRange.Borders.ColorIndex = 48

                thirdLastLeftColumnValueRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                thirdLastLeftColumnValueRange.Validation.Delete()
                thirdLastLeftColumnValueRange.Interior.ColorIndex = 15
                thirdLastLeftColumnValueRange.Borders.ColorIndex = 2

                ' Only the label of row 4 is styled; B4 keeps the text format set near the top of
                ' the method.
                fourthLastLeftColumnRange.Value = "Organization Id"
                fourthLastLeftColumnRange.Validation.Delete()

                fourthLastLeftColumnRange.Interior.ColorIndex = 36
                fourthLastLeftColumnRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fourthLastLeftColumnRange.Borders.ColorIndex = 48

                fifthLastLeftColumnRange.Value = "Data Set Date"
                fifthLastLeftColumnRange.Validation.Delete()

                fifthLastLeftColumnRange.Interior.ColorIndex = 36
                fifthLastLeftColumnRange.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fifthLastLeftColumnRange.Borders.ColorIndex = 48

                ' B5 is kept as text so the date string written earlier is not converted when the
                ' sheet is edited.
                fifthLastLeftColumnValueRange.NumberFormat = "@"
                fifthLastLeftColumnValueRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fifthLastLeftColumnValueRange.Validation.Delete() 'text

                'Securities code
                SecuritiesCodeHeader.EntireColumn.NumberFormat = "@"
                ' Text format on the whole column keeps codes with leading zeros or digits-only
                ' values as typed; every title column does the same before its title is set.
                SecuritiesCodeHeader.Value = StringUtility.MergeString("Securities Code", 25, 0)
                SecuritiesCodeHeader.Validation.Delete()


                SecuritiesCodeHeader.Interior.ColorIndex = 36
                SecuritiesCodeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                SecuritiesCodeHeader.Borders.ColorIndex = 48


                'Securities identification type
                SecuritiesIdentificationTypeHeader.EntireColumn.NumberFormat = "@"
                SecuritiesIdentificationTypeHeader.Value = StringUtility.MergeString("Securities Identification Type", 25, 0)
                SecuritiesIdentificationTypeHeader.Validation.Delete()

                SecuritiesIdentificationTypeHeader.Interior.ColorIndex = 36
                SecuritiesIdentificationTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

                SecuritiesIdentificationTypeHeader.Borders.ColorIndex = 48


                FinancialMarketInstrumentTypeHeader.EntireColumn.NumberFormat = "@"
                FinancialMarketInstrumentTypeHeader.Value = StringUtility.MergeString("Financial Market Instrument Type", 25, 0)
                FinancialMarketInstrumentTypeHeader.Validation.Delete()
                FinancialMarketInstrumentTypeHeader.Interior.ColorIndex = 36
                FinancialMarketInstrumentTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                FinancialMarketInstrumentTypeHeader.Borders.ColorIndex = 48


                FundNameHeader.EntireColumn.NumberFormat = "@"
                FundNameHeader.Value = StringUtility.MergeString("Fund Name", 25, 0)
                FundNameHeader.Validation.Delete()

                FundNameHeader.Interior.ColorIndex = 36
                FundNameHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

                FundNameHeader.Borders.ColorIndex = 48

                AssetManagementUniqueIdHeader.EntireColumn.NumberFormat = "@"
                AssetManagementUniqueIdHeader.Value = StringUtility.MergeString("Asset Management Unique Id", 25, 0)
                AssetManagementUniqueIdHeader.Validation.Delete()

                AssetManagementUniqueIdHeader.Interior.ColorIndex = 36
                AssetManagementUniqueIdHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                AssetManagementUniqueIdHeader.Borders.ColorIndex = 48

                AssetManagementUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                AssetManagementUniqueIdTypeHeader.Value = StringUtility.MergeString("Asset Management Unique Id Type", 25, 0)
                AssetManagementUniqueIdTypeHeader.Validation.Delete()

                AssetManagementUniqueIdTypeHeader.Interior.ColorIndex = 36
                AssetManagementUniqueIdTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                AssetManagementUniqueIdTypeHeader.Borders.ColorIndex = 48

                CurrencyIdHeader.EntireColumn.NumberFormat = "@"
                CurrencyIdHeader.Value = StringUtility.MergeString("Currency Id", 25, 0)
                CurrencyIdHeader.Validation.Delete()

                CurrencyIdHeader.Interior.ColorIndex = 36
                CurrencyIdHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                CurrencyIdHeader.Borders.ColorIndex = 48

                CountryIdOfRegistrationHeader.EntireColumn.NumberFormat = "@"
                CountryIdOfRegistrationHeader.Value = StringUtility.MergeString("Country Id of Registration", 25, 0)
                CountryIdOfRegistrationHeader.Validation.Delete()

                CountryIdOfRegistrationHeader.Interior.ColorIndex = 36
                CountryIdOfRegistrationHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                CountryIdOfRegistrationHeader.Borders.ColorIndex = 48

                InvestmentPolicyHeader.EntireColumn.NumberFormat = "@"
                InvestmentPolicyHeader.Value = StringUtility.MergeString("Investment Policy", 25, 0)
                InvestmentPolicyHeader.Validation.Delete()

                InvestmentPolicyHeader.Interior.ColorIndex = 36
                InvestmentPolicyHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                InvestmentPolicyHeader.Borders.ColorIndex = 48

                DescriptionHeader.EntireColumn.NumberFormat = "@"
                DescriptionHeader.Value = StringUtility.MergeString("Description", 25, 0)
                DescriptionHeader.Validation.Delete()
                DescriptionHeader.Interior.ColorIndex = 36
                DescriptionHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                DescriptionHeader.Borders.ColorIndex = 48


                PreviousSecuritiesCodeHeader.EntireColumn.NumberFormat = "@"
                PreviousSecuritiesCodeHeader.Value = StringUtility.MergeString("Previous Securities Code", 25, 0)
                PreviousSecuritiesCodeHeader.Validation.Delete()

                PreviousSecuritiesCodeHeader.Interior.ColorIndex = 36
                PreviousSecuritiesCodeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                PreviousSecuritiesCodeHeader.Borders.ColorIndex = 48

                PreviousSecuritiesIdentificationTypeHeader.EntireColumn.NumberFormat = "@"
                PreviousSecuritiesIdentificationTypeHeader.Value = StringUtility.MergeString("Previous Securities Identification Type", 25, 0)
                PreviousSecuritiesIdentificationTypeHeader.Validation.Delete()

                PreviousSecuritiesIdentificationTypeHeader.Interior.ColorIndex = 36
                PreviousSecuritiesIdentificationTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                PreviousSecuritiesIdentificationTypeHeader.Borders.ColorIndex = 48

                'Hide the list columns
                For columnCount As Integer = contentReturneeColumnIndex - 1 To currentColumnIndex
                    ' With currentColumnIndex at 56 after the validation steps, this hides columns
                    ' 49 to 56, covering every list column written above.
                    activeSheets(contentHeaderIndex).Columns(columnCount).Hidden = True
                Next


                '=== AUTO SIZING
                For columnCount As Integer = 1 To 30
                    ' Runs after all titles and values are in place, so widths fit the final
                    ' content; the hidden list columns lie beyond 30 and are untouched.
                    activeSheets(contentHeaderIndex).Columns(columnCount).AutoFit()
                Next

                ' Called twice in this order: first for rows 1 to ContentHeaderRow, then with
                ' False for rows 4 to ContentHeaderRow - 2, a sub-range of the first, so the
                ' second call's setting is the one left on those rows.
                Call WorkbookContentManager.Lock_Rows(True, 1, ContentHeaderRow)

                Call WorkbookContentManager.Lock_Rows(False, 4, ContentHeaderRow - 2)


                'Activate first content cell
                '=== 
                activeSheets(contentHeaderIndex).Range("A8:A8").Select()
                '=== 


            End If

        Catch ex As Exception
            ' Shows the error instead of throwing, so a caller cannot tell from the return that
            ' rendering failed.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub


    ''' <summary>
    ''' Builds at most one TextRow from the header cells B1 to B5 of the given sheet. Returns an
    ''' empty array when all five are blank, otherwise a one-element array. The local names do not
    ''' match the cells they read; B1 to B5 hold name, type, schema version, organisation id and
    ''' date.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim emptyLastRowNameHeader As Boolean = False
        Dim lastRowTextRowList As New ArrayList
        Dim pTextRow As TextRow
        ' Culture is set before any cell value is read and turned into text.
        BelviRex.WorkbookContentManager.SetCultureInfo("en-AU")

        '=== GET LAST ROW (NAME) HEADER
        While emptyLastRowNameHeader = False
            ' The loop body runs only once: it either finds the five cells blank or adds a row,
            ' and both paths set the exit flag.
            Dim strSecuritiesCodeHeader As String
            Dim strSecuritiesIdentificationTypeHeader As String
            Dim strFinancialMarketInstrumentTypeHeader As String
            Dim strFundNameHeader As String
            Dim strAssetManagementUniqueIdHeader As String

            Dim blankLastRowNameHeader As Boolean


            ' nullToEmptyString turns an empty cell's value into "", so the blank test below can
            ' compare with "".
            strSecuritiesCodeHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)

            strSecuritiesIdentificationTypeHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            strFinancialMarketInstrumentTypeHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            strFundNameHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            strAssetManagementUniqueIdHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' The And operators in Visual Basic evaluate every operand, which is harmless here
            ' because all five values are already strings.
            blankLastRowNameHeader = strSecuritiesCodeHeader = "" And strSecuritiesIdentificationTypeHeader = "" And strFinancialMarketInstrumentTypeHeader = "" And _
                                        strFundNameHeader = "" And strAssetManagementUniqueIdHeader = ""


            If blankLastRowNameHeader = True Then
                emptyLastRowNameHeader = True
            End If

            ' On the non-blank path cells 0 to 4 take the header values and cells 5 to 17 are set
            ' to "", so GenerateXml can tell a header-only row from a content row.
            If emptyLastRowNameHeader = False Then

                pTextRow = New BelviRex.TextRow


                '=== 
                ReDim pTextRow.cells(totalColumn + 5)
                '=== 

                pTextRow.cells(0) = strSecuritiesCodeHeader
                ' Values go into the same slots GetDataContent uses for header values, so the
                ' generators read both kinds of row alike.
                pTextRow.cells(1) = strSecuritiesIdentificationTypeHeader
                pTextRow.cells(2) = strFinancialMarketInstrumentTypeHeader
                pTextRow.cells(3) = strFundNameHeader
                pTextRow.cells(4) = strAssetManagementUniqueIdHeader

                ' All remaining slots are set to "" rather than left Nothing, because GenerateXml
                ' calls ToString and concatenates them.
                pTextRow.cells(5) = ""
                pTextRow.cells(6) = ""
                pTextRow.cells(7) = ""
                pTextRow.cells(8) = ""
                pTextRow.cells(9) = ""
                pTextRow.cells(10) = ""
                pTextRow.cells(11) = ""
                pTextRow.cells(12) = ""
                pTextRow.cells(13) = ""
                pTextRow.cells(14) = ""
                pTextRow.cells(15) = ""
                pTextRow.cells(16) = ""
                pTextRow.cells(17) = ""

                ' Remove Description
                pTextRow = pTextRow.removeDescription()
                lastRowTextRowList.Add(pTextRow)

                ' Ends the loop after one row.
                emptyLastRowNameHeader = True
            End If
        End While

        '===

        '=== CONVERT
        Dim lastRowTextRows(lastRowTextRowList.Count() - 1) As TextRow
        '=== 

        For rowCount As Integer = 0 To lastRowTextRowList.Count - 1
            ' Copies the ArrayList into a typed array; with no rows the array was declared with
            ' upper bound -1 and is empty.
            lastRowTextRows(rowCount) = lastRowTextRowList.Item(rowCount)
        Next

        '=

        GetDataHeader = lastRowTextRows
    End Function

    ''' <summary>
    ''' Reads the data rows of the given sheet from SchemaManager.GetStartRow downward, stopping at
    ''' the first row whose columns 1 to 12 are all blank. Each row becomes a TextRow with the
    ''' header values in cells 0 to 4, columns 1 to 12 in cells 5 to 16 and the sheet row number in
    ''' cell 17.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        ' The sheet row of the first data row; it is stored in each TextRow, so XML and error
        ' messages can point back to the sheet.
        Dim contentRowCount As Integer = SchemaManager.GetStartRow

        ' GET EXCEL CONTENT
        Dim pLastFinalRowTextRowList As New ArrayList
        ' Culture is set before any cell value is read.
        BelviRex.WorkbookContentManager.SetCultureInfo("en-AU")
        Dim emptyContentRow As Boolean = False

        'sheets content
        Dim strSecuritiesCode As String
        Dim strSecuritiesIdentificationType As String
        Dim strFinancialMarketInstrumentType As String
        Dim strFundName As String
        Dim strAssetManagementUniqueId As String
        Dim strAssetManagementUniqueIdType As String
        Dim strCurrencyId As String
        Dim strCountryIdOfRegistration As String
        Dim strInvestmentPolicy As String
        Dim strDescription As String
        Dim strPreviousSecuritiesCode As String
        Dim strPreviousSecuritiesIdentificationType As String


        Dim pForSubtotaltextRow As TextRow

        'header values
        Dim strNameHeader As String
        Dim strTypeHeader As String
        Dim strSchemaVersionHeader As String
        Dim strOrganizationIdHeader As String
        Dim strDataSetDateHeader As String

        ' The header cells are read once; every data row receives a copy of these values.
        strNameHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)

        strTypeHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        strSchemaVersionHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        strOrganizationIdHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        strDataSetDateHeader = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        ' Reading stops at the first fully blank row, so any rows below a gap are never read.
        While emptyContentRow = False

            strSecuritiesCode = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentRowCount, 1).Value())
            strSecuritiesIdentificationType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentRowCount, 2).value)
            strFinancialMarketInstrumentType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentRowCount, 3).Value)
            strFundName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 4).value)
            strAssetManagementUniqueId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 5).value)
            strAssetManagementUniqueIdType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 6).value)

            strCurrencyId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 7).value)
            strCountryIdOfRegistration = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 8).value)
            strInvestmentPolicy = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 9).value)
            strDescription = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 10).value)
            strPreviousSecuritiesCode = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 11).value)
            strPreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentRowCount, 12).value)

            ' A row counts as blank only if all twelve columns are empty; one filled cell keeps
            ' it.
            Dim blankContentRow As Boolean = strSecuritiesCode = "" _
            And strSecuritiesIdentificationType = "" _
            And strFinancialMarketInstrumentType = "" _
            And strFundName = "" _
            And strAssetManagementUniqueId = "" _
            And strAssetManagementUniqueIdType = "" _
            And strCurrencyId = "" _
            And strCountryIdOfRegistration = "" _
            And strInvestmentPolicy = "" _
            And strDescription = "" _
            And strPreviousSecuritiesCode = "" _
            And strPreviousSecuritiesIdentificationType = ""
            If blankContentRow = True Then
                emptyContentRow = True
            End If

            If emptyContentRow = False Then
                '===
                pForSubtotaltextRow = New BelviRex.TextRow

                ' 18 slots, indices 0 to 17.
                ReDim pForSubtotaltextRow.cells(totalColumn + 5)

                ' The header values go first so every content row carries everything GenerateXml
                ' needs for the document header.
                pForSubtotaltextRow.cells(0) = strNameHeader
                pForSubtotaltextRow.cells(1) = strTypeHeader
                pForSubtotaltextRow.cells(2) = strSchemaVersionHeader
                pForSubtotaltextRow.cells(3) = strOrganizationIdHeader
                pForSubtotaltextRow.cells(4) = strDataSetDateHeader


                ' Sheet columns 1 to 12 map to cells 5 to 16 in the same order.
                pForSubtotaltextRow.cells(5) = strSecuritiesCode
                pForSubtotaltextRow.cells(6) = strSecuritiesIdentificationType
                pForSubtotaltextRow.cells(7) = strFinancialMarketInstrumentType
                pForSubtotaltextRow.cells(8) = strFundName
                pForSubtotaltextRow.cells(9) = strAssetManagementUniqueId
                pForSubtotaltextRow.cells(10) = strAssetManagementUniqueIdType

                pForSubtotaltextRow.cells(11) = strCurrencyId
                pForSubtotaltextRow.cells(12) = strCountryIdOfRegistration
                pForSubtotaltextRow.cells(13) = strInvestmentPolicy
                pForSubtotaltextRow.cells(14) = strDescription
                pForSubtotaltextRow.cells(15) = strPreviousSecuritiesCode
                pForSubtotaltextRow.cells(16) = strPreviousSecuritiesIdentificationType
                ' Cell 17 carries the sheet row number, for example "8" for the first row when the
                ' start row is 8; it becomes LineNo in the XML.
                pForSubtotaltextRow.cells(17) = contentRowCount.ToString

                ' Remove Description
                pForSubtotaltextRow = pForSubtotaltextRow.removeDescription

                pLastFinalRowTextRowList.Add(pForSubtotaltextRow)
            End If

            ' Advances on every pass, including the final blank row that ends the loop.
            contentRowCount += 1

        End While

        '=== CONVERT
        Dim lastRowTextRows(pLastFinalRowTextRowList.Count - 1) As TextRow
        '=== 
        For rowCount As Integer = 0 To pLastFinalRowTextRowList.Count - 1
            ' Turns the list into a typed array; with no data rows the result is an empty array.
            lastRowTextRows(rowCount) = pLastFinalRowTextRowList.Item(rowCount)
        Next

        GetDataContent = lastRowTextRows
        '=

    End Function

    ''' <summary>
    ''' Builds the XML document from TextRows. Header fields come from the first row, and
    ''' consecutive rows are merged into record groups, each holding the securities code and
    ''' identification type pairs that share its other fields. Returns Nothing when the first row
    ''' lacks a header value.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String

        Dim doc As ClsFFR.DF_FFR = New ClsFFR.DF_FFR()


        ' Set when the input is just one row with no content cells, so only the header is written.
        Dim stopAddEvenly As Boolean = False
        Try

            ' Header 
            For Each rowText As TextRow In textRows
                ' Only the first row is examined; it needs all five header cells non-blank. And
                ' evaluates every operand, so a Nothing in any of them throws a
                ' NullReferenceException rather than returning Nothing.
                If rowText.cells(0).Trim() <> "" _
                And rowText.cells(1).Trim() <> "" _
                And rowText.cells(2).Trim() <> "" _
                And rowText.cells(3).Trim() <> "" _
                And rowText.cells(4).Trim() <> "" Then
                    doc.name = StringUtility.nullToEmptyString(rowText.cells(0).ToString())
                    doc.type = StringUtility.nullToEmptyString(rowText.cells(1).ToString())
                    doc.schemaVersion = StringUtility.nullToEmptyString(rowText.cells(2).ToString())

                    doc.CommonHeader = New ClsFFR.DataSetCommonHeader
                    doc.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(rowText.cells(3).ToString())
                    doc.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(rowText.cells(4).ToString())


                    doc.DF_FFR_Header = New ClsFFR.DF_FFRDF_FFR_Header

                    ' True for a lone row whose cells 5 to 17 concatenate to "", such as a row
                    ' with only header values; content is then left unset.
                    If textRows.Length = 1 _
                        And rowText.cells(5).ToString() + rowText.cells(6).ToString() + rowText.cells(7).ToString() + rowText.cells(8).ToString() _
                        + rowText.cells(9).ToString() + rowText.cells(10).ToString() + rowText.cells(11).ToString() + rowText.cells(12).ToString() _
                        + rowText.cells(13).ToString() + rowText.cells(14).ToString() + rowText.cells(15).ToString() + rowText.cells(16).ToString() _
                        + rowText.cells(17).ToString() = "" Then

                        stopAddEvenly = True
                    End If

                    ' The header comes from the first row only; later rows are assumed to carry
                    ' the same header values.
                    Exit For
                Else
                    ' A blank header value ends generation; the caller gets Nothing instead of
                    ' XML.
                    Return Nothing
                End If
            Next
            '

            ' Content 
            If stopAddEvenly = False Then
                ' The last* values hold the previous row's keys; comparing them with the current
                ' row's keys decides whether to start a group, add a pair to the current group, or
                ' skip the row.
                Dim lastRecordGroup As String = ""
                Dim lastSecuritiesIdentification As String = ""
                Dim headerRecordGroup As String = ""
                Dim headerSecuritiesIdentification As String = ""

                ' Both arrays have textRows.Length + 1 slots, enough for one group or pair per
                ' row; unused slots stay Nothing.
                Dim allRECORDGROUPS(textRows.Length) As ClsFFR.DF_FFRContentRecordGroup
                Dim allFFRSecGroups(textRows.Length) As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
                Dim j As Integer = 0
                Dim k As Integer = 0
                For Each textRow As TextRow In textRows
                    ' LOOP ALL
                    headerSecuritiesIdentification = StringUtility.nullToEmptyString(textRow.cells(5).ToString()) & StringUtility.nullToEmptyString(textRow.cells(6).ToString())
                    ' The record group key is cells 7 to 16 joined, every content field except
                    ' code and identification type; the identification key is cells 5 and 6
                    ' joined.
                    headerRecordGroup = StringUtility.nullToEmptyString(textRow.cells(7).ToString()) & StringUtility.nullToEmptyString(textRow.cells(8).ToString()) & StringUtility.nullToEmptyString(textRow.cells(9).ToString()) _
                                                & StringUtility.nullToEmptyString(textRow.cells(10).ToString()) & StringUtility.nullToEmptyString(textRow.cells(11).ToString()) & StringUtility.nullToEmptyString(textRow.cells(12).ToString()) _
                                                & StringUtility.nullToEmptyString(textRow.cells(13).ToString()) & StringUtility.nullToEmptyString(textRow.cells(14).ToString()) & StringUtility.nullToEmptyString(textRow.cells(15).ToString()) _
                                                & StringUtility.nullToEmptyString(textRow.cells(16).ToString())

                    ' True on the first row, and again after any row whose keys were all blank;
                    ' either way slot j is filled with a new group.
                    If lastRecordGroup + lastSecuritiesIdentification = "" Then
                        allRECORDGROUPS(j) = New ClsFFR.DF_FFRContentRecordGroup

                        Dim allTemp As ClsFFR.DF_FFRContentRecordGroup = allRECORDGROUPS(j)
                        allFFRSecGroups(k) = New ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
                        Dim allTemp_SecuritiesIdentificationGroupDetails As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails = allFFRSecGroups(k)

                        allTemp_SecuritiesIdentificationGroupDetails.SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString())
                        allTemp_SecuritiesIdentificationGroupDetails.SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString())
                        allTemp_SecuritiesIdentificationGroupDetails.LineNo = StringUtility.nullToEmptyString(textRow.cells(17).ToString())
                        allTemp_SecuritiesIdentificationGroupDetails = Nothing

                        ' The group points at the shared array itself, so pairs added later at
                        ' index k appear in this group without reassigning.
                        allTemp.SecuritiesIdentificationGroupInfo = allFFRSecGroups

                        allTemp.FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString())
                        allTemp.FundName = StringUtility.nullToEmptyString(textRow.cells(8).ToString())
                        allTemp.AssetManagementUniqueId = StringUtility.nullToEmptyString(textRow.cells(9).ToString())
                        allTemp.AssetManagementUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString())

                        allTemp.CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString())
                        allTemp.CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString())
                        allTemp.InvestmentPolicy = StringUtility.nullToEmptyString(textRow.cells(13).ToString())
                        allTemp.Description = StringUtility.nullToEmptyString(textRow.cells(14).ToString())
                        allTemp.PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString())
                        allTemp.PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString())

                        allTemp = Nothing
                    Else
                        ' New record group
                        If lastRecordGroup <> headerRecordGroup Then
                            ' A change in any of cells 7 to 16 starts a new group. Example: rows
                            ' with keys (A,X,G), (B,X,G), (C,X,H) give group 0 with pairs A and B,
                            ' then group 1 with pair C.
                            j += 1
                            k = 0
                            allRECORDGROUPS(j) = New ClsFFR.DF_FFRContentRecordGroup

                            Dim allTemp As ClsFFR.DF_FFRContentRecordGroup = allRECORDGROUPS(j)

                            ' A fresh array is allocated here, so the earlier group keeps its own
                            ' pairs and the new group starts its own at k = 0.
                            ReDim allFFRSecGroups(textRows.Length)

                            allFFRSecGroups(k) = New ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
                            Dim allTemp_SecuritiesIdentificationGroupDetails As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails = allFFRSecGroups(k)

                            allTemp_SecuritiesIdentificationGroupDetails.SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails.SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails.LineNo = StringUtility.nullToEmptyString(textRow.cells(17).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails = Nothing
                            allTemp.SecuritiesIdentificationGroupInfo = allFFRSecGroups

                            allTemp.FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString())
                            allTemp.FundName = StringUtility.nullToEmptyString(textRow.cells(8).ToString())
                            allTemp.AssetManagementUniqueId = StringUtility.nullToEmptyString(textRow.cells(9).ToString())
                            allTemp.AssetManagementUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString())

                            allTemp.CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString())
                            allTemp.CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString())
                            allTemp.InvestmentPolicy = StringUtility.nullToEmptyString(textRow.cells(13).ToString())
                            allTemp.Description = StringUtility.nullToEmptyString(textRow.cells(14).ToString())
                            allTemp.PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString())
                            allTemp.PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString())

                            allTemp = Nothing
                        ElseIf lastSecuritiesIdentification <> headerSecuritiesIdentification Then
                            ' New securities identification in the same record group
                            k += 1
                            ' Same group fields but a different code or type adds one pair to the
                            ' current group; a row equal to the previous one on both keys adds
                            ' nothing, and its LineNo is not written.
                            Dim allTemp As ClsFFR.DF_FFRContentRecordGroup = allRECORDGROUPS(j)

                            allFFRSecGroups(k) = New ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
                            Dim allTemp_SecuritiesIdentificationGroupDetails As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails = allFFRSecGroups(k)
                            allTemp_SecuritiesIdentificationGroupDetails.SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails.SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails.LineNo = StringUtility.nullToEmptyString(textRow.cells(17).ToString())
                            allTemp_SecuritiesIdentificationGroupDetails = Nothing
                            ' Points at the same array as before.
                            allTemp.SecuritiesIdentificationGroupInfo = allFFRSecGroups
                            allTemp = Nothing
                        End If
                    End If

                    ' The keys are saved after each row, so grouping compares only neighbouring
                    ' rows; rows with the same group key separated by another group form two
                    ' groups.
                    lastRecordGroup = headerRecordGroup
                    lastSecuritiesIdentification = headerSecuritiesIdentification

                Next
                ' Counts the filled groups, which are always slots 0 to j, to size the trimmed
                ' array.
                Dim idx As Integer = 0

                For Each xx As ClsFFR.DF_FFRContentRecordGroup In allRECORDGROUPS
                    If Not IsNothing(xx) Then
                        idx += 1
                    End If
                Next

                Dim allRECORDGROUPS_fine(idx - 1) As ClsFFR.DF_FFRContentRecordGroup
                idx = 0
                For Each yy As ClsFFR.DF_FFRContentRecordGroup In allRECORDGROUPS
                    If Not IsNothing(yy) Then
                        ' Since the filled slots are the leading ones, copying by the running
                        ' index keeps them in order.
                        allRECORDGROUPS_fine(idx) = allRECORDGROUPS(idx)
                        idx += 1
                    End If
                Next
                ' Content is set only on this path; with stopAddEvenly set it remains unset.
                doc.DF_FFR_Content = allRECORDGROUPS_fine
            End If


        Catch ex As Exception
            ' Passes the error on to the caller, so generation errors are not reported as a
            ' Nothing result.
            Throw ex
        End Try

        Dim serializer As XmlSerializer
        ' The serializer is built from the runtime type of the document.
        serializer = New XmlSerializer(doc.GetType())
        Dim sb As Text.StringBuilder = New Text.StringBuilder()

        Dim sw As Utf8StringWriter = New Utf8StringWriter()

        Try
            serializer.Serialize(sw, doc)
            sb.Append(sw.ToString())
            ' XmlSerializer adds xsi and xsd namespace declarations to the root element; both are
            ' removed from the returned text, leaving the spaces before them.
            Return sb.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")

        Finally
            If Not sw Is Nothing Then
                ' The writer is disposed even when serialization throws.
                CType(sw, IDisposable).Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Serializes the rows without merging: each row becomes its own record group holding exactly
    ''' one securities pair, so every row's LineNo from cell 17 appears in the XML and schema errors
    ''' can be traced to that row. Returns Nothing when the first row lacks a header value.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String

        Dim doc As ClsFFR.DF_FFR = New ClsFFR.DF_FFR()

        Try
            ' Header 
            For Each rowText As TextRow In textRows
                If rowText.cells(0).Trim() <> "" _
                And rowText.cells(1).Trim() <> "" _
                And rowText.cells(2).Trim() <> "" _
                And rowText.cells(3).Trim() <> "" _
                And rowText.cells(4).Trim() <> "" Then
                    doc.name = StringUtility.nullToEmptyString(rowText.cells(0).ToString())
                    doc.type = StringUtility.nullToEmptyString(rowText.cells(1).ToString())
                    doc.schemaVersion = StringUtility.nullToEmptyString(rowText.cells(2).ToString())

                    doc.CommonHeader = New ClsFFR.DataSetCommonHeader
                    doc.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(rowText.cells(3).ToString())
                    doc.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(rowText.cells(4).ToString())


                    doc.DF_FFR_Header = New ClsFFR.DF_FFRDF_FFR_Header


                    Exit For
                Else
                    Return Nothing
                End If
            Next

            ' The group array has textRows.Length + 1 slots and is assigned as is, so the last
            ' slot stays Nothing.
            Dim allRECORDGROUPS(textRows.Length) As ClsFFR.DF_FFRContentRecordGroup
            Dim allFFRSecGroups(textRows.Length) As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
            Dim j As Integer = 0
            Dim k As Integer = 0
            For Each textRow As TextRow In textRows
                ' LOOP ALL

                allRECORDGROUPS(j) = New ClsFFR.DF_FFRContentRecordGroup

                Dim allTemp As ClsFFR.DF_FFRContentRecordGroup = allRECORDGROUPS(j)
                ' Without Preserve, ReDim allocates a new one-element array for each row, so no
                ' group shares another's pair array.
                ReDim allFFRSecGroups(k)
                allFFRSecGroups(k) = New ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails
                Dim allTemp_SecuritiesIdentificationGroupDetails As ClsFFR.DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails = allFFRSecGroups(k)

                allTemp_SecuritiesIdentificationGroupDetails.SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString())
                allTemp_SecuritiesIdentificationGroupDetails.SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString())
                allTemp_SecuritiesIdentificationGroupDetails.LineNo = StringUtility.nullToEmptyString(textRow.cells(17).ToString())
                allTemp_SecuritiesIdentificationGroupDetails = Nothing


                ' Each group gets its own single-pair array.
                allTemp.SecuritiesIdentificationGroupInfo = allFFRSecGroups


                allTemp.FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString())
                allTemp.FundName = StringUtility.nullToEmptyString(textRow.cells(8).ToString())
                allTemp.AssetManagementUniqueId = StringUtility.nullToEmptyString(textRow.cells(9).ToString())
                allTemp.AssetManagementUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString())

                allTemp.CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString())
                allTemp.CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString())
                allTemp.InvestmentPolicy = StringUtility.nullToEmptyString(textRow.cells(13).ToString())
                allTemp.Description = StringUtility.nullToEmptyString(textRow.cells(14).ToString())
                allTemp.PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString())
                allTemp.PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString())
                allTemp = Nothing


                ' One group per row, so j ends at textRows.Length.
                j += 1
            Next



            ' Unlike GenerateXml there is no trimming and no header-only check, so a lone header
            ' row still yields one group with blank fields.
            doc.DF_FFR_Content = allRECORDGROUPS

        Catch ex As Exception
            Throw ex
        End Try

        Dim serializer As XmlSerializer
        serializer = New XmlSerializer(doc.GetType())
        Dim sb As Text.StringBuilder = New Text.StringBuilder()

        Dim sw As Utf8StringWriter = New Utf8StringWriter()

        Try
            serializer.Serialize(sw, doc)
            sb.Append(sw.ToString())
            Return sb.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")

        Finally
            If Not sw Is Nothing Then
                CType(sw, IDisposable).Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checks the XML text against the schema file of the current data file, sending each error to
    ''' ValidationEventHandler, which appends it to schemaValidationErrors instead of throwing.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)

        'Load the XMLDocument and the Schema      
        Dim SchemaDirectoryValue As String = BelviRex.SystemConstant.SchemaDirectory().Trim()
        ' Ensures a trailing backslash so the file name can be appended directly.
        If SchemaDirectoryValue.EndsWith("\") = False Then
            SchemaDirectoryValue = SchemaDirectoryValue & "\"
        End If
        ' The xsdPath argument is replaced: the schema path is always built from the schema
        ' directory and the workbook's tempDataFileName.
        xsdPath = SchemaDirectoryValue & Globals.ThisWorkbook.tempDataFileName & ".xsd"

        Using schemaReader As XmlReader = XmlReader.Create(xsdPath)
            Dim doc As XmlDocument = New XmlDocument
            ' With no resolver the document does not load external resources referenced by the XML
            ' while parsing.
            doc.XmlResolver = Nothing
            doc.LoadXml(CStr(strXML))

            'Add the schema to the XMLDocument -- to validate
            doc.Schemas.Add("", schemaReader)
            ' With a handler supplied, Validate reports schema errors to it and keeps going, so
            ' one call can collect several errors.
            doc.Validate(AddressOf FFR.ValidationEventHandler)
        End Using

    End Sub

    ''' <summary>
    ''' Applies rules the schema does not cover and appends failures to customValidationErrors.
    ''' Header checks run first, and the content check runs only if no error text exists, including
    ''' text left from an earlier run.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())

        ' Row numbers in messages start here and rise by one per TextRow; because GetDataContent
        ' stops at the first blank row, they match the sheet rows it read.
        Dim contentRowCount As Integer = SchemaManager.GetStartRow()

        ' GET EXCEL CONTENT

        Dim strPreviousSecuritiesCode As String = ""
        Dim strPreviousSecuritiesIdentificationType As String = ""

        For Each textRow As BelviRex.TextRow In textRows

            'Header

            If StringUtility.nullToEmptyString(textRow.cells(0).ToString()) = "" Then
                ' Header errors use rows 1 to 5, the sheet rows where RenderTemplate puts name,
                ' type, schema version, organisation id and date.
                customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & (1).ToString() & BelviRex.SystemConstant.ColumnSeparator & "Must have Header Name"
            End If

            ' Check Header Type
            '=== 
            If StringUtility.nullToEmptyString(textRow.cells(1).ToString()) = "" Then
                customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & (2).ToString() & BelviRex.SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            '=== 

            ' Check Header Schema Version
            '=== 
            If StringUtility.nullToEmptyString(textRow.cells(2).ToString()) = "" Then
                customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & (3).ToString() & BelviRex.SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            '=== 

            ' Check Header Organization Id
            '=== 
            If StringUtility.nullToEmptyString(textRow.cells(3).ToString()) = "" Then
                customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & (4).ToString() & BelviRex.SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If
            '=== 
            ' Check Header Data Set Date
            '=== 
            If StringUtility.nullToEmptyString(textRow.cells(4).ToString()) = "" Then
                customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & (5).ToString() & BelviRex.SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            '=== 

            If customValidationErrors <> "" Then
                ' Stops at the first row with a header error; rows from GetDataContent all carry
                ' the same header, so the first row normally decides.
                Exit For
            End If

        Next


        ' Content rules are skipped whenever any error text exists, so the errors of one run do
        ' not mix header and content problems.
        If customValidationErrors = "" Then
            ' Content
            For Each textRow As BelviRex.TextRow In textRows
                ' If reading a cell throws, the empty catch keeps the previous row's values in
                ' both variables.
                Try
                    strPreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString())
                    strPreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString())
                Catch ex As Exception

                End Try


                ' Custom Validation
                If strPreviousSecuritiesIdentificationType = "" _
                    And strPreviousSecuritiesCode <> "" _
                Then
                    ' Example: cell 15 holds a previous code and cell 16 is blank, so the row gets
                    ' this error under its sheet row number.
                    customValidationErrors = customValidationErrors & BelviRex.SystemConstant.RowSeparator & contentRowCount.ToString & BelviRex.SystemConstant.ColumnSeparator & "If Previous Securities Code has data, Previous Securities Identification Type must have data."
                End If

                ' Counts every row, including rows that pass.
                contentRowCount += 1
            Next

        End If
    End Sub

    ''' <summary>
    ''' Receives each schema error from XmlDocument.Validate, works out the sheet row it belongs to,
    ''' and appends a line to schemaValidationErrors. Any exception inside, such as a source that is
    ''' not an XmlNode, is swallowed, and that error is not recorded.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)

        Dim errScriptNo As Integer = 0
        Dim valException As XmlSchemaValidationException
        Dim valSourceObject As XmlNode
        Dim valOuterXML As String
        Dim valParent As XmlNode
        Dim valParentOuterXML As String
        Dim lineNoValue As String = ""
        Dim lineNoStartString As String

        Try
            ' The source object of a validation exception is the node that failed, an element or
            ' an attribute.
            valException = CType(e.Exception, System.Xml.Schema.XmlSchemaValidationException)

            valSourceObject = CType(valException.SourceObject, System.Xml.XmlNode)

            valOuterXML = valSourceObject.OuterXml()


            valParent = valSourceObject.ParentNode

            ' For an attribute, ParentNode is Nothing, so the If operator returns "" without
            ' calling OuterXml; only element parents give their XML.
            valParentOuterXML = If(TypeOf valParent Is System.Xml.XmlElement, valParent.OuterXml(), "")

            lineNoValue = ""

            If (Not (valParentOuterXML.IndexOf("LineNo") = 0)) Then
                Try
                    ' Takes the text from the first LineNo=" onward; when it is absent IndexOf
                    ' returns -1, Substring throws, and the empty catch leaves lineNoValue blank.
                    lineNoStartString = valParentOuterXML.Substring(valParentOuterXML.IndexOf("LineNo="""))
                    Dim lineNoRestString As String = lineNoStartString.Replace("LineNo=""", "")
                    ' Example: a parent holding LineNo="9"> gives the rest 9"> after the replace,
                    ' and the text up to "> is "9". LineNo must be the last attribute before the
                    ' tag closes for this to work.
                    lineNoValue = lineNoRestString.Substring(0, lineNoRestString.IndexOf(""">"))
                Catch ex As Exception

                End Try
            End If

            ' Without a LineNo the error is matched to a header row by keywords in the node's own
            ' XML, uppercased.
            If lineNoValue = "" Then
                ' The first match wins, so any node text containing NAME, a FundName element
                ' included, maps to row 1 before TYPE or later keys are tried; a node matching
                ' none keeps an empty row.
                If valOuterXML.ToUpper().IndexOf("NAME") > -1 Then
                    lineNoValue = "1"
                ElseIf valOuterXML.ToUpper().IndexOf("TYPE") > -1 Then
                    lineNoValue = "2"
                ElseIf valOuterXML.ToUpper().IndexOf("SCHEMAVERSION") > -1 Then
                    lineNoValue = "3"
                ElseIf valOuterXML.ToUpper().IndexOf("ORGANIZATIONID") > -1 Then
                    lineNoValue = "4"
                ElseIf valOuterXML.ToUpper().IndexOf("DATASETDATE") > -1 Then
                    lineNoValue = "5"
                End If
            End If


            ' Appends one line per error; the node and parent XML follow the message so the caller
            ' can show the failing value as well as the row.
            schemaValidationErrors = schemaValidationErrors & BelviRex.SystemConstant.RowSeparator & lineNoValue & BelviRex.SystemConstant.ColumnSeparator & e.Message & BelviRex.SystemConstant.ColumnSeparator & valOuterXML & BelviRex.SystemConstant.ColumnSeparator & valParentOuterXML
        Catch ex As Exception
        End Try
    End Sub
End Class
