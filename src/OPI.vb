' Builds an Excel entry sheet, reads it back into flat rows, turns those rows into XML and checks
' them, using only shared members. RenderTemplate writes the header block, fills hidden helper
' columns with classification codes and ties dropdown validation in the data columns to them.
' GetDataHeader and GetDataContent read the sheet into TextRow arrays of 21 slots: header values
' in 0 to 4, the fifteen data columns in 5 to 19, the sheet row in 20. The two XML builders nest
' or flatten those rows, and ValidateXML and CustomValidateExcelContent append findings to the
' shared error strings, which nothing here clears.
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.IO

Public Class OPI
    ''' <summary>
    ''' Collects schema errors from ValidationEventHandler in one string. Each entry starts with
    ''' SystemConstant.RowSeparator, followed by the sheet row, the message, the failing node's XML
    ''' and its parent's XML, joined by SystemConstant.ColumnSeparator. Entries only accumulate, so
    ''' the caller clears the string before a new validation pass.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Collects the rule errors from CustomValidateExcelContent, each entry as RowSeparator, sheet
    ''' row, ColumnSeparator, message. A non-empty value on entry to that method also stops its
    ''' header check after the first row and skips every content rule, so it has to be cleared
    ''' before each call.
    ''' </summary>
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Number of data columns on the sheet, 1 to 15. Row arrays are created as New
    ''' String(totalColumn + 5) {}, an upper bound of 20 in Visual Basic, which gives the 21 slots
    ''' that the readers and XML builders index: 5 header values, 15 data values and the sheet row
    ''' number.
    ''' </summary>
    Public Shared totalColumn As Integer = 15
    ''' <summary>
    ''' Rewrites the active data sheet as an entry template. Everything is unlocked first so the
    ''' writes below succeed, and locking is applied again only at the very end, so an exception
    ''' caught by the outer handler leaves the sheet unlocked and partly formatted. The current data
    ''' file name is what SchemaManager reads the header values and code lists from.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        Call WorkbookContentManager.UnLock_All()
        Dim activeSheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim fileName As String = Globals.ThisWorkbook.currentDataFileName
        Dim i As Integer = 0
        Dim activeSheetIndex As Integer = -1
        ' Despite its name this is a column index. Each code list is written down one helper
        ' column from row 1, starting in column 50 and moving one column right per list, so the
        ' five lists sit in columns 50 to 54, far to the right of the 15 data columns.
        Dim startRow As Integer = 50
        ' Keeps the first helper column, because startRow is advanced while the lists are written
        ' and has to be reset to walk the same columns again, in the same order, when the
        ' validation rules are added.
        Dim startRowAddValidation As Integer = startRow
        Try
            Dim objActiveWorkbook As Microsoft.Office.Interop.Excel.Workbook
            Dim objActiveSheets As Microsoft.Office.Interop.Excel.Sheets
            objActiveWorkbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If objActiveWorkbook IsNot Nothing Then
                Dim temp = objActiveWorkbook
                objActiveSheets = temp.Sheets
                activeSheetIndex = WorkbookContentManager.GetSheetIndexByName(objActiveWorkbook, activeSheetName)
                Dim header_Name As String = ""
                Dim header_Type As String = ""
                Dim header_SchemaVersion As String = ""
                Dim ProviderRoleAndResponsibility As String()
                Dim EndInvestorId As String()
                Dim EndInvestorUniqueIdType As String()
                Dim EndInvestorType As String()
                Dim FundType As String()
                Dim lastDay As Date
                Dim ColumnValueList As String() = Nothing
                'Header
                header_Name = SchemaManager.GetAttributeValue(fileName, "name", "fixed")
                ' Header values are attributes fixed by the schema of this data file, and each
                ' list holds the allowed codes of one classification; both come from
                ' SchemaManager, keyed by the file name.
                header_Type = SchemaManager.GetAttributeValue(fileName, "type", "fixed")
                header_SchemaVersion = SchemaManager.GetAttributeValue(fileName, "schemaVersion", "fixed")
                ProviderRoleAndResponsibility = SchemaManager.GetClassificationValueList(fileName, "M_V0PRR")
                EndInvestorId = SchemaManager.GetClassificationValueList(fileName, "O_V0225")
                EndInvestorType = SchemaManager.GetClassificationValueList(fileName, "O_V0EIT")
                EndInvestorUniqueIdType = SchemaManager.GetClassificationValueList(fileName, "O_V0225")
                FundType = SchemaManager.GetClassificationValueList(fileName, "O_V0FDT")
                'FRAMEWORK COPY
                objActiveSheets(activeSheetIndex).Cells(1, 2) = header_Name
                ' Cells takes (row, column), so the name, type and schema version land in B1 to B3
                ' of the header block, the same cells the readers take them from later.
                objActiveSheets(activeSheetIndex).Cells(2, 2) = header_Type
                objActiveSheets(activeSheetIndex).Cells(3, 2) = header_SchemaVersion
                ' B4 is emptied for the user to type the organization id. B4 and B5 get the text
                ' format, and B5 gets it before the date is written into it, so Excel keeps the
                ' characters as typed instead of turning them into a number or a date serial, and
                ' leading zeros survive.
                objActiveSheets(activeSheetIndex).Cells(4, 2) = ""
                objActiveSheets(activeSheetIndex).Cells(4, 2).NumberFormat = "@"
                objActiveSheets(activeSheetIndex).Cells(5, 2).NumberFormat = "@"
                ' The data set date is the last day of the current month, written as a four-digit
                ' year, then a two-digit month and a two-digit day, joined by hyphens. It is a
                ' plain string that the text format on B5 leaves untouched.
                lastDay = DateTimeUtility.LastDayOfMonth(Now())
                objActiveSheets(activeSheetIndex).Cells(5, 2) = lastDay.Year.ToString & "-" & lastDay.ToString("MM-dd")
                Try
                    'Common
                    If Not IsNothing(ColumnValueList) Then
                        For i = 0 To ColumnValueList.Length - 1
                            objActiveSheets(activeSheetIndex).Cells(i + 1, startRow - 1) = ColumnValueList(i)
                        Next
                    End If
                    ' Lists go down a column, one code per row. With three role codes and four
                    ' codes in the next list, column 50 holds rows 1 to 3 and column 51 holds rows
                    ' 1 to 4. The column moves right after each list whatever its length, and an
                    ' empty list writes nothing but still uses up its column.
                    For i = 0 To ProviderRoleAndResponsibility.Length - 1
                        objActiveSheets(activeSheetIndex).Cells(i + 1, startRow) = ProviderRoleAndResponsibility(i)
                    Next
                    startRow = startRow + 1
                    For i = 0 To EndInvestorId.Length - 1
                        objActiveSheets(activeSheetIndex).Cells(i + 1, startRow) = EndInvestorId(i)
                    Next
                    startRow = startRow + 1
                    For i = 0 To EndInvestorType.Length - 1
                        objActiveSheets(activeSheetIndex).Cells(i + 1, startRow) = EndInvestorType(i)
                    Next
                    startRow = startRow + 1
                    For i = 0 To EndInvestorUniqueIdType.Length - 1
                        objActiveSheets(activeSheetIndex).Cells(i + 1, startRow) = EndInvestorUniqueIdType(i)
                    Next
                    startRow = startRow + 1
                    For i = 0 To FundType.Length - 1
                        objActiveSheets(activeSheetIndex).Cells(i + 1, startRow) = FundType(i)
                    Next
                    ' The rules below pair each data column with the helper column written in the
                    ' same position: column 1 uses 50, column 3 uses 51, column 5 uses 52, column
                    ' 7 uses 53 and column 10 uses 54. Columns 3 and 7 both point at lists read
                    ' from the O_V0225 classification. Reordering either the list writes or these
                    ' blocks breaks the pairing.
                    startRow = startRowAddValidation
                    Dim myRange As Microsoft.Office.Interop.Excel.Range
                    myRange = objActiveSheets(activeSheetIndex).columns(1)
                    ' The existing rule is deleted before Add because Excel raises an error when
                    ' Add is called on a range that already carries validation, so rendering the
                    ' same sheet a second time does not fail here.
                    myRange.Validation.Delete()
                    ' The rule covers the whole column and accepts only values from the absolute
                    ' range between row 1 and the list length of the helper column. With five role
                    ' codes the source is rows 1 to 5 of column 50. xlValidAlertStop rejects
                    ' anything else. Because the whole column is covered, header rows get the rule
                    ' too and are stripped again further down.
                    myRange.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$" & ProviderRoleAndResponsibility.Length.ToString & "")
                    myRange.ColumnWidth = 20
                    myRange.AutoFit()
                    startRow = startRow + 1
                    ' Each remaining block repeats the same steps for the next data column.
                    ' startRow is advanced before each one so the formula points at the next
                    ' helper column.
                    myRange = objActiveSheets(activeSheetIndex).columns(3)
                    myRange.Validation.Delete()
                    myRange.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$" & EndInvestorId.Length.ToString & "")
                    myRange.ColumnWidth = 20
                    startRow = startRow + 1
                    myRange = objActiveSheets(activeSheetIndex).columns(5)
                    myRange.Validation.Delete()
                    myRange.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$" & EndInvestorType.Length.ToString & "")
                    myRange.ColumnWidth = 20
                    startRow = startRow + 1
                    myRange = objActiveSheets(activeSheetIndex).columns(7)
                    myRange.Validation.Delete()
                    myRange.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$" & EndInvestorUniqueIdType.Length.ToString & "")
                    myRange.ColumnWidth = 20
                    startRow = startRow + 1
                    myRange = objActiveSheets(activeSheetIndex).columns(10)
                    myRange.Validation.Delete()
                    myRange.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startRow) + "$" & FundType.Length.ToString & "")
                    myRange.ColumnWidth = 20
                Catch ex As Exception
                    ' A failure while writing lists or rules is shown to the user but does not
                    ' stop the header labels, formatting and locking that follow.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
                ' Removes validation from rows 1 to 6 of the leftmost columns, which the
                ' column-wide rules above had also covered, so the header block above the data
                ' headings takes free text.
                For i = 0 To 30
                    objActiveSheets(activeSheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(i) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(i) & "6").Validation.Delete()
                Next
                If Not IsNothing(ColumnValueList) Then
                    objActiveSheets(activeSheetIndex).Cells(4, 2).Validation.Delete()
                    With objActiveSheets(activeSheetIndex).Cells(4, 2).Validation
                        .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                        Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(startRowAddValidation - 1) + "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(startRowAddValidation - 1) & "$" & ColumnValueList.Length.ToString & "")
                    End With
                End If
                'header
                Dim header_NameCell As Microsoft.Office.Interop.Excel.Range
                Dim header_TypeCell As Microsoft.Office.Interop.Excel.Range
                Dim header_SchemaVersionCell As Microsoft.Office.Interop.Excel.Range
                Dim header_OrganizationIdCell As Microsoft.Office.Interop.Excel.Range
                Dim header_DataSetDateCell As Microsoft.Office.Interop.Excel.Range
                Dim header_NameValueCell As Microsoft.Office.Interop.Excel.Range
                Dim header_TypeValueCell As Microsoft.Office.Interop.Excel.Range
                Dim header_SchemaVersionValueCell As Microsoft.Office.Interop.Excel.Range
                Dim header_DataSetDateValueCell As Microsoft.Office.Interop.Excel.Range
                Dim header_ProviderRoleAndResponsibilityCell As Microsoft.Office.Interop.Excel.Range
                Dim header_EndInvestorIdCell As Microsoft.Office.Interop.Excel.Range
                Dim header_EndInvestorUniqueIdTypeCell As Microsoft.Office.Interop.Excel.Range
                Dim header_EndInvestorNameCell As Microsoft.Office.Interop.Excel.Range
                Dim header_EndInvestorTypeCell As Microsoft.Office.Interop.Excel.Range
                Dim header_FundIdCell As Microsoft.Office.Interop.Excel.Range
                Dim header_FundUniqueIdTypeCell As Microsoft.Office.Interop.Excel.Range
                Dim header_FundNameCell As Microsoft.Office.Interop.Excel.Range
                Dim header_FundManagementCompanyCell As Microsoft.Office.Interop.Excel.Range
                Dim header_FundTypeCell As Microsoft.Office.Interop.Excel.Range
                Dim header_TermCell As Microsoft.Office.Interop.Excel.Range
                Dim header_NetAssetValueCell As Microsoft.Office.Interop.Excel.Range
                Dim header_PercentageOfNavOfForeignInvestmentCell As Microsoft.Office.Interop.Excel.Range
                Dim header_PercentageOfNavOfForeignInvestmentPolicyCell As Microsoft.Office.Interop.Excel.Range
                Dim header_DescriptionCell As Microsoft.Office.Interop.Excel.Range
                ' Labels go in A1 to A5 and values in B1 to B5. GetDataHeader, GetDataContent and
                ' the header checks read these same cells, and the errors they report refer to
                ' rows 1 to 5.
                header_NameCell = objActiveSheets(activeSheetIndex).Cells(1, 1)
                header_TypeCell = objActiveSheets(activeSheetIndex).Cells(2, 1)
                header_SchemaVersionCell = objActiveSheets(activeSheetIndex).Cells(3, 1)
                header_OrganizationIdCell = objActiveSheets(activeSheetIndex).Cells(4, 1)
                header_DataSetDateCell = objActiveSheets(activeSheetIndex).Cells(5, 1)
                header_NameValueCell = objActiveSheets(activeSheetIndex).Cells(1, 2)
                header_TypeValueCell = objActiveSheets(activeSheetIndex).Cells(2, 2)
                header_SchemaVersionValueCell = objActiveSheets(activeSheetIndex).Cells(3, 2)
                header_DataSetDateValueCell = objActiveSheets(activeSheetIndex).Cells(5, 2)
                ' The data headings sit in row contentHeaderRow, columns 1 to 15. Their order has
                ' to match the column numbers GetDataContent reads and the TextRow slots 5 to 19
                ' that the XML builders use. Moving one heading without the others makes data
                ' appear under the wrong label.
                Dim contentHeaderRow As Integer = Globals.ThisWorkbook.contentHeaderRow
                header_ProviderRoleAndResponsibilityCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 1)
                header_EndInvestorIdCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 2)
                header_EndInvestorUniqueIdTypeCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 3)
                header_EndInvestorNameCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 4)
                header_EndInvestorTypeCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 5)
                header_FundIdCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 6)
                header_FundUniqueIdTypeCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 7)
                header_FundNameCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 8)
                header_FundManagementCompanyCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 9)
                header_FundTypeCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 10)
                header_TermCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 11)
                header_NetAssetValueCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 12)
                header_PercentageOfNavOfForeignInvestmentCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 13)
                header_PercentageOfNavOfForeignInvestmentPolicyCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 14)
                header_DescriptionCell = objActiveSheets(activeSheetIndex).Cells(contentHeaderRow, 15)

                ' Every label gets the same fill, border and left alignment and loses any
                ' validation. The value cells beside the first three labels get a second fill and
                ' border.
                header_NameCell.Value = "Name"
                header_NameCell.Validation.Delete()
                header_NameCell.Interior.ColorIndex = 36
                header_NameCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_NameCell.Borders.ColorIndex = 48
                header_NameCell.ColumnWidth = 16
                header_NameValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_NameValueCell.Interior.ColorIndex = 15
                header_NameValueCell.Borders.ColorIndex = 2
                header_NameValueCell.Validation.Delete()

                header_TypeCell.Value = "Type"
                header_TypeCell.Validation.Delete()
                header_TypeCell.Interior.ColorIndex = 36
                header_TypeCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_TypeCell.Borders.ColorIndex = 48
                header_TypeValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_TypeValueCell.Validation.Delete()
                header_TypeValueCell.Interior.ColorIndex = 15
                header_TypeValueCell.Borders.ColorIndex = 2

                header_SchemaVersionCell.Value = "Schema version"
                header_SchemaVersionCell.Validation.Delete()
                header_SchemaVersionCell.Interior.ColorIndex = 36
                header_SchemaVersionCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_SchemaVersionCell.Borders.ColorIndex = 48
                header_SchemaVersionValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_SchemaVersionValueCell.Validation.Delete()
                header_SchemaVersionValueCell.Interior.ColorIndex = 15
                header_SchemaVersionValueCell.Borders.ColorIndex = 2

                ' Only the label is styled here. B4, which the template leaves empty, keeps the
                ' text format set earlier and, being in row 4, falls inside the span of the second
                ' Lock_Rows call at the end.
                header_OrganizationIdCell.Value = "Organization Id"
                header_OrganizationIdCell.Validation.Delete()
                header_OrganizationIdCell.Interior.ColorIndex = 36
                header_OrganizationIdCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_OrganizationIdCell.Borders.ColorIndex = 48

                header_DataSetDateCell.Value = "Data Set Date"
                header_DataSetDateCell.Validation.Delete()
                header_DataSetDateCell.Interior.ColorIndex = 36
                header_DataSetDateCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_DataSetDateCell.Borders.ColorIndex = 48
                ' B5 is set to text again so the date string written earlier keeps its exact
                ' characters.
                header_DataSetDateValueCell.NumberFormat = "@"
                header_DataSetDateValueCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_DataSetDateValueCell.Validation.Delete()
                '=================================================================================================================
                header_ProviderRoleAndResponsibilityCell.EntireColumn.NumberFormat = "@"
                ' Each data column is formatted as text as a whole. Codes with leading zeros, like
                ' the role codes compared in CustomValidateExcelContent, therefore keep those
                ' zeros and are read back as the same strings.
                header_ProviderRoleAndResponsibilityCell.Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                header_ProviderRoleAndResponsibilityCell.Validation.Delete()
                header_ProviderRoleAndResponsibilityCell.Interior.ColorIndex = 36
                header_ProviderRoleAndResponsibilityCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_ProviderRoleAndResponsibilityCell.Borders.ColorIndex = 48

                header_EndInvestorIdCell.EntireColumn.NumberFormat = "@"
                header_EndInvestorIdCell.Value = StringUtility.MergeString("End Investor Id", 25, 0)
                header_EndInvestorIdCell.Validation.Delete()
                header_EndInvestorIdCell.Interior.ColorIndex = 36
                header_EndInvestorIdCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_EndInvestorIdCell.Borders.ColorIndex = 48

                header_EndInvestorUniqueIdTypeCell.EntireColumn.NumberFormat = "@"
                header_EndInvestorUniqueIdTypeCell.Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                header_EndInvestorUniqueIdTypeCell.Validation.Delete()
                header_EndInvestorUniqueIdTypeCell.Interior.ColorIndex = 36
                header_EndInvestorUniqueIdTypeCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_EndInvestorUniqueIdTypeCell.Borders.ColorIndex = 48

                header_EndInvestorNameCell.EntireColumn.NumberFormat = "@"
                header_EndInvestorNameCell.Value = StringUtility.MergeString("End Investor Name", 25, 0)
                header_EndInvestorNameCell.Validation.Delete()
                header_EndInvestorNameCell.Interior.ColorIndex = 36
                header_EndInvestorNameCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_EndInvestorNameCell.Borders.ColorIndex = 48

                header_EndInvestorTypeCell.EntireColumn.NumberFormat = "@"
                header_EndInvestorTypeCell.Value = StringUtility.MergeString("End Investor Type", 25, 0)
                header_EndInvestorTypeCell.Validation.Delete()
                header_EndInvestorTypeCell.Interior.ColorIndex = 36
                header_EndInvestorTypeCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_EndInvestorTypeCell.Borders.ColorIndex = 48

                header_FundIdCell.EntireColumn.NumberFormat = "@"
                header_FundIdCell.Value = StringUtility.MergeString("Fund Id", 25, 0)
                header_FundIdCell.Validation.Delete()
                header_FundIdCell.Interior.ColorIndex = 36
                header_FundIdCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_FundIdCell.Borders.ColorIndex = 48

                header_FundUniqueIdTypeCell.EntireColumn.NumberFormat = "@"
                header_FundUniqueIdTypeCell.Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                header_FundUniqueIdTypeCell.Validation.Delete()
                header_FundUniqueIdTypeCell.Interior.ColorIndex = 36
                header_FundUniqueIdTypeCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_FundUniqueIdTypeCell.Borders.ColorIndex = 48

                header_FundNameCell.EntireColumn.NumberFormat = "@"
                header_FundNameCell.Value = StringUtility.MergeString("Fund Name", 25, 0)
                header_FundNameCell.Validation.Delete()
                header_FundNameCell.Interior.ColorIndex = 36
                header_FundNameCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_FundNameCell.Borders.ColorIndex = 48

                header_FundManagementCompanyCell.EntireColumn.NumberFormat = "@"
                header_FundManagementCompanyCell.Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                header_FundManagementCompanyCell.Validation.Delete()
                header_FundManagementCompanyCell.Interior.ColorIndex = 36
                header_FundManagementCompanyCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_FundManagementCompanyCell.Borders.ColorIndex = 48

                header_FundTypeCell.EntireColumn.NumberFormat = "@"
                header_FundTypeCell.Value = StringUtility.MergeString("Fund Type", 25, 0)
                header_FundTypeCell.Validation.Delete()
                header_FundTypeCell.Interior.ColorIndex = 36
                header_FundTypeCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_FundTypeCell.Borders.ColorIndex = 48

                header_TermCell.EntireColumn.NumberFormat = "@"
                header_TermCell.Value = StringUtility.MergeString("Term of Mutual Fund", 25, 0)
                header_TermCell.Validation.Delete()
                header_TermCell.Interior.ColorIndex = 36
                header_TermCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_TermCell.Borders.ColorIndex = 48

                header_NetAssetValueCell.EntireColumn.NumberFormat = "@"
                header_NetAssetValueCell.Value = StringUtility.MergeString("Net Asset Value", 25, 0)
                header_NetAssetValueCell.Validation.Delete()
                header_NetAssetValueCell.Interior.ColorIndex = 36
                header_NetAssetValueCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_NetAssetValueCell.Borders.ColorIndex = 48

                header_PercentageOfNavOfForeignInvestmentCell.EntireColumn.NumberFormat = "@"
                header_PercentageOfNavOfForeignInvestmentCell.Value = StringUtility.MergeString("Percentage of Nav of Foreign Investment", 25, 0)
                header_PercentageOfNavOfForeignInvestmentCell.Validation.Delete()
                header_PercentageOfNavOfForeignInvestmentCell.Interior.ColorIndex = 36
                header_PercentageOfNavOfForeignInvestmentCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_PercentageOfNavOfForeignInvestmentCell.Borders.ColorIndex = 48

                header_PercentageOfNavOfForeignInvestmentPolicyCell.EntireColumn.NumberFormat = "@"
                header_PercentageOfNavOfForeignInvestmentPolicyCell.Value = StringUtility.MergeString("Percentage of Nav of Foreign Investment Policy", 25, 0)
                header_PercentageOfNavOfForeignInvestmentPolicyCell.Validation.Delete()
                header_PercentageOfNavOfForeignInvestmentPolicyCell.Interior.ColorIndex = 36
                header_PercentageOfNavOfForeignInvestmentPolicyCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_PercentageOfNavOfForeignInvestmentPolicyCell.Borders.ColorIndex = 48

                header_DescriptionCell.EntireColumn.NumberFormat = "@"
                header_DescriptionCell.Value = StringUtility.MergeString("Description", 25, 0)
                header_DescriptionCell.Validation.Delete()
                header_DescriptionCell.Interior.ColorIndex = 36
                header_DescriptionCell.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                header_DescriptionCell.Borders.ColorIndex = 48

                ' Hides the helper columns, from the one before the first list column up to the
                ' last one used. After a full run that is 49 to 54, since the four increments
                ' above leave startRow at 54. If the inner handler caught an error partway,
                ' startRow is smaller and fewer columns are hidden.
                For i = startRowAddValidation - 1 To startRow
                    objActiveSheets(activeSheetIndex).Columns(i).Hidden = True
                Next
                ' Autofits the first 30 columns after all headings are in place, so widths follow
                ' the final heading text. The hidden helper columns lie beyond column 30.
                For i = 1 To 30
                    objActiveSheets(activeSheetIndex).Columns(i).AutoFit()
                Next
                ' The call with True over rows 1 to contentHeaderRow runs first and the call with
                ' False over the span starting at row 4 runs after it. Where the two spans
                ' overlap, the second call's setting is the one that remains.
                Call WorkbookContentManager.Lock_Rows(True, 1, contentHeaderRow)
                Call WorkbookContentManager.Lock_Rows(False, 4, contentHeaderRow - 2)
                objActiveSheets(activeSheetIndex).Range("A8:A8").Select()
            End If
        Catch ex As Exception
            ' Failures before the inner Try, such as in the SchemaManager lookups or the sheet
            ' lookup, end up here. Locking has not run yet in that case.
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Reads only the header values in B1 to B5 and returns them as at most one TextRow whose data
    ''' slots are empty. The loop body runs once: either all five values are blank and an empty
    ''' array comes back, or one row is added and the flag is set to stop.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim isEmptyRow As Boolean = False
        Dim resultData As New ArrayList
        WorkbookContentManager.SetCultureInfo("en-AU")
        While Not isEmptyRow
            Dim Header_Name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim Header_Type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim Header_SchemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim Header_OrganizationId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim Header_DataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)


            ' The header counts as empty only when all five values are blank. Any single value is
            ' enough to return a row, and missing values are left for the header checks to report.
            If (Header_Name = "" And Header_Type = "" And Header_SchemaVersion = "" And Header_OrganizationId = "" And Header_DataSetDate = "") Then
                isEmptyRow = True
            End If

            If Not isEmptyRow Then
                Dim newRow As New TextRow
                ' All 21 slots get strings, the data slots empty ones, so code that later indexes
                ' cells(5) to cells(20) and calls ToString or Trim on them does not meet Nothing.
                newRow.cells = New String(totalColumn + 5) {}
                newRow.cells(0) = Header_Name
                newRow.cells(1) = Header_Type
                newRow.cells(2) = Header_SchemaVersion
                newRow.cells(3) = Header_OrganizationId
                newRow.cells(4) = Header_DataSetDate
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
                newRow = newRow.removeDescription
                resultData.Add(newRow)
                isEmptyRow = True
            End If
        End While
        ' Copies the ArrayList into a typed array. With no row the upper bound is -1, which Visual
        ' Basic turns into an empty array rather than Nothing.
        Dim records((resultData.Count - 1)) As TextRow
        For i As Integer = 0 To (resultData.Count - 1)
            records(i) = CType(resultData.Item(i), TextRow)
        Next
        Return records
    End Function
    ''' <summary>
    ''' Reads data rows downward from SchemaManager.GetStartRow, one TextRow per row, until the
    ''' first row whose 15 data cells are all blank. Every row repeats the header values read once
    ''' from B1 to B5 and keeps its own sheet row number in slot 20. Rows after a gap are never
    ''' read: with rows S to S+2 filled, S+3 blank and S+5 filled, only S to S+2 come back.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim isEmptyRow As Boolean = False
        Dim providerRoleAndResponsibilityIndex As Integer
        providerRoleAndResponsibilityIndex = SchemaManager.GetStartRow()
        Dim currentRowData As ArrayList
        currentRowData = New ArrayList
        WorkbookContentManager.SetCultureInfo("en-AU")
        Dim header_Name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
        Dim header_Type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        Dim header_SchemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        Dim header_OrganizationId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        Dim header_DataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        While Not isEmptyRow
            ' The loop index is also the sheet row. Columns 1 to 15 of that row map in order to
            ' the headings that RenderTemplate writes and to TextRow slots 5 to 19.
            Dim ProviderRoleAndResponsibility As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(providerRoleAndResponsibilityIndex, 1).Value)
            Dim EndInvestorId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(providerRoleAndResponsibilityIndex, 2).Value)
            Dim EndInvestorUniqueIdType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(providerRoleAndResponsibilityIndex, 3).value)
            Dim EndInvestorName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 4).value)
            Dim EndInvestorType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 5).value)
            Dim FundId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 6).value)
            Dim FundUniqueIdType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 7).value)
            Dim FundName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 8).value)
            Dim FundManagementOrBrokerCompany As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 9).value)
            Dim FundType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 10).value)
            Dim TermOfMutualFund As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 11).value)
            Dim NetAssetValue As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 12).value)
            Dim PercentageOfNavOfForeignInvestment As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 13).value)
            Dim PercentageOfNavOfForeignInvestmentPolicy As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 14).value)
            Dim Description As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(providerRoleAndResponsibilityIndex, 15).value)
            ' A row ends the scan only when every data cell is blank. One filled cell keeps the
            ' row and lets the scan continue.
            If (ProviderRoleAndResponsibility = "" And EndInvestorId = "" And EndInvestorUniqueIdType = "" And EndInvestorName = "" And EndInvestorType = "" And FundId = "" And FundUniqueIdType = "" And FundName = "" And FundManagementOrBrokerCompany = "" And FundType = "" And TermOfMutualFund = "" And NetAssetValue = "" And NetAssetValue = "" And PercentageOfNavOfForeignInvestment = "" And PercentageOfNavOfForeignInvestmentPolicy = "" And Description = "") Then
                isEmptyRow = True
            End If
            If Not isEmptyRow Then
                Dim newRow As New TextRow
                newRow.cells = New String(totalColumn + 5) {}
                newRow.cells(0) = header_Name
                newRow.cells(1) = header_Type
                newRow.cells(2) = header_SchemaVersion
                newRow.cells(3) = header_OrganizationId
                newRow.cells(4) = header_DataSetDate
                newRow.cells(5) = ProviderRoleAndResponsibility
                newRow.cells(6) = EndInvestorId
                newRow.cells(7) = EndInvestorUniqueIdType
                newRow.cells(8) = EndInvestorName
                newRow.cells(9) = EndInvestorType
                newRow.cells(10) = FundId
                newRow.cells(11) = FundUniqueIdType
                newRow.cells(12) = FundName
                newRow.cells(13) = FundManagementOrBrokerCompany
                newRow.cells(14) = FundType
                newRow.cells(15) = TermOfMutualFund
                newRow.cells(16) = NetAssetValue
                newRow.cells(17) = PercentageOfNavOfForeignInvestment
                newRow.cells(18) = PercentageOfNavOfForeignInvestmentPolicy
                newRow.cells(19) = Description
                ' The sheet row is kept as text and travels into the XML as LineNo, which
                ' ValidationEventHandler reads back to report which row failed.
                newRow.cells(20) = providerRoleAndResponsibilityIndex.ToString()
                newRow = newRow.removeDescription
                currentRowData.Add(newRow)
            End If
            providerRoleAndResponsibilityIndex = providerRoleAndResponsibilityIndex + 1
        End While
        ' Zero rows give an empty array, not Nothing, so callers can loop over the result
        ' directly.
        Dim records((currentRowData.Count - 1)) As TextRow
        For i As Integer = 0 To (currentRowData.Count - 1)
            records(i) = CType(currentRowData.Item(i), TextRow)
        Next
        Return records
    End Function
    ''' <summary>
    ''' Builds the root object from the header slots of the first row, nests the data rows under it
    ''' and serializes the result. Rows are expected in sheet order, because grouping compares each
    ''' row only with the one directly before it.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String
        Dim DF_OPI As New ClsOPI.DF_OPI
        Dim isEmptyRow As Boolean = False
        Try
            ' Only the first row is examined. If its five header slots are all non-blank after
            ' trimming, the root header is filled and the loop exits. Otherwise the method returns
            ' Nothing instead of XML, and callers have to handle that result.
            For Each R As TextRow In textRows
                If (R.cells(0).Trim <> "" And R.cells(1).Trim <> "" And R.cells(2).Trim <> "" And R.cells(3).Trim <> "" And R.cells(4).Trim <> "") Then
                    DF_OPI.name = StringUtility.nullToEmptyString(R.cells(0).ToString)
                    DF_OPI.type = StringUtility.nullToEmptyString(R.cells(1).ToString)
                    DF_OPI.schemaVersion = StringUtility.nullToEmptyString(R.cells(2).ToString)
                    DF_OPI.CommonHeader = New ClsOPI.DataSetCommonHeader
                    DF_OPI.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(R.cells(3).ToString)
                    DF_OPI.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(R.cells(4).ToString)
                    DF_OPI.DF_OPI_Header = New ClsOPI.DF_OPIDF_OPI_Header
                    Dim isEmptyFund As Boolean = False

                    ' isEmptyFund is true only when exactly one row was passed and slots 5 to 20
                    ' join into an empty string. That is the shape of a header-only sheet.
                    isEmptyFund = (textRows.Length = 1 And (R.cells(5).ToString & R.cells(6).ToString & R.cells(7).ToString & R.cells(8).ToString & R.cells(9).ToString & R.cells(10).ToString & R.cells(11).ToString & R.cells(12).ToString & R.cells(13).ToString & R.cells(14).ToString & R.cells(15).ToString & R.cells(16).ToString & R.cells(17).ToString & R.cells(18).ToString & R.cells(19).ToString & R.cells(20).ToString = ""))
                    If isEmptyFund Then isEmptyRow = True
                    Exit For
                End If
                Return Nothing
            Next
            ' When the content is empty, DF_OPI_Content is never assigned, and the serialized
            ' document holds only the root attributes and its header elements.
            If Not isEmptyRow Then
                Dim currentOpi As String = ""
                Dim currentInvestor As String = ""
                Dim newOpi As String = ""
                Dim newInvestor As String = ""
                ' Each array gets opiCount + 1 slots because the bound is an upper index. A row
                ' adds at most one group, one investor and one fund, so no index can pass
                ' opiCount. Slots that are not used stay Nothing.
                Dim opiCount As Integer = textRows.Length
                Dim DF_OPIContentRecordGroupArray(opiCount) As ClsOPI.DF_OPIContentRecordGroup
                Dim DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(opiCount) As ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
                Dim DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(opiCount) As ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                Dim opiIndex As Integer = 0
                Dim investorIndex As Integer = 0
                Dim fundIndex As Integer = 0
                For Each R As TextRow In textRows
                    newOpi = StringUtility.nullToEmptyString(R.cells(5).ToString)
                    ' The investor key is the id, id type, name and type joined without a
                    ' separator, so a change in any of the four starts a new investor within the
                    ' same role.
                    newInvestor = StringUtility.nullToEmptyString(R.cells(6).ToString) & StringUtility.nullToEmptyString(R.cells(7).ToString) & StringUtility.nullToEmptyString(R.cells(8).ToString) & StringUtility.nullToEmptyString(R.cells(9).ToString)
                    ' Rows are grouped only by runs of consecutive rows. A new role value closes
                    ' the current record group. The same role with a different investor starts a
                    ' new investor inside the group. Otherwise the row becomes another fund of the
                    ' current investor. Roles A, A, B, A give three record groups, not two. This
                    ' condition is true only on the first row.
                    If IsNothing(DF_OPIContentRecordGroupArray(opiIndex)) Then
                        DF_OPIContentRecordGroupArray(opiIndex) = New ClsOPI.DF_OPIContentRecordGroup
                        With DF_OPIContentRecordGroupArray(opiIndex)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(R.cells(5).ToString)
                            ' On the first row, investor slot 0 and fund slot 0 are filled in the
                            ' arrays created before the loop, and those same array objects are
                            ' attached to the group and the investor. Arrays are reference types,
                            ' so when later rows write further slots into them, the group and
                            ' investor built here show those entries too.
                            DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
                            With DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex)
                                .EndInvestorId = StringUtility.nullToEmptyString(R.cells(6).ToString)
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(R.cells(7).ToString)
                                .EndInvestorName = StringUtility.nullToEmptyString(R.cells(8).ToString)
                                .EndInvestorType = StringUtility.nullToEmptyString(R.cells(9).ToString)
                                DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex)
                                    .FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                                    .FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                                    .FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                                    .TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                                    .NetAssetValue = StringUtility.nullToEmptyString(R.cells(16).ToString)
                                    .PercentageOfNavOfForeignInvestment = StringUtility.nullToEmptyString(R.cells(17).ToString)
                                    .PercentageOfNavOfForeignInvestmentPolicy = StringUtility.nullToEmptyString(R.cells(18).ToString)
                                    .Description = StringUtility.nullToEmptyString(R.cells(19).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(R.cells(20).ToString)
                                End With
                                .DataGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                            End With
                            .EndInvestorGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsArray
                        End With
                    Else
                        If (currentOpi <> newOpi) Then
                            ' A new role moves to the next group slot and resets both inner
                            ' indexes. Fresh investor and fund arrays are created so that writes
                            ' for this group cannot change the arrays already attached to the
                            ' previous group.
                            opiIndex = opiIndex + 1
                            investorIndex = 0
                            fundIndex = 0
                            DF_OPIContentRecordGroupArray(opiIndex) = New ClsOPI.DF_OPIContentRecordGroup
                            With DF_OPIContentRecordGroupArray(opiIndex)
                                .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(R.cells(5).ToString)
                                DF_OPIContentRecordGroupEndInvestorGroupDetailsArray = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails(opiCount) {}
                                DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
                                With DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex)
                                    .EndInvestorId = StringUtility.nullToEmptyString(R.cells(6).ToString)
                                    .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(R.cells(7).ToString)
                                    .EndInvestorName = StringUtility.nullToEmptyString(R.cells(8).ToString)
                                    .EndInvestorType = StringUtility.nullToEmptyString(R.cells(9).ToString)
                                    DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(opiCount) {}
                                    DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    With DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex)
                                        .FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                                        .FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                                        .FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                                        .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                                        .FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                                        .TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                                        .NetAssetValue = StringUtility.nullToEmptyString(R.cells(16).ToString)
                                        .PercentageOfNavOfForeignInvestment = StringUtility.nullToEmptyString(R.cells(17).ToString)
                                        .PercentageOfNavOfForeignInvestmentPolicy = StringUtility.nullToEmptyString(R.cells(18).ToString)
                                        .Description = StringUtility.nullToEmptyString(R.cells(19).ToString)
                                        .LineNo = StringUtility.nullToEmptyString(R.cells(20).ToString)
                                    End With
                                    .DataGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                                End With
                                .EndInvestorGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsArray
                            End With
                        Else
                            If (currentInvestor <> newInvestor) Then
                                ' Same role, different investor: the next slot of the current
                                ' group's investor array is used, and a fresh fund array is
                                ' started for the new investor so the previous investor's funds
                                ' stay as they were.
                                investorIndex = investorIndex + 1
                                fundIndex = 0
                                With DF_OPIContentRecordGroupArray(opiIndex)
                                    DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
                                    With DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex)
                                        .EndInvestorId = StringUtility.nullToEmptyString(R.cells(6).ToString)
                                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(R.cells(7).ToString)
                                        .EndInvestorName = StringUtility.nullToEmptyString(R.cells(8).ToString)
                                        .EndInvestorType = StringUtility.nullToEmptyString(R.cells(9).ToString)
                                        DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(opiCount) {}
                                        DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                        With DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex)
                                            .FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                                            .FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                                            .FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                                            .FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                                            .TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                                            .NetAssetValue = StringUtility.nullToEmptyString(R.cells(16).ToString)
                                            .PercentageOfNavOfForeignInvestment = StringUtility.nullToEmptyString(R.cells(17).ToString)
                                            .PercentageOfNavOfForeignInvestmentPolicy = StringUtility.nullToEmptyString(R.cells(18).ToString)
                                            .Description = StringUtility.nullToEmptyString(R.cells(19).ToString)
                                            .LineNo = StringUtility.nullToEmptyString(R.cells(20).ToString)
                                        End With
                                        .DataGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                                    End With
                                    .EndInvestorGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsArray
                                End With
                            Else
                                ' Same role and same investor: the row only adds a fund in the
                                ' next slot of the current fund array, which the current investor
                                ' already references. For example, rows (R1, X, f1), (R1, X, f2),
                                ' (R1, Y, f3), (R2, Y, f4) give group R1 with investor X holding
                                ' f1 and f2 and investor Y holding f3, then group R2 with investor
                                ' Y holding f4.
                                fundIndex = fundIndex + 1
                                With DF_OPIContentRecordGroupArray(opiIndex)
                                    With DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex)
                                        DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                        With DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex)
                                            .FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                                            .FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                                            .FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                                            .FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                                            .TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                                            .NetAssetValue = StringUtility.nullToEmptyString(R.cells(16).ToString)
                                            .PercentageOfNavOfForeignInvestment = StringUtility.nullToEmptyString(R.cells(17).ToString)
                                            .PercentageOfNavOfForeignInvestmentPolicy = StringUtility.nullToEmptyString(R.cells(18).ToString)
                                            .Description = StringUtility.nullToEmptyString(R.cells(19).ToString)
                                            .LineNo = StringUtility.nullToEmptyString(R.cells(20).ToString)
                                        End With
                                        .DataGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                                    End With
                                    .EndInvestorGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsArray
                                End With
                            End If
                        End If
                    End If
                    ' The keys are updated after every row, so each row is compared only with its
                    ' direct predecessor.
                    currentOpi = newOpi
                    currentInvestor = newInvestor
                Next
                ' Compacts the group array. Groups fill the slots from 0 without gaps, so counting
                ' the non-Nothing slots gives the number of groups, and taking slot counter for
                ' each one copies them in order. Four rows in two groups give five slots, a count
                ' of 2 and a two-element result.
                Dim counter As Integer = 0
                For Each item In DF_OPIContentRecordGroupArray
                    If Not IsNothing(item) Then counter = counter + 1
                Next
                Dim validDF_OPIContentRecordGroupArrayArray(counter - 1) As ClsOPI.DF_OPIContentRecordGroup
                counter = 0
                For Each item In DF_OPIContentRecordGroupArray
                    If Not IsNothing(item) Then
                        validDF_OPIContentRecordGroupArrayArray(counter) = DF_OPIContentRecordGroupArray(counter)
                        counter = counter + 1
                    End If
                Next
                DF_OPI.DF_OPI_Content = validDF_OPIContentRecordGroupArrayArray
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' XmlSerializer is built for the runtime type of the root object and writes into a
        ' Utf8StringWriter. The StringBuilder only holds that text before the replacements.
        Dim mySerializer As New System.Xml.Serialization.XmlSerializer(DF_OPI.GetType)
        Dim sb As New System.Text.StringBuilder
        Using sw As New Utf8StringWriter()
            mySerializer.Serialize(sw, DF_OPI)
            sb.Append(sw.ToString())
            ' XmlSerializer adds xsi and xsd namespace declarations to the root element by
            ' default. Both are cut from the text, leaving the data set's own attributes and
            ' elements. The string can be passed to ValidateXML, which parses it with LoadXml.
            Return sb.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function
    ''' <summary>
    ''' Produces the same document shape as GenerateXml but turns every row into its own record
    ''' group with exactly one investor and one fund, without comparing neighbouring rows. Each
    ''' LineNo therefore sits in its own small subtree, so a schema error can be traced to a single
    ''' sheet row. There is no empty-content case here: a single row still produces one group.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String
        Dim DF_OPI As New ClsOPI.DF_OPI
        Try
            For Each R As TextRow In textRows
                ' The header check matches GenerateXml: only the first row is looked at, and an
                ' incomplete header makes the method return Nothing.
                If (R.cells(0).Trim <> "" And R.cells(1).Trim <> "" And R.cells(2).Trim <> "" And R.cells(3).Trim <> "" And R.cells(4).Trim <> "") Then
                    DF_OPI.name = StringUtility.nullToEmptyString(R.cells(0).ToString)
                    DF_OPI.type = StringUtility.nullToEmptyString(R.cells(1).ToString)
                    DF_OPI.schemaVersion = StringUtility.nullToEmptyString(R.cells(2).ToString)
                    DF_OPI.CommonHeader = New ClsOPI.DataSetCommonHeader
                    DF_OPI.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(R.cells(3).ToString)
                    DF_OPI.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(R.cells(4).ToString)
                    DF_OPI.DF_OPI_Header = New ClsOPI.DF_OPIDF_OPI_Header
                    Exit For
                End If
                Return Nothing
            Next
            Dim opiCount As Integer = textRows.Length
            Dim DF_OPIContentRecordGroupArray(opiCount) As ClsOPI.DF_OPIContentRecordGroup
            Dim DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(opiCount) As ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
            Dim DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(opiCount) As ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
            Dim opiIndex As Integer = 0
            Dim investorIndex As Integer = 0
            Dim fundIndex As Integer = 0
            For Each R As TextRow In textRows
                DF_OPIContentRecordGroupArray(opiIndex) = New ClsOPI.DF_OPIContentRecordGroup
                With DF_OPIContentRecordGroupArray(opiIndex)
                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(R.cells(5).ToString)
                    ' investorIndex and fundIndex stay 0 in this method. Each new inner array
                    ' therefore has exactly one slot, and a new pair is created for every row.
                    DF_OPIContentRecordGroupEndInvestorGroupDetailsArray = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails(investorIndex) {}
                    DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetails
                    With DF_OPIContentRecordGroupEndInvestorGroupDetailsArray(investorIndex)
                        .EndInvestorId = StringUtility.nullToEmptyString(R.cells(6).ToString)
                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(R.cells(7).ToString)
                        .EndInvestorName = StringUtility.nullToEmptyString(R.cells(8).ToString)
                        .EndInvestorType = StringUtility.nullToEmptyString(R.cells(9).ToString)
                        DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(fundIndex) {}
                        DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex) = New ClsOPI.DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                        With DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(fundIndex)
                            .FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                            .FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                            .FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                            .FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                            .TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                            .NetAssetValue = StringUtility.nullToEmptyString(R.cells(16).ToString)
                            .PercentageOfNavOfForeignInvestment = StringUtility.nullToEmptyString(R.cells(17).ToString)
                            .PercentageOfNavOfForeignInvestmentPolicy = StringUtility.nullToEmptyString(R.cells(18).ToString)
                            .Description = StringUtility.nullToEmptyString(R.cells(19).ToString)
                            .LineNo = StringUtility.nullToEmptyString(R.cells(20).ToString)
                        End With
                        .DataGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                    End With
                    .EndInvestorGroupInfo = DF_OPIContentRecordGroupEndInvestorGroupDetailsArray
                End With
                ' opiIndex advances once per row, so n rows fill group slots 0 to n-1 of the n + 1
                ' slots. The last slot stays Nothing and is dropped by the compaction below. Three
                ' rows give four slots and three groups.
                opiIndex = opiIndex + 1
            Next
            Dim counter As Integer = 0
            For Each item In DF_OPIContentRecordGroupArray
                If Not IsNothing(item) Then counter = counter + 1
            Next
            Dim validDF_OPIContentRecordGroupArrayArray(counter - 1) As ClsOPI.DF_OPIContentRecordGroup
            counter = 0
            For Each item In DF_OPIContentRecordGroupArray
                If Not IsNothing(item) Then
                    validDF_OPIContentRecordGroupArrayArray(counter) = DF_OPIContentRecordGroupArray(counter)
                    counter = counter + 1
                End If
            Next
            DF_OPI.DF_OPI_Content = validDF_OPIContentRecordGroupArrayArray
        Catch ex As Exception
            Throw ex
        End Try
        Dim mySerializer As New System.Xml.Serialization.XmlSerializer(DF_OPI.GetType)
        Dim sb As New System.Text.StringBuilder
        Using sw As New Utf8StringWriter()
            mySerializer.Serialize(sw, DF_OPI)
            sb.Append(sw.ToString())
            Return sb.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function
    ''' <summary>
    ''' Validates the generated XML string against the schema file in the schema directory whose
    ''' name is Globals.ThisWorkbook.tempDataFileName plus .xsd. Errors are not thrown: each one is
    ''' passed to ValidationEventHandler and ends up in schemaValidationErrors.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        Dim SchemaDirectory As String = SystemConstant.SchemaDirectory().Trim
        ' Adds a trailing backslash when it is missing so the file name lands inside the
        ' directory. A directory named dir becomes dir\ followed by the file name and .xsd.
        If Not SchemaDirectory.EndsWith("\") Then SchemaDirectory = SchemaDirectory + "\"
        xsdPath = SchemaDirectory + Globals.ThisWorkbook.tempDataFileName + ".xsd"
        Using xnr As XmlReader = XmlReader.Create(xsdPath)
            Dim doc As New XmlDocument()
            ' With the resolver set to Nothing, loading the XML string does not fetch external
            ' entities or DTDs.
            doc.XmlResolver = Nothing
            doc.LoadXml(strXML)
            ' The schema is registered for the empty target namespace. The Using block keeps the
            ' reader open until Schemas.Add has read it and closes it afterwards.
            doc.Schemas.Add("", xnr)
            ' Because a handler is supplied, XmlDocument.Validate passes each error and warning to
            ' ValidationEventHandler and continues instead of throwing, so all problems are
            ' collected in one pass.
            doc.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub
    ''' <summary>
    ''' Applies cross-field rules in two phases. First it checks that the five header values are
    ''' present. Then, only if no error exists at that point, it checks the data fields of each row
    ''' against each other. Rows are numbered from SchemaManager.GetStartRow and advanced by one per
    ''' TextRow instead of being taken from slot 20. The numbers therefore match the sheet only when
    ''' rows arrive contiguous from the start row, as GetDataContent returns them.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())
        Dim ProviderRoleAndResponsibilityIndex As Integer
        ProviderRoleAndResponsibilityIndex = SchemaManager.GetStartRow
        Dim ProviderRoleAndResponsibility As String
        Dim EndInvestorId As String
        Dim EndInvestorUniqueIdType As String
        Dim EndInvestorName As String
        Dim EndInvestorType As String
        Dim FundId As String
        Dim FundUniqueIdType As String
        Dim FundName As String
        Dim FundManagementOrBrokerCompany As String
        Dim FundType As String
        Dim TermOfMutualFund As String
        Dim TermOfMutualFundUnit As String

        ProviderRoleAndResponsibility = ""
        EndInvestorId = ""
        EndInvestorUniqueIdType = ""
        EndInvestorName = ""
        EndInvestorType = ""
        FundId = ""
        FundUniqueIdType = ""
        FundName = ""
        FundManagementOrBrokerCompany = ""
        FundType = ""
        TermOfMutualFund = ""
        TermOfMutualFundUnit = ""
        'Check Header Info
        For Each R As TextRow In textRows
            ' Header errors are reported against sheet rows 1 to 5, where RenderTemplate places
            ' the labels. Every row carries the same header values, so the loop stops after the
            ' first row with an error instead of repeating the same messages.
            If StringUtility.nullToEmptyString(R.cells(0).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(R.cells(1).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(R.cells(2).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(R.cells(3).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If
            If StringUtility.nullToEmptyString(R.cells(4).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            If customValidationErrors <> "" Then Exit For
        Next
        'Check Common
        If customValidationErrors = "" Then
            ' The content rules run only when the header produced no error and the shared string
            ' was empty on entry.
            For Each R As TextRow In textRows
                Try
                    ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(R.cells(5).ToString)
                    EndInvestorId = StringUtility.nullToEmptyString(R.cells(6).ToString)
                    EndInvestorUniqueIdType = StringUtility.nullToEmptyString(R.cells(7).ToString)
                    EndInvestorName = StringUtility.nullToEmptyString(R.cells(8).ToString)
                    EndInvestorType = StringUtility.nullToEmptyString(R.cells(9).ToString)
                    FundId = StringUtility.nullToEmptyString(R.cells(10).ToString)
                    FundUniqueIdType = StringUtility.nullToEmptyString(R.cells(11).ToString)
                    FundName = StringUtility.nullToEmptyString(R.cells(12).ToString)
                    FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(R.cells(13).ToString)
                    FundType = StringUtility.nullToEmptyString(R.cells(14).ToString)
                    TermOfMutualFund = StringUtility.nullToEmptyString(R.cells(15).ToString)
                    TermOfMutualFundUnit = StringUtility.nullToEmptyString(R.cells(16).ToString)
                Catch ex As Exception
                End Try


                ' Rows with a blank role code get no content checks but still count toward the row
                ' number. For role 0703600005 with a blank investor id, id type, name and type,
                ' four messages are appended: three from the 0703600004 or 0703600005 rules and
                ' one from the 0703600003 or 0703600005 rule.
                If ProviderRoleAndResponsibility <> "" Then
                    ' Codes are compared as exact strings, so a value that lost its leading zero
                    ' matches none of them and the rule is skipped.
                    If EndInvestorId = "" And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If
                    If EndInvestorUniqueIdType = "" And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If
                    If EndInvestorName = "" And (ProviderRoleAndResponsibility = "0703600004" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If
                    If EndInvestorType = "" And (ProviderRoleAndResponsibility = "0703600003" Or ProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If
                    If FundId = "" And ProviderRoleAndResponsibility = "0703600003" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If
                    If FundUniqueIdType = "" And ProviderRoleAndResponsibility = "0703600003" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If
                    If FundName = "" And ProviderRoleAndResponsibility = "0703600003" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data."
                    End If
                    If FundManagementOrBrokerCompany = "" And (ProviderRoleAndResponsibility = "0703600002" Or ProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003, Fund Management Company Broker Company must have data."
                    End If
                    ' The last three rules depend on fields other than the role. The investor type
                    ' decides whether fund type is required, and the fund type decides whether the
                    ' values in slots 15 and 16 are required.
                    If FundType = "" And EndInvestorType = "0703300001" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If End Investor Type is 0703300001, Fund Type must have data"
                    End If
                    If TermOfMutualFund = "" And FundType = "0703900001" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Fund Type is 0703900001, Term must have data"
                    End If
                    If TermOfMutualFundUnit = "" And FundType = "0703900001" Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & ProviderRoleAndResponsibilityIndex.ToString & SystemConstant.ColumnSeparator & "If Fund Type is 0703900001, TermUnit must have data"
                    End If
                End If

                ' Advanced once per TextRow, whether the role is blank or not. Each message's row
                ' is therefore the row's position in the input plus the start row.
                ProviderRoleAndResponsibilityIndex = ProviderRoleAndResponsibilityIndex + 1
            Next
            'End Check Common
        End If
    End Sub
    ''' <summary>
    ''' Turns one schema validation event into an entry in schemaValidationErrors. The sheet row
    ''' comes from the LineNo attribute on the parent of the failing node when there is one, and
    ''' otherwise from header keywords found in the failing node's XML. Anything thrown along the
    ''' way is caught by the outer handler, and that event then adds no entry.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Dim contentHeaderRow As Integer = 0
        Dim lineNumber As String
        Try
            ' When an XmlDocument is validated, SourceObject is the node that failed. A node whose
            ' parent is not an element, such as an attribute or the root element, gets an empty
            ' parent text.
            Dim exceptionData As XmlSchemaValidationException = CType(e.Exception, XmlSchemaValidationException)
            ' The failing node's own XML is kept both for the error entry and for the keyword
            ' fallback below.
            Dim sourceData As XmlNode = (CType(exceptionData.SourceObject, XmlNode))
            Dim sourceOuterXml As String = sourceData.OuterXml

            Dim parentSourceData As XmlNode = sourceData.ParentNode
            Dim parentSourceOuterXml As String = If(TypeOf parentSourceData Is XmlElement, parentSourceData.OuterXml, "")
            lineNumber = ""
            Dim subLeftBeginLine As String
            Dim completeLineNumber As String
            If parentSourceOuterXml.IndexOf("LineNo") <> 0 Then
                Try
                    ' Cuts the parent's XML from LineNo=" onward, removes that prefix and keeps
                    ' the text before the first ">, so a start tag ending in LineNo="57"> yields
                    ' 57. When LineNo is absent, IndexOf returns -1, Substring throws, and the
                    ' empty catch leaves lineNumber empty.
                    subLeftBeginLine = parentSourceOuterXml.Substring(parentSourceOuterXml.IndexOf("LineNo="""))
                    completeLineNumber = subLeftBeginLine.Replace("LineNo=""", "")
                    lineNumber = completeLineNumber.Substring(0, completeLineNumber.IndexOf(""">"))
                Catch ex As Exception

                End Try
            End If
            ' Fallback for nodes without a LineNo parent. The checks run in order and the first
            ' keyword found wins, giving the header rows 1 to 5 that RenderTemplate labels.
            ' Because NAME is tested first, text containing NAME gives 1 even if it also contains
            ' TYPE. When nothing matches, the row stays empty.
            If lineNumber = "" Then
                If sourceOuterXml.ToUpper.IndexOf("NAME") > -1 Then
                    lineNumber = "1"
                ElseIf sourceOuterXml.ToUpper.IndexOf("TYPE") > -1 Then
                    lineNumber = "2"
                ElseIf sourceOuterXml.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    lineNumber = "3"
                ElseIf sourceOuterXml.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    lineNumber = "4"
                ElseIf sourceOuterXml.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    lineNumber = "5"
                End If
            End If
            ' Appends rather than replaces, so every error of the pass is kept. The entry holds
            ' the row, the validator's message, the failing node's XML and the parent's XML, which
            ' is empty when the parent is not an element.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & lineNumber & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & sourceOuterXml & SystemConstant.ColumnSeparator & parentSourceOuterXml
        Catch ex As Exception

        End Try
    End Sub
End Class
