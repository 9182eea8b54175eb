' Builds an Excel entry sheet for one XML data-set schema, reads it back into rows, turns those
' rows into XML and validates the result. RenderTemplate writes five header values in column B and
' a 19-column label row. It also stores classification lists in hidden columns from index 50 and
' binds list validation on data columns to them. GetDataHeader and GetDataContent read the sheet
' into TextRow arrays of 25 cells: 0-4 header values, 5-23 the 19 data columns, 24 the sheet row
' number. GenerateXml and GenerateXml_byValidation map those rows onto the ClsMPI object tree and
' serialize it, and ValidateXML and CustomValidateExcelContent append row-tagged messages to two
' shared string fields that nothing in this class clears.
Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' All members are Shared, so the class keeps no per-instance state, and the two error fields act
''' as accumulators shared by every caller in the process.
''' </summary>
Public Class MPI

    ''' <summary>
    ''' ValidationEventHandler appends one entry per schema error: RowSeparator, row number, then
    ''' message, child markup and parent markup, each after a ColumnSeparator. The field starts as
    ''' Nothing, which VB string comparisons treat like an empty string.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' CustomValidateExcelContent appends to this in the form RowSeparator, row, ColumnSeparator,
    ''' message. That method tests whether this field is empty to decide whether to run its content
    ''' rules, so text left from an earlier run changes what a later run checks.
    ''' </summary>
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Number of data columns on the sheet, 1 to 19. Rows are sized with ReDim cells(totalColumn +
    ''' 5), an upper bound of 24, which gives 25 cells: five header values, 19 data values and the
    ''' source row number.
    ''' </summary>
    Public Shared totalColumn As Integer = 19


    ''' <summary>
    ''' Builds the entry template on the sheet named by ThisWorkbook.currentSheetName. The order is:
    ''' unlock, write header values and lookup lists, bind list validation, clear validation from
    ''' rows 1-6, label and format cells, hide the list columns, autofit, relock and select A8. A
    ''' failure while loading lists only shows a message, and the method goes on to format the
    ''' sheet. Any other failure shows a warning and ends the method.
    ''' </summary>
    Public Shared Sub RenderTemplate()

        ' The sheet is unlocked first because every later step writes values or formats, and the
        ' method relocks rows with Lock_Rows near its end.
        WorkbookContentManager.UnLock_All()

        ' Both names come from ThisWorkbook; the data file name selects the schema from which the
        ' header values and classification lists are read.
        Dim currentSheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim currentDataFileName As String = Globals.ThisWorkbook.currentDataFileName

        ' Stays -1 only if the try block fails before the name lookup; afterwards it is the sheet
        ' index used for every Cells and Columns access below.
        Dim startRowShemaIndex As Integer = -1

        ' Lookup lists are written from this column index rightwards, past the 19 data columns and
        ' the 29 columns autofitted at the end, and are hidden once the template is built.
        Dim startContentHeaderIndex As Integer = 50
        ' Moves right one column per list while the lists are written, then is reset to 50 so the
        ' validation binding walks the same columns in the same order.
        Dim currentRenderColumnIndex As Integer = startContentHeaderIndex
        Try
            Dim activeWorkbook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not activeWorkbook Is Nothing Then
                Dim activeSheets As Excel.Sheets = activeWorkbook.Sheets

                startRowShemaIndex = WorkbookContentManager.GetSheetIndexByName(activeWorkbook, currentSheetName)

                ' The same en-AU call is made in GetDataHeader and GetDataContent before they
                ' read, so writing and reading run under one culture setting.
                WorkbookContentManager.SetCultureInfo("en-AU")

                Dim schemaName As String = ""
                Dim schemaType As String = ""
                Dim schemaVersion As String = ""
                Dim fundManagerClassificationValueList As String()
                Dim providerRoleClassificationValueList As String()
                Dim mfgEndinvestorHoldingFirmClassificationValueList As String()
                Dim OraganizationIdentifiersIDTypeClassificationValueList As String()
                Dim primaryAssetClassClassificationValueList As String()
                Dim transferAgentFirmClassificationValueList As String()
                Dim fundCapClassificationValueList As String()
                Dim countryISOClassificationValueList As String()
                Dim investmentStyleClassificationValueList As String()

                ' The three header values come from the schema of currentDataFileName and go into
                ' column B of rows 1 to 3, which GetDataHeader and GetDataContent later read back
                ' as cells 0 to 2.
                schemaName = SchemaManager.GetAttributeValue(currentDataFileName, "name", "fixed")
                schemaType = SchemaManager.GetAttributeValue(currentDataFileName, "type", "fixed")
                schemaVersion = SchemaManager.GetAttributeValue(currentDataFileName, "schemaVersion", "fixed")

                ' Any failure in reading or writing a list is caught by the handler below, and the
                ' method then continues with header formatting, so a partial set of lists and
                ' validations can be left on the sheet.
                Try
                    providerRoleClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0PRR")
                    mfgEndinvestorHoldingFirmClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0225")
                    transferAgentFirmClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0EIT")
                    OraganizationIdentifiersIDTypeClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0225")
                    primaryAssetClassClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0AST")
                    fundCapClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "O_V0SIT")
                    countryISOClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0053")
                    investmentStyleClassificationValueList = SchemaManager.GetClassificationValueList(currentDataFileName, "M_V0ITT")

                    ' Column B of rows 1 to 5 holds the header values. Row 4 is cleared here, and
                    ' because GenerateXml returns Nothing and CustomValidateExcelContent reports
                    ' an error when that value is blank, it has to be filled in before export.
                    activeSheets.Item(startRowShemaIndex).Cells(1, 2) = schemaName
                    activeSheets.Item(startRowShemaIndex).Cells(2, 2) = schemaType
                    activeSheets.Item(startRowShemaIndex).Cells(3, 2) = schemaVersion
                    activeSheets.Item(startRowShemaIndex).Cells(4, 2) = ""
                    ' Text format is applied to B4 and B5 before their values are set, so Excel
                    ' keeps them as typed strings rather than converting them to numbers or dates.
                    ' The date in B5 must stay as yyyy-MM-dd text for CustomValidateExcelContent
                    ' to strip the dashes and parse it.
                    activeSheets.Item(startRowShemaIndex).Cells(4, 2).NumberFormat = "@"
                    activeSheets.Item(startRowShemaIndex).Cells(5, 2).NumberFormat = "@"
                    ' Defaults the data set date to the last day of the current month, written as
                    ' the four-digit year, a dash and the MM-dd part, which gives a yyyy-MM-dd
                    ' string.
                    Dim lastDay As Date = DateTimeUtility.LastDayOfMonth(Now())
                    activeSheets.Item(startRowShemaIndex).Cells(5, 2) = lastDay.Year.ToString & "-" & lastDay.ToString("MM-dd")

                    If Not IsNothing(fundManagerClassificationValueList) Then
                        For i As Integer = 0 To fundManagerClassificationValueList.Length - 1
                            activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex - 1) = fundManagerClassificationValueList(i)
                        Next
                    End If

                    ' Each list goes in its own column, with values running down rows 1 to n. This
                    ' order sets the columns: provider role at 50, then 51 to 57 for the following
                    ' seven lists. The binding step below must walk them in the same order.
                    For i As Integer = 0 To providerRoleClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = providerRoleClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To mfgEndinvestorHoldingFirmClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = mfgEndinvestorHoldingFirmClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To transferAgentFirmClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = transferAgentFirmClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To OraganizationIdentifiersIDTypeClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = OraganizationIdentifiersIDTypeClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To primaryAssetClassClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = primaryAssetClassClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To fundCapClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = fundCapClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To countryISOClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = countryISOClassificationValueList(i)
                    Next
                    currentRenderColumnIndex += 1
                    For i As Integer = 0 To investmentStyleClassificationValueList.Length - 1
                        activeSheets.Item(startRowShemaIndex).Cells(i + 1, currentRenderColumnIndex) = investmentStyleClassificationValueList(i)
                    Next

                    ' Back to column 50 so each binding below points at the list written for it
                    ' above. The pairs are: sheet column 1 uses 50, 3 uses 51, 5 uses 52, 7 uses
                    ' 53, 10 uses 54, 12 uses 55, 13 uses 56 and 14 uses 57.
                    currentRenderColumnIndex = startContentHeaderIndex

                    ' Validation is applied to whole columns, so every data row gets the dropdown;
                    ' the loop after this try block clears it again from rows 1 to 6.
                    Dim activeColumn As Excel.Range = activeSheets.Item(startRowShemaIndex).columns(1)
                    activeColumn.Validation.Delete()
                    ' Type 3 equals XlDVType.xlValidateList, and Formula1 names the list range in
                    ' absolute form. For example, a provider role list with six values gives rows
                    ' 1 to 6 of column 50. Delete runs first because Add raises an error on a
                    ' range that already has validation.
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & providerRoleClassificationValueList.Length.ToString & "")
                    ' The width is set to 20 and then AutoFit resizes column 1 to its content. The
                    ' other bound columns keep width 20 until the AutoFit loop near the end
                    ' resizes columns 1 to 29.
                    activeColumn.ColumnWidth = 20
                    activeColumn.AutoFit()
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(3)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & mfgEndinvestorHoldingFirmClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(5)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & transferAgentFirmClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(7)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & OraganizationIdentifiersIDTypeClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(10)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & primaryAssetClassClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(12)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & fundCapClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(13)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & countryISOClassificationValueList.Length.ToString & "")
                    activeColumn.ColumnWidth = 20
                    currentRenderColumnIndex += 1

                    activeColumn = activeSheets.Item(startRowShemaIndex).columns(14)
                    activeColumn.Validation.Delete()
                    activeColumn.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(currentRenderColumnIndex) & "$" & investmentStyleClassificationValueList.Length.ToString & "")
                    ' No increment follows this last binding, so after a full run the index stays
                    ' at 57, the upper bound of the column-hiding loop further down.
                    activeColumn.ColumnWidth = 20

                Catch ex As Exception
                    ' This handler covers only the list and binding stage and shows the message
                    ' with an exclamation icon; nothing is rethrown, so labelling and formatting
                    ' below still run.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End Try

                'reset apply header
                For i As Integer = 0 To 30
                    ' Removes data validation from rows 1 to 6 for column indexes 0 to 30. The
                    ' column-wide list validation just added to columns 1, 3, 5, 7, 10, 12, 13 and
                    ' 14 also covers these rows, so after this step the dropdowns remain only
                    ' below row 6, and the header labels and values carry no list checks.
                    activeSheets.Item(startRowShemaIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(i) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(i) & "6").Validation.Delete()
                Next

                If Not IsNothing(fundManagerClassificationValueList) Then
                    activeSheets.Item(startRowShemaIndex).Cells(4, 2).Validation.Delete()
                    activeSheets.Item(startRowShemaIndex).Cells(4, 2).Validation.Add(Type:=Excel.XlDVType.xlValidateList, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(startContentHeaderIndex - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(startContentHeaderIndex - 1) & "$" & fundManagerClassificationValueList.Length.ToString & "")
                End If


                Dim targetCell As Excel.Range

                ' Rows 1 to 5 of column A hold labels and column B holds the matching values. The
                ' two groups are formatted below with different fill and border color indexes.
                targetCell = activeSheets.Item(startRowShemaIndex).Cells(1, 1)
                Dim targetCellBC As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(2, 1)
                Dim targetCellBD As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(3, 1)
                Dim targetCellBE As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(4, 1)
                Dim targetCellBF As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(5, 1)
                Dim targetCellBG As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(1, 2)
                Dim targetCellBH As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(2, 2)
                Dim targetCellBI As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(3, 2)
                Dim targetCellBK As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(5, 2)

                ' Row that holds the 19 data column labels; data is read from
                ' SchemaManager.GetStartRow downward. Each variable below is bound to one column
                ' from 1 to 19, and the label text written later is what marks that column on the
                ' sheet.
                Dim tempContentHeaderRow As Integer = Globals.ThisWorkbook.contentHeaderRow
                Dim LEI As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 1)
                Dim FundManagerAssetClassificationSystem As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 2)
                Dim FundManagerAssetClassificationCode As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 3)
                Dim PrimarySideManagerLEI As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 4)
                Dim PrimarySideAssetManagerName As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 5)
                Dim PrimarySideManagerLocalID As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 6)
                Dim ShortAssetManagerCode As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 7)
                Dim FundManagerName As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 8)
                Dim FundLEI As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 9)
                Dim LocalFundID As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 10)
                Dim LocalFundName As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 11)
                Dim FundShareClassLEI As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 12)
                Dim LocalClassID As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 13)
                Dim TransferAgentsFirmID As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 14)
                Dim OrganizationIdentifiersIDType As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 15)
                Dim OrganizationIdentifiersID As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 16)
                Dim OrganizationNameLatin1 As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 17)
                Dim PrimaryAssetClass As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 18)
                Dim PrimaryAssetPortfolioHoldingsDate As Excel.Range = activeSheets.Item(startRowShemaIndex).Cells(tempContentHeaderRow, 19)


                targetCell.Value = "Name"
                targetCell.Validation.Delete()
                targetCell.Interior.ColorIndex = 36
                targetCell.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft


                targetCell.Borders.ColorIndex = 48
                ' Setting the width through A1 sets the width of all of column A, which is also
                ' data column 1; the AutoFit loop at the end resizes it again.
                targetCell.ColumnWidth = 16

                targetCellBG.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBG.Interior.ColorIndex = 15
                targetCellBG.Borders.ColorIndex = 2
                targetCellBG.Validation.Delete()

                targetCellBC.Value = "Type"

                targetCellBC.Validation.Delete()
                targetCellBC.Interior.ColorIndex = 36
                targetCellBC.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBC.Borders.ColorIndex = 48

                targetCellBH.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBH.Validation.Delete()
                targetCellBH.Interior.ColorIndex = 15
                targetCellBH.Borders.ColorIndex = 2

                targetCellBD.Value = "Schema version"
                targetCellBD.Validation.Delete()
                targetCellBD.Interior.ColorIndex = 36
                targetCellBD.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBD.Borders.ColorIndex = 48

                targetCellBI.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBI.Validation.Delete()
                targetCellBI.Interior.ColorIndex = 15
                targetCellBI.Borders.ColorIndex = 2

                ' Only the label in A4 is formatted here. B4 keeps whatever the user types into
                ' the cell cleared earlier and, like B5, gets no fill or border color.
                targetCellBE.Value = "Organization Id"
                targetCellBE.Validation.Delete()
                targetCellBE.Interior.ColorIndex = 36
                targetCellBE.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBE.Borders.ColorIndex = 48

                targetCellBF.Value = "Data Set Date"
                targetCellBF.Validation.Delete()
                targetCellBF.Interior.ColorIndex = 36
                targetCellBF.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBF.Borders.ColorIndex = 48


                ' B5 keeps text format and loses any validation, like the other value cells, so
                ' the dashed date string survives until CustomValidateExcelContent reads it.
                targetCellBK.NumberFormat = "@"
                targetCellBK.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                targetCellBK.Validation.Delete()


                ' Text format on the whole column, repeated for all 19 columns, keeps codes, ids
                ' and dates exactly as typed. Without it Excel would turn a code such as
                ' 0703600004 into the number 703600004, and the string comparisons in
                ' CustomValidateExcelContent would no longer match.
                LEI.EntireColumn.NumberFormat = "@"

                ' Labels pass through StringUtility.MergeString with 25 and 0 before being
                ' written. The label order across columns 1 to 19 must match the cells(5) to
                ' cells(23) order that GenerateXml maps onto the XML fields, with column 1 feeding
                ' ProviderRoleAndResponsibility.
                LEI.Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                LEI.Validation.Delete()

                LEI.Interior.ColorIndex = 36
                LEI.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                LEI.Borders.ColorIndex = 48


                FundManagerAssetClassificationSystem.EntireColumn.NumberFormat = "@"
                ' Column 2 becomes cells(6), mapped to EndInvestorId. It is also the first part of
                ' the cells 6 to 9 key by which GenerateXml groups end investor details.
                FundManagerAssetClassificationSystem.Value = StringUtility.MergeString("End Investor Id", 25, 0)
                FundManagerAssetClassificationSystem.Validation.Delete()


                FundManagerAssetClassificationSystem.Interior.ColorIndex = 36
                FundManagerAssetClassificationSystem.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                FundManagerAssetClassificationSystem.Borders.ColorIndex = 48


                FundManagerAssetClassificationCode.EntireColumn.NumberFormat = "@"

                FundManagerAssetClassificationCode.Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                FundManagerAssetClassificationCode.Validation.Delete()


                FundManagerAssetClassificationCode.Interior.ColorIndex = 36
                FundManagerAssetClassificationCode.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                FundManagerAssetClassificationCode.Borders.ColorIndex = 48

                PrimarySideManagerLEI.EntireColumn.NumberFormat = "@"

                PrimarySideManagerLEI.Value = StringUtility.MergeString("End Investor Name", 25, 0)
                PrimarySideManagerLEI.Validation.Delete()


                PrimarySideManagerLEI.Interior.ColorIndex = 36
                PrimarySideManagerLEI.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                PrimarySideManagerLEI.Borders.ColorIndex = 48


                PrimarySideAssetManagerName.EntireColumn.NumberFormat = "@"

                ' Column 5 is the last of the end investor columns, 2 to 5. Together they form the
                ' second-level grouping key, and this column gets its dropdown from list column
                ' 52.
                PrimarySideAssetManagerName.Value = StringUtility.MergeString("End Investor Type", 25, 0)
                PrimarySideAssetManagerName.Validation.Delete()


                PrimarySideAssetManagerName.Interior.ColorIndex = 36
                PrimarySideAssetManagerName.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                PrimarySideAssetManagerName.Borders.ColorIndex = 48


                PrimarySideManagerLocalID.EntireColumn.NumberFormat = "@"

                ' Column 6 is the first of the per-item fields, cells(10) to cells(23), that
                ' GenerateXml writes to each data item. Columns 1 to 5 are group-level and
                ' end-investor-level values.
                PrimarySideManagerLocalID.Value = StringUtility.MergeString("Fund Id", 25, 0)
                PrimarySideManagerLocalID.Validation.Delete()


                PrimarySideManagerLocalID.Interior.ColorIndex = 36
                PrimarySideManagerLocalID.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                PrimarySideManagerLocalID.Borders.ColorIndex = 48


                ShortAssetManagerCode.EntireColumn.NumberFormat = "@"

                ShortAssetManagerCode.Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                ShortAssetManagerCode.Validation.Delete()

                ShortAssetManagerCode.Interior.ColorIndex = 36
                ShortAssetManagerCode.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                ShortAssetManagerCode.Borders.ColorIndex = 48

                FundManagerName.EntireColumn.NumberFormat = "@"


                FundManagerName.Value = StringUtility.MergeString("Fund Name", 25, 0)
                FundManagerName.Validation.Delete()


                FundManagerName.Interior.ColorIndex = 36
                FundManagerName.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                FundManagerName.Borders.ColorIndex = 48


                FundLEI.EntireColumn.NumberFormat = "@"

                FundLEI.Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                FundLEI.Validation.Delete()

                FundLEI.Interior.ColorIndex = 36
                FundLEI.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                FundLEI.Borders.ColorIndex = 48

                LocalFundID.EntireColumn.NumberFormat = "@"

                ' Column 10, Asset Type, is read into cells(14) and gets its dropdown from list
                ' column 54. When it holds code 0703200001, CustomValidateExcelContent requires
                ' columns 11 and 12.
                LocalFundID.Value = StringUtility.MergeString("Asset Type", 25, 0)
                LocalFundID.Validation.Delete()

                LocalFundID.Interior.ColorIndex = 36
                LocalFundID.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                LocalFundID.Borders.ColorIndex = 48


                LocalFundName.EntireColumn.NumberFormat = "@"

                LocalFundName.Value = StringUtility.MergeString("Securities Code", 25, 0)
                LocalFundName.Validation.Delete()

                LocalFundName.Interior.ColorIndex = 36
                LocalFundName.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                LocalFundName.Borders.ColorIndex = 48

                FundShareClassLEI.EntireColumn.NumberFormat = "@"

                FundShareClassLEI.Value = StringUtility.MergeString("Securities Identification Type", 25, 0)
                FundShareClassLEI.Validation.Delete()


                FundShareClassLEI.Interior.ColorIndex = 36
                FundShareClassLEI.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                FundShareClassLEI.Borders.ColorIndex = 48


                LocalClassID.EntireColumn.NumberFormat = "@"

                LocalClassID.Value = StringUtility.MergeString("Currency Id", 25, 0)
                LocalClassID.Validation.Delete()


                LocalClassID.Interior.ColorIndex = 36
                LocalClassID.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                LocalClassID.Borders.ColorIndex = 48

                TransferAgentsFirmID.EntireColumn.NumberFormat = "@"

                ' Column 14 becomes cells(18) and takes its dropdown from list column 57, the last
                ' bound list.
                TransferAgentsFirmID.Value = StringUtility.MergeString("Transaction Type", 25, 0)
                TransferAgentsFirmID.Validation.Delete()


                TransferAgentsFirmID.Interior.ColorIndex = 36
                TransferAgentsFirmID.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                TransferAgentsFirmID.Borders.ColorIndex = 48

                OrganizationIdentifiersIDType.EntireColumn.NumberFormat = "@"

                ' Trade Date in column 15 becomes cells(19). Its dashes are stripped so it can be
                ' compared as an integer with the data set date in B5.
                OrganizationIdentifiersIDType.Value = StringUtility.MergeString("Trade Date", 25, 0)
                OrganizationIdentifiersIDType.Validation.Delete()

                OrganizationIdentifiersIDType.Interior.ColorIndex = 36
                OrganizationIdentifiersIDType.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                OrganizationIdentifiersIDType.Borders.ColorIndex = 48


                OrganizationIdentifiersID.EntireColumn.NumberFormat = "@"

                ' Value Date in column 16 becomes cells(20) and is compared with the trade date of
                ' the same row.
                OrganizationIdentifiersID.Value = StringUtility.MergeString("Value Date", 25, 0)
                OrganizationIdentifiersID.Validation.Delete()


                OrganizationIdentifiersID.Interior.ColorIndex = 36
                OrganizationIdentifiersID.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                OrganizationIdentifiersID.Borders.ColorIndex = 48


                OrganizationNameLatin1.EntireColumn.NumberFormat = "@"

                OrganizationNameLatin1.Value = StringUtility.MergeString("Yield to Maturity", 25, 0)
                OrganizationNameLatin1.Validation.Delete()

                OrganizationNameLatin1.Interior.ColorIndex = 36
                OrganizationNameLatin1.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                OrganizationNameLatin1.Borders.ColorIndex = 48


                PrimaryAssetClass.EntireColumn.NumberFormat = "@"

                PrimaryAssetClass.Value = StringUtility.MergeString("Original Currency Cost Value", 25, 0)
                PrimaryAssetClass.Validation.Delete()


                PrimaryAssetClass.Interior.ColorIndex = 36
                PrimaryAssetClass.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                PrimaryAssetClass.Borders.ColorIndex = 48

                PrimaryAssetPortfolioHoldingsDate.EntireColumn.NumberFormat = "@"

                ' Column 19 is the last column GetDataContent reads. A row with only this column
                ' filled still counts as data and is exported.
                PrimaryAssetPortfolioHoldingsDate.Value = StringUtility.MergeString("Description", 25, 0)
                PrimaryAssetPortfolioHoldingsDate.Validation.Delete()


                PrimaryAssetPortfolioHoldingsDate.Interior.ColorIndex = 36
                PrimaryAssetPortfolioHoldingsDate.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                PrimaryAssetPortfolioHoldingsDate.Borders.ColorIndex = 48


                ' Hides columns 49 through the last list column (57 after a full run), so the
                ' lists are out of sight but still feed the list validation formulas; Excel
                ' accepts hidden cells as a validation source.
                For i As Integer = startContentHeaderIndex - 1 To currentRenderColumnIndex
                    activeSheets.Item(startRowShemaIndex).Columns(i).Hidden = True
                Next
                ' AutoFit runs only after all labels and values are written, because it fits each
                ' column to the content present at the moment of the call.
                For i As Integer = 1 To 29
                    activeSheets.Item(startRowShemaIndex).Columns(i).AutoFit()
                Next


                ' Lock_Rows is called twice: first with True over rows 1 to the header row, then
                ' with False over rows 4 to two rows above the header row. The second range lies
                ' inside the first, so the later call decides the setting for that span, which
                ' includes the organization id and data set date rows.
                WorkbookContentManager.Lock_Rows(True, 1, tempContentHeaderRow)
                WorkbookContentManager.Lock_Rows(False, 4, tempContentHeaderRow - 2)

                ' Selecting A8 is the last step, after locking, so the active cell ends in column
                ' A below the header rows.
                activeSheets.Item(startRowShemaIndex).Range("A8:A8").Select()

            End If
        Catch ex As Exception
            ' Outer handler: any failure outside the list stage ends the method after a warning
            ' box, which can leave the sheet unlocked and partly formatted.
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the five header values from column B, rows 1 to 5. It returns an empty array when all
    ''' five are blank, or otherwise a one-element array whose cells 5 to 24 are empty strings. The
    ''' While loop runs at most once, because both branches set isStopFound. The empty content cells
    ''' let GenerateXml recognise a header-only export.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim isStopFound As Boolean = False
        ' Rows are collected in an untyped ArrayList and copied into a TextRow array at the end.
        Dim aList As New ArrayList()
        WorkbookContentManager.SetCultureInfo("en-AU")

        While Not isStopFound

            Dim tempCellSchemaNameValue As String
            Dim tempCellSchemaTypeValue As String
            Dim tempCellSchemaVersionValue As String
            Dim tempCellSchemaDataSetDateValue As String
            Dim tempCellSchemaOrganizationIdValue As String

            tempCellSchemaNameValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)

            tempCellSchemaTypeValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            tempCellSchemaVersionValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            tempCellSchemaOrganizationIdValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            tempCellSchemaDataSetDateValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' Stops only when all five values are blank. A single filled value, such as a typed
            ' organization id, is enough to return a row, and GenerateXml then decides whether the
            ' header is complete.
            If (tempCellSchemaNameValue = "" And tempCellSchemaTypeValue = "" And tempCellSchemaVersionValue = "" And tempCellSchemaOrganizationIdValue = "" And tempCellSchemaDataSetDateValue = "") Then
                isStopFound = True
            End If

            If isStopFound = False Then
                Dim txtC As New TextRow
                ' ReDim to totalColumn + 5, that is 24, gives cells 0 to 24, the same shape
                ' GetDataContent builds, so GenerateXml can index rows from either method alike.
                ReDim txtC.cells(MPI.totalColumn + 5)

                txtC.cells(0) = tempCellSchemaNameValue
                txtC.cells(1) = tempCellSchemaTypeValue
                txtC.cells(2) = tempCellSchemaVersionValue
                txtC.cells(3) = tempCellSchemaOrganizationIdValue
                txtC.cells(4) = tempCellSchemaDataSetDateValue
                txtC.cells(5) = ""
                txtC.cells(6) = ""
                txtC.cells(7) = ""
                txtC.cells(8) = ""
                txtC.cells(9) = ""
                txtC.cells(10) = ""
                txtC.cells(11) = ""
                txtC.cells(12) = ""
                txtC.cells(13) = ""
                txtC.cells(14) = ""
                txtC.cells(15) = ""
                txtC.cells(16) = ""
                txtC.cells(17) = ""
                txtC.cells(18) = ""
                txtC.cells(19) = ""
                txtC.cells(20) = ""
                txtC.cells(21) = ""
                txtC.cells(22) = ""
                txtC.cells(23) = ""
                txtC.cells(24) = ""

                ' The stored row is the result of removeDescription, as in GetDataContent, so both
                ' readers pass rows through the same step.
                txtC = txtC.removeDescription()
                aList.Add(txtC)
                isStopFound = True
            End If

        End While

        ' With no rows, aList.Count - 1 is -1, and VB creates a zero-length array, so callers
        ' receive an empty array rather than Nothing.
        Dim rtnTextRows(aList.Count - 1) As TextRow
        For i As Integer = 0 To aList.Count - 1
            rtnTextRows(i) = aList(i)
        Next
        Return rtnTextRows
    End Function

    ''' <summary>
    ''' Reads data rows from SchemaManager.GetStartRow downward, one TextRow per sheet row, and
    ''' stops at the first row whose 19 data columns are all blank; rows after that gap are not
    ''' read. Each row repeats the header values in cells 0 to 4 and stores its own sheet row number
    ''' in cell 24. Example: start row 8, data in rows 8 and 9, row 10 blank, gives two rows with
    ''' cell 24 set to "8" and "9".
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim isStopFound As Boolean = False
        ' CustomValidateExcelContent starts from the same value, so the row numbers it reports
        ' line up with the ones stored in cell 24 here.
        Dim startRowIndex As Integer = SchemaManager.GetStartRow()

        Dim aList As New ArrayList()

        WorkbookContentManager.SetCultureInfo("en-AU")

        Dim tempCellSchemaNameValue As String
        Dim tempCellSchemaTypeValue As String
        Dim tempCellSchemaVersionValue As String
        Dim tempCellSchemaDataSetDateValue As String
        Dim tempCellSchemaOrganizationIdValue As String


        ' Header values are read once before the loop and copied into every data row, so each row
        ' can later be mapped and validated on its own.
        tempCellSchemaNameValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)

        tempCellSchemaTypeValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        tempCellSchemaVersionValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        tempCellSchemaOrganizationIdValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        tempCellSchemaDataSetDateValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)


        While Not isStopFound

            Dim tempCellContentLEIValue As String
            Dim tempCellContentFundManagerAssetClassificationSystemValue As String
            Dim tempCellContentFundManagerAssetClassificationCodeValue As String
            Dim tempCellContentPrimarySideManagerLEIValue As String
            Dim tempCellContentPrimarySideAssetManagerNameValue As String
            Dim tempCellContentPrimarySideManagerLocalIDValue As String
            Dim tempCellContentShortAssetManagerCodeValue As String
            Dim tempCellContentFundManagerNameValue As String
            Dim tempCellContentFundLEIValue As String
            Dim tempCellContentLocalFundIDValue As String
            Dim tempCellContentLocalFundNameValue As String
            Dim tempCellContentFundShareClassLEIValue As String
            Dim tempCellContentLocalClassIDValue As String
            Dim tempCellContentTransferAgentsFirmIDValue As String
            Dim tempCellContentOrganizationIdentifiersIDTypeValue As String
            Dim tempCellContentOrganizationIdentifiersIDValue As String
            Dim tempCellContentOrganizationNameLatin1Value As String
            Dim tempCellContentPrimaryAssetClassValue As String
            Dim tempCellContentPrimaryAssetPortfolioHoldingsDateValue As String

            tempCellContentLEIValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(startRowIndex, 1).Value)


            tempCellContentFundManagerAssetClassificationSystemValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(startRowIndex, 2).Value)
            tempCellContentFundManagerAssetClassificationCodeValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(startRowIndex, 3).value)

            tempCellContentPrimarySideManagerLEIValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 4).value)
            tempCellContentPrimarySideAssetManagerNameValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 5).value)

            tempCellContentPrimarySideManagerLocalIDValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 6).value)
            tempCellContentShortAssetManagerCodeValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 7).value)
            tempCellContentFundManagerNameValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 8).value)
            tempCellContentFundLEIValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 9).value)
            tempCellContentLocalFundIDValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 10).value)
            tempCellContentLocalFundNameValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 11).value)
            tempCellContentFundShareClassLEIValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 12).value)
            tempCellContentLocalClassIDValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 13).value)
            tempCellContentTransferAgentsFirmIDValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 14).value)
            tempCellContentOrganizationIdentifiersIDTypeValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 15).value)
            tempCellContentOrganizationIdentifiersIDValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 16).value)
            tempCellContentOrganizationNameLatin1Value = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 17).value)
            tempCellContentPrimaryAssetClassValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 18).value)
            tempCellContentPrimaryAssetPortfolioHoldingsDateValue = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(startRowIndex, 19).value)
            ' A row counts as blank only when all 19 columns are empty; one non-empty cell
            ' anywhere in columns 1 to 19 keeps the loop going.
            If (tempCellContentLEIValue = "" And _
                        tempCellContentFundManagerAssetClassificationSystemValue = "" And _
                        tempCellContentFundManagerAssetClassificationCodeValue = "" And _
                        tempCellContentPrimarySideManagerLEIValue = "" And _
                        tempCellContentPrimarySideAssetManagerNameValue = "" And _
                        tempCellContentLEIValue = "" And _
                        tempCellContentPrimarySideManagerLocalIDValue = "" And _
                        tempCellContentShortAssetManagerCodeValue = "" And _
                        tempCellContentFundManagerNameValue = "" And _
                        tempCellContentFundLEIValue = "" And _
                        tempCellContentLocalFundIDValue = "" And _
                        tempCellContentLocalFundNameValue = "" And _
                        tempCellContentFundShareClassLEIValue = "" And _
                        tempCellContentLocalClassIDValue = "" And _
                        tempCellContentTransferAgentsFirmIDValue = "" And _
                        tempCellContentOrganizationIdentifiersIDTypeValue = "" And _
                        tempCellContentOrganizationIdentifiersIDValue = "" And _
                        tempCellContentOrganizationNameLatin1Value = "" And _
                        tempCellContentPrimaryAssetClassValue = "" And _
                        tempCellContentPrimaryAssetPortfolioHoldingsDateValue = "") Then
                isStopFound = True
            End If

            If isStopFound = False Then
                Dim txtC As New TextRow
                ' Same 25-cell shape as in GetDataHeader, with cells 5 to 23 taken from sheet
                ' columns 1 to 19 in order.
                ReDim txtC.cells(MPI.totalColumn + 5)

                txtC.cells(0) = tempCellSchemaNameValue
                txtC.cells(1) = tempCellSchemaTypeValue
                txtC.cells(2) = tempCellSchemaVersionValue
                txtC.cells(3) = tempCellSchemaOrganizationIdValue
                txtC.cells(4) = tempCellSchemaDataSetDateValue


                txtC.cells(5) = tempCellContentLEIValue
                txtC.cells(6) = tempCellContentFundManagerAssetClassificationSystemValue
                txtC.cells(7) = tempCellContentFundManagerAssetClassificationCodeValue
                txtC.cells(8) = tempCellContentPrimarySideManagerLEIValue
                txtC.cells(9) = tempCellContentPrimarySideAssetManagerNameValue
                txtC.cells(10) = tempCellContentPrimarySideManagerLocalIDValue
                txtC.cells(11) = tempCellContentShortAssetManagerCodeValue
                txtC.cells(12) = tempCellContentFundManagerNameValue
                txtC.cells(13) = tempCellContentFundLEIValue
                txtC.cells(14) = tempCellContentLocalFundIDValue
                txtC.cells(15) = tempCellContentLocalFundNameValue
                txtC.cells(16) = tempCellContentFundShareClassLEIValue
                txtC.cells(17) = tempCellContentLocalClassIDValue
                txtC.cells(18) = tempCellContentTransferAgentsFirmIDValue
                txtC.cells(19) = tempCellContentOrganizationIdentifiersIDTypeValue
                txtC.cells(20) = tempCellContentOrganizationIdentifiersIDValue
                txtC.cells(21) = tempCellContentOrganizationNameLatin1Value
                txtC.cells(22) = tempCellContentPrimaryAssetClassValue
                txtC.cells(23) = tempCellContentPrimaryAssetPortfolioHoldingsDateValue

                ' Sheet row number as text. GenerateXml writes it to LineNo, and
                ' ValidationEventHandler reads LineNo back out of the XML to report schema errors
                ' against this row.
                txtC.cells(24) = startRowIndex.ToString

                txtC = txtC.removeDescription()
                aList.Add(txtC)

            End If
            ' Incremented for every visited row, including the blank one that ends the loop, so
            ' cell 24 always equals the sheet row the values came from.
            startRowIndex += 1
        End While

        Dim rtnTextRows(aList.Count - 1) As TextRow
        For i As Integer = 0 To aList.Count - 1
            rtnTextRows(i) = aList(i)
        Next

        Return rtnTextRows

    End Function

    ''' <summary>
    ''' Maps TextRows onto a ClsMPI.DF_MPI tree and returns it serialized as XML. The first row must
    ''' have all five header cells non-blank, or the method returns Nothing. Content rows are
    ''' grouped on three levels by comparing each row with the one before it: a change in cell 5
    ''' opens a new content record group, a change in cells 6 to 9 opens a new end investor detail
    ''' inside it, and every row adds one data item. Only adjacent rows merge, so equal keys
    ''' separated by another key land in separate groups.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String
        ' Set only for a single header-only row; when it is True, DF_MPI_Content is left
        ' unassigned.
        Dim containCustomGroup As Boolean = False

        Dim DF_MPI As New ClsMPI.DF_MPI

        Try
            ' Only the first row is examined: the loop either copies the header and exits or
            ' returns Nothing, since every row GetDataContent builds repeats the same header. An
            ' empty array skips the loop and leaves the header fields unset.
            For Each txtRows As TextRow In textRows
                If (txtRows.cells(0).Trim() <> "" And _
                    txtRows.cells(1).Trim() <> "" And txtRows.cells(2).Trim() <> "" And _
                    txtRows.cells(3).Trim() <> "" And txtRows.cells(4).Trim() <> "") Then

                    DF_MPI.name = StringUtility.nullToEmptyString(txtRows.cells(0).ToString())
                    DF_MPI.type = StringUtility.nullToEmptyString(txtRows.cells(1).ToString())
                    DF_MPI.schemaVersion = StringUtility.nullToEmptyString(txtRows.cells(2).ToString())

                    ' CommonHeader and DF_MPI_Header are created fresh; DF_MPI_Header is given no
                    ' values from the rows.
                    DF_MPI.CommonHeader = New ClsMPI.DataSetCommonHeader
                    DF_MPI.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(txtRows.cells(3).ToString())
                    DF_MPI.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(txtRows.cells(4).ToString())

                    DF_MPI.DF_MPI_Header = New ClsMPI.DF_MPIDF_MPI_Header
                    ' A single row whose cells 5 to 24 concatenate to an empty string, as in the
                    ' row GetDataHeader builds, sets containCustomGroup. The content section is
                    ' then skipped and only the header is serialized. Rows from GetDataContent
                    ' carry a row number in cell 24, which makes the concatenation non-empty.
                    If (textRows.Length = 1 And _
                        (txtRows.cells(5).ToString() + _
                                            txtRows.cells(6).ToString() + _
                                            txtRows.cells(7).ToString() + _
                                            txtRows.cells(8).ToString() + _
                                            txtRows.cells(9).ToString() + _
                                            txtRows.cells(10).ToString() + _
                                            txtRows.cells(11).ToString() + _
                                            txtRows.cells(12).ToString() + _
                                            txtRows.cells(13).ToString() + _
                                            txtRows.cells(14).ToString() + _
                                            txtRows.cells(15).ToString() + _
                                            txtRows.cells(16).ToString() + _
                                            txtRows.cells(17).ToString() + _
                                            txtRows.cells(18).ToString() + _
                                            txtRows.cells(19).ToString() + _
                                            txtRows.cells(20).ToString() + _
                                            txtRows.cells(21).ToString() + _
                                            txtRows.cells(22).ToString() + _
                                            txtRows.cells(23).ToString() + _
                                            txtRows.cells(24).ToString()) = "") Then
                        containCustomGroup = True
                    End If
                    Exit For
                Else
                    Return Nothing
                End If
            Next

            If Not containCustomGroup Then
                Dim tmpEndInvestorGroupKey As String = ""
                Dim tmpFundGroupKey As String = ""
                Dim tmpEndInvestorId As String = ""
                Dim tmpFundId As String = ""

                ' Each working array is declared with upper bound totalCount, so it has totalCount
                ' + 1 slots. That is enough even if every row opens its own group, detail or item,
                ' and unused slots stay Nothing.
                Dim totalCount As Integer = textRows.Length()
                Dim tmpContentRecordGroup(totalCount) As ClsMPI.DF_MPIContentRecordGroup
                Dim tmpContentRecordGroupEndInvestorGroupDetails(totalCount) As ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
                Dim tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalCount) As ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

                Dim tmpContentRecordGroupCounter As Integer = 0
                Dim tmpContentRecordGroupEndInvestorGroupDetailsCounter As Integer = 0
                Dim tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter As Integer = 0
                ' Rows are handled in input order, which for GetDataContent output is sheet order;
                ' the grouping below depends on that order.
                For Each txtRows As TextRow In textRows

                    ' Each row has two grouping keys: cell 5 alone, and cells 6 to 9 joined
                    ' together. For example, cells 6 to 9 holding "X", "A", "N" and "T" give the
                    ' key "XANT".
                    tmpEndInvestorId = StringUtility.nullToEmptyString(txtRows.cells(5).ToString())
                    tmpFundId = StringUtility.nullToEmptyString(txtRows.cells(6).ToString()) & _
                                            StringUtility.nullToEmptyString(txtRows.cells(7).ToString()) & _
                                            StringUtility.nullToEmptyString(txtRows.cells(8).ToString()) & _
                                            StringUtility.nullToEmptyString(txtRows.cells(9).ToString())


                    ' On the first row no group exists yet, so this branch opens the first
                    ' group at counters 0, 0, 0.
                    If IsNothing(tmpContentRecordGroup(0)) Then

                        tmpContentRecordGroup(tmpContentRecordGroupCounter) = New ClsMPI.DF_MPIContentRecordGroup
                        With tmpContentRecordGroup(tmpContentRecordGroupCounter)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(txtRows.cells(5).ToString())

                            tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
                            With tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter)
                                .EndInvestorId = StringUtility.nullToEmptyString(txtRows.cells(6).ToString())
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(7).ToString())
                                .EndInvestorName = StringUtility.nullToEmptyString(txtRows.cells(8).ToString())
                                .EndInvestorType = StringUtility.nullToEmptyString(txtRows.cells(9).ToString())
                                tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                With tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                    .FundId = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())
                                    .AssetType = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                                    .SecuritiesCode = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())
                                    .CurrencyId = StringUtility.nullToEmptyString(txtRows.cells(17).ToString())
                                    .TransactionType = StringUtility.nullToEmptyString(txtRows.cells(18).ToString())
                                    .TradeDate = StringUtility.nullToEmptyString(txtRows.cells(19).ToString())
                                    .ValueDate = StringUtility.nullToEmptyString(txtRows.cells(20).ToString())
                                    .YieldToMaturity = StringUtility.nullToEmptyString(txtRows.cells(21).ToString())
                                    .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(txtRows.cells(22).ToString())
                                    .Description = StringUtility.nullToEmptyString(txtRows.cells(23).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(txtRows.cells(24).ToString())
                                End With
                                ' Each level's property is assigned again whenever an item is
                                ' added, so it is set from the working array as it stands after
                                ' that row.
                                .DataGroupInfo = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                            End With
                            .EndInvestorGroupInfo = tmpContentRecordGroupEndInvestorGroupDetails
                        End With


                    Else
                        ' Cell 5 differs from the previous row, so the code moves to a new group
                        ' slot and resets both inner counters to 0.
                        If tmpEndInvestorGroupKey <> tmpEndInvestorId Then
                            tmpContentRecordGroupCounter = tmpContentRecordGroupCounter + 1
                            tmpContentRecordGroupEndInvestorGroupDetailsCounter = 0
                            tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = 0
                            tmpContentRecordGroup(tmpContentRecordGroupCounter) = New ClsMPI.DF_MPIContentRecordGroup
                            With tmpContentRecordGroup(tmpContentRecordGroupCounter)
                                .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(txtRows.cells(5).ToString())

                                ' A fresh array is allocated here, so the new group's details and
                                ' items are written into different arrays from the ones already
                                ' assigned to the previous group.
                                tmpContentRecordGroupEndInvestorGroupDetails = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails(totalCount) {}
                                tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
                                With tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter)
                                    .EndInvestorId = StringUtility.nullToEmptyString(txtRows.cells(6).ToString())
                                    .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(7).ToString())
                                    .EndInvestorName = StringUtility.nullToEmptyString(txtRows.cells(8).ToString())
                                    .EndInvestorType = StringUtility.nullToEmptyString(txtRows.cells(9).ToString())

                                    tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalCount) {}
                                    tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    With tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                        .FundId = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                                        .FundUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                                        .FundName = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                                        .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())
                                        .AssetType = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                                        .SecuritiesCode = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                                        .SecuritiesIdentificationType = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())
                                        .CurrencyId = StringUtility.nullToEmptyString(txtRows.cells(17).ToString())
                                        .TransactionType = StringUtility.nullToEmptyString(txtRows.cells(18).ToString())
                                        .TradeDate = StringUtility.nullToEmptyString(txtRows.cells(19).ToString())
                                        .ValueDate = StringUtility.nullToEmptyString(txtRows.cells(20).ToString())
                                        .YieldToMaturity = StringUtility.nullToEmptyString(txtRows.cells(21).ToString())
                                        .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(txtRows.cells(22).ToString())
                                        .Description = StringUtility.nullToEmptyString(txtRows.cells(23).ToString())
                                        .LineNo = StringUtility.nullToEmptyString(txtRows.cells(24).ToString())

                                    End With
                                    .DataGroupInfo = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                End With
                                .EndInvestorGroupInfo = tmpContentRecordGroupEndInvestorGroupDetails
                            End With
                        Else
                            ' Same cell 5 but a different cells 6 to 9 key: the next end investor
                            ' detail is added to the current group's detail array, and a fresh
                            ' item array starts at index 0 for it.
                            If tmpFundGroupKey <> tmpFundId Then
                                tmpContentRecordGroupEndInvestorGroupDetailsCounter = tmpContentRecordGroupEndInvestorGroupDetailsCounter + 1
                                tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = 0

                                With tmpContentRecordGroup(tmpContentRecordGroupCounter)

                                    tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
                                    With tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter)
                                        .EndInvestorId = StringUtility.nullToEmptyString(txtRows.cells(6).ToString())
                                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(7).ToString())
                                        .EndInvestorName = StringUtility.nullToEmptyString(txtRows.cells(8).ToString())
                                        .EndInvestorType = StringUtility.nullToEmptyString(txtRows.cells(9).ToString())

                                        tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalCount) {}
                                        tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                        With tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                            .FundId = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                                            .FundUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                                            .FundName = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())
                                            .AssetType = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                                            .SecuritiesCode = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                                            .SecuritiesIdentificationType = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())
                                            .CurrencyId = StringUtility.nullToEmptyString(txtRows.cells(17).ToString())
                                            .TransactionType = StringUtility.nullToEmptyString(txtRows.cells(18).ToString())
                                            .TradeDate = StringUtility.nullToEmptyString(txtRows.cells(19).ToString())
                                            .ValueDate = StringUtility.nullToEmptyString(txtRows.cells(20).ToString())
                                            .YieldToMaturity = StringUtility.nullToEmptyString(txtRows.cells(21).ToString())
                                            .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(txtRows.cells(22).ToString())
                                            .Description = StringUtility.nullToEmptyString(txtRows.cells(23).ToString())
                                            .LineNo = StringUtility.nullToEmptyString(txtRows.cells(24).ToString())

                                        End With
                                        .DataGroupInfo = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    End With
                                    .EndInvestorGroupInfo = tmpContentRecordGroupEndInvestorGroupDetails
                                End With
                            Else
                                ' Both keys match the previous row, so the next item is added to
                                ' the current detail's item array. Trace with keys (cell 5 / cells
                                ' 6-9) A/X, A/Y, A/Y, B/Y: row 1 opens group 0, detail 0, item 0;
                                ' row 2 adds detail 1 with item 0; row 3 adds item 1 to detail 1;
                                ' row 4 opens group 1, detail 0, item 0.
                                tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter + 1

                                With tmpContentRecordGroup(tmpContentRecordGroupCounter)
                                    With tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter)
                                        tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                        With tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                                            .FundId = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                                            .FundUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                                            .FundName = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())
                                            .AssetType = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                                            .SecuritiesCode = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                                            .SecuritiesIdentificationType = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())
                                            .CurrencyId = StringUtility.nullToEmptyString(txtRows.cells(17).ToString())
                                            .TransactionType = StringUtility.nullToEmptyString(txtRows.cells(18).ToString())
                                            .TradeDate = StringUtility.nullToEmptyString(txtRows.cells(19).ToString())
                                            .ValueDate = StringUtility.nullToEmptyString(txtRows.cells(20).ToString())
                                            .YieldToMaturity = StringUtility.nullToEmptyString(txtRows.cells(21).ToString())
                                            .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(txtRows.cells(22).ToString())
                                            .Description = StringUtility.nullToEmptyString(txtRows.cells(23).ToString())
                                            .LineNo = StringUtility.nullToEmptyString(txtRows.cells(24).ToString())

                                        End With
                                        .DataGroupInfo = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    End With
                                    .EndInvestorGroupInfo = tmpContentRecordGroupEndInvestorGroupDetails
                                End With
                            End If
                        End If
                    End If
                    ' Keys are saved after each row, so the next row is compared against its
                    ' immediate predecessor only.
                    tmpEndInvestorGroupKey = tmpEndInvestorId
                    tmpFundGroupKey = tmpFundId
                Next

                ' Group slots are filled from index 0 without gaps, so the count of non-Nothing
                ' entries equals tmpContentRecordGroupCounter + 1, and the copy below can take
                ' items by the running count index.
                Dim countContentRecordGroup As Integer = 0
                For Each rGroup As ClsMPI.DF_MPIContentRecordGroup In tmpContentRecordGroup
                    If Not IsNothing(rGroup) Then
                        countContentRecordGroup = countContentRecordGroup + 1
                    End If
                Next

                ' An upper bound of count - 1 makes an array of exactly the filled groups; with
                ' zero rows the bound is -1 and the array is empty.
                Dim tmpDFMPIContentRecordGroup((countContentRecordGroup - 1)) As ClsMPI.DF_MPIContentRecordGroup
                countContentRecordGroup = 0
                For Each rGroup As ClsMPI.DF_MPIContentRecordGroup In tmpContentRecordGroup
                    If Not IsNothing(rGroup) Then
                        tmpDFMPIContentRecordGroup(countContentRecordGroup) = tmpContentRecordGroup(countContentRecordGroup)
                        countContentRecordGroup = countContentRecordGroup + 1
                    End If
                Next

                ' Only the compacted group array is assigned, so the content holds no trailing
                ' empty group slots.
                DF_MPI.DF_MPI_Content = tmpDFMPIContentRecordGroup
            End If

        Catch ex As Exception
            ' Rethrown to the caller, so no XML is produced when mapping fails.
            Throw ex
        End Try

        Dim Serializer As XmlSerializer = New XmlSerializer(DF_MPI.GetType())

        Dim sbXML As StringBuilder = New StringBuilder()
        ' Serialized text is taken from the Utf8StringWriter after Serialize returns and before
        ' the Using block disposes the writer.
        Using writer As StringWriter = New Utf8StringWriter
            Serializer.Serialize(CType(writer, TextWriter), DF_MPI)
            sbXML.Append(writer.ToString())
        End Using

        ' XmlSerializer adds xsi and xsd namespace declarations to the root element by default.
        ' Removing them as text leaves the rest of the document unchanged, apart from the spaces
        ' that stood before them.
        Return sbXML.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
    End Function

    ''' <summary>
    ''' Same header handling and serialization as GenerateXml, but without grouping and without the
    ''' header-only check. Every TextRow becomes its own content record group holding one end
    ''' investor detail with one item. Because each group is built from a single sheet row, the
    ''' LineNo near any failing element names that row.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String

        Dim DF_MPI As New ClsMPI.DF_MPI

        Try
            ' As in GenerateXml, only the first row's header cells are checked and copied, and any
            ' blank one returns Nothing.
            For Each txtRows As TextRow In textRows
                If (txtRows.cells(0).Trim() <> "" And _
                    txtRows.cells(1).Trim() <> "" And txtRows.cells(2).Trim() <> "" And _
                    txtRows.cells(3).Trim() <> "" And txtRows.cells(4).Trim() <> "") Then

                    DF_MPI.name = StringUtility.nullToEmptyString(txtRows.cells(0).ToString())
                    DF_MPI.type = StringUtility.nullToEmptyString(txtRows.cells(1).ToString())
                    DF_MPI.schemaVersion = StringUtility.nullToEmptyString(txtRows.cells(2).ToString())

                    DF_MPI.CommonHeader = New ClsMPI.DataSetCommonHeader
                    DF_MPI.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(txtRows.cells(3).ToString())
                    DF_MPI.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(txtRows.cells(4).ToString())

                    DF_MPI.DF_MPI_Header = New ClsMPI.DF_MPIDF_MPI_Header
                    Exit For
                Else
                    Return Nothing
                End If
            Next

            Dim totalCount As Integer = textRows.Length()
            ' The upper bound totalCount leaves one spare slot that stays Nothing; the compaction
            ' below drops it, so the result has exactly one group per row.
            Dim tmpContentRecordGroup(totalCount) As ClsMPI.DF_MPIContentRecordGroup
            Dim tmpContentRecordGroupEndInvestorGroupDetails(totalCount) As ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
            Dim tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalCount) As ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

            Dim tmpContentRecordGroupCounter As Integer = 0
            Dim tmpContentRecordGroupEndInvestorGroupDetailsCounter As Integer = 0
            Dim tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter As Integer = 0
            For Each txtRows As TextRow In textRows

                tmpContentRecordGroup(tmpContentRecordGroupCounter) = New ClsMPI.DF_MPIContentRecordGroup
                With tmpContentRecordGroup(tmpContentRecordGroupCounter)
                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(txtRows.cells(5).ToString())

                    ' Both inner counters stay at 0 in this method, so each inner array is created
                    ' with upper bound 0, a single slot, fresh for every row.
                    tmpContentRecordGroupEndInvestorGroupDetails = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter) {}
                    tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetails
                    With tmpContentRecordGroupEndInvestorGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsCounter)
                        .EndInvestorId = StringUtility.nullToEmptyString(txtRows.cells(6).ToString())
                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(7).ToString())
                        .EndInvestorName = StringUtility.nullToEmptyString(txtRows.cells(8).ToString())
                        .EndInvestorType = StringUtility.nullToEmptyString(txtRows.cells(9).ToString())
                        tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) {}
                        tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter) = New ClsMPI.DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                        With tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsCounter)
                            .FundId = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                            .FundUniqueIdType = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                            .FundName = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())
                            .AssetType = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                            .SecuritiesCode = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                            .SecuritiesIdentificationType = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())
                            .CurrencyId = StringUtility.nullToEmptyString(txtRows.cells(17).ToString())
                            .TransactionType = StringUtility.nullToEmptyString(txtRows.cells(18).ToString())
                            .TradeDate = StringUtility.nullToEmptyString(txtRows.cells(19).ToString())
                            .ValueDate = StringUtility.nullToEmptyString(txtRows.cells(20).ToString())
                            .YieldToMaturity = StringUtility.nullToEmptyString(txtRows.cells(21).ToString())
                            .OriginalCurrencyCostValue = StringUtility.nullToEmptyString(txtRows.cells(22).ToString())
                            .Description = StringUtility.nullToEmptyString(txtRows.cells(23).ToString())
                            .LineNo = StringUtility.nullToEmptyString(txtRows.cells(24).ToString())

                        End With
                        .DataGroupInfo = tmpContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                    End With
                    .EndInvestorGroupInfo = tmpContentRecordGroupEndInvestorGroupDetails
                End With

                ' Only the group counter advances, once per row, so group index i always comes
                ' from textRows(i).
                tmpContentRecordGroupCounter = tmpContentRecordGroupCounter + 1
            Next

            Dim countContentRecordGroup As Integer = 0
            For Each rGroup As ClsMPI.DF_MPIContentRecordGroup In tmpContentRecordGroup
                If Not IsNothing(rGroup) Then
                    countContentRecordGroup = countContentRecordGroup + 1
                End If
            Next

            Dim tmpDFMPIContentRecordGroup((countContentRecordGroup - 1)) As ClsMPI.DF_MPIContentRecordGroup
            countContentRecordGroup = 0
            For Each rGroup As ClsMPI.DF_MPIContentRecordGroup In tmpContentRecordGroup
                If Not IsNothing(rGroup) Then
                    tmpDFMPIContentRecordGroup(countContentRecordGroup) = tmpContentRecordGroup(countContentRecordGroup)
                    countContentRecordGroup = countContentRecordGroup + 1
                End If
            Next

            DF_MPI.DF_MPI_Content = tmpDFMPIContentRecordGroup

        Catch ex As Exception
            Throw ex
        End Try

        Dim Serializer As XmlSerializer = New XmlSerializer(DF_MPI.GetType())

        Dim sbXML As StringBuilder = New StringBuilder()
        Using writer As StringWriter = New Utf8StringWriter
            Serializer.Serialize(CType(writer, TextWriter), DF_MPI)
            sbXML.Append(writer.ToString())
        End Using

        Return sbXML.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
    End Function

    ''' <summary>
    ''' Parses strXML into an XmlDocument, attaches the schema file named after
    ''' ThisWorkbook.tempDataFileName in SystemConstant.SchemaDirectory, and validates. Every schema
    ''' error goes to ValidationEventHandler, which appends it to schemaValidationErrors without
    ''' resetting the field.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        Dim xsdDir As String = SystemConstant.SchemaDirectory().Trim()
        ' A backslash is appended when missing, so joining the directory and the file name always
        ' yields directory\name.xsd.
        If Not (xsdDir.EndsWith("\")) Then
            xsdDir = xsdDir + "\"
        End If
        xsdPath = xsdDir & Globals.ThisWorkbook.tempDataFileName & ".xsd"
        Dim schemaReader As XmlReader = XmlReader.Create(xsdPath)
        Dim document As XmlDocument = New XmlDocument()
        Try
            ' With XmlResolver set to Nothing, LoadXml does not fetch external resources such as
            ' DTDs or entities referenced by the XML.
            document.XmlResolver = Nothing
            document.LoadXml(strXML)
            ' The schema is read while schemaReader is still open. Finally then closes the reader
            ' whether loading or adding succeeded, and a failure propagates to the caller before
            ' validation starts.
            document.Schemas.Add("", schemaReader)
        Finally
            schemaReader.Close()
        End Try
        Dim eventHandler As ValidationEventHandler = New ValidationEventHandler(AddressOf ValidationEventHandler)
        ' Passing a handler makes Validate report each error through it instead of throwing on the
        ' first one, so every error in the document is collected.
        document.Validate(eventHandler)
    End Sub

    ''' <summary>
    ''' Appends row-tagged messages to customValidationErrors in two passes. The first pass requires
    ''' header cells 0 to 4 to be non-blank, reports them at sheet rows 1 to 5, and stops at the
    ''' first row that produced an error. The second pass runs only if the field is still empty and
    ''' applies per-row rules on provider role codes, asset type code and date order, numbering rows
    ''' from GetStartRow.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())

        Dim startRowIndex As Integer = SchemaManager.GetStartRow()
        ' Data set date as an integer; it stays -1 if the date is blank or does not convert.
        Dim dsdate As Integer = -1
        Dim tempCellProviderRoleAndResponsibilityValue As String = ""
        Dim tempCellAssetTypeValue As String = ""
        Dim tempCellEndInvestorIdValue As String = ""
        Dim tempCellEndInvestorUniqueIdTypeValue As String = ""
        Dim tempCellEndInvestorNameValue As String = ""
        Dim tempCellEndInvestorTypeValue As String = ""
        Dim tempCellFundIdValue As String = ""
        Dim tempCellFundUniqueIdTypeValue As String = ""
        Dim tempCellFundNameValue As String = ""
        Dim tempCellFundManagementOrBrokerCompanyValue As String = ""
        Dim tempCellSecuritiesCodeValue As String = ""
        Dim tempCellSecuritiesIdentificationTypeValue As String = ""
        Dim tdDate As Integer = -1
        Dim tempCellValueDateValue As Integer = -1

        For Each txtRows As TextRow In textRows
            If ((StringUtility.nullToEmptyString(txtRows.cells(0).ToString()) = "")) Then
                ' Row numbers 1 to 5 in these messages match B1 to B5, where the header values sit
                ' on the sheet.
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 1.ToString() & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If

            If ((StringUtility.nullToEmptyString(txtRows.cells(1).ToString()) = "")) Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 2.ToString() & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            If ((StringUtility.nullToEmptyString(txtRows.cells(2).ToString()) = "")) Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 3.ToString() & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If ((StringUtility.nullToEmptyString(txtRows.cells(3).ToString()) = "")) Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 4.ToString() & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If

            If ((StringUtility.nullToEmptyString(txtRows.cells(4).ToString()) = "")) Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & 5.ToString() & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            Else
                Try
                    ' Removing the dashes turns yyyy-MM-dd into an eight-digit yyyyMMdd number,
                    ' whose integer order matches date order. A value that does not convert is
                    ' ignored, and dsdate keeps its previous value.
                    dsdate = CType(txtRows.cells(4).ToString().Replace("-", ""), Integer)
                Catch ex As Exception
                End Try
            End If

            ' The loop ends at the first error, since every row from GetDataContent repeats the
            ' same header. The test also sees messages already left in the field by earlier calls.
            If (customValidationErrors <> "") Then
                Exit For
            End If
        Next

        If customValidationErrors = "" Then
            For Each txtRows As TextRow In textRows
                ' Both dates are reset for each row, so a blank or non-converting date in this row
                ' is -1 rather than the previous row's value.
                tdDate = -1
                tempCellValueDateValue = -1
                Try
                    tempCellProviderRoleAndResponsibilityValue = StringUtility.nullToEmptyString(txtRows.cells(5).ToString())
                    tempCellEndInvestorIdValue = StringUtility.nullToEmptyString(txtRows.cells(6).ToString())
                    tempCellEndInvestorUniqueIdTypeValue = StringUtility.nullToEmptyString(txtRows.cells(7).ToString())
                    tempCellEndInvestorNameValue = StringUtility.nullToEmptyString(txtRows.cells(8).ToString())
                    tempCellEndInvestorTypeValue = StringUtility.nullToEmptyString(txtRows.cells(9).ToString())
                    tempCellFundIdValue = StringUtility.nullToEmptyString(txtRows.cells(10).ToString())
                    tempCellFundUniqueIdTypeValue = StringUtility.nullToEmptyString(txtRows.cells(11).ToString())
                    tempCellFundNameValue = StringUtility.nullToEmptyString(txtRows.cells(12).ToString())
                    tempCellFundManagementOrBrokerCompanyValue = StringUtility.nullToEmptyString(txtRows.cells(13).ToString())

                    tempCellAssetTypeValue = StringUtility.nullToEmptyString(txtRows.cells(14).ToString())
                    tempCellSecuritiesCodeValue = StringUtility.nullToEmptyString(txtRows.cells(15).ToString())
                    tempCellSecuritiesIdentificationTypeValue = StringUtility.nullToEmptyString(txtRows.cells(16).ToString())

                    ' Dates are parsed only when non-blank, and a value that still is not numeric
                    ' after dash removal is ignored, so that field stays -1 and skips its date
                    ' rule.
                    If (StringUtility.nullToEmptyString(txtRows.cells(19).ToString()) <> "") Then
                        Try
                            tdDate = CType(txtRows.cells(19).ToString().Replace("-", ""), Integer)
                        Catch ex As Exception
                        End Try
                    End If

                    If (StringUtility.nullToEmptyString(txtRows.cells(20).ToString()) <> "") Then
                        Try
                            tempCellValueDateValue = CType(txtRows.cells(20).ToString().Replace("-", ""), Integer)
                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try

                ' These rules apply only when the provider role has a value. The code decides
                ' which fields are required: 0703600004 and 0703600005 need End Investor Id,
                ' Unique Id Type and Name; 0703600003 and 0703600005 need End Investor Type;
                ' 0703600003 needs Fund Id, Fund Unique Id Type and Fund Name; 0703600002 and
                ' 0703600003 need the management or broker company.
                If (tempCellProviderRoleAndResponsibilityValue <> "") Then
                    If (tempCellEndInvestorIdValue = "" And _
                        (tempCellProviderRoleAndResponsibilityValue = "0703600004" Or _
                        tempCellProviderRoleAndResponsibilityValue = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If

                    If (tempCellEndInvestorUniqueIdTypeValue = "" And _
                        (tempCellProviderRoleAndResponsibilityValue = "0703600004" Or _
                        tempCellProviderRoleAndResponsibilityValue = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If

                    If (tempCellEndInvestorNameValue = "" And _
                        (tempCellProviderRoleAndResponsibilityValue = "0703600004" Or _
                        tempCellProviderRoleAndResponsibilityValue = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If

                    If (tempCellEndInvestorTypeValue = "" And _
                        (tempCellProviderRoleAndResponsibilityValue = "0703600003" Or _
                        tempCellProviderRoleAndResponsibilityValue = "0703600005")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If
                    If (tempCellFundIdValue = "" And tempCellProviderRoleAndResponsibilityValue = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If
                    If (tempCellFundUniqueIdTypeValue = "" And tempCellProviderRoleAndResponsibilityValue = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If
                    If (tempCellFundNameValue = "" And tempCellProviderRoleAndResponsibilityValue = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data."
                    End If

                    If (tempCellFundManagementOrBrokerCompanyValue = "" And _
                        (tempCellProviderRoleAndResponsibilityValue = "0703600002" Or _
                        tempCellProviderRoleAndResponsibilityValue = "0703600003")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003, Fund Management Company/Broker Company must have data."
                    End If

                End If

                ' The securities fields are required for this asset type code regardless of the
                ' provider role.
                If (tempCellAssetTypeValue = "0703200001") Then
                    If (tempCellSecuritiesCodeValue = "") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Asset Type is 0703200001, Securities Code must have data."
                    End If

                    If (tempCellSecuritiesIdentificationTypeValue = "") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "If Asset Type is 0703200001, Securities Identification Type must have data."
                    End If
                End If


                ' Both sides are yyyyMMdd integers. A trade date that did not parse (-1) is
                ' skipped. If the data set date did not parse, dsdate is -1 and any parsed trade
                ' date fails this check.
                If (tdDate > dsdate And tdDate > -1) Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "Trade Date must be <= Data Set Date."
                End If

                ' Only a parsed value date is checked. If the trade date is -1, any parsed value
                ' date is larger and passes.
                If (tempCellValueDateValue < tdDate And tempCellValueDateValue > -1) Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (startRowIndex).ToString() & SystemConstant.ColumnSeparator & "Value Date must be >= Trade Date."
                End If
                ' Advances once per TextRow, which matches the sheet row because GetDataContent
                ' reads contiguous rows from GetStartRow.
                startRowIndex += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Turns one schema validation event into an entry in schemaValidationErrors tagged with a
    ''' sheet row. The row comes from the LineNo attribute in the parent element's markup when
    ''' present, otherwise from matching header element names to rows 1 to 5, and is otherwise left
    ''' empty. Any exception while building the entry is caught, so that event then adds nothing.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Dim idxRow As Integer = 0
        Try

            Dim ex As XmlSchemaValidationException = e.Exception
            ' For XmlDocument.Validate the source object is the node being validated; if the cast
            ' or a later step fails, the outer catch absorbs it and the event is dropped.
            Dim elem As XmlNode = DirectCast(ex.SourceObject, XmlNode)
            Dim childXmlContent As String = elem.OuterXml
            ' When the parent is not an element, such as the document node, the parent markup is
            ' empty and the LineNo search below finds nothing.
            Dim parentXmlContent As String = If(TypeOf elem.ParentNode Is XmlElement, elem.ParentNode.OuterXml, "")
            Dim rowNumber As String = ""

            If parentXmlContent.IndexOf("LineNo") <> 0 Then
                Try
                    ' Takes the text from the first LineNo=" onward, removes every LineNo=" and
                    ' keeps everything before the first ">. For example, markup containing
                    ' LineNo="9"> yields "9". If the attribute is absent, IndexOf gives -1,
                    ' Substring throws, and the catch leaves rowNumber empty.
                    Dim xmLineNoValueContent As String = parentXmlContent.Substring(parentXmlContent.IndexOf("LineNo="""))
                    Dim xmLineNoValueContent2 As String = xmLineNoValueContent.Replace("LineNo=""", "")
                    Dim lineNumber As String = xmLineNoValueContent2.Substring(0, xmLineNoValueContent2.IndexOf(""">"))
                    rowNumber = lineNumber
                Catch ex2 As Exception

                End Try
            End If
            ' Fallback for errors with no LineNo: the upper-cased child markup is tested for
            ' header element names in a fixed order, and the first match wins. The matches map to
            ' the rows where RenderTemplate placed those values: name 1, type 2, schema version 3,
            ' organization id 4, data set date 5. No match leaves the row empty.
            If rowNumber = "" Then
                If childXmlContent.ToUpper().IndexOf("NAME") > -1 Then
                    rowNumber = "1"
                ElseIf childXmlContent.ToUpper().IndexOf("TYPE") > -1 Then
                    rowNumber = "2"
                ElseIf childXmlContent.ToUpper().IndexOf("SCHEMAVERSION") > -1 Then
                    rowNumber = "3"
                ElseIf childXmlContent.ToUpper().IndexOf("ORGANIZATIONID") > -1 Then
                    rowNumber = "4"
                ElseIf childXmlContent.ToUpper().IndexOf("DATASETDATE") > -1 Then
                    rowNumber = "5"
                End If
            End If
            ' Child and parent markup are included after the message, so the entry shows the
            ' failing content even when no row number could be found.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & rowNumber & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & childXmlContent & SystemConstant.ColumnSeparator & parentXmlContent

        Catch ex As Exception
        End Try
    End Sub

End Class
