' Turns an XSD into an Excel entry sheet, then turns what the user types into that sheet back into
' XML and checks it. RenderTemplate does the sheet side. It writes the schema's fixed name, type
' and version into B1:B3 and stores each code list in a hidden column from 50 onward. It then
' points list validation on the content columns at those lists and formats the header block and
' the 18-column header row. GetDataHeader and GetDataContent read the sheet into 24-slot TextRow
' arrays: five header values, eighteen content values and the sheet row number. GenerateXml nests
' these rows into provider-role groups, end-investor entries and data lines before serializing
' them, while GenerateXml_byValidation makes one group per row. ValidateXML feeds schema errors
' through ValidationEventHandler into schemaValidationErrors, CustomValidateExcelContent adds rule
' errors to customValidationErrors, and nothing in this class ever resets either shared field.
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Xml
Imports System.Windows.Forms


Public Class OBTAFEN
    ''' <summary>
    ''' Filled only by ValidationEventHandler. Each entry is RowSeparator, the sheet row, then the
    ''' message, the failing node's markup and its parent's markup, each joined by ColumnSeparator.
    ''' Because it is shared and only appended to, text from every ValidateXML call stays here.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Filled by CustomValidateExcelContent as RowSeparator, sheet row, ColumnSeparator, message.
    ''' That method also reads this field to decide whether to run its content checks, so leftover
    ''' text from an earlier call changes which checks run.
    ''' </summary>
    Public Shared customValidationErrors As String

    ''' <summary>
    ''' Number of content columns, A through R. TextRow cell arrays are dimensioned to totalColumn +
    ''' 5 = 23 as upper bound, giving 24 slots: 0-4 header block, 5-22 the eighteen content columns,
    ''' 23 the sheet row number.
    ''' </summary>
    Public Shared totalColumn As Integer = 18

    ''' <summary>
    ''' Prepares the current sheet for data entry from the schema in currentDataFileName. The code
    ''' lists are written into hidden columns before any validation formula points at them. The same
    ''' counter walks both passes, so list k always lands in column 50 + k and is the one referenced
    ''' for its validated column. A failure in the list or validation steps shows a message and
    ''' formatting still runs; a failure anywhere else shows a message and ends the build.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        'Unlock the workbook before building the template
        WorkbookContentManager.UnLock_All()
        Dim sheetIndex As Integer = -1
        Dim sheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim currentSchemaPath As String = Globals.ThisWorkbook.currentDataFileName

        Dim xlsWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlsWorksheet As Microsoft.Office.Interop.Excel.Workbook
        Dim activeSheets As Microsoft.Office.Interop.Excel.Sheets

        'Parameter for row and column
        Dim currentRowpara As Integer
        ' Holds the content header row number, taken from contentHeaderRow, despite the
        ' column-style name.
        Dim currentColumnpara As Integer
        Dim DownloadDate As Date

        Dim colNameValues() As String
        Dim colGroupNameValues() As String
        Dim colSubStandardAllocationValues() As String
        Dim colSubstandardGroupNameValues() As String
        Dim colTaxationTypeValues() As String
        Dim colTaxationSubstandardValues() As String
        Dim colDataSetTypeValues() As String
        Dim colSecuritiesObligationValues() As String

        Dim counter As Integer

        'Validation columns
        Dim providerRoleColumn, endInvestorUniqueIdTypeColumn, endInvestorTypeColumn, fundUniqueIdTypeColumn As Microsoft.Office.Interop.Excel.Range
        Dim assetTypeColumn, securitiesIdTypeColumn, currencyIdColumn, securitiesObligationColumn As Microsoft.Office.Interop.Excel.Range

        'Header block cells
        Dim nameLabelCell, typeLabelCell, versionLabelCell, organizationLabelCell, dateLabelCell As Microsoft.Office.Interop.Excel.Range
        Dim nameValueCell, typeValueCell, versionValueCell, dateValueCell As Microsoft.Office.Interop.Excel.Range

        'Content header row cells
        Dim providerRoleHeader, endInvestorIdHeader, endInvestorUniqueIdTypeHeader, endInvestorNameHeader, endInvestorTypeHeader As Microsoft.Office.Interop.Excel.Range
        Dim fundIdHeader, fundUniqueIdTypeHeader, fundNameHeader, fundCompanyHeader, assetTypeHeader As Microsoft.Office.Interop.Excel.Range
        Dim securitiesCodeHeader, securitiesIdTypeHeader, currencyIdHeader, securitiesObligationHeader As Microsoft.Office.Interop.Excel.Range
        Dim originalCostHeader, usdCostHeader, originalMarketHeader, descriptionHeader As Microsoft.Office.Interop.Excel.Range


        '*********************************Column parameters*******************************

        Dim startRow As Integer = 50

        ' Although named as rows, startRow and currentRowpara are used as the column argument of
        ' Cells(row, column). The code lists go down columns 50, 51 and so on from row 1, and
        ' column 49 (startRow - 1) is the slot the organization id list would use. Keeping the
        ' lists at column 49 and beyond leaves columns 1 to 18 for data.
        currentRowpara = startRow

        Try
            ' When no workbook is active, the whole build is skipped without any message.
            xlsWorkbook = Globals.ThisWorkbook.Application.ActiveWorkbook

            If Not xlsWorkbook Is Nothing Then
                xlsWorksheet = xlsWorkbook
                activeSheets = xlsWorksheet.Sheets

                'Getting the index of content sheet
                sheetIndex = WorkbookContentManager.GetSheetIndexByName(xlsWorkbook, sheetName)

                'initialize name, type, version
                Dim name As String = ""
                Dim [type] As String = ""
                Dim version As String = ""

                Dim colOrganizationIdValues() As String = Nothing

                name = SchemaManager.GetAttributeValue(currentSchemaPath, "name", "fixed")
                [type] = SchemaManager.GetAttributeValue(currentSchemaPath, "type", "fixed")
                version = SchemaManager.GetAttributeValue(currentSchemaPath, "schemaVersion", "fixed")

                'Getting the information of schema, filling to the excel template
                colNameValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "M_V0PRR")

                ' The eight lists are written to columns 50 through 57 in the order of the fill
                ' loops below, which differs from their declaration order. The validation pass
                ' repeats that exact order, so changing one sequence without the other points a
                ' column at the wrong list.
                colTaxationTypeValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "O_V0225")
                colTaxationSubstandardValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "O_V0EIT")
                colDataSetTypeValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "O_V0225")

                colGroupNameValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "M_V0AST")

                colSubStandardAllocationValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "O_V0SIT")
                colSubstandardGroupNameValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "M_V0053")
                colSecuritiesObligationValues = SchemaManager.GetClassificationValueList(currentSchemaPath, "O_V0SOB")

                'Setting name, type, version from the schema setting to the top rows
                activeSheets.Item(sheetIndex).Cells(1, 2) = name
                activeSheets.Item(sheetIndex).Cells(2, 2) = [type]
                activeSheets.Item(sheetIndex).Cells(3, 2) = version
                ' B4 is cleared on every render. B4 and B5 are set to text format before any value
                ' lands in them, so an id with leading zeros or a date string is kept exactly as
                ' entered rather than converted by Excel.
                activeSheets.Item(sheetIndex).Cells(4, 2) = ""
                activeSheets.Item(sheetIndex).Cells(4, 2).NumberFormat = "@"
                activeSheets.Item(sheetIndex).Cells(5, 2).NumberFormat = "@"
                'set the last day of the current month as data set date
                DownloadDate = DateTimeUtility.LastDayOfMonth(Now)
                ' Built as four-digit year, hyphen, then MM-dd, which gives a yyyy-MM-dd string.
                ' Because B5 already has text format, Excel stores the string rather than a date
                ' serial, and the readers get the same string back.
                activeSheets.Item(sheetIndex).Cells(5, 2) = DownloadDate.Year.ToString & "-" & DownloadDate.ToString("MM-dd")


                ' The inner Try covers only list filling and validation. For example, if a list
                ' comes back as Nothing, its .Length throws; the message is shown, the remaining
                ' lists and validations are skipped, and header formatting below still runs.
                Try
                    If Not IsNothing(colOrganizationIdValues) Then
                        For counter = 0 To colOrganizationIdValues.Length - 1
                            activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara - 1) = colOrganizationIdValues(counter)
                        Next
                    End If


                    'Filling the code lists into the hidden columns
                    For counter = 0 To colNameValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colNameValues(counter)
                    Next
                    ' Moves to the next hidden column. Each list has a column of its own, so lists
                    ' of different lengths never overwrite one another.
                    currentRowpara += 1
                    For counter = 0 To colTaxationTypeValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colTaxationTypeValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colTaxationSubstandardValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colTaxationSubstandardValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colDataSetTypeValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colDataSetTypeValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colGroupNameValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colGroupNameValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colSubStandardAllocationValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colSubStandardAllocationValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colSubstandardGroupNameValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colSubstandardGroupNameValues(counter)
                    Next
                    currentRowpara += 1
                    For counter = 0 To colSecuritiesObligationValues.Length - 1
                        activeSheets.Item(sheetIndex).Cells(counter + 1, currentRowpara) = colSecuritiesObligationValues(counter)
                    Next

                    'Reset the current Location for the next item
                    currentRowpara = startRow

                    '*************************************************************************************************************
                    'validation

                    providerRoleColumn = activeSheets.Item(sheetIndex).columns(1)
                    ' Existing validation is removed first because Excel's Validation.Add raises
                    ' an error on a range that already carries validation. Without this, rendering
                    ' the same sheet a second time would stop here.
                    providerRoleColumn.Validation.Delete()
                    ' Formula1 is an absolute range over the list column. With colNameValues
                    ' holding 6 codes it reads "=$<letter>$1:$<letter>$6", where <letter> is what
                    ' ColumnIndexToColumnLetter returns for column 50. xlValidAlertStop makes
                    ' Excel reject any entry not found in that range.
                    With providerRoleColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colNameValues.Length.ToString + "")
                    End With
                    ' The fixed width is followed at once by AutoFit, and the loop over columns 1
                    ' to 30 near the end autofits this column again.
                    providerRoleColumn.ColumnWidth = 20
                    providerRoleColumn.AutoFit()
                    ' After each validated column the counter moves to the next list column, so
                    ' the next block refers to column 51.
                    currentRowpara += 1

                    ' Column C (3) is validated against column 51, which holds
                    ' colTaxationTypeValues. The length that ends the range must come from the
                    ' same array that was written to that column, or the dropdown is cut short or
                    ' includes blank cells.
                    endInvestorUniqueIdTypeColumn = activeSheets.Item(sheetIndex).columns(3)
                    endInvestorUniqueIdTypeColumn.Validation.Delete()
                    With endInvestorUniqueIdTypeColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colTaxationTypeValues.Length.ToString + "")
                    End With
                    endInvestorUniqueIdTypeColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column E (5) uses the list in column 52, which is
                    ' colTaxationSubstandardValues.
                    endInvestorTypeColumn = activeSheets.Item(sheetIndex).columns(5)
                    endInvestorTypeColumn.Validation.Delete()
                    With endInvestorTypeColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colTaxationSubstandardValues.Length.ToString + "")
                    End With
                    endInvestorTypeColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column G (7) uses the list in column 53, which is colDataSetTypeValues.
                    fundUniqueIdTypeColumn = activeSheets.Item(sheetIndex).columns(7)
                    fundUniqueIdTypeColumn.Validation.Delete()
                    With fundUniqueIdTypeColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colDataSetTypeValues.Length.ToString + "")
                    End With
                    fundUniqueIdTypeColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column J (10) uses the list in column 54, which is colGroupNameValues.
                    ' Columns H and I, between G and J, get no list.
                    assetTypeColumn = activeSheets.Item(sheetIndex).columns(10)
                    assetTypeColumn.Validation.Delete()
                    With assetTypeColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colGroupNameValues.Length.ToString + "")
                    End With
                    assetTypeColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column L (12) uses the list in column 55, which is
                    ' colSubStandardAllocationValues.
                    securitiesIdTypeColumn = activeSheets.Item(sheetIndex).columns(12)
                    securitiesIdTypeColumn.Validation.Delete()
                    With securitiesIdTypeColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colSubStandardAllocationValues.Length.ToString + "")
                    End With
                    securitiesIdTypeColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column M (13) uses the list in column 56, which is
                    ' colSubstandardGroupNameValues.
                    currencyIdColumn = activeSheets.Item(sheetIndex).columns(13)
                    currencyIdColumn.Validation.Delete()
                    With currencyIdColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colSubstandardGroupNameValues.Length.ToString + "")
                    End With
                    currencyIdColumn.ColumnWidth = 20
                    currentRowpara += 1

                    ' Column N (14) uses the list in column 57, which is
                    ' colSecuritiesObligationValues. The counter is not advanced after this block,
                    ' so it stays at 57, and the hide loop further down uses that as its last
                    ' column.
                    securitiesObligationColumn = activeSheets.Item(sheetIndex).columns(14)
                    securitiesObligationColumn.Validation.Delete()
                    With securitiesObligationColumn.Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(currentRowpara) + "$" + colSecuritiesObligationValues.Length.ToString + "")
                    End With
                    securitiesObligationColumn.ColumnWidth = 20
                Catch ex As Exception
                    ' Execution continues after this message, so a sheet can end up with header
                    ' formatting but only part of its dropdown validation.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End Try

                'delete validation in the header block
                For row As Integer = 0 To 30
                    ' Validation was set on whole columns A, C, E, G, J, L, M and N, which also
                    ' covers rows 1 to 6 where the header labels and values sit. This loop strips
                    ' validation from rows 1 to 6 across the first columns, so the header block
                    ' accepts free text again.
                    activeSheets.Item(sheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(row) + "1" + ":" + WorkbookContentManager.ColumnIndexToColumnLetter(row) + "6").Validation.Delete()
                Next

                'Add validation of row 4 column 2
                If Not IsNothing(colOrganizationIdValues) Then
                    'Delete old validation
                    activeSheets.Item(sheetIndex).Cells(4, 2).Validation.Delete()
                    With activeSheets.Item(sheetIndex).Cells(4, 2).Validation
                        'Add validation based on the schema
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                             Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=" + "$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow - 1) + "$1" + ":$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow - 1) + "$" + colOrganizationIdValues.Length.ToString + "")
                    End With
                End If

                ' Labels go in column A, rows 1 to 5, and values in column B of the same rows, the
                ' cells GetDataHeader and GetDataContent read back. B4 gets no value-cell
                ' formatting here; it keeps only the text format set earlier.
                nameLabelCell = activeSheets.Item(sheetIndex).Cells(1, 1)
                typeLabelCell = activeSheets.Item(sheetIndex).Cells(2, 1)
                versionLabelCell = activeSheets.Item(sheetIndex).Cells(3, 1)
                organizationLabelCell = activeSheets.Item(sheetIndex).Cells(4, 1)
                dateLabelCell = activeSheets.Item(sheetIndex).Cells(5, 1)
                nameValueCell = activeSheets.Item(sheetIndex).Cells(1, 2)
                typeValueCell = activeSheets.Item(sheetIndex).Cells(2, 2)
                versionValueCell = activeSheets.Item(sheetIndex).Cells(3, 2)
                dateValueCell = activeSheets.Item(sheetIndex).Cells(5, 2)

                'Cells of the content header row
                currentColumnpara = Globals.ThisWorkbook.contentHeaderRow
                providerRoleHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 1)
                endInvestorIdHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 2)
                endInvestorUniqueIdTypeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 3)
                endInvestorNameHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 4)
                endInvestorTypeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 5)
                fundIdHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 6)
                fundUniqueIdTypeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 7)
                fundNameHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 8)
                fundCompanyHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 9)
                assetTypeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 10)
                securitiesCodeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 11)
                securitiesIdTypeHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 12)
                currencyIdHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 13)
                securitiesObligationHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 14)
                originalCostHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 15)
                usdCostHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 16)
                originalMarketHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 17)
                descriptionHeader = activeSheets.Item(sheetIndex).Cells(currentColumnpara, 18)

                'Name
                nameLabelCell.Value = "Name"
                ' Validation is cleared per cell as well. All label cells share one fill and
                ' border colour index and the value cells another, so keep the pairs consistent
                ' when adding a header field.
                nameLabelCell.Validation.Delete()
                nameLabelCell.Interior.ColorIndex = 36
                nameLabelCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                nameLabelCell.Borders.ColorIndex = 48
                ' Only column A's width is set here, and the AutoFit over columns 1 to 30 near the
                ' end resizes it again.
                nameLabelCell.ColumnWidth = 16

                nameValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                nameValueCell.Interior.ColorIndex = 15
                nameValueCell.Borders.ColorIndex = 2
                nameValueCell.Validation.Delete()
                'Type
                typeLabelCell.Value = "Type"
                typeLabelCell.Validation.Delete()
                typeLabelCell.Interior.ColorIndex = 36
                typeLabelCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                typeLabelCell.Borders.ColorIndex = 48

                typeValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                typeValueCell.Validation.Delete()
                typeValueCell.Interior.ColorIndex = 15
                typeValueCell.Borders.ColorIndex = 2

                'Schema version
                versionLabelCell.Value = "Schema version"
                versionLabelCell.Validation.Delete()
                versionLabelCell.Interior.ColorIndex = 36
                versionLabelCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                versionLabelCell.Borders.ColorIndex = 48

                versionValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                versionValueCell.Validation.Delete()
                versionValueCell.Interior.ColorIndex = 15
                versionValueCell.Borders.ColorIndex = 2

                'OrganizationId
                organizationLabelCell.Value = "Organization Id"
                organizationLabelCell.Validation.Delete()
                organizationLabelCell.Interior.ColorIndex = 36
                organizationLabelCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                organizationLabelCell.Borders.ColorIndex = 48

                'Data Set Date
                dateLabelCell.Value = "Data Set Date"
                dateLabelCell.Validation.Delete()
                dateLabelCell.Interior.ColorIndex = 36
                dateLabelCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                dateLabelCell.Borders.ColorIndex = 48

                ' Keeping B5 as text means GetDataContent and GetDataHeader read the yyyy-MM-dd
                ' string back, not a Date value, before it goes into DataSetDate.
                dateValueCell.NumberFormat = "@"
                dateValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                dateValueCell.Validation.Delete()

                'Filling the header row of the content
                providerRoleHeader.EntireColumn.NumberFormat = "@"
                providerRoleHeader.Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                providerRoleHeader.Validation.Delete()
                providerRoleHeader.Interior.ColorIndex = 36
                providerRoleHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                providerRoleHeader.Borders.ColorIndex = 48

                endInvestorIdHeader.EntireColumn.NumberFormat = "@"
                endInvestorIdHeader.Value = StringUtility.MergeString("End Investor Id", 25, 0)
                endInvestorIdHeader.Validation.Delete()
                endInvestorIdHeader.Interior.ColorIndex = 36
                endInvestorIdHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                endInvestorIdHeader.Borders.ColorIndex = 48

                endInvestorUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                endInvestorUniqueIdTypeHeader.Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                endInvestorUniqueIdTypeHeader.Validation.Delete()
                endInvestorUniqueIdTypeHeader.Interior.ColorIndex = 36
                endInvestorUniqueIdTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                endInvestorUniqueIdTypeHeader.Borders.ColorIndex = 48

                endInvestorNameHeader.EntireColumn.NumberFormat = "@"
                endInvestorNameHeader.Value = StringUtility.MergeString("End Investor Name", 25, 0)
                endInvestorNameHeader.Validation.Delete()
                endInvestorNameHeader.Interior.ColorIndex = 36
                endInvestorNameHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                endInvestorNameHeader.Borders.ColorIndex = 48

                endInvestorTypeHeader.EntireColumn.NumberFormat = "@"
                endInvestorTypeHeader.Value = StringUtility.MergeString("End Investor Type", 25, 0)
                endInvestorTypeHeader.Validation.Delete()
                endInvestorTypeHeader.Interior.ColorIndex = 36
                endInvestorTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                endInvestorTypeHeader.Borders.ColorIndex = 48

                fundIdHeader.EntireColumn.NumberFormat = "@"
                fundIdHeader.Value = StringUtility.MergeString("Fund Id", 25, 0)
                fundIdHeader.Validation.Delete()
                fundIdHeader.Interior.ColorIndex = 36
                fundIdHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fundIdHeader.Borders.ColorIndex = 48

                fundUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                fundUniqueIdTypeHeader.Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                fundUniqueIdTypeHeader.Validation.Delete()
                fundUniqueIdTypeHeader.Interior.ColorIndex = 36
                fundUniqueIdTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fundUniqueIdTypeHeader.Borders.ColorIndex = 48

                fundNameHeader.EntireColumn.NumberFormat = "@"
                fundNameHeader.Value = StringUtility.MergeString("Fund Name", 25, 0)
                fundNameHeader.Validation.Delete()
                fundNameHeader.Interior.ColorIndex = 36
                fundNameHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fundNameHeader.Borders.ColorIndex = 48

                fundCompanyHeader.EntireColumn.NumberFormat = "@"
                fundCompanyHeader.Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                fundCompanyHeader.Validation.Delete()
                fundCompanyHeader.Interior.ColorIndex = 36
                fundCompanyHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                fundCompanyHeader.Borders.ColorIndex = 48

                assetTypeHeader.EntireColumn.NumberFormat = "@"
                assetTypeHeader.Value = StringUtility.MergeString("Asset Type", 25, 0)
                assetTypeHeader.Validation.Delete()
                assetTypeHeader.Interior.ColorIndex = 36
                assetTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                assetTypeHeader.Borders.ColorIndex = 48

                securitiesCodeHeader.EntireColumn.NumberFormat = "@"
                securitiesCodeHeader.Value = StringUtility.MergeString("Securities Code", 25, 0)
                securitiesCodeHeader.Validation.Delete()
                securitiesCodeHeader.Interior.ColorIndex = 36
                securitiesCodeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                securitiesCodeHeader.Borders.ColorIndex = 48

                securitiesIdTypeHeader.EntireColumn.NumberFormat = "@"
                securitiesIdTypeHeader.Value = StringUtility.MergeString("Securities Identification Type", 25, 0)
                securitiesIdTypeHeader.Validation.Delete()
                securitiesIdTypeHeader.Interior.ColorIndex = 36
                securitiesIdTypeHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                securitiesIdTypeHeader.Borders.ColorIndex = 48

                currencyIdHeader.EntireColumn.NumberFormat = "@"
                currencyIdHeader.Value = StringUtility.MergeString("Currency Id", 25, 0)
                currencyIdHeader.Validation.Delete()
                currencyIdHeader.Interior.ColorIndex = 36
                currencyIdHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                currencyIdHeader.Borders.ColorIndex = 48

                securitiesObligationHeader.EntireColumn.NumberFormat = "@"
                securitiesObligationHeader.Value = StringUtility.MergeString("Securities Obligation", 25, 0)
                securitiesObligationHeader.Validation.Delete()
                securitiesObligationHeader.Interior.ColorIndex = 36
                securitiesObligationHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                securitiesObligationHeader.Borders.ColorIndex = 48

                ' The amount columns O to Q are text-formatted too, so amounts are read back as
                ' the strings the user typed and not as Excel numbers.
                originalCostHeader.EntireColumn.NumberFormat = "@"
                originalCostHeader.Value = StringUtility.MergeString("Original Currency Cost Value", 25, 0)
                originalCostHeader.Validation.Delete()
                originalCostHeader.Interior.ColorIndex = 36
                originalCostHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                originalCostHeader.Borders.ColorIndex = 48

                usdCostHeader.EntireColumn.NumberFormat = "@"
                usdCostHeader.Value = StringUtility.MergeString("USD Equivalent Cost Value", 25, 0)
                usdCostHeader.Validation.Delete()
                usdCostHeader.Interior.ColorIndex = 36
                usdCostHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                usdCostHeader.Borders.ColorIndex = 48

                originalMarketHeader.EntireColumn.NumberFormat = "@"
                originalMarketHeader.Value = StringUtility.MergeString("Original Currency Market Value", 25, 0)
                originalMarketHeader.Validation.Delete()
                originalMarketHeader.Interior.ColorIndex = 36
                originalMarketHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                originalMarketHeader.Borders.ColorIndex = 48

                descriptionHeader.EntireColumn.NumberFormat = "@"
                descriptionHeader.Value = StringUtility.MergeString("Description", 25, 0)
                descriptionHeader.Validation.Delete()
                descriptionHeader.Interior.ColorIndex = 36
                descriptionHeader.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                descriptionHeader.Borders.ColorIndex = 48


                'hidden column
                For counter = [startRow] - 1 To currentRowpara
                    ' Hides columns 49 through 57 (startRow - 1 up to the last list column).
                    ' Hidden columns still work as validation sources, so the dropdowns keep their
                    ' values while the lists stay out of sight.
                    activeSheets.Item(sheetIndex).Columns(counter).Hidden = True 'hide the columns holding the code lists
                Next

                ' Autofits columns 1 to 30 after all header text is written, which replaces the
                ' widths set earlier in this method.
                For counter = 1 To 30
                    activeSheets.Item(sheetIndex).Columns(counter).AutoFit()
                Next


                'Locking the template after creating the template
                'Lock the block of header
                WorkbookContentManager.Lock_Rows(True, 1, currentColumnpara)
                ' Runs after the first call. For a header row of 7 the first call covers rows 1 to
                ' 7 with True and this one covers rows 4 to 5 with False. Rows 4 and 5 are the
                ' Organization Id and Data Set Date rows that the user fills in.
                WorkbookContentManager.Lock_Rows(False, 4, currentColumnpara - 2)

                ' The selection is fixed at A8 and does not follow contentHeaderRow.
                activeSheets.Item(sheetIndex).Range("A8:A8").Select()
            End If

        Catch ex As Exception
            ' Any failure outside the inner list/validation block ends the build here after the
            ' message, leaving whatever cells were already written.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try


    End Sub


    ''' <summary>
    ''' Reads the header block B1:B5 into at most one TextRow. The loop body always ends with
    ''' isLastEmptyRow set, so it runs exactly once. The result is a zero-length array when all five
    ''' cells are empty, and otherwise one row whose content slots are empty strings, the shape
    ''' GenerateXml treats as header-only.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets,
                                         ByVal pSheetIndex As Integer) As TextRow()
        Dim isLastEmptyRow As Boolean = False
        Dim collLoadingJobRows As New ArrayList

        WorkbookContentManager.SetCultureInfo("en-AU")

        'contain the header level
        Dim loadingSubType As String
        Dim loadingAllocation As String
        Dim loadingType As String
        Dim loadingName As String
        Dim loadingStartValue As String

        Dim textRows() As TextRow
        Dim newRow As TextRow

        Dim lastRowIndex As Integer

        Do While Not isLastEmptyRow
            'Reading the header block of the sheet
            loadingName = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(1, 2).Value)
            loadingType = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(2, 2).Value)
            loadingAllocation = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(3, 2).Value)
            loadingSubType = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(4, 2).Value)
            loadingStartValue = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(5, 2).Value)

            'check whether the header is empty
            If loadingName = "" And loadingType = "" And loadingAllocation = "" And _
                loadingSubType = "" And loadingStartValue = "" Then
                ' All five header cells must be empty for the sheet to count as having no header;
                ' any one filled cell produces a row.
                isLastEmptyRow = True 'if this is empty line
            End If

            If isLastEmptyRow = False Then

                ' The row uses the same 24-slot layout as GetDataContent rows, so GenerateXml and
                ' CustomValidateExcelContent can index both the same way. Slot 23, which holds the
                ' sheet row number for content rows, is left empty here.
                newRow = New TextRow
                'fill cells into the object
                ReDim newRow.cells(OBTAFEN.totalColumn + 5)

                'Name
                newRow.cells(0) = loadingName
                'Type
                newRow.cells(1) = loadingType
                'Schema version
                newRow.cells(2) = loadingAllocation
                'Organization Id
                newRow.cells(3) = loadingSubType
                'Data Set Date
                newRow.cells(4) = loadingStartValue
                ' Slots 5 to 23 hold empty strings, not Nothing. GenerateXml calls ToString on
                ' each and joins them to detect a header-only row, and ToString on Nothing would
                ' throw.
                newRow.cells(5) = ""
                newRow.cells(6) = ""
                newRow.cells(7) = ""
                newRow.cells(8) = ""
                newRow.cells(9) = ""
                newRow.cells(10) = ""
                newRow.cells(11) = ""
                newRow.cells(12) = ""
                newRow.cells(13) = ""
                newRow.cells(14) = ""
                newRow.cells(15) = ""
                newRow.cells(16) = ""
                newRow.cells(17) = ""
                newRow.cells(18) = ""
                newRow.cells(19) = ""
                newRow.cells(20) = ""
                newRow.cells(21) = ""
                newRow.cells(22) = ""
                newRow.cells(23) = ""

                newRow = newRow.removeDescription()
                'Adding the current row to the collection
                collLoadingJobRows.Add(newRow)
                ' Only one header block exists, so the loop ends after this first pass whether or
                ' not a row was added.
                isLastEmptyRow = True
            End If
        Loop


        ' With no rows the upper bound is -1, and VB then creates a zero-length array rather than
        ' failing. Callers therefore get an empty array, never Nothing.
        ReDim textRows(collLoadingJobRows.Count - 1)

        For lastRowIndex = 0 To collLoadingJobRows.Count - 1
            textRows(lastRowIndex) = collLoadingJobRows.Item(lastRowIndex)
        Next
        Return textRows
    End Function

    ''' <summary>
    ''' Reads content rows from SchemaManager.GetStartRow downward and stops at the first row whose
    ''' 18 columns are all empty; rows after that gap are never read. Each returned row repeats the
    ''' five header values in slots 0 to 4. It carries columns A to R in slots 5 to 22 and its sheet
    ''' row number in slot 23. A blank start row gives a zero-length array.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets,
                                         ByVal pSheetIndex As Integer) As TextRow()
        Dim loading_End As String

        Dim subName As String
        Dim subType As String
        Dim subAllocation As String
        Dim loading_Subtype As String
        Dim loadingAllocation As String
        Dim loading_StartValue As String

        Dim iRow As Integer = SchemaManager.GetStartRow()
        Dim collLoadingJobRows As New ArrayList
        Dim isLastEmptyRow As Boolean = False

        WorkbookContentManager.SetCultureInfo("en-AU")

        Dim loading_Type As String
        Dim loading_Name As String

        Dim subName_Group As String
        Dim subType_Group As String
        Dim subAllocation_Group As String


        'begin creating the structures
        Dim textRows() As TextRow
        Dim newRow As TextRow


        Dim lastRowIndex As Integer

        'Header block
        subName = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(1, 2).Value)
        subType = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(2, 2).Value)
        subAllocation = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(3, 2).Value)
        loading_Subtype = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(4, 2).Value)
        loading_End = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(5, 2).Value)
        ' If GetStartRow gives 8, with data in rows 8 to 10 and row 11 blank, three rows come back
        ' with slot 23 set to "8", "9" and "10". Any data in row 13 is ignored.
        Do While Not isLastEmptyRow
            'Reading the current content row

            loading_Type = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(iRow, 1).Value)
            loading_Name = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(iRow, 2).Value)

            loading_StartValue = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).Cells(iRow, 3).Value)


            subName_Group = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 4).value)
            subType_Group = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 5).value)
            subAllocation_Group = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 6).value)

            loadingAllocation = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 7).value)


            Dim lineNo As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 8).value)

            Dim taxation_Type As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 9).value)


            Dim substandardCode_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 10).value)
            Dim substandardName_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 11).value)
            Dim substandardType_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 12).value)


            Dim loading_Subtype_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 13).value)
            Dim transaction_Allocation As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 14).value)


            Dim loading_EndValue_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 15).value)
            Dim contribution_type_Group As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 16).value)
            Dim subEnd_Value As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 17).value)
            Dim description_Value As String = StringUtility.nullToEmptyString(activeSheets.Item(pSheetIndex).cells(iRow, 18).value)

            'check whether this current line is empty
            If loading_Type = "" And loading_Name = "" And loading_StartValue = "" And _
                subName_Group = "" And subType_Group = "" And subAllocation_Group = "" And _
                loadingAllocation = "" And lineNo = "" And taxation_Type = "" And _
                substandardCode_Group = "" And substandardName_Group = "" And substandardType_Group = "" And _
                loading_Subtype_Group = "" And transaction_Allocation = "" And loading_EndValue_Group = "" And _
                contribution_type_Group = "" And subEnd_Value = "" And description_Value = "" Then
                ' A row is treated as empty only when all 18 cells are empty, so a row holding
                ' just a description still counts as content and keeps the loop going.
                isLastEmptyRow = True 'if this is empty line
            End If

            If isLastEmptyRow = False Then
                newRow = New TextRow
                'fill cells into the object
                ReDim newRow.cells(OBTAFEN.totalColumn + 5)

                'Header level
                newRow.cells(0) = subName
                newRow.cells(1) = subType
                newRow.cells(2) = subAllocation
                newRow.cells(3) = loading_Subtype
                newRow.cells(4) = loading_End

                'Content columns 1 to 18
                newRow.cells(5) = loading_Type
                ' Slot index is sheet column + 4: column A (provider role) is slot 5 and column R
                ' (description) is slot 22. GenerateXml and CustomValidateExcelContent both read
                ' the content by these slot numbers.
                newRow.cells(6) = loading_Name
                newRow.cells(7) = loading_StartValue
                newRow.cells(8) = subName_Group
                newRow.cells(9) = subType_Group
                newRow.cells(10) = subAllocation_Group
                newRow.cells(11) = loadingAllocation
                newRow.cells(12) = lineNo
                newRow.cells(13) = taxation_Type
                newRow.cells(14) = substandardCode_Group
                newRow.cells(15) = substandardName_Group
                newRow.cells(16) = substandardType_Group
                newRow.cells(17) = loading_Subtype_Group
                newRow.cells(18) = transaction_Allocation
                newRow.cells(19) = loading_EndValue_Group
                newRow.cells(20) = contribution_type_Group
                newRow.cells(21) = subEnd_Value
                newRow.cells(22) = description_Value

                'Row number in the sheet
                newRow.cells(23) = iRow.ToString

                newRow = newRow.removeDescription()
                'Adding the current row to the collection
                collLoadingJobRows.Add(newRow)
            End If
            ' The counter advances once per sheet row, and because reading stops at the first
            ' empty row, slot 23 numbers are consecutive from the start row.
            iRow += 1
        Loop


        ' Zero-length when the start row is already empty, the same as GetDataHeader.
        ReDim textRows(collLoadingJobRows.Count - 1)

        For lastRowIndex = 0 To collLoadingJobRows.Count - 1
            textRows(lastRowIndex) = collLoadingJobRows.Item(lastRowIndex)
        Next
        Return textRows

    End Function
    ''' <summary>
    ''' Builds a DF_OBTAFEN from the rows and serializes it to a string. The header comes from the
    ''' first row only; if any of its five header slots is blank after trimming, the method returns
    ''' Nothing without serializing. Content rows are nested by comparing each row with the one
    ''' before it, so rows sharing a role or end investor must be adjacent to end up together.
    ''' Exceptions raised while building are passed on to the caller.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows() As TextRow) As String

        Dim oOBTAFEN As New ClsOBTAFEN.DF_OBTAFEN

        Dim flagReturnNothing As Boolean = False
        Dim textRow As TextRow
        Dim flag_Group As Integer

        Dim typeDetail_Current As String
        Dim groupDetail_Current As String

        Dim typeDetail_Previous As String
        Dim groupDetail_Previous As String

        Dim totalRows As Integer

        Dim contentGroups() As ClsOBTAFEN.DF_OBTAFENContentRecordGroup
        Dim contentGroup As ClsOBTAFEN.DF_OBTAFENContentRecordGroup


        Try
            ' Only the first row is examined: it either passes and Exit For leaves the loop, or
            ' fails and the method returns. An empty textRows array skips both this loop and the
            ' content loop, and an object holding only an empty content array is serialized.
            For Each textRow In textRows
                'If the header is incomplete, stop
                If (textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" And _
                    textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" And textRow.cells(4).Trim <> "") Then

                    oOBTAFEN.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString)
                    oOBTAFEN.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString)
                    oOBTAFEN.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString)

                    oOBTAFEN.CommonHeader = New ClsOBTAFEN.DataSetCommonHeader
                    oOBTAFEN.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString)
                    oOBTAFEN.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString)

                    ' The header child is created even when no content follows, so it appears in
                    ' both the header-only and the full output.
                    oOBTAFEN.DF_OBTAFEN_Header = New ClsOBTAFEN.DF_PIADF_OBTAFEN_Header
                    ' This is true only for the single row built by GetDataHeader. Rows from
                    ' GetDataContent carry their sheet row number in cells 23, so their joined
                    ' content is never empty. In this case only the header is serialized and
                    ' DF_OBTAFEN_Content stays unset.
                    If (textRows.Length = 1) And ( _
                                       textRow.cells(5).ToString & _
                                       textRow.cells(6).ToString & _
                                       textRow.cells(7).ToString & _
                                       textRow.cells(8).ToString & _
                                       textRow.cells(9).ToString & _
                                       textRow.cells(10).ToString & _
                                       textRow.cells(11).ToString & _
                                       textRow.cells(12).ToString & _
                                       textRow.cells(13).ToString & _
                                       textRow.cells(14).ToString & _
                                       textRow.cells(15).ToString & _
                                       textRow.cells(16).ToString & _
                                       textRow.cells(17).ToString & _
                                       textRow.cells(18).ToString & _
                                       textRow.cells(19).ToString & _
                                       textRow.cells(20).ToString & _
                                       textRow.cells(21).ToString & _
                                       textRow.cells(22).ToString & _
                                       textRow.cells(23).ToString) = "" Then
                        flagReturnNothing = True
                    End If


                    Exit For
                Else
                    'If the header is empty, return null
                    Return Nothing
                End If
            Next

            'if there is content, continue
            If (flagReturnNothing = False) Then
                ' The previous-row keys start empty, but the first row is handled by the
                ' IsNothing(contentGroups(0)) test before any comparison, so these starting values
                ' never pick a branch.
                typeDetail_Previous = ""
                groupDetail_Previous = ""

                typeDetail_Current = ""
                groupDetail_Current = ""

                totalRows = textRows.Length
                ' ReDim takes an upper bound, so each array gets totalRows + 1 slots. That is
                ' enough even if every row opened its own group, investor or line. Slots that are
                ' never used stay Nothing.
                ReDim contentGroups(totalRows)

                Dim entitlmentGroupDetailLineEnd_SubLevel() As ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
                Dim entitlmentGroupDetailLineEnd_Level() As ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails


                ReDim entitlmentGroupDetailLineEnd_SubLevel(totalRows)
                ReDim entitlmentGroupDetailLineEnd_Level(totalRows)

                Dim sub1 As Integer = 0
                Dim sub2 As Integer = 0
                Dim sub3 As Integer = 0

                For Each textRow In textRows
                    ' Provider role (slot 5) decides the group, and slots 6 to 9 joined decide the
                    ' end investor. Example: roles R1, R1, R2, R1 with investors I1, I1, I2, I2
                    ' give group R1/I1 with two lines, group R2/I2 with one, and a second R1 group
                    ' for I2, because only the previous row is compared.
                    typeDetail_Current = StringUtility.nullToEmptyString(textRow.cells(5).ToString)

                    groupDetail_Current = StringUtility.nullToEmptyString(textRow.cells(6).ToString) &
                                        StringUtility.nullToEmptyString(textRow.cells(7).ToString) & _
                                        StringUtility.nullToEmptyString(textRow.cells(8).ToString) & _
                                        StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                    'first row: create the first group
                    If IsNothing(contentGroups(0)) Then

                        ' On this first row sub1, sub2 and sub3 are all 0, and the arrays
                        ' allocated just above are used directly.
                        contentGroups(sub1) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroup
                        With contentGroups(sub1)

                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)

                            entitlmentGroupDetailLineEnd_SubLevel(sub2) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
                            With entitlmentGroupDetailLineEnd_SubLevel(sub2)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)

                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                                entitlmentGroupDetailLineEnd_Level(sub3) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With entitlmentGroupDetailLineEnd_Level(sub3)

                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)

                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .AssetType = StringUtility.nullToEmptyString(textRow.cells(14).ToString)

                                    .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString)

                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .SecuritiesObligation = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .UsdEquivalentCostValue = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .OriginalCurrencyMarketValue = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                End With
                                ' .DataGroupInfo and .EndInvestorGroupInfo are assigned again
                                ' after every added line in every branch. Each parent therefore
                                ' ends up holding the latest array, including lines added by later
                                ' rows.
                                .DataGroupInfo = entitlmentGroupDetailLineEnd_Level
                            End With
                            .EndInvestorGroupInfo = entitlmentGroupDetailLineEnd_SubLevel

                        End With
                        '################################################################

                    ElseIf (typeDetail_Previous <> typeDetail_Current) Then
                        'new provider role: new group
                        sub1 = sub1 + 1
                        ' A new group restarts the investor and line counters, so its first
                        ' investor and first line go into slot 0 of fresh arrays.
                        sub2 = 0
                        sub3 = 0

                        contentGroups(sub1) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroup
                        With contentGroups(sub1)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)

                            ' ReDim without Preserve allocates a new array. The new group gets its
                            ' own investor array instead of writing into the previous group's
                            ' array, which stays attached to that group.
                            ReDim entitlmentGroupDetailLineEnd_SubLevel(totalRows)
                            entitlmentGroupDetailLineEnd_SubLevel(sub2) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
                            With entitlmentGroupDetailLineEnd_SubLevel(sub2)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                                ' A fresh line array for the first investor of the new group, for
                                ' the same reason: the previous investor keeps its own lines.
                                ReDim entitlmentGroupDetailLineEnd_Level(totalRows)
                                entitlmentGroupDetailLineEnd_Level(sub3) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With entitlmentGroupDetailLineEnd_Level(sub3)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)

                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .AssetType = StringUtility.nullToEmptyString(textRow.cells(14).ToString)

                                    .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .SecuritiesObligation = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .UsdEquivalentCostValue = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .OriginalCurrencyMarketValue = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                End With
                                .DataGroupInfo = entitlmentGroupDetailLineEnd_Level
                            End With
                            .EndInvestorGroupInfo = entitlmentGroupDetailLineEnd_SubLevel

                        End With

                    ElseIf (groupDetail_Previous <> groupDetail_Current) Then
                        'new end investor in the same group
                        sub2 = sub2 + 1
                        ' A new investor in the same group keeps the group's investor array and
                        ' takes its next slot, sub2. Only the line array is replaced, just below.
                        sub3 = 0

                        With contentGroups(sub1)

                            entitlmentGroupDetailLineEnd_SubLevel(sub2) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
                            With entitlmentGroupDetailLineEnd_SubLevel(sub2)
                                .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                                ' A new line array starts for this investor, so the previous
                                ' investor's lines are not overwritten at slot 0.
                                ReDim entitlmentGroupDetailLineEnd_Level(totalRows)
                                entitlmentGroupDetailLineEnd_Level(sub3) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With entitlmentGroupDetailLineEnd_Level(sub3)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .AssetType = StringUtility.nullToEmptyString(textRow.cells(14).ToString)

                                    .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .SecuritiesObligation = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .UsdEquivalentCostValue = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .OriginalCurrencyMarketValue = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                End With
                                .DataGroupInfo = entitlmentGroupDetailLineEnd_Level
                            End With
                            .EndInvestorGroupInfo = entitlmentGroupDetailLineEnd_SubLevel

                        End With
                    Else
                        'same end investor: add a data line
                        sub3 = sub3 + 1
                        ' Same role and same investor as the previous row: the row becomes the
                        ' next line, sub3, in the current line array. sub3 cannot pass totalRows
                        ' because it grows by at most one per row.
                        With contentGroups(sub1)
                            With entitlmentGroupDetailLineEnd_SubLevel(sub2)
                                entitlmentGroupDetailLineEnd_Level(sub3) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With entitlmentGroupDetailLineEnd_Level(sub3)
                                    .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                                    .AssetType = StringUtility.nullToEmptyString(textRow.cells(14).ToString)

                                    .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .SecuritiesObligation = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .UsdEquivalentCostValue = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .OriginalCurrencyMarketValue = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .Description = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                End With
                                .DataGroupInfo = entitlmentGroupDetailLineEnd_Level
                            End With
                            .EndInvestorGroupInfo = entitlmentGroupDetailLineEnd_SubLevel

                        End With


                    End If

                    ' Keys are compared only with the row just before, which is why grouping
                    ' depends on row order.
                    typeDetail_Previous = typeDetail_Current
                    groupDetail_Previous = groupDetail_Current


                Next
                'removing the empty element from the array
                flag_Group = 0

                ' Filled groups occupy slots 0 to sub1 without gaps, because sub1 only ever grows
                ' by one. The copy below can therefore use flag_Group as the source index as well
                ' as the target index.
                For Each contentGroup In contentGroups
                    If Not IsNothing(contentGroup) Then
                        flag_Group = flag_Group + 1
                    End If
                Next
                ' Example: 10 rows in 3 groups give contentGroups 11 slots with 3 filled, so the
                ' array passed to the serializer has exactly 3 elements.
                Dim textrow_clean_Loading(flag_Group - 1) As ClsOBTAFEN.DF_OBTAFENContentRecordGroup

                flag_Group = 0
                For Each contentGroup In contentGroups
                    If Not IsNothing(contentGroup) Then
                        textrow_clean_Loading(flag_Group) = contentGroups(flag_Group)
                        flag_Group = flag_Group + 1
                    End If
                Next
                oOBTAFEN.DF_OBTAFEN_Content = textrow_clean_Loading

            End If


        Catch ex As Exception
            Throw ex
        End Try
        ' XmlSerializer writes every public member of the built object graph. The header-only path
        ' leaves DF_OBTAFEN_Content unset, so no content is written.
        Dim serializer As XmlSerializer = New XmlSerializer(oOBTAFEN.GetType)
        Dim sbTemp As New StringBuilder

        Using sw As StringWriter = New Utf8StringWriter
            serializer.Serialize(sw, oOBTAFEN)
            sbTemp.Append(sw.ToString)
            ' XmlSerializer adds xmlns:xsi and xmlns:xsd declarations to the root element by
            ' default. These Replace calls strip them as plain text and leave the whitespace that
            ' preceded them inside the root tag.
            Return sbTemp.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using


    End Function

    ''' <summary>
    ''' Uses the same header check and the same serialization as GenerateXml, but does no grouping.
    ''' Each row becomes its own group holding one end investor with one data line, so every line
    ''' carries the LineNo of its own sheet row. There is no header-only case here: a single row
    ''' from GetDataHeader yields one group whose fields are all empty.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows() As TextRow) As String

        Dim oOBTAFEN As New ClsOBTAFEN.DF_OBTAFEN

        Dim textRow As TextRow
        Dim flag_Group As Integer
        Dim totalRows As Integer

        Dim contentGroups() As ClsOBTAFEN.DF_OBTAFENContentRecordGroup
        Dim contentGroup As ClsOBTAFEN.DF_OBTAFENContentRecordGroup


        Try

            For Each textRow In textRows
                'If the header is incomplete, stop
                If (textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" And _
                    textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" And textRow.cells(4).Trim <> "") Then
                    oOBTAFEN.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString)
                    oOBTAFEN.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString)
                    oOBTAFEN.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString)

                    oOBTAFEN.CommonHeader = New ClsOBTAFEN.DataSetCommonHeader
                    oOBTAFEN.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString)
                    oOBTAFEN.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString)

                    oOBTAFEN.DF_OBTAFEN_Header = New ClsOBTAFEN.DF_PIADF_OBTAFEN_Header

                    Exit For
                Else
                    'If the header is empty, return null
                    Return Nothing
                End If
            Next
            'One record group per row
            totalRows = textRows.Length

            ' contentGroups gets totalRows + 1 slots and one group per row fills slots 0 to
            ' totalRows - 1, so only the last slot stays Nothing.
            ReDim contentGroups(totalRows)
            Dim entitlmentGroupDetailLineEnd_SubLevel() As ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
            Dim entitlmentGroupDetailLineEnd_Level() As ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
            ReDim entitlmentGroupDetailLineEnd_SubLevel(totalRows)
            ReDim entitlmentGroupDetailLineEnd_Level(totalRows)

            Dim sub1 As Integer = 0
            Dim sub2 As Integer = 0
            Dim sub3 As Integer = 0

            For Each textRow In textRows
                contentGroups(sub1) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroup
                With contentGroups(sub1)

                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                    ' sub2 and sub3 stay 0 throughout, so each ReDim makes a fresh one-element
                    ' array per row. No group shares an investor or line array with another.
                    ReDim entitlmentGroupDetailLineEnd_SubLevel(sub2)
                    entitlmentGroupDetailLineEnd_SubLevel(sub2) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetails
                    With entitlmentGroupDetailLineEnd_SubLevel(sub2)
                        .EndInvestorId = StringUtility.nullToEmptyString(textRow.cells(6).ToString)

                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                        .EndInvestorName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                        .EndInvestorType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)

                        ReDim entitlmentGroupDetailLineEnd_Level(sub3)
                        entitlmentGroupDetailLineEnd_Level(sub3) = New ClsOBTAFEN.DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                        With entitlmentGroupDetailLineEnd_Level(sub3)

                            .FundId = StringUtility.nullToEmptyString(textRow.cells(10).ToString)

                            .FundUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                            .FundName = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                            .AssetType = StringUtility.nullToEmptyString(textRow.cells(14).ToString)

                            .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(15).ToString)

                            .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                            .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                            .SecuritiesObligation = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                            .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                            .UsdEquivalentCostValue = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                            .OriginalCurrencyMarketValue = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                            .Description = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                            .LineNo = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                        End With
                        .DataGroupInfo = entitlmentGroupDetailLineEnd_Level
                    End With
                    .EndInvestorGroupInfo = entitlmentGroupDetailLineEnd_SubLevel

                End With
                ' sub1 advances once per row, keeping the filled slots contiguous from 0, which
                ' the compaction copy below relies on.
                sub1 = sub1 + 1
            Next
            'removing the empty element from the array
            flag_Group = 0

            For Each contentGroup In contentGroups
                If Not IsNothing(contentGroup) Then
                    flag_Group = flag_Group + 1
                End If
            Next
            ' With n rows this gives exactly n groups, dropping the trailing empty slot.
            Dim textrow_clean_Loading(flag_Group - 1) As ClsOBTAFEN.DF_OBTAFENContentRecordGroup

            flag_Group = 0
            For Each contentGroup In contentGroups
                If Not IsNothing(contentGroup) Then
                    textrow_clean_Loading(flag_Group) = contentGroups(flag_Group)
                    flag_Group = flag_Group + 1
                End If
            Next
            oOBTAFEN.DF_OBTAFEN_Content = textrow_clean_Loading


        Catch ex As Exception
            Throw ex
        End Try


        Dim serializer As XmlSerializer = New XmlSerializer(oOBTAFEN.GetType)
        Dim sbTemp As New StringBuilder

        Using sw As StringWriter = New Utf8StringWriter
            serializer.Serialize(sw, oOBTAFEN)
            sbTemp.Append(sw.ToString)
            Return sbTemp.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using


    End Function

    ''' <summary>
    ''' Loads the XML and validates it against the schema file of the current workbook. The path is
    ''' built here from SchemaDirectory and tempDataFileName plus ".xsd", whatever xsdPath the
    ''' caller passes. Schemas.Add reads the whole schema from the reader during the call, so the
    ''' reader can be closed in Finally right after. If strXML is Nothing or not well-formed,
    ''' LoadXml throws; the reader is still closed and the exception leaves the method.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)

        Dim schemaDirectory As String
        Dim schemaReader As XmlReader
        Dim xmlDoc As XmlDocument

        schemaDirectory = SystemConstant.SchemaDirectory().Trim
        ' Ensures a separator between the directory and the file name; a directory that already
        ' ends in a backslash is left as it is.
        If Not schemaDirectory.EndsWith("\") Then
            schemaDirectory += "\"
        End If
        xsdPath = schemaDirectory + Globals.ThisWorkbook.tempDataFileName + ".xsd"
        schemaReader = XmlReader.Create(xsdPath)
        Try
            xmlDoc = New XmlDocument
            xmlDoc.LoadXml(strXML)
            xmlDoc.Schemas.Add("", schemaReader)
        Finally
            schemaReader.Close()
        End Try

        ' Because a handler is supplied, each schema error is reported to ValidationEventHandler
        ' instead of throwing at the first one. schemaValidationErrors gets one entry per reported
        ' problem.
        xmlDoc.Validate(AddressOf ValidationEventHandler)

    End Sub


    ''' <summary>
    ''' Applies two layers of checks to TextRows. First, each of the five header slots must be
    ''' filled, and each miss is reported against header rows 1 to 5. Second, only if
    ''' customValidationErrors is still empty, it runs conditional required-field rules on each
    ''' content row. Any header error, or text left in the shared field from an earlier call,
    ''' therefore suppresses all content checks.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows() As TextRow)
        ' Row numbers are counted here rather than taken from slot 23. This assumes one TextRow
        ' per sheet row from GetStartRow with no gaps, as GetDataContent produces, so messages
        ' point at the right sheet rows.
        Dim iRow As Integer = SchemaManager.GetStartRow()
        Dim groupNamExcelTemplatel As String = ""
        Dim groupNamell As String = ""
        Dim groupType As String = ""
        Dim subLine As String = ""
        Dim subLineType As String = ""
        Dim loadingStartValue As String = ""
        Dim substandardCode As String = ""
        Dim substandardType As String = ""
        Dim substandardName As String = ""
        Dim loadingAllocation As String = ""
        Dim loadingSubType As String = ""
        Dim loadingEnd As String = ""
        Dim textRow As TextRow

        'perfoming validation for the header of excel file

        For Each textRow In textRows
            ' Header messages carry the fixed rows 1 to 5 of the header block, not the row of the
            ' TextRow they were found on.
            If StringUtility.nullToEmptyString(textRow.cells(0).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(1).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(2).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(textRow.cells(3).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If

            If StringUtility.nullToEmptyString(textRow.cells(4).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            ' Every row repeats the same header, so the first row's header errors are enough and
            ' the loop stops there instead of repeating them for each row.
            If customValidationErrors <> "" Then
                Exit For
            End If
        Next

        'There is no error in the header, checking the content
        If customValidationErrors = "" Then
            ' In VB a string that is Nothing compares equal to an empty string, so a field that
            ' has never been set still lets the content checks run.
            For Each textRow In textRows
                ' If reading a slot throws, the empty Catch leaves the variables holding the
                ' previous row's values, or the initial empty strings on the first row, and the
                ' rules then run on those.
                Try
                    groupNamExcelTemplatel = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                    groupNamell = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                    groupType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                    subLine = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                    subLineType = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                    loadingStartValue = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                    substandardCode = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                    substandardType = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                    substandardName = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                    loadingAllocation = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                    loadingSubType = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                    loadingEnd = StringUtility.nullToEmptyString(textRow.cells(16).ToString)


                Catch ex As Exception
                End Try

                'Checking validation for each valid element in the schema
                If (groupNamExcelTemplatel <> "") Then


                    ' Rows with a blank provider role skip every rule, the asset-type rules
                    ' included. Example: role 0703600005 with C and E filled but B and D blank
                    ' yields two messages, both with this row's number.
                    If (groupNamell = "" And (groupNamExcelTemplatel = "0703600004" Or groupNamExcelTemplatel = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If
                    If (groupType = "" And (groupNamExcelTemplatel = "0703600004" Or groupNamExcelTemplatel = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If

                    If (subLine = "" And (groupNamExcelTemplatel = "0703600004" Or groupNamExcelTemplatel = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If

                    ' The investor-type rule keys on 0703600003 or 0703600005, unlike the three
                    ' rules above, which key on 0703600004 or 0703600005.
                    If (subLineType = "" And (groupNamExcelTemplatel = "0703600003" Or groupNamExcelTemplatel = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If

                    If (loadingStartValue = "" And groupNamExcelTemplatel = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If

                    If (substandardCode = "" And groupNamExcelTemplatel = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If

                    If (substandardType = "" And groupNamExcelTemplatel = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data"
                    End If

                    If (substandardName = "" And (groupNamExcelTemplatel = "0703600002" Or groupNamExcelTemplatel = "0703600003")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003, Fund Management Company/Broker Company must have data."
                    End If

                    ' The asset-type rules read column J and require columns K and L when it holds
                    ' 0703200001. They still run only inside the non-blank role test.
                    If (loadingSubType = "" And loadingAllocation = "0703200001") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Asset Type is 0703200001, Securities Code must have data."
                    End If

                    If (loadingEnd = "" And loadingAllocation = "0703200001") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iRow.ToString & SystemConstant.ColumnSeparator & "If Asset Type is 0703200001, Securities Identification Type must have data."
                    End If

                End If

                ' Advances for every TextRow, blank-role rows included, so the count stays aligned
                ' with the sheet rows.
                iRow = iRow + 1
            Next
        End If

    End Sub
    ''' <summary>
    ''' Turns one validation event into one entry in schemaValidationErrors. The row comes from the
    ''' LineNo attribute in the parent element's markup. When that yields nothing, a keyword in the
    ''' failing node's markup is mapped to header rows 1 to 5, and otherwise the row is left empty.
    ''' Any exception inside is swallowed, including a SourceObject that is not an XmlNode, and that
    ''' event then adds nothing.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Try
            ' When an event's exception is not an XmlSchemaValidationException, CType throws
            ' InvalidCastException and the outer Catch drops the event.
            Dim xsverror = CType(e.Exception, XmlSchemaValidationException)

            ' The failing node may be an element or an attribute. When it has no parent element
            ' (an attribute, or the root element), the parent text is empty and the header-name
            ' fallback below gives the row.
            Dim xdoc = CType(xsverror.SourceObject, XmlNode)
            Dim currentNodeValue = xdoc.OuterXml 'current bad node 
            Dim xParentNode = TryCast(xdoc.ParentNode, XmlElement)
            Dim parentNodeValue = If(xParentNode Is Nothing, "", xParentNode.OuterXml) 'parent of bad node 

            Dim currentLineNumberString As String = ""

            ' IndexOf returns -1 when LineNo is absent, which also passes this test. Substring(-1)
            ' then throws, the inner Catch leaves the row empty, and the keyword fallback below
            ' decides the row.
            If parentNodeValue.IndexOf("LineNo") <> 0 Then
                Try
                    Dim subString As String
                    ' Example: for parent markup <X a="1" LineNo="12"><Y>, the substring from
                    ' LineNo=" gives LineNo="12"><Y>. Removing the prefix gives 12"><Y>, and
                    ' cutting at "> gives 12. This relies on LineNo being the last attribute of
                    ' its tag; if several data lines sit inside the parent, the first LineNo in
                    ' its markup is used.
                    subString = parentNodeValue.Substring(parentNodeValue.IndexOf("LineNo="""))
                    subString = subString.Replace("LineNo=""", "")
                    subString = subString.Substring(0, subString.IndexOf("""" & ">"))
                    currentLineNumberString = subString
                Catch ex As Exception

                End Try
            End If
            If currentLineNumberString = "" Then
                ' The markup is uppercased and the first keyword found wins, so order matters. Any
                ' node whose markup contains NAME anywhere maps to row 1 before TYPE is tried. A
                ' failing name="…" attribute gives row 1, while schemaVersion="…" contains neither
                ' NAME nor TYPE and gives row 3.
                If currentNodeValue.ToUpper.IndexOf("NAME") > -1 Then
                    currentLineNumberString = "1"
                ElseIf currentNodeValue.ToUpper.IndexOf("TYPE") > -1 Then
                    currentLineNumberString = "2"
                ElseIf currentNodeValue.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    currentLineNumberString = "3"
                ElseIf currentNodeValue.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    currentLineNumberString = "4"
                ElseIf currentNodeValue.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    currentLineNumberString = "5"

                End If
            End If

            ' Schema entries carry four fields after the row (message, node markup, parent markup)
            ' where custom entries carry one, and the row may be empty when neither method found
            ' it.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & currentLineNumberString & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & currentNodeValue & SystemConstant.ColumnSeparator & parentNodeValue
        Catch ex As Exception

        End Try

    End Sub

End Class
