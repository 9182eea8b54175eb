' Builds the Excel entry template for an ESR data sheet, reads the filled sheet back into rows,
' turns those rows into an XML document and checks it. RenderTemplate writes the header block,
' column captions and dropdown lists; GetDataHeader and GetDataContent then read the sheet into
' TextRow arrays. Those arrays feed GenerateXml or GenerateXml_byValidation and
' CustomValidateExcelContent. ValidateXML checks the XML against an XSD through
' ValidationEventHandler. Errors build up as row/column-separated text in two shared fields, which
' nothing in this class resets, so callers must clear them between runs.
Imports System
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Security
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.Workbook
Imports Microsoft.Office.Interop.Excel.Worksheet
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Excel.Controls
Imports BelviRex.ClsESR
Imports BelviRex.ServerControl

''' <summary>
''' All members are Shared, so the two error strings below are process-wide state shared by every
''' sheet that uses this class.
''' </summary>
Public Class ESR
    ''' <summary>
    ''' Filled only by ValidationEventHandler. Each entry is RowSeparator, sheet row,
    ''' ColumnSeparator, message, ColumnSeparator, source XML, ColumnSeparator, parent XML.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Filled by CustomValidateExcelContent with RowSeparator, row, ColumnSeparator and message
    ''' entries. It starts as Nothing, which VB string comparison treats as equal to "".
    ''' </summary>
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Number of content columns (A to K). Row arrays are sized totalColumn + 5 as upper bound,
    ''' giving 17 slots (0 to 16): 5 header values, 11 content values and the sheet row number.
    ''' </summary>
    Public Shared totalColumn As Integer = 11

    ''' <summary>
    ''' Lays out the active sheet: header labels and values in rows 1–5 of columns A–B, column
    ''' captions on the content header row, and classification code lists in hidden columns from 50
    ''' rightwards. These lists back the in-cell dropdowns on the content columns.
    ''' </summary>
    Public Shared Sub RenderTemplate()

        ' The sheet is unlocked first because the formatting, value writes and validation changes
        ' below would fail on protected cells. Lock_Rows at the end re-protects it.
        WorkbookContentManager.UnLock_All()

        Dim sheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim filename As String = Globals.ThisWorkbook.currentDataFileName
        Dim sheetIndex As Integer = -1
        ' Classification lists go from column 50 onwards, well to the right of the 11 content
        ' columns, and are hidden later. Column 49 is kept for the organization list.
        Dim headerStartColumn As Integer = 50
        Dim tempCol As Integer = headerStartColumn
        Try
            Dim activeWorkbook As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not activeWorkbook Is Nothing Then
                Dim activeWorkbooks As Microsoft.Office.Interop.Excel.Workbook = activeWorkbook
                Dim activeSheets As Microsoft.Office.Interop.Excel.Sheets = activeWorkbooks.Sheets

                ' The sheet is looked up by name in the active workbook. Every later write goes
                ' through this index, so a name that is not found makes the first write throw into
                ' the outer Catch.
                sheetIndex = WorkbookContentManager.GetSheetIndexByName(activeWorkbook, sheetName)

                Dim name = ""
                Dim type = ""
                Dim schemaVersion = ""
                Dim OrganizationId_List() As String = Nothing
                Dim M_V0SIT_List() As String = Nothing
                Dim M_V0FMT_List() As String = Nothing
                Dim M_V0225_List() As String = Nothing
                Dim M_V0053_List() As String = Nothing
                Dim M_V0249_List() As String = Nothing
                Dim O_V0SIT_List() As String = Nothing
                Dim datasetDt As Date

                ' Name, type and schema version come from fixed attribute values in the schema
                ' behind the current data file and are written as the header values in B1–B3.
                name = SchemaManager.GetAttributeValue(filename, "name", "fixed")
                type = SchemaManager.GetAttributeValue(filename, "type", "fixed")
                schemaVersion = SchemaManager.GetAttributeValue(filename, "schemaVersion", "fixed")

                ' Each list holds the allowed codes for one dropdown column. Their lengths set the
                ' last row of each validation range below.
                M_V0SIT_List = SchemaManager.GetClassificationValueList(filename, "M_V0SIT")
                M_V0FMT_List = SchemaManager.GetClassificationValueList(filename, "M_V0FMT")
                M_V0225_List = SchemaManager.GetClassificationValueList(filename, "M_V0225")
                M_V0053_List = SchemaManager.GetClassificationValueList(filename, "M_V0053")
                M_V0249_List = SchemaManager.GetClassificationValueList(filename, "M_V0249")
                O_V0SIT_List = SchemaManager.GetClassificationValueList(filename, "O_V0SIT")


                'render first template!
                activeSheets(sheetIndex).Cells(1, 2) = name
                activeSheets(sheetIndex).Cells(2, 2) = type
                activeSheets(sheetIndex).Cells(3, 2) = schemaVersion
                ' B4 (organization id) is cleared on each render and set to text format, so a
                ' numeric-looking id keeps leading zeros and is not converted.
                activeSheets(sheetIndex).Cells(4, 2) = ""
                activeSheets(sheetIndex).Cells(4, 2).NumberFormat = "@"
                ' B5 is switched to text before the date is written, so Excel keeps the yyyy-MM-dd
                ' string instead of turning it into a date serial. Writing first would convert it.
                activeSheets(sheetIndex).Cells(5, 2).NumberFormat = "@"


                'Set Data Set Date default value as the last day of current month
                datasetDt = DateTimeUtility.LastDayOfMonth(Now)
                ' Example: run on 14 March 2024, LastDayOfMonth gives 31 March and the cell gets
                ' "2024-03-31".
                activeSheets(sheetIndex).Cells(5, 2) = datasetDt.Year.ToString() & "-" & datasetDt.ToString("MM-dd")

                'render classification lists
                Try
                    If Not IsNothing(OrganizationId_List) Then
                        For i As Integer = 0 To OrganizationId_List.Length - 1
                            activeSheets(sheetIndex).Cells(i + 1, tempCol - 1) = OrganizationId_List(i)
                        Next
                    End If

                    ' The lists are written into consecutive columns, one list per column,
                    ' starting at row 1: M_V0SIT in 50, M_V0FMT in 51, M_V0225 in 52, M_V0053 in
                    ' 53, M_V0249 in 54 and O_V0SIT in 55. A list of length 0 writes nothing but
                    ' still takes up its column.
                    For j As Integer = 0 To M_V0SIT_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = M_V0SIT_List(j)
                    Next
                    tempCol = tempCol + 1
                    For j As Integer = 0 To M_V0FMT_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = M_V0FMT_List(j)
                    Next
                    tempCol = tempCol + 1
                    For j As Integer = 0 To M_V0225_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = M_V0225_List(j)
                    Next
                    tempCol = tempCol + 1
                    For j As Integer = 0 To M_V0053_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = M_V0053_List(j)
                    Next
                    tempCol = tempCol + 1
                    For j As Integer = 0 To M_V0249_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = M_V0249_List(j)
                    Next
                    tempCol = tempCol + 1
                    For j As Integer = 0 To O_V0SIT_List.Length - 1
                        activeSheets(sheetIndex).Cells(j + 1, tempCol) = O_V0SIT_List(j)
                    Next
                    ' tempCol is rewound to 50 so the validation blocks below walk the same six
                    ' list columns in the same order. Changing the order of either sequence would
                    ' point a dropdown at the wrong list.
                    tempCol = headerStartColumn

                    'Set validation for column Header Columns
                    With CType(activeSheets(sheetIndex).columns(2), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        ' The list validation points at an absolute range in the hidden list
                        ' column, shaped "=$<col>$1:$<col>$<n>" with n the list length. With 6
                        ' codes the dropdown offers rows 1 to 6 of column 50. Old validation is
                        ' deleted first because Add fails on a range that already has validation.
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & M_V0SIT_List.Length.ToString + "")
                        .ColumnWidth = 20
                    End With
                    tempCol = tempCol + 1
                    With CType(activeSheets(sheetIndex).columns(3), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & M_V0FMT_List.Length.ToString + "")
                        .ColumnWidth = 20
                        .AutoFit()
                    End With
                    tempCol = tempCol + 1
                    With CType(activeSheets(sheetIndex).columns(6), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & M_V0225_List.Length.ToString + "")
                        .ColumnWidth = 20
                    End With
                    tempCol = tempCol + 1
                    With CType(activeSheets(sheetIndex).columns(7), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & M_V0053_List.Length.ToString + "")
                        .ColumnWidth = 20
                    End With
                    tempCol = tempCol + 1
                    With CType(activeSheets(sheetIndex).columns(8), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & M_V0249_List.Length.ToString + "")
                        .ColumnWidth = 20
                    End With
                    tempCol = tempCol + 1
                    With CType(activeSheets(sheetIndex).columns(11), Microsoft.Office.Interop.Excel.Range)
                        .Validation.Delete()
                        .Validation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertStop, _
                            XlFormatConditionOperator.xlBetween, _
                            "=$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(tempCol) & "$" & O_V0SIT_List.Length.ToString + "")
                        .ColumnWidth = 20
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
                'Remove Validation for Content Row
                For i As Integer = 0 To 30
                    ' The column-wide dropdowns also cover the header block, so validation is
                    ' stripped again from rows 1 to 6 of the first columns. That leaves the labels
                    ' and header values free of the code lists.
                    activeSheets(sheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(i) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(i) & "6").Validation.Delete()
                Next
                'render validation for Content Row
                If Not IsNothing(OrganizationId_List) Then
                    activeSheets(sheetIndex).Cells(4, 2).Validation.Delete()
                    activeSheets(sheetIndex).Cells(4, 2).Validation.Add(Type:=XlDVType.xlValidateList, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, [Operator]:=XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(headerStartColumn - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(headerStartColumn - 1) & "$" & OrganizationId_List.Length.ToString + "")
                End If

                ' Header labels go in column A and header values in column B for rows 1 to 5,
                ' matching the cells that GetDataHeader and GetDataContent read back.
                Dim objName As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(1, 1)
                Dim objApplicationCategory As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(2, 1)
                Dim schemaVersionLabel As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(3, 1)
                Dim objOrganizationId As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(4, 1)
                Dim objDataSetDate As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(5, 1)

                Dim objNameValue As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(1, 2)
                Dim objApplicationCategoryValue As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(2, 2)
                Dim schemaVersionValue As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(3, 2)
                Dim objDataSetDateValue As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(5, 2)

                Dim objtempor As Int32
                ' The caption row for the content columns is configured on the workbook. Captions
                ' go into columns 1 to 11 of that row, in the same order that GetDataContent reads
                ' them.
                objtempor = Globals.ThisWorkbook.contentHeaderRow
                Dim objEquitySecuritiesCode As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 1)

                Dim objEquitySecuritiesIdentificationType As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 2)
                Dim objFinancialMarketInstrumentType As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 3)
                Dim objEquitySecuritiesName As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 4)
                Dim objIssuerId As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 5)
                Dim objIssuerUniqueIdType As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 6)
                Dim objCurrencyId As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 7)
                Dim objCountryIdOfRegistration As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 8)

                Dim objDescription As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 9)

                Dim objPreviousSecuritiesCode As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 10)
                Dim objPreviousSecuritiesIdentificationType As Microsoft.Office.Interop.Excel.Range = activeSheets(sheetIndex).Cells(objtempor, 11)

                ' Each label cell and value cell has its validation deleted one more time, so none
                ' of them keeps a dropdown from the column-wide rules above.
                objName.Value = "Name"
                objName.Validation.Delete()
                objName.Interior.ColorIndex = 36
                objName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objName.Borders.ColorIndex = 48
                objName.ColumnWidth = 16

                objNameValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objNameValue.Interior.ColorIndex = 15
                objNameValue.Borders.ColorIndex = 2
                objNameValue.Validation.Delete()

                objApplicationCategory.Value = "Type"
                objApplicationCategory.Validation.Delete()
                objApplicationCategory.Interior.ColorIndex = 36
                objApplicationCategory.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objApplicationCategory.Borders.ColorIndex = 48

                objApplicationCategoryValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objApplicationCategoryValue.Validation.Delete()
                objApplicationCategoryValue.Interior.ColorIndex = 15
                objApplicationCategoryValue.Borders.ColorIndex = 2

                schemaVersionLabel.Value = "Schema version"
                schemaVersionLabel.Validation.Delete()
                schemaVersionLabel.Interior.ColorIndex = 36
                schemaVersionLabel.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                schemaVersionLabel.Borders.ColorIndex = 48

                schemaVersionValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                schemaVersionValue.Validation.Delete()
                schemaVersionValue.Interior.ColorIndex = 15
                schemaVersionValue.Borders.ColorIndex = 2

                objOrganizationId.Value = "Organization Id"
                objOrganizationId.Validation.Delete()
                objOrganizationId.Interior.ColorIndex = 36
                objOrganizationId.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objOrganizationId.Borders.ColorIndex = 48
                objOrganizationId.NumberFormat = "@"

                objDataSetDate.Value = "Data Set Date"
                objDataSetDate.Validation.Delete()
                objDataSetDate.Interior.ColorIndex = 36
                objDataSetDate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objDataSetDate.Borders.ColorIndex = 48
                objDataSetDateValue.NumberFormat = "@"
                objDataSetDateValue.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objDataSetDateValue.Validation.Delete()

                ' Setting the whole column to text before data entry keeps codes and ids exactly
                ' as typed. Column B is not switched here, so its dropdown values are stored as
                ' Excel parses them.
                objEquitySecuritiesCode.EntireColumn.NumberFormat = "@"
                objEquitySecuritiesCode.Value = StringUtility.MergeString("Securities Code", 25)

                objEquitySecuritiesCode.Validation.Delete()
                objEquitySecuritiesCode.Interior.ColorIndex = 36
                objEquitySecuritiesCode.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objEquitySecuritiesCode.Borders.ColorIndex = 48

                objEquitySecuritiesIdentificationType.Value = StringUtility.MergeString("Securities Identification Type", 25)
                objEquitySecuritiesIdentificationType.Validation.Delete()
                objEquitySecuritiesIdentificationType.Interior.ColorIndex = 36
                objEquitySecuritiesIdentificationType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objEquitySecuritiesIdentificationType.Borders.ColorIndex = 48

                objFinancialMarketInstrumentType.EntireColumn.NumberFormat = "@"
                objFinancialMarketInstrumentType.Value = StringUtility.MergeString("Financial Market Instrument Type", 25)

                objFinancialMarketInstrumentType.Validation.Delete()
                objFinancialMarketInstrumentType.Interior.ColorIndex = 36
                objFinancialMarketInstrumentType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objFinancialMarketInstrumentType.Borders.ColorIndex = 48

                objEquitySecuritiesName.EntireColumn.NumberFormat = "@"
                objEquitySecuritiesName.Value = StringUtility.MergeString("Equity Securities Name", 25)

                objEquitySecuritiesName.Validation.Delete()
                objEquitySecuritiesName.Interior.ColorIndex = 36
                objEquitySecuritiesName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objEquitySecuritiesName.Borders.ColorIndex = 48

                objIssuerId.EntireColumn.NumberFormat = "@"
                objIssuerId.Value = StringUtility.MergeString("Issuer Id", 25)
                objIssuerId.Validation.Delete()
                objIssuerId.Interior.ColorIndex = 36
                objIssuerId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objIssuerId.Borders.ColorIndex = 48

                objIssuerUniqueIdType.EntireColumn.NumberFormat = "@"
                objIssuerUniqueIdType.Value = StringUtility.MergeString("Issuer Unique Id Type", 25)
                objIssuerUniqueIdType.Validation.Delete()
                objIssuerUniqueIdType.Interior.ColorIndex = 36
                objIssuerUniqueIdType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objIssuerUniqueIdType.Borders.ColorIndex = 48

                objCurrencyId.EntireColumn.NumberFormat = "@"
                objCurrencyId.Value = StringUtility.MergeString("Currency Id", 25)
                objCurrencyId.Validation.Delete()
                objCurrencyId.Interior.ColorIndex = 36
                objCurrencyId.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objCurrencyId.Borders.ColorIndex = 48

                objCountryIdOfRegistration.EntireColumn.NumberFormat = "@"
                objCountryIdOfRegistration.Value = StringUtility.MergeString("Country Id of Registration", 25)
                objCountryIdOfRegistration.Validation.Delete()
                objCountryIdOfRegistration.Interior.ColorIndex = 36
                objCountryIdOfRegistration.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objCountryIdOfRegistration.Borders.ColorIndex = 48

                objDescription.EntireColumn.NumberFormat = "@"
                objDescription.Value = StringUtility.MergeString("Description", 25)
                objDescription.Validation.Delete()
                objDescription.Interior.ColorIndex = 36
                objDescription.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objDescription.Borders.ColorIndex = 48

                objPreviousSecuritiesCode.EntireColumn.NumberFormat = "@"
                objPreviousSecuritiesCode.Value = StringUtility.MergeString("Previous Securities Code", 25)
                objPreviousSecuritiesCode.Validation.Delete()
                objPreviousSecuritiesCode.Interior.ColorIndex = 36
                objPreviousSecuritiesCode.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objPreviousSecuritiesCode.Borders.ColorIndex = 48

                objPreviousSecuritiesIdentificationType.EntireColumn.NumberFormat = "@"
                objPreviousSecuritiesIdentificationType.Value = StringUtility.MergeString("Previous Securities Identification Type", 25)
                objPreviousSecuritiesIdentificationType.Validation.Delete()
                objPreviousSecuritiesIdentificationType.Interior.ColorIndex = 36
                objPreviousSecuritiesIdentificationType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                objPreviousSecuritiesIdentificationType.Borders.ColorIndex = 48

                'Hiding dropdown Columns
                For i = (headerStartColumn - 1) To tempCol
                    ' Columns 49 through 55 (tempCol ends at 55) are hidden. The dropdowns still
                    ' read from them, because validation ranges work on hidden cells.
                    activeSheets(sheetIndex).Columns(i).Hidden = True
                Next

                For i = 1 To 30
                    ' Columns 1 to 30 are auto-fitted after the captions are written, so widths
                    ' follow the caption text. This overrides the widths of 20 set on the dropdown
                    ' columns.
                    activeSheets(sheetIndex).Columns(i).AutoFit()
                Next

                ' The two calls run in this order: rows 1 through the content header row are
                ' handled with the True flag, then rows 4 through two rows above the header row
                ' with False. The second call overrides part of the first range, so swapping them
                ' changes which rows can be edited.
                WorkbookContentManager.Lock_Rows(True, 1, objtempor) 'lock rows except content header row
                WorkbookContentManager.Lock_Rows(False, 4, objtempor - 2)

                'Render Focus on Cell A8
                activeSheets(sheetIndex).Range("A8:A8").Select()

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one TextRow holding the five header values from B1–B5, with slots 5 to 16
    ''' blank. If all five cells are empty it returns a zero-length array, because the array is
    ''' dimensioned to arr.Count - 1 = -1.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim emtyHeader As Boolean = False
        Dim arr As New ArrayList
        ' The culture is set before any cell value is read and turned into a string, and
        ' GetDataContent does the same, so both read under one culture.
        WorkbookContentManager.SetCultureInfo("en-AU")
        ' The loop body runs once: both branches set emtyHeader to True. So the loop never reads
        ' more than the one fixed header block.
        While Not emtyHeader
            Dim name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim schemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim orgId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim dataDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            If name = "" And type = "" And schemaVersion = "" And orgId = "" And dataDate = "" Then
                emtyHeader = True
            End If
            If Not emtyHeader Then
                Dim header As New TextRow()
                header.cells = New String(totalColumn + 5) {}
                header.cells(0) = name
                header.cells(1) = type
                header.cells(2) = schemaVersion
                header.cells(3) = orgId
                header.cells(4) = dataDate
                For i As Integer = 5 To 16
                    header.cells(i) = ""
                Next

                ' The array assigned to header is the one returned by removeDescription, and from
                ' here on the row holds that result.
                header = header.removeDescription()
                arr.Add(header)
                emtyHeader = True
            End If
        End While
        ' The ArrayList is copied into a typed array. When no header was added, the bound is -1
        ' and the result is empty, not Nothing.
        Dim result(arr.Count - 1) As TextRow
        For i As Integer = 0 To arr.Count - 1
            result(i) = arr(i)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads content rows from the schema's start row downwards until the first row whose 11
    ''' columns are all blank. Rows below a blank row are never read. Each result line repeats the
    ''' five header values in slots 0 to 4, content in 5 to 15, and the sheet row number in 16.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim emtyRow As Boolean = False
        Dim contentStartRow As Integer = SchemaManager.GetStartRow()
        Dim arr As New ArrayList
        Dim schemaVersion As String
        Dim type As String
        Dim name As String
        Dim organizationId As String
        Dim dataSetDate As String

        WorkbookContentManager.SetCultureInfo("en-AU")

        ' Header values are read once and copied into every line, so each TextRow can be turned
        ' into XML or checked without going back to the sheet.
        name = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
        type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        schemaVersion = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        organizationId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        dataSetDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        Dim SecuritiesCode As String
        Dim SecuritiesIdentificationType As String
        Dim FinancialMarketInstrumentType As String
        Dim EquitySecuritiesName As String
        Dim IssuerId As String
        Dim IssuerUniqueIdType As String
        Dim CurrencyId As String
        Dim CountryIdOfRegistration As String
        Dim Description As String
        Dim PreviousSecuritiesCode As String
        Dim PreviousSecuritiesIdentificationType As String

        While Not emtyRow
            SecuritiesCode = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentStartRow, 1).Value)
            SecuritiesIdentificationType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentStartRow, 2).value)
            FinancialMarketInstrumentType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(contentStartRow, 3).Value)
            EquitySecuritiesName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 4).value)
            IssuerId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 5).value)
            IssuerUniqueIdType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 6).value)
            CurrencyId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 7).value)
            CountryIdOfRegistration = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 8).value)
            Description = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 9).value)
            PreviousSecuritiesCode = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 10).value)
            PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(contentStartRow, 11).value)


            ' A row ends the scan only when every one of the 11 columns is empty. One filled cell,
            ' such as a Description alone, keeps the row and the scan goes on.
            If SecuritiesCode = "" And SecuritiesIdentificationType = "" And FinancialMarketInstrumentType = "" And EquitySecuritiesName = "" And IssuerId = "" And _
                IssuerUniqueIdType = "" And CurrencyId = "" And CountryIdOfRegistration = "" And Description = "" And PreviousSecuritiesCode = "" And PreviousSecuritiesIdentificationType = "" Then
                emtyRow = True
            Else
                Dim Line As New TextRow()
                Line.cells = New String(totalColumn + 5) {}
                Line.cells(0) = name
                Line.cells(1) = type
                Line.cells(2) = schemaVersion
                Line.cells(3) = organizationId
                Line.cells(4) = dataSetDate
                Line.cells(5) = SecuritiesCode
                Line.cells(6) = SecuritiesIdentificationType
                Line.cells(7) = FinancialMarketInstrumentType
                Line.cells(8) = EquitySecuritiesName
                Line.cells(9) = IssuerId
                Line.cells(10) = IssuerUniqueIdType
                Line.cells(11) = CurrencyId
                Line.cells(12) = CountryIdOfRegistration
                Line.cells(13) = Description
                Line.cells(14) = PreviousSecuritiesCode
                Line.cells(15) = PreviousSecuritiesIdentificationType
                ' The sheet row number travels with the row and later becomes LineNo in the XML.
                ' ValidationEventHandler reads it back to report errors against the right row.
                Line.cells(16) = contentStartRow.ToString

                'Remove Description
                Line = Line.removeDescription()

                ' Only non-blank rows are added, and a blank row ends the loop, so the rows
                ' collected always come from one contiguous block.
                arr.Add(Line)
            End If
            ' The row counter moves on after both branches, so after the loop it points one row
            ' past the terminating blank row.
            contentStartRow += 1
        End While
        Dim result(arr.Count - 1) As TextRow
        For i As Integer = 0 To arr.Count - 1
            result(i) = arr(i)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Serializes the rows into a DF_ESR object, grouping consecutive rows that share every field
    ''' except the security code and identification type. It returns Nothing when any of the five
    ''' header values in the first row is blank.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows() As TextRow) As String
        Dim xmlObject As New ClsESR.DF_ESR
        Dim emptyRow As Boolean = False
        Try
            ' Only the first row supplies the header: after that row is checked and copied, Exit
            ' For leaves the loop. With an empty array the loop does not run and the header fields
            ' stay unset.
            For Each Line In textRows
                If Line.cells(0).Trim <> "" And Line.cells(1).Trim <> "" And Line.cells(2).Trim <> "" And Line.cells(3).Trim <> "" And Line.cells(4).Trim <> "" Then
                    With xmlObject
                        'report informatin
                        .name = StringUtility.nullToEmptyString(Line.cells(0).ToString)
                        .type = StringUtility.nullToEmptyString(Line.cells(1).ToString)
                        .schemaVersion = StringUtility.nullToEmptyString(Line.cells(2).ToString)
                        .CommonHeader = New DataSetCommonHeader
                        .CommonHeader.OrganizationId = StringUtility.nullToEmptyString(Line.cells(3).ToString)
                        .CommonHeader.DataSetDate = StringUtility.nullToEmptyString(Line.cells(4).ToString)

                        .DF_ESR_Header = New DF_ESRDF_ESR_Header

                        'Empty Content Checking
                        'If excel data file does not have any content rows, set emptyRow = true
                        If textRows.Length = 1 And Line.cells(5).ToString() + Line.cells(6).ToString() + Line.cells(7).ToString() + Line.cells(8).ToString() + Line.cells(9).ToString() + _
                                                    Line.cells(10).ToString() + Line.cells(11).ToString() + Line.cells(12).ToString() + Line.cells(13).ToString() + Line.cells(14).ToString() _
                                                    + Line.cells(15).ToString() + Line.cells(16).ToString() = "" Then
                            ' A single row whose slots 5 to 16 join into "" is the header-only row
                            ' built by GetDataHeader, so content building is skipped. The XML then
                            ' has a header but no DF_ESR_Content.
                            emptyRow = True
                        End If
                    End With
                    Exit For
                Else
                    'return nothing to restore error
                    Return Nothing
                End If
            Next

            If Not emptyRow Then
                Dim currentSecuritiesCode As String = ""
                Dim currentSecuritiesIdentificationType As String = ""
                Dim SecuritiesCode As String = ""
                Dim SecuritiesIdentificationType As String = ""
                Dim iRow As Int32 = 0
                ' Both arrays have upper bound textRows.Length, one more slot than there are rows.
                ' So even if every row starts its own group or identification entry, no index goes
                ' out of range.
                Dim sDF_ESRContentRecordGroup As Int32 = textRows.Length
                Dim xSDF_ESRContentRecordGroup(sDF_ESRContentRecordGroup) As DF_ESRContentRecordGroup
                Dim xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(sDF_ESRContentRecordGroup) As DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

                Dim indexSii = 0
                For Each Line In textRows

                    ' The variable names are crossed over. SecuritiesIdentificationType holds the
                    ' code joined with its type (slots 5 and 6), and SecuritiesCode holds every
                    ' other field joined (slots 7 to 15). The latter is the grouping key.
                    SecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(5).ToString) & StringUtility.nullToEmptyString(Line.cells(6).ToString)
                    SecuritiesCode = StringUtility.nullToEmptyString(Line.cells(7).ToString) & StringUtility.nullToEmptyString(Line.cells(8).ToString) & StringUtility.nullToEmptyString(Line.cells(9).ToString) & StringUtility.nullToEmptyString(Line.cells(10).ToString) & StringUtility.nullToEmptyString(Line.cells(11).ToString) & StringUtility.nullToEmptyString(Line.cells(12).ToString) & StringUtility.nullToEmptyString(Line.cells(13).ToString) & StringUtility.nullToEmptyString(Line.cells(14).ToString) & StringUtility.nullToEmptyString(Line.cells(15).ToString)

                    ' Both trackers start as "", so this branch creates group 0 from the first
                    ' row.
                    If currentSecuritiesCode + currentSecuritiesIdentificationType = "" Then

                        xSDF_ESRContentRecordGroup(iRow) = New DF_ESRContentRecordGroup
                        With xSDF_ESRContentRecordGroup(iRow)
                            xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii) = New DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

                            With xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii)
                                .SecuritiesCode = StringUtility.nullToEmptyString(Line.cells(5).ToString)
                                .SecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(6).ToString)
                                .LineNo = StringUtility.nullToEmptyString(Line.cells(16).ToString)
                            End With

                            .SecuritiesIdentificationGroupInfo = xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails
                            .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(Line.cells(7).ToString)
                            .EquitySecuritiesName = StringUtility.nullToEmptyString(Line.cells(8).ToString)
                            .IssuerId = StringUtility.nullToEmptyString(Line.cells(9).ToString)
                            .IssuerUniqueIdType = StringUtility.nullToEmptyString(Line.cells(10).ToString)
                            .CurrencyId = StringUtility.nullToEmptyString(Line.cells(11).ToString)
                            .CountryIdOfRegistration = StringUtility.nullToEmptyString(Line.cells(12).ToString)
                            .Description = StringUtility.nullToEmptyString(Line.cells(13).ToString)
                            .PreviousSecuritiesCode = StringUtility.nullToEmptyString(Line.cells(14).ToString)
                            .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(15).ToString)
                        End With
                    Else
                        ' Example: row A has code X1/T1 and fields R, row B has X2/T2 and fields
                        ' R, row C has X3/T1 and fields S. A creates group 0, B adds a second
                        ' identification entry to group 0, and C differs in fields, so iRow
                        ' becomes 1 and group 1 starts.
                        If currentSecuritiesCode <> SecuritiesCode Then
                            iRow = iRow + 1
                            indexSii = 0
                            xSDF_ESRContentRecordGroup(iRow) = New DF_ESRContentRecordGroup

                            With xSDF_ESRContentRecordGroup(iRow)
                                ' Each new group gets a new details array, so later identification
                                ' entries are added to this group and not to the previous one.
                                xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails = New DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(sDF_ESRContentRecordGroup) {}

                                xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii) = New DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

                                With xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii)
                                    .SecuritiesCode = StringUtility.nullToEmptyString(Line.cells(5).ToString)
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(6).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(Line.cells(16).ToString)
                                End With

                                .SecuritiesIdentificationGroupInfo = xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails
                                .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(Line.cells(7).ToString)
                                .EquitySecuritiesName = StringUtility.nullToEmptyString(Line.cells(8).ToString)
                                .IssuerId = StringUtility.nullToEmptyString(Line.cells(9).ToString)
                                .IssuerUniqueIdType = StringUtility.nullToEmptyString(Line.cells(10).ToString)
                                .CurrencyId = StringUtility.nullToEmptyString(Line.cells(11).ToString)
                                .CountryIdOfRegistration = StringUtility.nullToEmptyString(Line.cells(12).ToString)
                                .Description = StringUtility.nullToEmptyString(Line.cells(13).ToString)
                                .PreviousSecuritiesCode = StringUtility.nullToEmptyString(Line.cells(14).ToString)
                                .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(15).ToString)
                            End With

                        Else
                            ' Same fields and same code-plus-type as the previous row adds
                            ' nothing, so an exact repeat of the row above is dropped. The same
                            ' pair on non-adjacent rows is added again, since only the previous
                            ' row is compared.
                            If currentSecuritiesIdentificationType <> SecuritiesIdentificationType Then
                                indexSii = indexSii + 1

                                With xSDF_ESRContentRecordGroup(iRow)

                                    xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii) = New DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

                                    With xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexSii)
                                        .SecuritiesCode = StringUtility.nullToEmptyString(Line.cells(5).ToString)
                                        .SecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(6).ToString)
                                        .LineNo = StringUtility.nullToEmptyString(Line.cells(16).ToString)
                                    End With

                                    ' The group already references this array, and the
                                    ' reassignment is the same reference. The new entry shows
                                    ' through that shared array.
                                    .SecuritiesIdentificationGroupInfo = xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails
                                End With
                            End If
                        End If
                    End If
                    ' Comparison is always against the row just processed, so only adjacent rows
                    ' are grouped. Rows are in sheet order and not sorted here.
                    currentSecuritiesCode = SecuritiesCode
                    currentSecuritiesIdentificationType = SecuritiesIdentificationType
                Next

                ' The group array has spare Nothing slots at the end. Counting the non-Nothing
                ' groups sizes an exact-length array for serialization.
                Dim iCount As Int32 = 0
                For Each record As DF_ESRContentRecordGroup In xSDF_ESRContentRecordGroup
                    If Not IsNothing(record) Then
                        iCount = iCount + 1
                    End If
                Next
                Dim xDF_ESR_Content(iCount - 1) As DF_ESRContentRecordGroup
                iCount = 0
                For Each record As DF_ESRContentRecordGroup In xSDF_ESRContentRecordGroup
                    If Not IsNothing(record) Then
                        ' Groups are filled from index 0 upwards with no gaps, so copying by the
                        ' running counter gives the groups back in order.
                        xDF_ESR_Content(iCount) = xSDF_ESRContentRecordGroup(iCount)
                        iCount = iCount + 1
                    End If
                Next

                xmlObject.DF_ESR_Content = xDF_ESR_Content
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' XmlSerializer writes the object graph using whatever serialization attributes DF_ESR and
        ' its member types carry.
        Dim ser As New XmlSerializer(xmlObject.GetType())

        Dim sb As New StringBuilder
        Using sw As StringWriter = New Utf8StringWriter()
            ser.Serialize(sw, xmlObject)
            sb.Append(sw.ToString)

            ' XmlSerializer adds xsi and xsd namespace declarations to the root element by
            ' default, and both are stripped from the text here. Removing them by string replace
            ' leaves the spaces that came before them.
            Return sb.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function

    ''' <summary>
    ''' Builds the same XML shape as GenerateXml, without grouping. Each row becomes its own record
    ''' with exactly one identification entry, so every row carries its own LineNo for schema
    ''' errors. There is no header-only check here: a lone header row still becomes one record.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows() As TextRow) As String
        Dim xmlObject As New ClsESR.DF_ESR
        Try
            For Each Line In textRows
                If Line.cells(0).Trim <> "" And Line.cells(1).Trim <> "" And Line.cells(2).Trim <> "" And Line.cells(3).Trim <> "" And Line.cells(4).Trim <> "" Then
                    With xmlObject
                        'report informatin
                        .name = StringUtility.nullToEmptyString(Line.cells(0).ToString)
                        .type = StringUtility.nullToEmptyString(Line.cells(1).ToString)
                        .schemaVersion = StringUtility.nullToEmptyString(Line.cells(2).ToString)
                        .CommonHeader = New DataSetCommonHeader
                        .CommonHeader.OrganizationId = StringUtility.nullToEmptyString(Line.cells(3).ToString)
                        .CommonHeader.DataSetDate = StringUtility.nullToEmptyString(Line.cells(4).ToString)

                        .DF_ESR_Header = New DF_ESRDF_ESR_Header

                    End With
                    Exit For
                Else
                    'return nothing to restore error
                    Return Nothing
                End If
            Next

            ' The record array has one spare slot beyond the row count, and the loop fills indexes
            ' 0 to n-1.
            Dim sDF_ESRContentRecordGroup As Int32 = textRows.Length
            Dim xSDF_ESRContentRecordGroup(sDF_ESRContentRecordGroup) As DF_ESRContentRecordGroup
            Dim xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(0) As DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

            Dim iRow As Int32 = 0
            Dim indexRow As Int32 = 0
            For Each Line In textRows

                xSDF_ESRContentRecordGroup(iRow) = New DF_ESRContentRecordGroup
                With xSDF_ESRContentRecordGroup(iRow)
                    ' indexRow stays 0, so this ReDim makes a new one-element details array on
                    ' every pass. Without it, every record would share one array and show the last
                    ' row's code.
                    ReDim xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexRow)

                    xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexRow) = New DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

                    With xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails(indexRow)
                        .SecuritiesCode = StringUtility.nullToEmptyString(Line.cells(5).ToString)
                        .SecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(6).ToString)
                        .LineNo = StringUtility.nullToEmptyString(Line.cells(16).ToString)
                    End With

                    .SecuritiesIdentificationGroupInfo = xDF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails
                    .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(Line.cells(7).ToString)
                    .EquitySecuritiesName = StringUtility.nullToEmptyString(Line.cells(8).ToString)
                    .IssuerId = StringUtility.nullToEmptyString(Line.cells(9).ToString)
                    .IssuerUniqueIdType = StringUtility.nullToEmptyString(Line.cells(10).ToString)
                    .CurrencyId = StringUtility.nullToEmptyString(Line.cells(11).ToString)
                    .CountryIdOfRegistration = StringUtility.nullToEmptyString(Line.cells(12).ToString)
                    .Description = StringUtility.nullToEmptyString(Line.cells(13).ToString)
                    .PreviousSecuritiesCode = StringUtility.nullToEmptyString(Line.cells(14).ToString)
                    .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(Line.cells(15).ToString)

                End With

                ' iRow moves forward once per row, so record i always matches textRows(i).
                iRow = iRow + 1
            Next

            Dim cnt As Int32 = 0
            For Each record As DF_ESRContentRecordGroup In xSDF_ESRContentRecordGroup
                If Not IsNothing(record) Then
                    cnt = cnt + 1
                End If
            Next
            ' With n rows, n records are non-Nothing and the final spare slot is dropped. Because
            ' filling is contiguous from 0, copying by index keeps the order.
            Dim arrDF_ESRContentRecordGroup(cnt - 1) As DF_ESRContentRecordGroup
            cnt = 0
            For Each record As DF_ESRContentRecordGroup In xSDF_ESRContentRecordGroup
                If Not IsNothing(record) Then
                    arrDF_ESRContentRecordGroup(cnt) = xSDF_ESRContentRecordGroup(cnt)
                    cnt = cnt + 1
                End If
            Next
            xmlObject.DF_ESR_Content = arrDF_ESRContentRecordGroup

        Catch ex As Exception
            Throw ex
        End Try

        Dim ser As New XmlSerializer(xmlObject.GetType())

        Dim sb As New StringBuilder
        Using sw As StringWriter = New Utf8StringWriter()
            ser.Serialize(sw, xmlObject)
            sb.Append(sw.ToString)

            Return sb.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function

	''' <summary>
	''' Loads the generated XML and validates it against an XSD. Each problem is passed to
	''' ValidationEventHandler, so the result is read from schemaValidationErrors rather than from
	''' an exception.
	''' </summary>
	Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)

        ' A trailing backslash is added only when missing, so a configured directory works with or
        ' without one.
        Dim dataSchemaDirectory = SystemConstant.SchemaDirectory().Trim()
        If Not dataSchemaDirectory.EndsWith("\") Then
            dataSchemaDirectory = dataSchemaDirectory & "\"
        End If
        ' The xsdPath argument is overwritten, so the schema always comes from SchemaDirectory
        ' plus the workbook's tempDataFileName with ".xsd".
        xsdPath = dataSchemaDirectory & Globals.ThisWorkbook.tempDataFileName & ".xsd"

        Using Reader As XmlReader = XmlReader.Create(xsdPath)
            Dim xmlDoc As New XmlDocument()
            ' With no resolver, the document does not fetch external resources such as DTDs or
            ' entities while loading.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(strXML)
            ' The schema reader is used inside the Using block, so it is still open while the
            ' schema is compiled and disposed afterwards.
            xmlDoc.Schemas.Add("", Reader)
            ' With a handler passed in, Validate reports each error or warning through the
            ' callback and keeps going, so every problem in the document is collected.
            xmlDoc.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub
    ''' <summary>
    ''' Adds rule failures to customValidationErrors: first the five header values, then a check
    ''' that a previous securities code always comes with its identification type. Content errors
    ''' are reported against sheet rows counted from the schema's start row.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows() As TextRow)
        Dim contentStartRow As Integer = SchemaManager.GetStartRow()
        Dim strProvisionOfCollateralMode As String = ""
        Dim strPreviousSecuritiesIdType As String = ""
        ' Every row carries the same header copy, so the header check stops after the first row
        ' that adds an error. If customValidationErrors already held text on entry, it also stops
        ' after the first row.
        For Each Line In textRows
            If StringUtility.nullToEmptyString(Line.cells(0).ToString) = "" Then
                ' Header errors use the header's sheet row as the row number: 1 for name down to 5
                ' for data set date, matching B1–B5.
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString() & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(Line.cells(1).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString() & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(Line.cells(2).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString() & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(Line.cells(3).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString() & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If
            If StringUtility.nullToEmptyString(Line.cells(4).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString() & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            If (customValidationErrors <> "") Then
                Exit For
            End If
        Next

        ' Content rules run only when the header passed. That includes the case where the field is
        ' still Nothing, because Nothing = "" is True for VB strings.
        If (customValidationErrors = "") Then
            For Each Line In textRows
                Try
                    ' Slots 14 and 15 hold the previous securities code and its identification
                    ' type, using the GetDataContent layout. If a read throws, the empty Catch
                    ' leaves both strings with the previous row's values.
                    strProvisionOfCollateralMode = StringUtility.nullToEmptyString(Line.cells(14).ToString)
                    strPreviousSecuritiesIdType = StringUtility.nullToEmptyString(Line.cells(15).ToString)
                Catch ex As Exception
                End Try

                ' Only a code without a type is an error. A type without a code, or both blank,
                ' passes.
                If strPreviousSecuritiesIdType = "" And (strProvisionOfCollateralMode <> "") Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & contentStartRow.ToString() & SystemConstant.ColumnSeparator & "If Previous Securities Code has data, Previous Securities Identification Type must have data."
                End If

                ' Rows are counted from the start row, assuming the lines are contiguous sheet
                ' rows as GetDataContent returns them. If GetStartRow returned 8, the third line
                ' would be reported as row 10.
                contentStartRow = contentStartRow + 1

            Next
        End If
    End Sub

	''' <summary>
	''' Turns one schema validation event into an error entry, working out the sheet row from the
	''' LineNo on the failing node's parent. If that is missing, it matches the node against the
	''' header element names. Any exception, such as a Nothing source node, is swallowed and the
	''' event is not recorded.
	''' </summary>
	Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)

        Dim elementName As Integer = 0
        Try
            Dim objValidationException As System.Xml.Schema.XmlSchemaValidationException
            ' The cast assumes the event came from XmlDocument.Validate, which raises
            ' XmlSchemaValidationException carrying the failing node as SourceObject.
            objValidationException = e.Exception


            Dim objSourceObject As System.Xml.XmlNode
            ' When the parent is not an element, as for an attribute or the root element, the
            ' parent markup is left empty.
            objSourceObject = objValidationException.SourceObject
            Dim sourceXml As String = objSourceObject.OuterXml

            Dim objSourceParent As System.Xml.XmlElement
            objSourceParent = TryCast(objSourceObject.ParentNode, System.Xml.XmlElement)
            ' A parent that is not an element, such as the document node above the root, gives "",
            ' so the parent text in the entry is blank.
            Dim sourceParentXml As String = If(objSourceParent Is Nothing, "", objSourceParent.OuterXml)

            Dim rowValue As String = ""
            ' If LineNo is absent, IndexOf returns -1 and the test still passes. Substring(-1)
            ' then throws, the empty Catch runs, and rowValue stays "" for the fallback below.
            If sourceParentXml.IndexOf("LineNo") <> 0 Then
                Try
                    ' Example: a parent starting with <Group LineNo="12"> gives 12">… after the
                    ' prefix is removed, and cutting at the first "> leaves "12".
                    Dim subStringLine As String = sourceParentXml.Substring(sourceParentXml.IndexOf("LineNo="""))
                    Dim replaceLine As String = subStringLine.Replace("LineNo=""", "")
                    Dim lineNo As String = replaceLine.Substring(0, replaceLine.IndexOf(""">"))
                    rowValue = lineNo
                Catch ex As Exception
                End Try
            End If

            ' The fallback maps header elements to rows 1 to 5 in the order of B1–B5. The first
            ' match wins, so XML containing both NAME and TYPE gets row 1. No match leaves the row
            ' blank.
            If rowValue = "" Then
                If sourceXml.ToUpper.IndexOf("NAME") > -1 Then
                    rowValue = "1"
                ElseIf sourceXml.ToUpper.IndexOf("TYPE") > -1 Then
                    rowValue = "2"
                ElseIf sourceXml.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    rowValue = "3"
                ElseIf sourceXml.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    rowValue = "4"
                ElseIf sourceXml.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    rowValue = "5"
                End If
            End If

            ' Each event adds one entry to the shared string. Entries are separated by
            ' RowSeparator and their four fields by ColumnSeparator.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & rowValue & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & sourceXml & SystemConstant.ColumnSeparator & sourceParentXml
        Catch ex As Exception
        End Try
	End Sub
End Class
