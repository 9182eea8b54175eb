' Builds the data-entry sheet, reads it back into TextRow arrays, turns those rows into a
' serialized ClsISR.DF_ISR XML string and checks that XML. RenderTemplate writes the header values
' and hidden lookup lists, then adds dropdown validation and captions. GetDataHeader and
' GetDataContent read the same five column B header cells, plus the content rows, into 11-cell
' TextRows. GenerateXml merges adjacent rows with the same Name, Country and Business Sector into
' record groups, while GenerateXml_byValidation makes one group per row. ValidateXML checks a
' string against an .xsd, and ValidationEventHandler and CustomValidateExcelContent append entries
' to two shared error fields that nothing here clears.
Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema
Public Class ISR
    ''' <summary>
    ''' Shared across calls. ValidationEventHandler only appends to it. Each entry is RowSeparator,
    ''' a position, then the message, the node's XML and the parent's XML, joined by
    ''' ColumnSeparator.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Same append-only shared text as schemaValidationErrors. CustomValidateExcelContent fills it
    ''' with RowSeparator, a header row number from 1 to 5, ColumnSeparator and a message.
    ''' </summary>
    Public Shared customValidationErrors As String

    ''' <summary>
    ''' Sizes every TextRow built here. New String(totalColumn + 5) gives an upper bound of 10, so
    ''' each row has 11 cells, indexes 0 to 10: five header values, five content values and the
    ''' sheet row number.
    ''' </summary>
    Public Shared totalColumn As Integer = 5


    ''' <summary>
    ''' Lays out the sheet named by currentSheetName. Header labels go in column A rows 1 to 5 with
    ''' values in column B, lookup lists go in hidden far-right columns, and dropdowns are added to
    ''' data columns B, D and E. Captions go on contentHeaderRow, and rows are re-locked at the end.
    ''' Failures inside the inner Try are reported but the styling that follows still runs; any
    ''' other failure shows a warning and ends the method.
    ''' </summary>
    Public Shared Sub RenderTemplate()

        ' Protection is lifted before any cell is written; the two Lock_Rows calls near the end
        ' apply it again to row ranges.
        WorkbookContentManager.UnLock_All()

        Dim pActiveSheet As String = Globals.ThisWorkbook.currentSheetName

        Dim dataFileName As String = Globals.ThisWorkbook.currentDataFileName
        Dim pSheetIndex As Integer = -1

        ' Lookup lists start at column 50, well to the right of the five data columns. Column 49
        ' is kept for the organisation list, and columns 49 to 52 are hidden at the end.
        Dim startColHeaderIndex As Integer = 50

        Dim startColListIndex As Integer = startColHeaderIndex

        Try
            Dim objBook As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not objBook Is Nothing Then
                Dim activeWorkbook As Microsoft.Office.Interop.Excel.Workbook = objBook

                Dim activeSheets As Microsoft.Office.Interop.Excel.Sheets

                activeSheets = activeWorkbook.Sheets
                ' Every cell access below goes through this index into activeWorkbook.Sheets
                ' rather than through the active sheet object.
                pSheetIndex = WorkbookContentManager.GetSheetIndexByName(objBook, pActiveSheet)

                Dim name As String = ""
                Dim type As String = ""
                Dim schemaVersion As String = ""

                Dim classification_OrganizationId As String() = Nothing
                Dim classification_M_V0225 As String() = Nothing
                Dim classification_M_V0249 As String() = Nothing
                Dim classification_M_V0BSS As String() = Nothing

                ' The fixed values for name, type and schemaVersion are read from the definition
                ' named by dataFileName and written to column B, rows 1 to 3.
                name = SchemaManager.GetAttributeValue(dataFileName, "name", "fixed")
                type = SchemaManager.GetAttributeValue(dataFileName, "type", "fixed")
                schemaVersion = SchemaManager.GetAttributeValue(dataFileName, "schemaVersion", "fixed")

                ' Each call returns the allowed values of one classification; these arrays become
                ' the dropdown sources for columns B, D and E, in that order.
                classification_M_V0225 = SchemaManager.GetClassificationValueList(dataFileName, "M_V0225")
                classification_M_V0249 = SchemaManager.GetClassificationValueList(dataFileName, "M_V0249")
                classification_M_V0BSS = SchemaManager.GetClassificationValueList(dataFileName, "M_V0BSS")

                activeSheets(pSheetIndex).Cells(1, 2) = name
                activeSheets(pSheetIndex).Cells(2, 2) = type
                activeSheets(pSheetIndex).Cells(3, 2) = schemaVersion



                ' The Organization Id value cell is cleared and set to text format (@), so an
                ' identifier typed there is kept exactly as entered, including leading zeros.
                activeSheets(pSheetIndex).Cells(4, 2) = ""
                activeSheets(pSheetIndex).Cells(4, 2).NumberFormat = "@"

                ' Text format must be set before the date string is written; otherwise Excel would
                ' convert the yyyy-MM-dd text into a date serial value.
                activeSheets(pSheetIndex).Cells(5, 2).NumberFormat = "@"

                ' The string is the four-digit year, a hyphen and the month and day as MM-dd,
                ' giving the form yyyy-MM-dd.
                Dim currentDate = DateTimeUtility.LastDayOfMonth(Now())
                activeSheets(pSheetIndex).Cells(5, 2) = currentDate.Year.ToString + "-" + currentDate.ToString("MM-dd")

                Dim idx As Integer
                Try

                    If Not IsNothing(classification_OrganizationId) Then
                        For idx = 0 To classification_OrganizationId.Length - 1
                            activeSheets(pSheetIndex).Cells(idx + 1, startColListIndex - 1) = classification_OrganizationId(idx)
                        Next
                    End If
                    ' Each list fills rows 1 to Length of its own column: M_V0225 in column 50,
                    ' M_V0249 in 51 and M_V0BSS in 52. If an array is Nothing, its Length access
                    ' throws and the inner Catch reports it; the later lists and all three
                    ' dropdowns are then skipped.
                    For idx = 0 To classification_M_V0225.Length - 1
                        activeSheets(pSheetIndex).Cells(idx + 1, startColListIndex) = classification_M_V0225(idx)
                    Next
                    startColListIndex += 1

                    For idx = 0 To classification_M_V0249.Length - 1
                        activeSheets(pSheetIndex).Cells(idx + 1, startColListIndex) = classification_M_V0249(idx)
                    Next
                    startColListIndex += 1

                    For idx = 0 To classification_M_V0BSS.Length - 1
                        activeSheets(pSheetIndex).Cells(idx + 1, startColListIndex) = classification_M_V0BSS(idx)
                    Next

                    ' Resetting to 50 makes the three validation formulas below walk the same
                    ' columns the lists were just written to, in the same order.
                    startColListIndex = startColHeaderIndex

                    Dim validationColumn As Microsoft.Office.Interop.Excel.Range
                    ' Column B (index 2) takes its dropdown from the M_V0225 list in column 50.
                    validationColumn = activeSheets(pSheetIndex).columns(2)
                    ' The existing rule is deleted first because Validation.Add raises an error
                    ' when the range already has validation.
                    validationColumn.Validation.Delete()
                    ' The formula is an absolute range over the list column, from row 1 to the
                    ' list length; a list of 7 values in column letter L gives =$L$1:$L$7.
                    ' xlValidAlertStop rejects any entry that is not in the list.
                    validationColumn.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                    AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                    Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                    Formula1:="=" & "$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$" + (classification_M_V0225.Length).ToString + "")

                    validationColumn.ColumnWidth = 20
                    validationColumn.AutoFit()


                    ' Moves to 51, the M_V0249 list, which feeds column D.
                    startColListIndex += 1

                    validationColumn = activeSheets(pSheetIndex).columns(4)
                    validationColumn.Validation.Delete()
                    validationColumn.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                    AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                    Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                    Formula1:="=" & "$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$" + (classification_M_V0249.Length).ToString + "")

                    validationColumn.ColumnWidth = 20

                    ' Moves to 52, the M_V0BSS list, which feeds column E. startColListIndex stays
                    ' at 52 after this, and that value bounds the hide loop further down.
                    startColListIndex += 1

                    validationColumn = activeSheets(pSheetIndex).columns(5)
                    validationColumn.Validation.Delete()
                    validationColumn.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                    AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                    Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                    Formula1:="=" & "$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColListIndex) + "$" + (classification_M_V0BSS.Length).ToString + "")

                    validationColumn.ColumnWidth = 20

                Catch ex As Exception
                    ' Shows the error and falls through, so the label, caption and locking steps
                    ' below still run.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End Try

                Dim ri As Integer
                ' The whole-column rules just added also cover the header block. This loop removes
                ' validation from rows 1 to 6 of each column it visits, so the header value cells
                ' are not held to the content dropdowns.
                For ri = 0 To 30

                    activeSheets(pSheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(ri) & "1" & ":" & WorkbookContentManager.ColumnIndexToColumnLetter(ri) & "6").Validation.Delete()
                Next


                If Not IsNothing(classification_OrganizationId) Then

                    activeSheets(pSheetIndex).Cells(4, 2).Validation.Delete()
                    activeSheets(pSheetIndex).Cells(4, 2).Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                    AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                    Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                    Formula1:="=" & "$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColHeaderIndex - 1) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColHeaderIndex - 1) + "$" + (classification_OrganizationId.Length).ToString + "")
                End If

                Dim gCellNameLabel As Microsoft.Office.Interop.Excel.Range
                Dim gCellTypeLabel As Microsoft.Office.Interop.Excel.Range
                Dim gCellSchemaVersionLabel As Microsoft.Office.Interop.Excel.Range
                Dim gCellOrganizationIdLabel As Microsoft.Office.Interop.Excel.Range
                Dim gCellDataSetDateLabel As Microsoft.Office.Interop.Excel.Range
                Dim gCellName As Microsoft.Office.Interop.Excel.Range
                Dim gCellType As Microsoft.Office.Interop.Excel.Range
                Dim gCellSchemaVersion As Microsoft.Office.Interop.Excel.Range
                Dim gCellDataSetDate As Microsoft.Office.Interop.Excel.Range
                Dim gCellSchemaH As Microsoft.Office.Interop.Excel.Range
                Dim gCellIssuerIdType As Microsoft.Office.Interop.Excel.Range
                Dim gCellNameH As Microsoft.Office.Interop.Excel.Range
                Dim gCellcountryIdOfIssuer As Microsoft.Office.Interop.Excel.Range
                Dim gCellbusinessSector As Microsoft.Office.Interop.Excel.Range
                Dim idxRowIndex As Integer

                ' Labels sit in column A rows 1 to 5 and values in column B rows 1 to 5.
                ' GetDataHeader, GetDataContent and CustomValidateExcelContent rely on these same
                ' five positions, so any move here has to be matched there.
                gCellNameLabel = activeSheets(pSheetIndex).Cells(1, 1)
                gCellTypeLabel = activeSheets(pSheetIndex).Cells(2, 1)
                gCellSchemaVersionLabel = activeSheets(pSheetIndex).Cells(3, 1)
                gCellOrganizationIdLabel = activeSheets(pSheetIndex).Cells(4, 1)
                gCellDataSetDateLabel = activeSheets(pSheetIndex).Cells(5, 1)
                gCellName = activeSheets(pSheetIndex).Cells(1, 2)
                gCellType = activeSheets(pSheetIndex).Cells(2, 2)
                gCellSchemaVersion = activeSheets(pSheetIndex).Cells(3, 2)
                gCellDataSetDate = activeSheets(pSheetIndex).Cells(5, 2)

                ' Captions go on contentHeaderRow in columns 1 to 5, the same columns
                ' GetDataContent reads each data row from.
                idxRowIndex = Globals.ThisWorkbook.contentHeaderRow

                gCellSchemaH = activeSheets(pSheetIndex).Cells(idxRowIndex, 1)
                gCellIssuerIdType = activeSheets(pSheetIndex).Cells(idxRowIndex, 2)
                gCellNameH = activeSheets(pSheetIndex).Cells(idxRowIndex, 3)
                gCellcountryIdOfIssuer = activeSheets(pSheetIndex).Cells(idxRowIndex, 4)
                gCellbusinessSector = activeSheets(pSheetIndex).Cells(idxRowIndex, 5)

                ' All five labels share the same fill index, border index and left alignment, and
                ' the column B value cells share another pair of indexes; keep them matched when
                ' adding a header field.
                gCellNameLabel.Value = "Name"
                gCellNameLabel.Validation.Delete()
                gCellNameLabel.Interior.ColorIndex = 36
                gCellNameLabel.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellNameLabel.Borders.ColorIndex = 48
                gCellNameLabel.ColumnWidth = 16

                gCellName.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellName.Interior.ColorIndex = 15
                gCellName.Borders.ColorIndex = 2
                gCellName.Validation.Delete()

                gCellTypeLabel.Value = "Type"
                gCellTypeLabel.Validation.Delete()
                gCellTypeLabel.Interior.ColorIndex = 36
                gCellTypeLabel.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellTypeLabel.Borders.ColorIndex = 48

                gCellType.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellType.Validation.Delete()
                gCellType.Interior.ColorIndex = 15
                gCellType.Borders.ColorIndex = 2

                gCellSchemaVersionLabel.Value = "Schema version"
                gCellSchemaVersionLabel.Validation.Delete()
                gCellSchemaVersionLabel.Interior.ColorIndex = 36
                gCellSchemaVersionLabel.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellSchemaVersionLabel.Borders.ColorIndex = 48

                gCellSchemaVersion.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellSchemaVersion.Validation.Delete()
                gCellSchemaVersion.Interior.ColorIndex = 15
                gCellSchemaVersion.Borders.ColorIndex = 2

                gCellOrganizationIdLabel.Value = "Organization Id"
                gCellOrganizationIdLabel.Validation.Delete()
                gCellOrganizationIdLabel.Interior.ColorIndex = 36
                gCellOrganizationIdLabel.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellOrganizationIdLabel.Borders.ColorIndex = 48

                gCellDataSetDateLabel.Value = "Data Set Date"
                gCellDataSetDateLabel.Validation.Delete()
                gCellDataSetDateLabel.Interior.ColorIndex = 36
                gCellDataSetDateLabel.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellDataSetDateLabel.Borders.ColorIndex = 48

                ' The date cell is set to text format again here, so a value rewritten into it
                ' stays a string.
                gCellDataSetDate.NumberFormat = "@"
                gCellDataSetDate.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellDataSetDate.Validation.Delete()

                ' Each of the five content columns is set to text as a whole column, so values
                ' typed into data rows keep their exact characters.
                gCellSchemaH.EntireColumn.NumberFormat = "@"
                ' Each caption passes through StringUtility.MergeString with 25 and 0 before it is
                ' written; all five captions use the same arguments.
                gCellSchemaH.Value = StringUtility.MergeString("Issuer Unique Id/Asset Management Unique Id", 25, 0)
                gCellSchemaH.Validation.Delete()
                gCellSchemaH.Interior.ColorIndex = 36
                gCellSchemaH.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellSchemaH.Borders.ColorIndex = 48

                gCellIssuerIdType.EntireColumn.NumberFormat = "@"
                gCellIssuerIdType.Value = StringUtility.MergeString("Issuer Unique Id Type/Asset Management Unique Id Type", 25, 0)
                gCellIssuerIdType.Validation.Delete()
                gCellIssuerIdType.Interior.ColorIndex = 36
                gCellIssuerIdType.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellIssuerIdType.Borders.ColorIndex = 48

                gCellNameH.EntireColumn.NumberFormat = "@"
                gCellNameH.Value = StringUtility.MergeString("Name", 25, 0)
                gCellNameH.Validation.Delete()
                gCellNameH.Interior.ColorIndex = 36
                gCellNameH.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellNameH.Borders.ColorIndex = 48

                gCellcountryIdOfIssuer.EntireColumn.NumberFormat = "@"
                gCellcountryIdOfIssuer.Value = StringUtility.MergeString("Country Id of Issuer", 25, 0)

                gCellcountryIdOfIssuer.Validation.Delete()
                gCellcountryIdOfIssuer.Interior.ColorIndex = 36
                gCellcountryIdOfIssuer.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellcountryIdOfIssuer.Borders.ColorIndex = 48

                gCellbusinessSector.EntireColumn.NumberFormat = "@"
                gCellbusinessSector.Value = StringUtility.MergeString("Business Sector of Issuer", 25, 0)

                gCellbusinessSector.Validation.Delete()
                gCellbusinessSector.Interior.ColorIndex = 36
                gCellbusinessSector.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                gCellbusinessSector.Borders.ColorIndex = 48

                Dim clms As Integer

                ' With the list index left at 52, this hides columns 49 to 52: the organisation
                ' slot and the three lookup lists. The dropdowns keep reading from the hidden
                ' columns.
                For clms = startColHeaderIndex - 1 To startColListIndex
                    activeSheets(pSheetIndex).Columns(clms).Hidden = True
                Next


                ' Columns 1 to 30 are fitted to their content only after all labels and captions
                ' are in place, so the new text is measured.
                For clms = 1 To 30
                    activeSheets(pSheetIndex).Columns(clms).AutoFit()
                Next

                ' The second range lies inside the first. If contentHeaderRow were 7, the first
                ' call would cover rows 1 to 7 and the second rows 4 to 5, which hold Organization
                ' Id and Data Set Date. The narrower call runs last.
                WorkbookContentManager.Lock_Rows(True, 1, idxRowIndex)
                WorkbookContentManager.Lock_Rows(False, 4, idxRowIndex - 2)

                activeSheets(pSheetIndex).Range("A8:A8").Select()

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the five header values from column B rows 1 to 5 into one TextRow. It returns an empty
    ''' array when all five are blank and a one-element array otherwise; the loop always ends after
    ''' its first pass.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim readBreak As Boolean = False
        Dim textRowArrayList As New ArrayList
        WorkbookContentManager.SetCultureInfo("en-AU")
        While readBreak = False

            ' Each value passes through StringUtility.nullToEmptyString before the blank test
            ' below compares it with an empty string.
            Dim name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            Dim type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            Dim schemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            Dim organizationID As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            Dim DataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' The header counts as absent only when all five values are blank; a single filled
            ' value is enough to return the row.
            If _
                    name = "" And _
                    type = "" And _
                    schemaVersion = "" And _
                    organizationID = "" And _
                    DataSetDate = "" Then

                readBreak = True
            Else
                Dim dataheader = New TextRow()
                ' Cells 5 to 10 are set to empty strings here. GenerateXml treats a single row
                ' whose cells 5 to 10 join to nothing as having no content records.
                dataheader.cells = New String(ISR.totalColumn + 5) {}
                dataheader.cells(0) = name
                dataheader.cells(1) = type
                dataheader.cells(2) = schemaVersion
                dataheader.cells(3) = organizationID
                dataheader.cells(4) = DataSetDate

                dataheader.cells(5) = ""
                dataheader.cells(6) = ""
                dataheader.cells(7) = ""
                dataheader.cells(8) = ""
                dataheader.cells(9) = ""
                dataheader.cells(10) = ""


                ' removeDescription returns the TextRow that gets stored, so its result is
                ' assigned back before the row is added.
                dataheader = dataheader.removeDescription()
                textRowArrayList.Add(dataheader)
                readBreak = True
            End If
        End While

        Dim textRows As TextRow()
        ' ReDim with Count - 1 gives an empty array when nothing was read, because an upper bound
        ' of -1 means zero elements.
        ReDim textRows(textRowArrayList.Count - 1)
        For rowi As Integer = 0 To textRowArrayList.Count - 1
            textRows(rowi) = DirectCast(textRowArrayList(rowi), TextRow)
        Next

        Return textRows
    End Function

    ''' <summary>
    ''' Reads content rows from SchemaManager.GetStartRow downward, one TextRow per sheet row. Each
    ''' row carries the five header values in cells 0 to 4, so any row can supply the header.
    ''' Reading stops at the first row whose columns A to D are all blank, and that row is not
    ''' included.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim OrganizationId As String
        Dim readBreak As Boolean = False

        Dim rowIndex As Integer = SchemaManager.GetStartRow()

        Dim textRowArrayList As New ArrayList
        WorkbookContentManager.SetCultureInfo("en-AU")

        ' The header values are read once, before the loop, and copied into every content row.
        Dim headerName As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
        Dim type As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        Dim schemaVersion As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        OrganizationId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        Dim DataSetDate As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        While readBreak = False

            Dim IssuerOrAssetManagementUniqueId As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(rowIndex, 1).Value)
            Dim IssuerOrAssetManagementUniqueIdType As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(rowIndex, 2).Value)
            Dim Name As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(rowIndex, 3).value)
            Dim CountryIdOfIssuer As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(rowIndex, 4).value)
            Dim BusinessSectorOfIssuer As String = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(rowIndex, 5).value)

            ' Column E is not part of the stop test. A row with only Business Sector filled ends
            ' the scan and is dropped; a row with anything in A to D is read.
            If _
                IssuerOrAssetManagementUniqueId = "" And _
                IssuerOrAssetManagementUniqueIdType = "" And _
                Name = "" And _
                CountryIdOfIssuer = "" Then

                readBreak = True
            Else
                Dim datacontent = New TextRow()
                datacontent.cells = New String(ISR.totalColumn + 5) {}

                datacontent.cells(0) = headerName
                datacontent.cells(1) = type
                datacontent.cells(2) = schemaVersion
                datacontent.cells(3) = OrganizationId
                datacontent.cells(4) = DataSetDate

                datacontent.cells(5) = IssuerOrAssetManagementUniqueId
                datacontent.cells(6) = IssuerOrAssetManagementUniqueIdType
                datacontent.cells(7) = Name
                datacontent.cells(8) = CountryIdOfIssuer
                datacontent.cells(9) = BusinessSectorOfIssuer
                ' The sheet row number is kept as text in cell 10. The XML builders write it as
                ' LineNo, and ValidationEventHandler reads LineNo back to tie a schema error to
                ' that sheet row.
                datacontent.cells(10) = rowIndex.ToString

                datacontent = datacontent.removeDescription()
                textRowArrayList.Add(datacontent)
            End If
            rowIndex = rowIndex + 1
        End While

        Dim textRows As TextRow()
        ReDim textRows(textRowArrayList.Count - 1)
        For rowi As Integer = 0 To textRowArrayList.Count - 1
            textRows(rowi) = DirectCast(textRowArrayList(rowi), TextRow)
        Next

        Return textRows
    End Function

    ''' <summary>
    ''' Builds a ClsISR.DF_ISR from the rows and returns its serialized XML. The header comes from
    ''' the first row only, and if any of that row's cells 0 to 4 is blank after trimming, the
    ''' method returns Nothing. Adjacent rows with the same Name, Country and Business Sector are
    ''' merged into one content record group with one identifier detail per row.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String
        Dim df_isr As New BelviRex.ClsISR.DF_ISR
        Dim isEmpty As Boolean = False

        Try
            ' The body always leaves after the first row, either through Exit For or through
            ' Return Nothing, so later rows are never checked for header values. With no rows at
            ' all, the header fields stay unset and the content becomes an empty array.
            For Each row As TextRow In textRows
                If row.cells(0).Trim <> "" And _
                        row.cells(1).Trim <> "" And _
                        row.cells(2).Trim <> "" And _
                        row.cells(3).Trim <> "" And _
                        row.cells(4).Trim <> "" Then
                    df_isr.name = StringUtility.nullToEmptyString(row.cells(0).ToString)
                    df_isr.type = StringUtility.nullToEmptyString(row.cells(1).ToString)
                    df_isr.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString)
                    df_isr.CommonHeader = New BelviRex.ClsISR.DataSetCommonHeader
                    df_isr.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString)
                    df_isr.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString)
                    df_isr.DF_ISR_Header = New BelviRex.ClsISR.DF_ISRDF_ISR_Header

                    ' A single row whose cells 5 to 10 join to an empty string, such as the row
                    ' built by GetDataHeader, sets isEmpty. The XML is then produced with the
                    ' header only, and DF_ISR_Content is left unassigned.
                    If textRows.Length = 1 And _
                            (row.cells(5).ToString + _
                            row.cells(6).ToString + _
                            row.cells(7).ToString + _
                            row.cells(8).ToString + _
                            row.cells(9).ToString + _
                            row.cells(10).ToString) = "" Then
                        isEmpty = True
                    End If

                    Exit For
                Else
                    Return Nothing
                End If
            Next

            If Not isEmpty Then

                Dim lineno As String = ""
                Dim LastLineNo As String = ""
                Dim nextLineNo As String = ""
                Dim nextCurrentNo As String = ""

                Dim rowcount As Integer = textRows.Length
                ' Both arrays have an upper bound of rowcount, one slot more than there are rows,
                ' so there is room even if every row opens its own group; slots that are not
                ' filled stay Nothing.
                Dim IssuerIdentificationGroupInfo(rowcount) As ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails
                Dim DF_ISRContentRecordGroup(rowcount) As ClsISR.DF_ISRContentRecordGroup

                Dim rowrowrow As Integer = 0
                Dim rowrecordgroup As Integer = 0

                For Each row As TextRow In textRows
                    ' nextCurrentNo joins the identifier and its type. nextLineNo joins Name,
                    ' Country and Business Sector and is the key that decides whether a row opens
                    ' a new group.
                    nextCurrentNo = StringUtility.nullToEmptyString(row.cells(5).ToString) & _
                       StringUtility.nullToEmptyString(row.cells(6).ToString)

                    nextLineNo = StringUtility.nullToEmptyString(row.cells(7).ToString) & _
                                StringUtility.nullToEmptyString(row.cells(8).ToString) & _
                                StringUtility.nullToEmptyString(row.cells(9).ToString)

                    ' Both trackers start empty, so the first row opens group 0 with the detail
                    ' array allocated above.
                    If LastLineNo = "" And _
                            lineno = "" Then

                        DF_ISRContentRecordGroup(rowrowrow) = New BelviRex.ClsISR.DF_ISRContentRecordGroup
                        With DF_ISRContentRecordGroup(rowrowrow)
                            IssuerIdentificationGroupInfo(rowrecordgroup) = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails
                            With IssuerIdentificationGroupInfo(rowrecordgroup)
                                .IssuerOrAssetManagementUniqueId = StringUtility.nullToEmptyString(row.cells(5).ToString)
                                .IssuerOrAssetManagementUniqueIdType = StringUtility.nullToEmptyString(row.cells(6).ToString)
                                .LineNo = StringUtility.nullToEmptyString(row.cells(10).ToString)

                            End With
                            .IssuerIdentificationGroupInfo = IssuerIdentificationGroupInfo

                            .Name = StringUtility.nullToEmptyString(row.cells(7).ToString)
                            .CountryIdOfIssuer = StringUtility.nullToEmptyString(row.cells(8).ToString)
                            .BusinessSectorOfIssuer = StringUtility.nullToEmptyString(row.cells(9).ToString)
                        End With

                    Else
                        ' The key is compared only with the previous row, so rows with the same
                        ' key are merged only when they are adjacent. Rows keyed X, X, Y give
                        ' group 0 with two details and group 1 with one; rows keyed X, Y, X give
                        ' three groups.
                        If lineno <> nextLineNo Then
                            rowrowrow = rowrowrow + 1
                            rowrecordgroup = 0

                            DF_ISRContentRecordGroup(rowrowrow) = New BelviRex.ClsISR.DF_ISRContentRecordGroup
                            With DF_ISRContentRecordGroup(rowrowrow)
                                ' A new detail array is allocated for each group, so the details
                                ' already written stay in the previous group's array.
                                IssuerIdentificationGroupInfo = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails(rowcount) {}
                                IssuerIdentificationGroupInfo(rowrecordgroup) = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails
                                With IssuerIdentificationGroupInfo(rowrecordgroup)
                                    .IssuerOrAssetManagementUniqueId = StringUtility.nullToEmptyString(row.cells(5).ToString)
                                    .IssuerOrAssetManagementUniqueIdType = StringUtility.nullToEmptyString(row.cells(6).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(10).ToString)

                                End With
                                .IssuerIdentificationGroupInfo = IssuerIdentificationGroupInfo
                                .Name = StringUtility.nullToEmptyString(row.cells(7).ToString)
                                .CountryIdOfIssuer = StringUtility.nullToEmptyString(row.cells(8).ToString)
                                .BusinessSectorOfIssuer = StringUtility.nullToEmptyString(row.cells(9).ToString)
                            End With

                        Else
                            ' The key matches the previous row, so the next slot of the current
                            ' group's detail array is filled and the array is assigned to the
                            ' group again.
                            rowrecordgroup = rowrecordgroup + 1


                            With DF_ISRContentRecordGroup(rowrowrow)
                                IssuerIdentificationGroupInfo(rowrecordgroup) = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails
                                With IssuerIdentificationGroupInfo(rowrecordgroup)
                                    .IssuerOrAssetManagementUniqueId = StringUtility.nullToEmptyString(row.cells(5).ToString)
                                    .IssuerOrAssetManagementUniqueIdType = StringUtility.nullToEmptyString(row.cells(6).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(10).ToString)

                                End With
                                .IssuerIdentificationGroupInfo = IssuerIdentificationGroupInfo
                            End With

                        End If
                    End If

                    ' Both trackers are updated only after the row is placed, so the next row is
                    ' compared with this one.
                    lineno = nextLineNo
                    LastLineNo = nextCurrentNo

                Next


                ' The filled groups are indexes 0 to rowrowrow with no gaps. Counting the
                ' non-Nothing entries therefore gives the group count, and the copy below can read
                ' by the same running index.
                Dim recordgroupIndex As Integer = 0
                For Each arecordgroup As ClsISR.DF_ISRContentRecordGroup In DF_ISRContentRecordGroup
                    If Not IsNothing(arecordgroup) Then
                        recordgroupIndex = recordgroupIndex + 1
                    End If
                Next

                Dim textRows2(recordgroupIndex - 1) As ClsISR.DF_ISRContentRecordGroup
                recordgroupIndex = 0

                For Each arecordgroup As ClsISR.DF_ISRContentRecordGroup In DF_ISRContentRecordGroup
                    If Not IsNothing(arecordgroup) Then
                        textRows2(recordgroupIndex) = DF_ISRContentRecordGroup(recordgroupIndex)
                        recordgroupIndex = recordgroupIndex + 1
                    End If
                Next

                ' Only the compacted array is assigned, so the trailing Nothing slots do not reach
                ' the serializer.
                df_isr.DF_ISR_Content = textRows2

            End If

        Catch ex As Exception
            Throw ex
        End Try

        'start to parse the record to xml format
        Dim sr2 As XmlSerializer = New XmlSerializer(df_isr.GetType)
        Dim s2 As New System.Text.StringBuilder
        ' The serializer writes DF_ISR into a Utf8StringWriter, and the xsi and xsd namespace
        ' declarations are then removed from the text by plain string replacement.
        Using Wr2 = New Utf8StringWriter
            sr2.Serialize(Wr2, df_isr)
            s2.Append(Wr2.ToString)
            ' The replacement matches the exact attribute text and leaves the space that preceded
            ' each declaration in place.
            Dim xmlstr = s2.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")

            Return xmlstr
        End Using

    End Function

    ''' <summary>
    ''' Builds the same DF_ISR as GenerateXml, but with one content record group per row and no
    ''' merging, so every identifier keeps its own group and LineNo. The header rule is the same:
    ''' only the first row is checked, and a blank header cell returns Nothing. There is no shortcut
    ''' for a header-only row.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String
        Dim df_isr As New BelviRex.ClsISR.DF_ISR

        Try
            For Each row As TextRow In textRows
                If row.cells(0).Trim <> "" And _
                        row.cells(1).Trim <> "" And _
                        row.cells(2).Trim <> "" And _
                        row.cells(3).Trim <> "" And _
                        row.cells(4).Trim <> "" Then
                    df_isr.name = StringUtility.nullToEmptyString(row.cells(0).ToString)
                    df_isr.type = StringUtility.nullToEmptyString(row.cells(1).ToString)
                    df_isr.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString)
                    df_isr.CommonHeader = New BelviRex.ClsISR.DataSetCommonHeader
                    df_isr.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString)
                    df_isr.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString)
                    df_isr.DF_ISR_Header = New BelviRex.ClsISR.DF_ISRDF_ISR_Header

                    Exit For
                Else
                    Return Nothing
                End If
            Next

            Dim rowcount As Integer = textRows.Length
            Dim DF_ISRContentRecordGroup(rowcount) As ClsISR.DF_ISRContentRecordGroup
            Dim IssuerIdentificationGroupInfo(rowcount) As ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails

            Dim rowrowrow As Integer = 0
            Dim rowrecordgroup As Integer = 0
            ' Each row fills slot rowrowrow, which counts up from 0, so group order follows row
            ' order.
            For Each row As TextRow In textRows
                DF_ISRContentRecordGroup(rowrowrow) = New BelviRex.ClsISR.DF_ISRContentRecordGroup
                With DF_ISRContentRecordGroup(rowrowrow)

                    ' A fresh detail array is allocated for each row and rowrecordgroup never
                    ' leaves 0, so each group holds exactly one detail, at index 0.
                    IssuerIdentificationGroupInfo = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails(rowcount) {}
                    IssuerIdentificationGroupInfo(rowrecordgroup) = New BelviRex.ClsISR.DF_ISRContentRecordGroupIssuerIdentificationGroupDetails
                    With IssuerIdentificationGroupInfo(rowrecordgroup)
                        .IssuerOrAssetManagementUniqueId = StringUtility.nullToEmptyString(row.cells(5).ToString)
                        .IssuerOrAssetManagementUniqueIdType = StringUtility.nullToEmptyString(row.cells(6).ToString)
                        .LineNo = StringUtility.nullToEmptyString(row.cells(10).ToString)
                    End With
                    .IssuerIdentificationGroupInfo = IssuerIdentificationGroupInfo

                    .Name = StringUtility.nullToEmptyString(row.cells(7).ToString)
                    .CountryIdOfIssuer = StringUtility.nullToEmptyString(row.cells(8).ToString)
                    .BusinessSectorOfIssuer = StringUtility.nullToEmptyString(row.cells(9).ToString)

                End With
                rowrowrow = rowrowrow + 1
            Next

            df_isr.DF_ISR_Content = DF_ISRContentRecordGroup
        Catch ex As Exception
            Throw ex
        End Try

        'start to parse the record to xml format
        Dim sr2 As XmlSerializer = New XmlSerializer(df_isr.GetType)
        Dim s2 As New System.Text.StringBuilder
        ' The serialization and namespace stripping are the same as in GenerateXml.
        Using Wr2 = New Utf8StringWriter
            sr2.Serialize(Wr2, df_isr)
            s2.Append(Wr2.ToString)
            Dim xmlstr = s2.ToString.Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")

            Return xmlstr
        End Using

    End Function

    ''' <summary>
    ''' Loads strXML into an XmlDocument and validates it against the schema file. Each error is
    ''' passed to ValidationEventHandler, which appends it to schemaValidationErrors; because a
    ''' handler is supplied, validation errors are collected rather than thrown.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        Dim schemaDirectory As String = SystemConstant.SchemaDirectory().Trim
        ' A backslash is added only when missing, so the file name joins correctly whether or not
        ' SchemaDirectory already ends with one.
        If Not schemaDirectory.EndsWith("\") Then
            schemaDirectory = schemaDirectory + "\"
        End If
        ' The xsdPath argument is overwritten here. The schema file is always SchemaDirectory plus
        ' tempDataFileName plus .xsd, so the value passed in does not choose the schema.
        xsdPath = schemaDirectory + Globals.ThisWorkbook.tempDataFileName + ".xsd"
        Using xmlReader As XmlReader = XmlReader.Create(xsdPath)
            Dim xmlDocument As New XmlDocument

            xmlDocument.LoadXml(strXML)
            ' The schema is added after the XML is loaded and before Validate runs, because
            ' Validate checks against the schemas present at that moment.
            xmlDocument.Schemas.Add("", xmlReader)
            xmlDocument.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub

    ''' <summary>
    ''' Checks cells 0 to 4 of each row for blanks and appends one entry per blank cell. The loop
    ''' stops after the first row that leaves customValidationErrors non-empty. Because the field is
    ''' not cleared here, text already in it from an earlier call also stops the loop after the
    ''' first row.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())

        For Each row As TextRow In textRows

            ' The numbers written are the sheet rows of the header values in column B as laid out
            ' by RenderTemplate: 1 Name, 2 Type, 3 Schema version, 4 Organization Id and 5 Data
            ' Set Date.
            If StringUtility.nullToEmptyString(row.cells(0).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString & SystemConstant.ColumnSeparator & _
                                    "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(row.cells(1).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString & SystemConstant.ColumnSeparator & _
                                    "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(row.cells(2).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString & SystemConstant.ColumnSeparator & _
                                    "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(row.cells(3).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString & SystemConstant.ColumnSeparator & _
                                    "Must have Header OraganizationId"
            End If
            If StringUtility.nullToEmptyString(row.cells(4).ToString) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString & SystemConstant.ColumnSeparator & _
                                    "Must have Header Data Set Date"
            End If

            If customValidationErrors <> "" Then
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns one schema validation event into one entry in schemaValidationErrors. The position is
    ''' the parent element's LineNo when present, which is the sheet row GetDataContent recorded.
    ''' Otherwise it is a header row number chosen from the failing node's XML.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        ' Errors whose source is not an XML node throw inside this block and are not recorded.
        Try
            Dim ex As XmlSchemaValidationException = DirectCast(e.Exception, XmlSchemaValidationException)
            Dim currentNode As XmlNode = ex.SourceObject
            Dim currentNodeInnerText As String = currentNode.OuterXml
            Dim parentNode As XmlNode = currentNode.ParentNode
            ' This stays empty when the parent is not an element, for example the document node,
            ' and the LineNo search below then finds nothing.
            Dim parentNodeInnerText As String = ""
            If TypeOf parentNode Is XmlElement Then parentNodeInnerText = parentNode.OuterXml
            Dim sPosition As String = ""

            ' When the parent has no LineNo, IndexOf returns -1 and this test passes. The
            ' Substring call below then throws, and the empty inner Catch leaves sPosition empty
            ' so the header fallback runs.
            If parentNodeInnerText.IndexOf("LineNo") <> 0 Then
                Dim str1 As String
                Dim str2 As String
                Dim str3 As String
                Try
                    ' If the parent's XML contains LineNo="12">, the text after LineNo=" is cut at
                    ' the first quote followed by >, giving 12. This works only when LineNo is the
                    ' last attribute before the tag closes.
                    str1 = parentNodeInnerText.Substring(parentNodeInnerText.IndexOf("LineNo="""))
                    str2 = str1.Replace("LineNo=""", "")
                    str3 = str2.Substring(0, str2.IndexOf(""">"))
                    sPosition = str3
                Catch ex1 As Exception

                End Try
            End If


            ' The tests run in this order and the first match wins. Any node whose XML contains
            ' NAME, such as a Name element, gets 1 before TYPE is checked, and a node that matches
            ' none of them keeps an empty position.
            If sPosition = "" Then
                If currentNodeInnerText.ToUpper.IndexOf("NAME") > -1 Then
                    sPosition = "1"
                ElseIf currentNodeInnerText.ToUpper.IndexOf("TYPE") > -1 Then
                    sPosition = "2"
                ElseIf currentNodeInnerText.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    sPosition = "3"
                ElseIf currentNodeInnerText.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    sPosition = "4"
                ElseIf currentNodeInnerText.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    sPosition = "5"
                End If
            End If

            ' The entry is appended rather than assigned, so errors from several events and
            ' several runs pile up in order.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & sPosition & SystemConstant.ColumnSeparator & _
                                e.Message & SystemConstant.ColumnSeparator & _
                                currentNodeInnerText & SystemConstant.ColumnSeparator & _
                                parentNodeInnerText
        Catch ex2 As Exception

        End Try
    End Sub


End Class
