' Builds an Excel input sheet whose cells match a DF_HPI object, reads the sheet back into flat
' TextRow arrays, turns those rows into XML and checks both the rows and the XML. RenderTemplate
' writes the header block, nine value lists from the schema file into hidden columns from 50
' onward, dropdown rules that point at those lists, and the 25 column titles. GetDataHeader and
' GetDataContent read the same cells back, copying B1 to B5 into slots 0 to 4 of every row and the
' sheet row number into slot 30. The two GenerateXml functions serialize the rows, and ValidateXML
' and CustomValidateExcelContent append row-numbered messages to the two shared error strings.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms

Imports Microsoft.Office.Interop

''' <summary>
''' Every member is Shared, so the two error strings are process-wide state. Every caller of the
''' validation methods in the same process appends to the same two strings.
''' </summary>
Public Class HPI
    ''' <summary>
    ''' ValidationEventHandler appends one entry per schema problem: RowSeparator, a row number,
    ''' then the message, the failing node's XML and its parent element's XML, separated by
    ''' ColumnSeparator. Nothing in this class resets it, so entries from earlier runs stay until a
    ''' caller clears it. It starts as Nothing, which VB's &amp; operator treats as an empty string.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' CustomValidateExcelContent appends entries made of RowSeparator, a sheet row number,
    ''' ColumnSeparator and a message. Nothing here resets it. That method ends its header pass as
    ''' soon as this string holds text and runs its content pass only while the string is empty, so
    ''' text left from an earlier run stops the content checks. Clear it before each run. In VB,
    ''' Nothing compares equal to "", so the first run needs no setup.
    ''' </summary>
    Public Shared customValidationErrors As String ' Use when custom validate by code
    ''' <summary>
    ''' This is the number of content columns on the sheet, A to Y, which are columns 1 to 25. Rows
    ''' are built as New String(totalColumn + 5), an upper bound of 30, which gives 31 slots. Slots
    ''' 0 to 4 hold the header values, slots 5 to 29 hold the 25 content cells, and slot 30 holds
    ''' the sheet row number. Every fixed slot index in this class depends on that layout.
    ''' </summary>
    Public Shared totalColumn As Integer = 25
    ''' <summary>
    ''' Unlocks the workbook, fills the sheet named by Globals.ThisWorkbook.currentSheetName and
    ''' locks rows again at the end. It writes the header block, the value lists, the dropdown rules
    ''' on nine input columns and the styled titles. A failure inside the Try is shown in a message
    ''' box and not passed on. Only an exception from UnLock_All, which runs before the Try, reaches
    ''' the caller. After a failure the remaining steps, including the lock calls, do not run.
    ''' </summary>
    Public Shared Sub RenderTemplate()
        ' UnLock the workbook
        Call WorkbookContentManager.UnLock_All()
        ' Declare variables
        Dim currentSheetName As String = Globals.ThisWorkbook.currentSheetName
        ' The dataset attributes and every value list below are read from this schema file, and
        ' every SchemaManager call here uses the same file.
        Dim currentSchemaFileName As String = Globals.ThisWorkbook.currentDataFileName
        Dim iCurrentRowIndex As Integer
        Dim theSheetIndex As Integer = -1
        ' Value lists go into one column each, starting at startColumn and moving right. Despite
        ' its name, iCurrentRowIndex holds a column number from here on. It steps through columns
        ' 50, 51 and onward as lists are written, and it is set back to 50 before the validation
        ' step. That way the dropdown formulas visit the same columns in the same order.
        Dim startColumn As Integer = 50
        iCurrentRowIndex = startColumn

        Try
            '================================================================='
            ' Preparation
            ' - Set Culture info for date
            '================================================================='
            ' Get current active Workbook
            Dim currentWorkbook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            ' If no workbook is active, nothing is written and no message is shown. The workbook
            ' then stays unlocked, because the lock calls sit inside this block.
            If Not (currentWorkbook Is Nothing) Then
                Dim myWorkbook As Excel.Workbook = currentWorkbook
                Dim myWorksheets As Excel.Sheets = myWorkbook.Sheets
                ' Every write below indexes myWorksheets with theSheetIndex. It starts at -1 and
                ' takes whatever GetSheetIndexByName returns for currentSheetName in the active
                ' workbook.
                theSheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, currentSheetName)

                WorkbookContentManager.SetCultureInfo("en-AU")

                ' Fill the content of the Cells
                Dim dataSetName As String = ""
                Dim dataSetId As String = ""
                Dim dataSetVersion As String = ""
                Dim cmnHeaderOrganizationId As String() = Nothing
                Dim ProvidersRoleandResponsibility As String() = Nothing
                Dim EndInvestorIdTypes As String() = Nothing
                Dim EndInvestorNameTypes As String() = Nothing
                Dim EndInvestorUniqueIdTypes As String() = Nothing
                Dim CounterPartyIdTypes As String() = Nothing
                Dim CounterPartyBroker As String() = Nothing
                Dim DescriptionTypes As String() = Nothing
                Dim CountryTypes As String() = Nothing
                Dim BuyCurrencys As String() = Nothing

                ' Get data from Schema xml file
                dataSetName = SchemaManager.GetAttributeValue(currentSchemaFileName, "name", "fixed")
                dataSetId = SchemaManager.GetAttributeValue(currentSchemaFileName, "type", "fixed")
                dataSetVersion = SchemaManager.GetAttributeValue(currentSchemaFileName, "schemaVersion", "fixed")
                ' End Get data from Schema xml file
                Try
                    ' Get the list of values used in cells
                    ProvidersRoleandResponsibility = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0PRR")
                    ' These fetches and the writes below share one Try. A failure stops the
                    ' remaining lists from being written, and the error is passed on to the
                    ' outer Catch, which shows it.
                    EndInvestorIdTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "O_V0225")
                    ' EndInvestorIdTypes and EndInvestorUniqueIdTypes are both read from the
                    ' O_V0225 list. CountryTypes and BuyCurrencys are both read from M_V0053. Each
                    ' of those pairs therefore fills two list columns with the same values.
                    EndInvestorNameTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "O_V0EIT")
                    EndInvestorUniqueIdTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "O_V0225")
                    CounterPartyIdTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0225")
                    CounterPartyBroker = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0249")
                    DescriptionTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0ART")
                    CountryTypes = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0053")
                    BuyCurrencys = SchemaManager.GetClassificationValueList(currentSchemaFileName, "M_V0053")

                    'Fond du cahier
                    myWorksheets(theSheetIndex).Cells(1, 2) = dataSetName
                    myWorksheets(theSheetIndex).Cells(2, 2) = dataSetId
                    myWorksheets(theSheetIndex).Cells(3, 2) = dataSetVersion
                    myWorksheets(theSheetIndex).Cells(4, 2) = ""
                    myWorksheets(theSheetIndex).Cells(4, 2).NumberFormat = "@"
                    myWorksheets(theSheetIndex).Cells(5, 2).NumberFormat = "@"

                    'Start generate table
                    Dim dayEffective As New Date()
                    ' The data set date defaults to the value DateTimeUtility.LastDayOfMonth
                    ' returns for the current time. It is written as a four-digit year, a hyphen,
                    ' then MM-dd, giving the shape YYYY-MM-DD. That shape matters because
                    ' CustomValidateExcelContent removes the hyphens and reads YYYYMMDD as a whole
                    ' number, so numeric order follows calendar order. B5 was set to text just
                    ' above, so Excel does not turn this string into a date serial.
                    dayEffective = DateTimeUtility.LastDayOfMonth(Now())
                    myWorksheets(theSheetIndex).Cells(5, 2) = dayEffective.Year.ToString() & "-" & dayEffective.ToString("MM-dd")

                    If Not IsNothing(cmnHeaderOrganizationId) Then
                        For iRowIndex As Integer = 0 To cmnHeaderOrganizationId.Length - 1
                            myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex - 1) = cmnHeaderOrganizationId(iRowIndex)
                        Next
                    End If

                    ' Write list values for Provider Role and Responsibility
                    For iRowIndex As Integer = 0 To ProvidersRoleandResponsibility.Length - 1
                        ' Each list is written down rows 1 to n of its own column, starting at row
                        ' 1. The dropdown formulas later read exactly rows 1 to Length of the same
                        ' column. This first list, ProvidersRoleandResponsibility, goes to column
                        ' 50 and feeds the dropdown on column A. If any fetched list were Nothing,
                        ' reading its Length would throw, and the rethrow below would send the
                        ' error to the message box.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = ProvidersRoleandResponsibility(iRowIndex)
                    Next

                    ' Move one column to the right after each list. These steps must stay paired
                    ' one-for-one with the += 1 steps in the validation block, otherwise a
                    ' dropdown would point at a neighbouring list.
                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for End Investor Unique Id Type
                    For iRowIndex As Integer = 0 To EndInvestorIdTypes.Length - 1
                        ' Column 51 gets EndInvestorIdTypes. Its dropdown is attached to column C
                        ' below.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = EndInvestorIdTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for End Investor Type
                    For iRowIndex As Integer = 0 To EndInvestorNameTypes.Length - 1
                        ' Column 52 gets EndInvestorNameTypes. Its dropdown is attached to column
                        ' E.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = EndInvestorNameTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Fund Unique Id Type
                    For iRowIndex As Integer = 0 To EndInvestorUniqueIdTypes.Length - 1
                        ' Column 53 gets EndInvestorUniqueIdTypes. Its dropdown is attached to
                        ' column G.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = EndInvestorUniqueIdTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Counter Party Unique Id Type
                    For iRowIndex As Integer = 0 To CounterPartyIdTypes.Length - 1
                        ' Column 54 gets CounterPartyIdTypes. Its dropdown is attached to column
                        ' K.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = CounterPartyIdTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Country Id
                    For iRowIndex As Integer = 0 To CounterPartyBroker.Length - 1
                        ' Column 55 gets CounterPartyBroker. Its dropdown is attached to column M.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = CounterPartyBroker(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Arrangement Type
                    For iRowIndex As Integer = 0 To DescriptionTypes.Length - 1
                        ' Column 56 gets DescriptionTypes. Its dropdown is attached to column S,
                        ' the Arrangement Type column.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = DescriptionTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Buy Currency Id
                    For iRowIndex As Integer = 0 To CountryTypes.Length - 1
                        ' Column 57 gets CountryTypes. Its dropdown is attached to column T.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = CountryTypes(iRowIndex)
                    Next

                    iCurrentRowIndex = iCurrentRowIndex + 1

                    ' Write list values for Sell Currency Id
                    For iRowIndex As Integer = 0 To BuyCurrencys.Length - 1
                        ' Column 58 gets BuyCurrencys, the last list. The counter is not advanced
                        ' after it, so it ends on 58, which the hide loop uses as its upper bound.
                        myWorksheets(theSheetIndex).Cells(iRowIndex + 1, iCurrentRowIndex) = BuyCurrencys(iRowIndex)
                    Next
                Catch ex As Exception
                    Throw
                End Try


                ' Hide the list value columns
                For columnIndex As Integer = startColumn - 1 To iCurrentRowIndex
                    ' Hides column 49 through the last list column, which is 58 when all nine
                    ' lists were written. A failure in the block above skips this step, since
                    ' the error is passed on.
                    myWorksheets(theSheetIndex).Columns(columnIndex).Hidden = True
                Next
                ' Go back to column 50 so the dropdown steps revisit the list columns in the order
                ' they were filled. Each step takes the Length of the same array that filled its
                ' column, so every range covers exactly the written cells.
                iCurrentRowIndex = startColumn

                ' Set list validation for Provider Role and Responsibility
                Dim columnProviderRole As Excel.Range = myWorksheets(theSheetIndex).columns(1)
                ' Excel will not add a validation rule to a range that already has one. Deleting
                ' first lets a sheet that was rendered before be rendered again.
                columnProviderRole.Validation.Delete()
                columnProviderRole.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & ProvidersRoleandResponsibility.Length.ToString & "")
                ' These widths last only until AutoFit, both the call on the next line and the
                ' loop near the end that refits columns 1 to 29.
                columnProviderRole.ColumnWidth = 20
                columnProviderRole.AutoFit()
                iCurrentRowIndex += 1

                ' Set list validation for End Investor Unique Id Type
                Dim columnEndInvestorUniqueIdType As Excel.Range = myWorksheets(theSheetIndex).columns(3)
                columnEndInvestorUniqueIdType.Validation.Delete()
                ' Column C reads its dropdown from column 51, rows 1 to EndInvestorIdTypes.Length.
                columnEndInvestorUniqueIdType.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & EndInvestorIdTypes.Length.ToString & "")
                columnEndInvestorUniqueIdType.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for End Investor Type
                Dim columnEndInvestorType As Excel.Range = myWorksheets(theSheetIndex).columns(5)
                columnEndInvestorType.Validation.Delete()
                ' Column E reads from column 52, rows 1 to EndInvestorNameTypes.Length.
                columnEndInvestorType.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & EndInvestorNameTypes.Length.ToString & "")
                columnEndInvestorType.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for Fund Unique Id Type
                Dim columnFundUniqueIdType As Excel.Range = myWorksheets(theSheetIndex).columns(7)
                columnFundUniqueIdType.Validation.Delete()
                ' Column G reads from column 53, rows 1 to EndInvestorUniqueIdTypes.Length.
                columnFundUniqueIdType.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & EndInvestorUniqueIdTypes.Length.ToString & "")
                columnFundUniqueIdType.ColumnWidth = 20
                iCurrentRowIndex += 1


                ' Set list validation for Counter Party Unique Id Type
                Dim columnCounterPartyUniqueIdType As Excel.Range = myWorksheets(theSheetIndex).columns(11)
                columnCounterPartyUniqueIdType.Validation.Delete()
                ' Column K reads from column 54, rows 1 to CounterPartyIdTypes.Length.
                columnCounterPartyUniqueIdType.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & CounterPartyIdTypes.Length.ToString & "")
                columnCounterPartyUniqueIdType.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for Country Id
                Dim columnCountryId As Excel.Range = myWorksheets(theSheetIndex).columns(13)
                columnCountryId.Validation.Delete()
                ' Column M reads from column 55, rows 1 to CounterPartyBroker.Length.
                columnCountryId.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & CounterPartyBroker.Length.ToString & "")
                columnCountryId.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for Arrangement Type
                Dim columnArrangementType As Excel.Range = myWorksheets(theSheetIndex).columns(19)
                columnArrangementType.Validation.Delete()
                ' Column S reads from column 56, rows 1 to DescriptionTypes.Length.
                ' CustomValidateExcelContent compares this column's text with one fixed code.
                columnArrangementType.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & DescriptionTypes.Length.ToString & "")
                columnArrangementType.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for Buy Currency Id
                Dim columnBuyCurrencyId As Excel.Range = myWorksheets(theSheetIndex).columns(20)
                columnBuyCurrencyId.Validation.Delete()
                ' Column T reads from column 57, rows 1 to CountryTypes.Length.
                columnBuyCurrencyId.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & CountryTypes.Length.ToString & "")
                columnBuyCurrencyId.ColumnWidth = 20
                iCurrentRowIndex += 1

                ' Set list validation for Sell Currency Id
                Dim columnSellCurrencyId As Excel.Range = myWorksheets(theSheetIndex).columns(22)
                columnSellCurrencyId.Validation.Delete()
                ' Column V reads from column 58, rows 1 to BuyCurrencys.Length. This is the last
                ' rule, and the counter is not advanced after it.
                columnSellCurrencyId.Validation.Add(Type:=3, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Excel.XlFormatConditionOperator.xlBetween, Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(iCurrentRowIndex) & "$" & BuyCurrencys.Length.ToString & "")
                columnSellCurrencyId.ColumnWidth = 20

                ' Clear validation for the header rows
                For iColumnIndex As Integer = 0 To 30
                    ' Rows 1 to 6 lose any validation for each column index from 0 to 30. That
                    ' includes the whole-column rules just added to A, C, E, G, K, M, S, T and V,
                    ' so the header block and the title rows carry no dropdowns. This has to run
                    ' after those rules are added, or they would cover the header rows again.
                    myWorksheets(theSheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(iColumnIndex) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(iColumnIndex) & "6").Validation.Delete()
                Next

                '  Set validation for Organization Id
                If Not IsNothing(cmnHeaderOrganizationId) Then
                    myWorksheets(theSheetIndex).Cells(4, 2).Validation.Delete()
                    myWorksheets(theSheetIndex).Cells(4, 2).Validation.Add(Type:=Excel.XlDVType.xlValidateList, AlertStyle:=Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                  Operator:=Excel.XlFormatConditionOperator.xlBetween, _
                                                  Formula1:="=$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColumn - 1) + "$1:$" + WorkbookContentManager.ColumnIndexToColumnLetter(startColumn - 1) + "$" + cmnHeaderOrganizationId.Length.ToString + "")
                End If

                ' Format header cells
                Dim nameCell As Excel.Range = myWorksheets(theSheetIndex).Cells(1, 1)
                Dim typeCell As Excel.Range = myWorksheets(theSheetIndex).Cells(2, 1)
                Dim schemaVersionCell As Excel.Range = myWorksheets(theSheetIndex).Cells(3, 1)
                Dim organizationIdCell As Excel.Range = myWorksheets(theSheetIndex).Cells(4, 1)
                Dim dataSetDateCell As Excel.Range = myWorksheets(theSheetIndex).Cells(5, 1)
                Dim nameValueCell As Excel.Range = myWorksheets(theSheetIndex).Cells(1, 2)
                Dim typeValueCell As Excel.Range = myWorksheets(theSheetIndex).Cells(2, 2)
                Dim schemaVersionValueCell As Excel.Range = myWorksheets(theSheetIndex).Cells(3, 2)
                Dim dataSetDateValueCell As Excel.Range = myWorksheets(theSheetIndex).Cells(5, 2)

                ' contentHeaderRow comes from the workbook object. The 25 titles go on that row in
                ' columns 1 to 25, the same columns GetDataContent reads for each data row. Sheet
                ' column n lands in row slot n + 4, so column A goes to slot 5 and column Y to
                ' slot 29.
                Dim contentHeaderRow As Integer = Globals.ThisWorkbook.contentHeaderRow
                Dim providerRoleHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 1)
                Dim endInvestorIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 2)
                Dim endInvestorUniqueIdTypeHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 3)
                Dim endInvestorNameHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 4)
                Dim endInvestorTypeHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 5)
                Dim fundIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 6)
                Dim fundUniqueIdTypeHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 7)
                Dim fundNameHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 8)
                Dim fundManagementHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 9)
                Dim counterPartyIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 10)
                Dim counterPartyUniqueIdTypeHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 11)
                Dim counterPartyNameHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 12)
                Dim countryIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 13)
                Dim fiArrangementNumberHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 14)
                Dim relatedFiArrangementNumberHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 15)
                Dim tradeDateHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 16)
                Dim effectiveDateHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 17)
                Dim maturityDateHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 18)
                Dim arrangementTypeHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 19)
                Dim buyCurrencyIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 20)
                Dim buyAmountHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 21)
                Dim sellCurrencyIdHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 22)
                Dim sellAmountHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 23)
                Dim exchangeRateHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 24)
                Dim descriptionHeader As Excel.Range = myWorksheets(theSheetIndex).Cells(contentHeaderRow, 25)

                ' Label cells share one fill and border colour index pair (36 and 48), and value
                ' cells share another (15 and 2). New header cells should follow the same pairs.
                nameCell.Value = "Name"
                nameCell.Validation.Delete()
                nameCell.Interior.ColorIndex = 36
                nameCell.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                nameCell.Borders.ColorIndex = 48
                nameCell.ColumnWidth = 16

                nameValueCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                nameValueCell.Interior.ColorIndex = 15
                nameValueCell.Borders.ColorIndex = 2
                nameValueCell.Validation.Delete()

                typeCell.Value = "Type"
                typeCell.Validation.Delete()
                typeCell.Interior.ColorIndex = 36
                typeCell.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                typeCell.Borders.ColorIndex = 48

                typeValueCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                typeValueCell.Validation.Delete()
                typeValueCell.Interior.ColorIndex = 15
                typeValueCell.Borders.ColorIndex = 2

                schemaVersionCell.Value = "Schema version"
                schemaVersionCell.Validation.Delete()
                schemaVersionCell.Interior.ColorIndex = 36
                schemaVersionCell.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                schemaVersionCell.Borders.ColorIndex = 48

                schemaVersionValueCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                schemaVersionValueCell.Validation.Delete()
                schemaVersionValueCell.Interior.ColorIndex = 15
                schemaVersionValueCell.Borders.ColorIndex = 2

                ' Only the label in row 4 is styled. B4 keeps the empty text-formatted value set
                ' earlier and gets no fill or border.
                organizationIdCell.Value = "Organization Id"
                organizationIdCell.Validation.Delete()
                organizationIdCell.Interior.ColorIndex = 36
                organizationIdCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                organizationIdCell.Borders.ColorIndex = 48

                dataSetDateCell.Value = "Data Set Date"
                dataSetDateCell.Validation.Delete()
                dataSetDateCell.Interior.ColorIndex = 36
                dataSetDateCell.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                dataSetDateCell.Borders.ColorIndex = 48

                dataSetDateValueCell.NumberFormat = "@"
                dataSetDateValueCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                dataSetDateValueCell.Validation.Delete()

                'header end investor
                providerRoleHeader.EntireColumn.NumberFormat = "@"
                ' Every title passes through StringUtility.MergeString with the arguments 25 and
                ' 0.
                providerRoleHeader.Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                providerRoleHeader.Validation.Delete()
                providerRoleHeader.Interior.ColorIndex = 36
                providerRoleHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                providerRoleHeader.Borders.ColorIndex = 48

                ' Columns 2 to 5 map to slots 6 to 9. GenerateXml joins those four values to
                ' decide whether a row starts a new end investor.
                endInvestorIdHeader.EntireColumn.NumberFormat = "@"
                endInvestorIdHeader.Value = StringUtility.MergeString("End Investor Id", 25, 0)
                endInvestorIdHeader.Validation.Delete()
                endInvestorIdHeader.Interior.ColorIndex = 36
                endInvestorIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                endInvestorIdHeader.Borders.ColorIndex = 48

                endInvestorUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                endInvestorUniqueIdTypeHeader.Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                endInvestorUniqueIdTypeHeader.Validation.Delete()
                endInvestorUniqueIdTypeHeader.Interior.ColorIndex = 36
                endInvestorUniqueIdTypeHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                endInvestorUniqueIdTypeHeader.Borders.ColorIndex = 48

                endInvestorNameHeader.EntireColumn.NumberFormat = "@"
                endInvestorNameHeader.Value = StringUtility.MergeString("End Investor Name", 25, 0)
                endInvestorNameHeader.Validation.Delete()
                endInvestorNameHeader.Interior.ColorIndex = 36
                endInvestorNameHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                endInvestorNameHeader.Borders.ColorIndex = 48

                endInvestorTypeHeader.EntireColumn.NumberFormat = "@"
                endInvestorTypeHeader.Value = StringUtility.MergeString("End Investor Type", 25, 0)
                endInvestorTypeHeader.Validation.Delete()
                endInvestorTypeHeader.Interior.ColorIndex = 36
                endInvestorTypeHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                endInvestorTypeHeader.Borders.ColorIndex = 48

                ' header fund
                fundIdHeader.EntireColumn.NumberFormat = "@"
                fundIdHeader.Value = StringUtility.MergeString("Fund Id", 25, 0)
                fundIdHeader.Validation.Delete()
                fundIdHeader.Interior.ColorIndex = 36
                fundIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                fundIdHeader.Borders.ColorIndex = 48

                fundUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                fundUniqueIdTypeHeader.Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                fundUniqueIdTypeHeader.Validation.Delete()
                fundUniqueIdTypeHeader.Interior.ColorIndex = 36
                fundUniqueIdTypeHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                fundUniqueIdTypeHeader.Borders.ColorIndex = 48

                fundNameHeader.EntireColumn.NumberFormat = "@"
                fundNameHeader.Value = StringUtility.MergeString("Fund Name", 25, 0)
                fundNameHeader.Validation.Delete()
                fundNameHeader.Interior.ColorIndex = 36
                fundNameHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                fundNameHeader.Borders.ColorIndex = 48

                fundManagementHeader.EntireColumn.NumberFormat = "@"
                fundManagementHeader.Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                fundManagementHeader.Validation.Delete()
                fundManagementHeader.Interior.ColorIndex = 36
                fundManagementHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                fundManagementHeader.Borders.ColorIndex = 48


                ' header counterparty
                counterPartyIdHeader.EntireColumn.NumberFormat = "@"
                counterPartyIdHeader.Value = StringUtility.MergeString("Counter Party Id", 25, 0)
                counterPartyIdHeader.Validation.Delete()
                counterPartyIdHeader.Interior.ColorIndex = 36
                counterPartyIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                counterPartyIdHeader.Borders.ColorIndex = 48

                counterPartyUniqueIdTypeHeader.EntireColumn.NumberFormat = "@"
                counterPartyUniqueIdTypeHeader.Value = StringUtility.MergeString("Counter Party Unique Id Type", 25, 0)
                counterPartyUniqueIdTypeHeader.Validation.Delete()
                counterPartyUniqueIdTypeHeader.Interior.ColorIndex = 36
                counterPartyUniqueIdTypeHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                counterPartyUniqueIdTypeHeader.Borders.ColorIndex = 48

                counterPartyNameHeader.EntireColumn.NumberFormat = "@"
                counterPartyNameHeader.Value = StringUtility.MergeString("Counter Party Name", 25, 0)
                counterPartyNameHeader.Validation.Delete()
                counterPartyNameHeader.Interior.ColorIndex = 36
                counterPartyNameHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                counterPartyNameHeader.Borders.ColorIndex = 48

                countryIdHeader.EntireColumn.NumberFormat = "@"
                countryIdHeader.Value = StringUtility.MergeString("Country Id", 25, 0)
                countryIdHeader.Validation.Delete()
                countryIdHeader.Interior.ColorIndex = 36
                countryIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                countryIdHeader.Borders.ColorIndex = 48

                'header loan facility
                fiArrangementNumberHeader.EntireColumn.NumberFormat = "@"
                fiArrangementNumberHeader.Value = StringUtility.MergeString("Fi Arrangement Number", 25, 0)
                fiArrangementNumberHeader.Validation.Delete()
                fiArrangementNumberHeader.Interior.ColorIndex = 36
                fiArrangementNumberHeader.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                fiArrangementNumberHeader.Borders.ColorIndex = 48

                relatedFiArrangementNumberHeader.EntireColumn.NumberFormat = "@"
                relatedFiArrangementNumberHeader.Value = StringUtility.MergeString("Related Fi Arrangement Number", 25, 0)
                relatedFiArrangementNumberHeader.Validation.Delete()
                relatedFiArrangementNumberHeader.Interior.ColorIndex = 36
                relatedFiArrangementNumberHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                relatedFiArrangementNumberHeader.Borders.ColorIndex = 48

                ' Details
                tradeDateHeader.EntireColumn.NumberFormat = "@"
                tradeDateHeader.Value = StringUtility.MergeString("Trade Date", 25, 0)
                tradeDateHeader.Validation.Delete()
                tradeDateHeader.Interior.ColorIndex = 36
                tradeDateHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                tradeDateHeader.Borders.ColorIndex = 48

                effectiveDateHeader.EntireColumn.NumberFormat = "@"
                effectiveDateHeader.Value = StringUtility.MergeString("Effective Date", 25, 0)
                effectiveDateHeader.Validation.Delete()
                effectiveDateHeader.Interior.ColorIndex = 36
                effectiveDateHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                effectiveDateHeader.Borders.ColorIndex = 48

                maturityDateHeader.EntireColumn.NumberFormat = "@"
                maturityDateHeader.Value = StringUtility.MergeString("Maturity Date", 25, 0)
                maturityDateHeader.Validation.Delete()
                maturityDateHeader.Interior.ColorIndex = 36
                maturityDateHeader.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                maturityDateHeader.Borders.ColorIndex = 48

                arrangementTypeHeader.EntireColumn.NumberFormat = "@"
                arrangementTypeHeader.Value = StringUtility.MergeString("Arrangement Type", 25, 0)
                arrangementTypeHeader.Validation.Delete()
                arrangementTypeHeader.Interior.ColorIndex = 36
                arrangementTypeHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                arrangementTypeHeader.Borders.ColorIndex = 48

                buyCurrencyIdHeader.EntireColumn.NumberFormat = "@"
                buyCurrencyIdHeader.Value = StringUtility.MergeString("Buy Currency Id", 25, 0)
                buyCurrencyIdHeader.Validation.Delete()
                buyCurrencyIdHeader.Interior.ColorIndex = 36
                buyCurrencyIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                buyCurrencyIdHeader.Borders.ColorIndex = 48

                buyAmountHeader.EntireColumn.NumberFormat = "@"
                buyAmountHeader.Value = StringUtility.MergeString("Buy Amount", 25, 0)
                buyAmountHeader.Validation.Delete()
                buyAmountHeader.Interior.ColorIndex = 36
                buyAmountHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                buyAmountHeader.Borders.ColorIndex = 48


                sellCurrencyIdHeader.EntireColumn.NumberFormat = "@"
                sellCurrencyIdHeader.Value = StringUtility.MergeString("Sell Currency Id", 25, 0)
                sellCurrencyIdHeader.Validation.Delete()
                sellCurrencyIdHeader.Interior.ColorIndex = 36
                sellCurrencyIdHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                sellCurrencyIdHeader.Borders.ColorIndex = 48

                sellAmountHeader.EntireColumn.NumberFormat = "@"
                sellAmountHeader.Value = StringUtility.MergeString("Sell Amount", 25, 0)
                sellAmountHeader.Validation.Delete()
                sellAmountHeader.Interior.ColorIndex = 36
                sellAmountHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                sellAmountHeader.Borders.ColorIndex = 48

                ' Column 24 maps to slot 28. CustomValidateExcelContent reports a value here that
                ' parses to a number at or below 0.
                exchangeRateHeader.EntireColumn.NumberFormat = "@"
                exchangeRateHeader.Value = StringUtility.MergeString("Exchange Rate", 25, 0)
                exchangeRateHeader.Validation.Delete()
                exchangeRateHeader.Interior.ColorIndex = 36
                exchangeRateHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                exchangeRateHeader.Borders.ColorIndex = 48

                ' Column 25 maps to slot 29, the last content column. It is required when
                ' Arrangement Type holds one particular code.
                descriptionHeader.EntireColumn.NumberFormat = "@"
                descriptionHeader.Value = StringUtility.MergeString("Description", 25, 0)
                descriptionHeader.Validation.Delete()
                descriptionHeader.Interior.ColorIndex = 36
                descriptionHeader.Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                descriptionHeader.Borders.ColorIndex = 48


                ' AutoFit 
                For iColumnIndex As Integer = 1 To 29
                    myWorksheets(theSheetIndex).Columns(iColumnIndex).AutoFit()
                Next


                ' Lock
                Call WorkbookContentManager.Lock_Rows(True, 1, contentHeaderRow)
                Call WorkbookContentManager.Lock_Rows(False, 4, contentHeaderRow - 2)

                ' Select the first data cell
                myWorksheets(theSheetIndex).Range("A8:A8").Select()
            End If
        Catch ex As Exception
            ' Shows the message of any failure in fetching lists, writing, adding rules or
            ' formatting. The exception is not passed on, so the caller cannot tell that rendering
            ' stopped part way.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Reads B1 to B5 of sheet pSheetIndex. It returns an empty array when all five cells are
    ''' empty, or one TextRow with them in slots 0 to 4 and every other slot set to "". Both
    ''' branches set isNoData, so the loop body runs once. A single row with slots 5 to 30 empty is
    ''' the exact shape GenerateXml treats as a header without content.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim dataSetName As String
        Dim dataSetId As String
        Dim dataSetVersion As String
        Dim cmnHeaderOrganizationId As String
        Dim cmnHeaderDataSetDate As String
        Dim isNoData As Boolean = False

        Dim dataHeaders As New ArrayList()
        Call WorkbookContentManager.SetCultureInfo("en-AU")

        Do Until isNoData

            ' read related data from current row
            dataSetName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            dataSetId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            dataSetVersion = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            cmnHeaderOrganizationId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            cmnHeaderDataSetDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' A header counts as present if any one of the five cells has text. Partial headers
            ' are returned, and the validators report the blanks.
            If dataSetName = "" And dataSetId = "" And dataSetVersion = "" And cmnHeaderOrganizationId = "" And cmnHeaderDataSetDate = "" Then
                'No data
                isNoData = True
            Else
                Dim headerRow As TextRow
                headerRow = New TextRow()
                ' The row has 31 slots (upper bound totalColumn + 5 = 30), the same layout
                ' GetDataContent uses. That lets header rows and content rows go to the same XML
                ' and validation methods.
                headerRow.cells = New String(totalColumn + 5) {}
                headerRow.cells(0) = dataSetName   ' It is not total column => it is total cell. Change it if you change the template
                headerRow.cells(1) = dataSetId
                headerRow.cells(2) = dataSetVersion
                headerRow.cells(3) = cmnHeaderOrganizationId
                headerRow.cells(4) = cmnHeaderDataSetDate

                ' Slots 5 to 30 get "" rather than Nothing. GenerateXml calls ToString on every
                ' one of them, and calling ToString on a Nothing slot would throw.
                headerRow.cells(5) = ""
                headerRow.cells(6) = ""
                headerRow.cells(7) = ""
                headerRow.cells(8) = ""
                headerRow.cells(9) = ""

                headerRow.cells(10) = ""
                headerRow.cells(11) = ""
                headerRow.cells(12) = ""
                headerRow.cells(13) = ""
                headerRow.cells(14) = ""

                headerRow.cells(15) = ""
                headerRow.cells(16) = ""
                headerRow.cells(17) = ""
                headerRow.cells(18) = ""
                headerRow.cells(19) = ""

                headerRow.cells(20) = ""
                headerRow.cells(21) = ""
                headerRow.cells(22) = ""
                headerRow.cells(23) = ""
                headerRow.cells(24) = ""

                headerRow.cells(25) = ""
                headerRow.cells(26) = ""
                headerRow.cells(27) = ""
                headerRow.cells(28) = ""
                headerRow.cells(29) = ""
                headerRow.cells(30) = ""

                ' The row kept is the one removeDescription returns, not the object built above.
                headerRow = headerRow.removeDescription()  ' Remove descriptions
                dataHeaders.Add(headerRow)
                isNoData = True


            End If
        Loop

        ' Copy to array and return
        Dim result(0 To dataHeaders.Count - 1) As TextRow
        For i As Integer = 0 To dataHeaders.Count - 1 Step 1
            result(i) = dataHeaders(i)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Reads data rows from SchemaManager.GetStartRow() downward and stops at the first row whose
    ''' 25 content cells are all empty, so rows below a blank row are never read. Each row repeats
    ''' B1 to B5 in slots 0 to 4, holds columns 1 to 25 in slots 5 to 29 and holds the sheet row
    ''' number in slot 30. Example: start row 8, rows 8 and 9 filled and row 10 blank gives two rows
    ''' whose slot 30 is "8" and "9".
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        Dim isNoData As Boolean = False
        Dim iCurrentRow As Integer = SchemaManager.GetStartRow()
        Dim dataContents As New ArrayList()
        Call WorkbookContentManager.SetCultureInfo("en-AU")

        Dim dataSetName As String
        Dim dataSetId As String
        Dim dataSetVersion As String
        Dim cmnHeaderOrganizationId As String
        Dim cmnHeaderDataSetDate As String
        Dim providerRoleAndResponsibility As String
        Dim endInvestorId As String
        Dim endInvestorUniqueIdType As String
        Dim endInvestorName As String
        Dim endInvestorType As String
        Dim fundId As String
        Dim fundUniqueIdType As String
        Dim fundName As String
        Dim fundManagementOrBroker As String
        Dim counterPartyId As String
        Dim counterPartyUniqueIdType As String
        Dim counterPartyName As String
        Dim countryId As String
        Dim fiArrangementNumber As String
        Dim relatedFiArrangementNumber As String
        Dim tradeDate As String
        Dim effectiveDate As String
        Dim maturityDate As String
        Dim arrangementType As String
        Dim buyCurrencyId As String
        Dim buyAmount As String
        Dim sellCurrencyId As String
        Dim sellAmount As String
        Dim exchangeRate As String
        Dim description As String


        'Get HeaderCommon
        dataSetName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
        dataSetId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        dataSetVersion = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        cmnHeaderOrganizationId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        cmnHeaderDataSetDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        Do Until isNoData

            ' read related data from current row
            providerRoleAndResponsibility = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(iCurrentRow, 1).Value)
            endInvestorId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(iCurrentRow, 2).Value)
            endInvestorUniqueIdType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(iCurrentRow, 3).value)
            endInvestorName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 4).value)
            endInvestorType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 5).value)

            fundId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 6).value)
            fundUniqueIdType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 7).value)
            fundName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 8).value)
            fundManagementOrBroker = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 9).value)

            counterPartyId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 10).value)
            counterPartyUniqueIdType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 11).value)
            counterPartyName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 12).value)
            countryId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 13).value)

            fiArrangementNumber = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 14).value)
            relatedFiArrangementNumber = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 15).value)

            tradeDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 16).value)
            effectiveDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 17).value)
            maturityDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 18).value)
            arrangementType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 19).value)
            buyCurrencyId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 20).value)
            buyAmount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 21).value)
            sellCurrencyId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 22).value)
            sellAmount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 23).value)
            exchangeRate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 24).value)
            description = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(iCurrentRow, 25).value)

            ' The stop test needs all 25 columns to be empty. A single filled cell, even one that
            ' holds only a description, keeps the row and keeps the reading going.
            If providerRoleAndResponsibility = "" And endInvestorId = "" And endInvestorUniqueIdType = "" And endInvestorName = "" And endInvestorType = "" And providerRoleAndResponsibility = "" _
                And fundId = "" And fundUniqueIdType = "" And fundName = "" And fundManagementOrBroker = "" And counterPartyId = "" And counterPartyUniqueIdType = "" _
                And counterPartyName = "" And countryId = "" And fiArrangementNumber = "" And relatedFiArrangementNumber = "" And tradeDate = "" And effectiveDate = "" _
                And maturityDate = "" And arrangementType = "" And buyCurrencyId = "" And buyAmount = "" And sellCurrencyId = "" And sellAmount = "" _
                And exchangeRate = "" And description = "" Then
                'No data
                isNoData = True
            Else
                Dim contentRow As TextRow
                contentRow = New TextRow()
                contentRow.cells = New String(totalColumn + 5) {}
                contentRow.cells(0) = dataSetName   ' It is not total column => it is total cell. Change it if you change the template
                contentRow.cells(1) = dataSetId
                contentRow.cells(2) = dataSetVersion
                contentRow.cells(3) = cmnHeaderOrganizationId
                contentRow.cells(4) = cmnHeaderDataSetDate

                ' Sheet column n goes to slot n + 4. GenerateXml and both validators read these
                ' fixed slots, so inserting a column in the template shifts every index after it.
                contentRow.cells(5) = providerRoleAndResponsibility
                contentRow.cells(6) = endInvestorId
                contentRow.cells(7) = endInvestorUniqueIdType
                contentRow.cells(8) = endInvestorName
                contentRow.cells(9) = endInvestorType
                contentRow.cells(10) = fundId
                contentRow.cells(11) = fundUniqueIdType
                contentRow.cells(12) = fundName
                contentRow.cells(13) = fundManagementOrBroker
                contentRow.cells(14) = counterPartyId
                contentRow.cells(15) = counterPartyUniqueIdType
                contentRow.cells(16) = counterPartyName
                contentRow.cells(17) = countryId
                contentRow.cells(18) = fiArrangementNumber
                contentRow.cells(19) = relatedFiArrangementNumber
                contentRow.cells(20) = tradeDate
                contentRow.cells(21) = effectiveDate
                contentRow.cells(22) = maturityDate
                contentRow.cells(23) = arrangementType
                contentRow.cells(24) = buyCurrencyId
                contentRow.cells(25) = buyAmount
                contentRow.cells(26) = sellCurrencyId
                contentRow.cells(27) = sellAmount
                contentRow.cells(28) = exchangeRate
                contentRow.cells(29) = description
                ' The sheet row number reaches the XML as LineNo. ValidationEventHandler reads it
                ' back to report schema errors against the right sheet row.
                contentRow.cells(30) = iCurrentRow.ToString()

                contentRow = contentRow.removeDescription()  ' Remove descriptions
                dataContents.Add(contentRow)
            End If
            ' Update the needed row to the next
            iCurrentRow = iCurrentRow + 1
        Loop

        ' Copy to array and return
        Dim result(0 To dataContents.Count - 1) As TextRow
        For i As Integer = 0 To dataContents.Count - 1 Step 1
            result(i) = dataContents(i)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Turns rows from GetDataContent, or the single row from GetDataHeader, into a DF_HPI object
    ''' and returns it serialized as XML text. Only the first row's slots 0 to 4 are checked: if any
    ''' is blank after Trim the result is Nothing, otherwise the header comes from that row. Content
    ''' is grouped by comparing each row with the one before it, so input order decides the tree.
    ''' Errors go to the caller.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows As TextRow()) As String
        ' Map to DF_HPI object
        Dim DF_HPIData As New BelviRex.ClsHPI.DF_HPI()
        Dim isNoData As Boolean = False

        Try
            ' The loop body runs at most once. The first row either supplies the header and exits,
            ' or makes the function return Nothing. With an empty array the body never runs, so
            ' nothing is returned early and the XML carries no header values.
            For Each row In textRows
                If (Not row.cells(0).Trim() = "") And (Not row.cells(1).Trim() = "") And (Not row.cells(2).Trim() = "") And (Not row.cells(3).Trim() = "") And (Not row.cells(4).Trim() = "") Then
                    ' Header
                    DF_HPIData.name = StringUtility.nullToEmptyString(row.cells(0).ToString())
                    DF_HPIData.type = StringUtility.nullToEmptyString(row.cells(1).ToString())
                    DF_HPIData.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString())
                    DF_HPIData.CommonHeader = New BelviRex.ClsHPI.DataSetCommonHeader()
                    DF_HPIData.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString())
                    DF_HPIData.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString())

                    DF_HPIData.DF_HPI_Header = New BelviRex.ClsHPI.DF_HPIDF_HPI_Header()

                    'check header has data or not
                    If (textRows.Length = 1) And (row.cells(5).ToString() + row.cells(6).ToString() + row.cells(7).ToString() + row.cells(8).ToString() + row.cells(9).ToString() + row.cells(10).ToString() + row.cells(11).ToString() + row.cells(12).ToString() + row.cells(13).ToString() + row.cells(14).ToString() + row.cells(15).ToString() + row.cells(16).ToString() + row.cells(17).ToString() + row.cells(18).ToString() + row.cells(19).ToString() + row.cells(20).ToString() + row.cells(21).ToString() + row.cells(22).ToString() + row.cells(23).ToString() + row.cells(24).ToString() + row.cells(25).ToString() + row.cells(26).ToString() + row.cells(27).ToString() + row.cells(28).ToString() + row.cells(29).ToString() + row.cells(30).ToString()) = "" Then
                        isNoData = True
                    End If
                    Exit For
                Else
                    Return Nothing
                End If
            Next

            If Not isNoData Then

                ' These hold the previous row's provider role and end-investor key. They start
                ' empty and are set at the end of every pass, so each row is compared only with
                ' the row just before it.
                Dim tempPrrHeaderProviderRoleAndResponsibility As String = ""
                Dim tempEITHeaderEndInvestorIdCode As String = ""

                ' GET RECORD VALUES
                Dim providerRoleAndResponsibility As String = ""
                Dim endInvestorGroupId As String = ""

                ' All three arrays get textRows.Length + 1 slots (0 To Length). Each row adds at
                ' most one entry to any of them, so no index can pass Length. Slots that are not
                ' used stay Nothing.
                Dim totalAnyRecord As Integer = textRows.Length
                Dim contentRecordGroupArr(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroup
                Dim endInvestorDetails(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
                Dim dataGroupDetail(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails


                ' These are the current indexes for the record group, the end investor within that
                ' group, and the data group within that investor. A new group resets the lower two
                ' to 0, and a new investor resets the data-group index.
                Dim countAnyRecord As Integer = 0
                Dim countEndInvestorDetail As Integer = 0
                Dim countAnyDataGroups As Integer = 0

                'construct the detail records
                For Each dataRow In textRows

                    providerRoleAndResponsibility = StringUtility.nullToEmptyString(dataRow.cells(5).ToString())

                    'generating common id values for end investor grouping purposes
                    endInvestorGroupId = StringUtility.nullToEmptyString(dataRow.cells(6).ToString()) & StringUtility.nullToEmptyString(dataRow.cells(7).ToString()) & StringUtility.nullToEmptyString(dataRow.cells(8).ToString()) & StringUtility.nullToEmptyString(dataRow.cells(9).ToString())


                    'confirm whether group of end investor details record had changed
                    If IsNothing(contentRecordGroupArr(0)) Then 'starting first end investor section 

                        'setting up record level details for the new end investor initial section
                        contentRecordGroupArr(countAnyRecord) = New BelviRex.ClsHPI.DF_HPIContentRecordGroup
                        ' This branch runs for the first row only, while no group exists yet. The
                        ' group holds references to endInvestorDetails and dataGroupDetail, not
                        ' copies, so rows added later into the same arrays show up here until a
                        ' ReDim replaces them.
                        With contentRecordGroupArr(countAnyRecord)
                            ' The first row fills slot 0 at every level: group 0, investor 0 and
                            ' data group 0, with all three counters still at 0.
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(dataRow.cells(5).ToString())

                            'setting up first end investor details record for the initial section
                            endInvestorDetails(countEndInvestorDetail) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
                            With endInvestorDetails(countEndInvestorDetail)
                                .EndInvestorId = StringUtility.nullToEmptyString(dataRow.cells(6).ToString())
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(7).ToString())
                                .EndInvestorName = StringUtility.nullToEmptyString(dataRow.cells(8).ToString())
                                .EndInvestorType = StringUtility.nullToEmptyString(dataRow.cells(9).ToString())

                                dataGroupDetail(countAnyDataGroups) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
                                'configure details of first end investor 
                                With dataGroupDetail(countAnyDataGroups)

                                    .FundId = StringUtility.nullToEmptyString(dataRow.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(dataRow.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(dataRow.cells(13).ToString())
                                    .CounterPartyId = StringUtility.nullToEmptyString(dataRow.cells(14).ToString())
                                    .CounterPartyUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(15).ToString())
                                    .CounterPartyName = StringUtility.nullToEmptyString(dataRow.cells(16).ToString())
                                    .CountryId = StringUtility.nullToEmptyString(dataRow.cells(17).ToString())
                                    .FiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(18).ToString())
                                    .RelatedFiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(19).ToString())
                                    .TradeDate = StringUtility.nullToEmptyString(dataRow.cells(20).ToString())
                                    .EffectiveDate = StringUtility.nullToEmptyString(dataRow.cells(21).ToString())
                                    .MaturityDate = StringUtility.nullToEmptyString(dataRow.cells(22).ToString())
                                    .ArrangementType = StringUtility.nullToEmptyString(dataRow.cells(23).ToString())
                                    .BuyCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(24).ToString())
                                    .BuyAmount = StringUtility.nullToEmptyString(dataRow.cells(25).ToString())
                                    .SellCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(26).ToString())
                                    .SellAmount = StringUtility.nullToEmptyString(dataRow.cells(27).ToString())
                                    .ExchangeRate = StringUtility.nullToEmptyString(dataRow.cells(28).ToString())
                                    .Description = StringUtility.nullToEmptyString(dataRow.cells(29).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(dataRow.cells(30).ToString())

                                End With
                                'attach details to end investor details
                                .DataGroupInfo = dataGroupDetail
                            End With

                            'attach end investor group details to root record
                            .EndInvestorGroupInfo = endInvestorDetails
                        End With
                    Else

                        ' Example with provider roles P, P, Q and end-investor keys X, Y, Y. Row 1
                        ' builds group 0 with investor X. Row 2 keeps P but changes the key, so
                        ' group 0 gains investor Y at index 1. Row 3 changes the role, so group 1
                        ' starts with its own investor Y even though the key matches row 2. A role
                        ' that reappears after a different one starts another group rather than
                        ' joining the earlier one.
                        If tempPrrHeaderProviderRoleAndResponsibility <> providerRoleAndResponsibility Then 'starting of new record group

                            'reset detail grouping counts
                            countAnyRecord = countAnyRecord + 1
                            ' Both lower counters go back to 0 because the ReDims below give the
                            ' new group fresh arrays to fill from slot 0.
                            countEndInvestorDetail = 0
                            countAnyDataGroups = 0

                            'create new object for record group
                            contentRecordGroupArr(countAnyRecord) = New BelviRex.ClsHPI.DF_HPIContentRecordGroup()

                            With contentRecordGroupArr(countAnyRecord)

                                .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(dataRow.cells(5).ToString())

                                ' Get End Investor Detail
                                ReDim endInvestorDetails(totalAnyRecord)
                                endInvestorDetails(countEndInvestorDetail) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
                                With endInvestorDetails(countEndInvestorDetail)
                                    .EndInvestorId = StringUtility.nullToEmptyString(dataRow.cells(6).ToString())
                                    .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(7).ToString())
                                    .EndInvestorName = StringUtility.nullToEmptyString(dataRow.cells(8).ToString())
                                    .EndInvestorType = StringUtility.nullToEmptyString(dataRow.cells(9).ToString())

                                    'Set data group values
                                    ReDim dataGroupDetail(totalAnyRecord)
                                    dataGroupDetail(countAnyDataGroups) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

                                    With dataGroupDetail(countAnyDataGroups)
                                        .FundId = StringUtility.nullToEmptyString(dataRow.cells(10).ToString())
                                        .FundUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(11).ToString())
                                        .FundName = StringUtility.nullToEmptyString(dataRow.cells(12).ToString())
                                        .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(dataRow.cells(13).ToString())
                                        .CounterPartyId = StringUtility.nullToEmptyString(dataRow.cells(14).ToString())
                                        .CounterPartyUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(15).ToString())
                                        .CounterPartyName = StringUtility.nullToEmptyString(dataRow.cells(16).ToString())
                                        .CountryId = StringUtility.nullToEmptyString(dataRow.cells(17).ToString())
                                        .FiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(18).ToString())
                                        .RelatedFiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(19).ToString())
                                        .TradeDate = StringUtility.nullToEmptyString(dataRow.cells(20).ToString())
                                        .EffectiveDate = StringUtility.nullToEmptyString(dataRow.cells(21).ToString())
                                        .MaturityDate = StringUtility.nullToEmptyString(dataRow.cells(22).ToString())
                                        .ArrangementType = StringUtility.nullToEmptyString(dataRow.cells(23).ToString())
                                        .BuyCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(24).ToString())
                                        .BuyAmount = StringUtility.nullToEmptyString(dataRow.cells(25).ToString())
                                        .SellCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(26).ToString())
                                        .SellAmount = StringUtility.nullToEmptyString(dataRow.cells(27).ToString())
                                        .ExchangeRate = StringUtility.nullToEmptyString(dataRow.cells(28).ToString())
                                        .Description = StringUtility.nullToEmptyString(dataRow.cells(29).ToString())
                                        .LineNo = StringUtility.nullToEmptyString(dataRow.cells(30).ToString())
                                    End With

                                    'Assign end investor data group
                                    .DataGroupInfo = dataGroupDetail

                                End With

                                'attach end investor group to record group 
                                .EndInvestorGroupInfo = endInvestorDetails

                            End With

                        ElseIf tempEITHeaderEndInvestorIdCode <> endInvestorGroupId Then ' new end investor but same record group

                            'increment to reflect the new end investor section 
                            countEndInvestorDetail = countEndInvestorDetail + 1
                            'reset the increment for the data grouping to handle new set of data group
                            countAnyDataGroups = 0

                            ' Same group, new investor. The investor is written into the next slot
                            ' of the array this group already refers to, so the group sees it
                            ' through that shared reference.
                            With contentRecordGroupArr(countAnyRecord)

                                'add investor grouping record
                                endInvestorDetails(countEndInvestorDetail) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
                                With endInvestorDetails(countEndInvestorDetail)
                                    'configure details of present entity
                                    .EndInvestorId = StringUtility.nullToEmptyString(dataRow.cells(6).ToString())
                                    .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(7).ToString())
                                    .EndInvestorName = StringUtility.nullToEmptyString(dataRow.cells(8).ToString())
                                    .EndInvestorType = StringUtility.nullToEmptyString(dataRow.cells(9).ToString())

                                    'Set data group values
                                    ReDim dataGroupDetail(totalAnyRecord)
                                    dataGroupDetail(countAnyDataGroups) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    With dataGroupDetail(countAnyDataGroups)
                                        .FundId = StringUtility.nullToEmptyString(dataRow.cells(10).ToString())
                                        .FundUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(11).ToString())
                                        .FundName = StringUtility.nullToEmptyString(dataRow.cells(12).ToString())
                                        .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(dataRow.cells(13).ToString())
                                        .CounterPartyId = StringUtility.nullToEmptyString(dataRow.cells(14).ToString())
                                        .CounterPartyUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(15).ToString())
                                        .CounterPartyName = StringUtility.nullToEmptyString(dataRow.cells(16).ToString())
                                        .CountryId = StringUtility.nullToEmptyString(dataRow.cells(17).ToString())
                                        .FiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(18).ToString())
                                        .RelatedFiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(19).ToString())
                                        .TradeDate = StringUtility.nullToEmptyString(dataRow.cells(20).ToString())
                                        .EffectiveDate = StringUtility.nullToEmptyString(dataRow.cells(21).ToString())
                                        .MaturityDate = StringUtility.nullToEmptyString(dataRow.cells(22).ToString())
                                        .ArrangementType = StringUtility.nullToEmptyString(dataRow.cells(23).ToString())
                                        .BuyCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(24).ToString())
                                        .BuyAmount = StringUtility.nullToEmptyString(dataRow.cells(25).ToString())
                                        .SellCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(26).ToString())
                                        .SellAmount = StringUtility.nullToEmptyString(dataRow.cells(27).ToString())
                                        .ExchangeRate = StringUtility.nullToEmptyString(dataRow.cells(28).ToString())
                                        .Description = StringUtility.nullToEmptyString(dataRow.cells(29).ToString())
                                        .LineNo = StringUtility.nullToEmptyString(dataRow.cells(30).ToString())
                                    End With
                                    ' assign data group record of the present end investor
                                    .DataGroupInfo = dataGroupDetail
                                End With

                                'Add investor grouping detail record
                                .EndInvestorGroupInfo = endInvestorDetails

                            End With

                        Else ' same end investor, new data group record

                            ' Same role and same key as the row before, so only a data group is
                            ' added, in the next slot of the current investor's array.
                            countAnyDataGroups = countAnyDataGroups + 1

                            With contentRecordGroupArr(countAnyRecord)
                                With endInvestorDetails(countEndInvestorDetail)
                                    dataGroupDetail(countAnyDataGroups) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
                                    With dataGroupDetail(countAnyDataGroups)
                                        .FundId = StringUtility.nullToEmptyString(dataRow.cells(10).ToString())
                                        .FundUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(11).ToString())
                                        .FundName = StringUtility.nullToEmptyString(dataRow.cells(12).ToString())
                                        .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(dataRow.cells(13).ToString())
                                        .CounterPartyId = StringUtility.nullToEmptyString(dataRow.cells(14).ToString())
                                        .CounterPartyUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(15).ToString())
                                        .CounterPartyName = StringUtility.nullToEmptyString(dataRow.cells(16).ToString())
                                        .CountryId = StringUtility.nullToEmptyString(dataRow.cells(17).ToString())
                                        .FiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(18).ToString())
                                        .RelatedFiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(19).ToString())
                                        .TradeDate = StringUtility.nullToEmptyString(dataRow.cells(20).ToString())
                                        .EffectiveDate = StringUtility.nullToEmptyString(dataRow.cells(21).ToString())
                                        .MaturityDate = StringUtility.nullToEmptyString(dataRow.cells(22).ToString())
                                        .ArrangementType = StringUtility.nullToEmptyString(dataRow.cells(23).ToString())
                                        .BuyCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(24).ToString())
                                        .BuyAmount = StringUtility.nullToEmptyString(dataRow.cells(25).ToString())
                                        .SellCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(26).ToString())
                                        .SellAmount = StringUtility.nullToEmptyString(dataRow.cells(27).ToString())
                                        .ExchangeRate = StringUtility.nullToEmptyString(dataRow.cells(28).ToString())
                                        .Description = StringUtility.nullToEmptyString(dataRow.cells(29).ToString())
                                        .LineNo = StringUtility.nullToEmptyString(dataRow.cells(30).ToString())
                                    End With
                                    .DataGroupInfo = dataGroupDetail
                                End With
                                .EndInvestorGroupInfo = endInvestorDetails
                            End With

                        End If

                    End If 'same group of end investor initial side records

                    ' Saved after whichever branch ran, so the next row is compared with this one.
                    tempPrrHeaderProviderRoleAndResponsibility = providerRoleAndResponsibility
                    tempEITHeaderEndInvestorIdCode = endInvestorGroupId

                Next dataRow

                ' Get real Content grouped records 
                Dim lastTotalAnyRecord As Integer = 0
                ' Counts the filled group slots. Groups are written to consecutive indexes from 0
                ' because countAnyRecord only grows by one, so the filled slots are 0 to count - 1
                ' and the copy below can index contentRecordGroupArr directly. Example: three rows
                ' in two groups fill slots 0 and 1 of four, giving a two-element array.
                For Each contentRecordGroupChk1 In contentRecordGroupArr
                    If Not IsNothing(contentRecordGroupChk1) Then
                        lastTotalAnyRecord = lastTotalAnyRecord + 1
                    End If
                Next

                Dim DF_HPIContentRecordGroupArr(0 To lastTotalAnyRecord - 1) As BelviRex.ClsHPI.DF_HPIContentRecordGroup
                lastTotalAnyRecord = 0
                For Each contentRecordGroupChk2 In contentRecordGroupArr
                    If Not IsNothing(contentRecordGroupChk2) Then
                        DF_HPIContentRecordGroupArr(lastTotalAnyRecord) = contentRecordGroupArr(lastTotalAnyRecord)
                        lastTotalAnyRecord = lastTotalAnyRecord + 1
                    End If
                Next

                'assign the details received to the object to creating XML
                DF_HPIData.DF_HPI_Content = DF_HPIContentRecordGroupArr

            End If

        Catch ex As Exception
            ' The error is passed to the caller, and no XML is produced after a failure.
            Throw ex
        End Try

        ' Write to xml and return xml string
        Dim writer As XmlSerializer = New XmlSerializer(DF_HPIData.GetType())
        Dim strXml As New StringBuilder()
        Using utf8Writer As New Utf8StringWriter()
            writer.Serialize(utf8Writer, DF_HPIData)
            strXml.Append(utf8Writer.ToString())
            Return strXml.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function


    ''' <summary>
    ''' Builds the same DF_HPI object and XML as GenerateXml, but without grouping. Each row becomes
    ''' its own record group with one end investor and one data group, and a lone header-only row
    ''' gets no special handling, so it becomes a group with empty fields. The same first-row header
    ''' test applies and returns Nothing when any of slots 0 to 4 is blank.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows As TextRow()) As String
        ' Map to DF_HPI object
        Dim DF_HPIData As New BelviRex.ClsHPI.DF_HPI()

        Try
            ' As in GenerateXml, only the first row is checked. It either sets the header and
            ' exits the loop, or makes the function return Nothing.
            For Each row In textRows
                If (Not row.cells(0).Trim() = "") And (Not row.cells(1).Trim() = "") And (Not row.cells(2).Trim() = "") And (Not row.cells(3).Trim() = "") And (Not row.cells(4).Trim() = "") Then
                    ' Header
                    DF_HPIData.name = StringUtility.nullToEmptyString(row.cells(0).ToString())
                    DF_HPIData.type = StringUtility.nullToEmptyString(row.cells(1).ToString())
                    DF_HPIData.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString())
                    DF_HPIData.CommonHeader = New BelviRex.ClsHPI.DataSetCommonHeader()
                    DF_HPIData.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString())
                    DF_HPIData.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString())
                    DF_HPIData.DF_HPI_Header = New BelviRex.ClsHPI.DF_HPIDF_HPI_Header()
                    Exit For
                Else
                    Return Nothing
                End If
            Next

            Dim totalAnyRecord As Integer = textRows.Length
            ' There are Length + 1 group slots. One per row fills slots 0 to Length - 1, so only
            ' the last slot stays Nothing, and the count and copy below drop it.
            Dim contentRecordGroupArr(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroup
            Dim endInvestorDetails(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
            Dim dataGroupDetail(0 To totalAnyRecord) As BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails


            ' countEndInvestorDetail and countAnyDataGroups are never changed, so both stay 0 for
            ' every row.
            Dim countAnyRecord As Integer = 0
            Dim countEndInvestorDetail As Integer = 0
            Dim countAnyDataGroups As Integer = 0

            'construct the detail records
            For Each dataRow In textRows

                'create new object for record group
                contentRecordGroupArr(countAnyRecord) = New BelviRex.ClsHPI.DF_HPIContentRecordGroup()

                With contentRecordGroupArr(countAnyRecord)

                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(dataRow.cells(5).ToString())

                    ' Get End Investor Detail
                    ReDim endInvestorDetails(countEndInvestorDetail)
                    endInvestorDetails(countEndInvestorDetail) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetails
                    With endInvestorDetails(countEndInvestorDetail)
                        .EndInvestorId = StringUtility.nullToEmptyString(dataRow.cells(6).ToString())
                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(7).ToString())
                        .EndInvestorName = StringUtility.nullToEmptyString(dataRow.cells(8).ToString())
                        .EndInvestorType = StringUtility.nullToEmptyString(dataRow.cells(9).ToString())

                        'Set data group values
                        ReDim dataGroupDetail(countAnyDataGroups)
                        dataGroupDetail(countAnyDataGroups) = New BelviRex.ClsHPI.DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

                        With dataGroupDetail(countAnyDataGroups)
                            .FundId = StringUtility.nullToEmptyString(dataRow.cells(10).ToString())
                            .FundUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(11).ToString())
                            .FundName = StringUtility.nullToEmptyString(dataRow.cells(12).ToString())
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(dataRow.cells(13).ToString())
                            .CounterPartyId = StringUtility.nullToEmptyString(dataRow.cells(14).ToString())
                            .CounterPartyUniqueIdType = StringUtility.nullToEmptyString(dataRow.cells(15).ToString())
                            .CounterPartyName = StringUtility.nullToEmptyString(dataRow.cells(16).ToString())
                            .CountryId = StringUtility.nullToEmptyString(dataRow.cells(17).ToString())
                            .FiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(18).ToString())
                            .RelatedFiArrangementNumber = StringUtility.nullToEmptyString(dataRow.cells(19).ToString())
                            .TradeDate = StringUtility.nullToEmptyString(dataRow.cells(20).ToString())
                            .EffectiveDate = StringUtility.nullToEmptyString(dataRow.cells(21).ToString())
                            .MaturityDate = StringUtility.nullToEmptyString(dataRow.cells(22).ToString())
                            .ArrangementType = StringUtility.nullToEmptyString(dataRow.cells(23).ToString())
                            .BuyCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(24).ToString())
                            .BuyAmount = StringUtility.nullToEmptyString(dataRow.cells(25).ToString())
                            .SellCurrencyId = StringUtility.nullToEmptyString(dataRow.cells(26).ToString())
                            .SellAmount = StringUtility.nullToEmptyString(dataRow.cells(27).ToString())
                            .ExchangeRate = StringUtility.nullToEmptyString(dataRow.cells(28).ToString())
                            .Description = StringUtility.nullToEmptyString(dataRow.cells(29).ToString())
                            .LineNo = StringUtility.nullToEmptyString(dataRow.cells(30).ToString())
                        End With

                        'Assign end investor data group
                        .DataGroupInfo = dataGroupDetail

                    End With

                    'attach end investor group details to root record
                    .EndInvestorGroupInfo = endInvestorDetails

                End With

                ' One group per row, in input order, so group n comes from textRows(n) and carries
                ' that row's LineNo.
                countAnyRecord += 1
            Next dataRow


            ' Get real Content grouped records
            Dim lastTotalAnyRecord As Integer = 0
            ' This is the same compaction as in GenerateXml. Here the filled slots are 0 to Length
            ' - 1.
            For Each contentRecordGroupChk1 In contentRecordGroupArr
                If Not IsNothing(contentRecordGroupChk1) Then
                    lastTotalAnyRecord = lastTotalAnyRecord + 1
                End If
            Next

            Dim DF_HPIContentRecordGroupArr(0 To lastTotalAnyRecord - 1) As BelviRex.ClsHPI.DF_HPIContentRecordGroup
            lastTotalAnyRecord = 0
            For Each contentRecordGroupChk2 In contentRecordGroupArr
                If Not IsNothing(contentRecordGroupChk2) Then
                    DF_HPIContentRecordGroupArr(lastTotalAnyRecord) = contentRecordGroupArr(lastTotalAnyRecord)
                    lastTotalAnyRecord = lastTotalAnyRecord + 1
                End If
            Next

            'assign the details received to the object to creating XML
            DF_HPIData.DF_HPI_Content = DF_HPIContentRecordGroupArr


        Catch ex As Exception
            ' The error is passed to the caller, and no XML is produced after a failure.
            Throw ex
        End Try

        ' Write to xml and return xml string
        Dim writer As XmlSerializer = New XmlSerializer(DF_HPIData.GetType())
        Dim strXml As New StringBuilder()
        Using utf8Writer As New Utf8StringWriter()
            writer.Serialize(utf8Writer, DF_HPIData)
            strXml.Append(utf8Writer.ToString())
            Return strXml.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using
    End Function

    ''' <summary>
    ''' Loads strXML into an XmlDocument and validates it against a single schema file. Each problem
    ''' found goes to ValidationEventHandler, which appends it to schemaValidationErrors. Because a
    ''' handler is supplied, schema violations do not throw, and the caller reads the shared string
    ''' afterwards. Text that is not well-formed XML, or a schema file that cannot be opened, throws
    ''' out of this method.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        ' Adds a trailing backslash so the file name joins onto the folder, turning "Schemas" into
        ' "Schemas\". A value that already ends in one is left as it is.
        Dim schemaDir As String = SystemConstant.SchemaDirectory().Trim
        If Not schemaDir.EndsWith("\") Then schemaDir = schemaDir + "\"

        ' The file opened is built from the schema directory,
        ' Globals.ThisWorkbook.tempDataFileName and ".xsd", and this is the path used for
        ' validation.
        xsdPath = schemaDir & Globals.ThisWorkbook.tempDataFileName & ".xsd"

        Using objXmlSchemaValidation As Xml.XmlReader = Xml.XmlReader.Create(xsdPath)

            'Create Instance Of XmlDocument Class and load the XML file into it
            Dim objXmlDocument As New Xml.XmlDocument
            ' The handler finds the sheet row from the LineNo values inside this document, not
            ' from positions in the string.
            objXmlDocument.LoadXml(strXML)
            'Add the schema into the schemas collection
            objXmlDocument.Schemas.Add("", objXmlSchemaValidation)
            'Call the Validate method of xmlDocument
            objXmlDocument.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub

    ''' <summary>
    ''' Checks rows built by GetDataContent and appends each failure to customValidationErrors as a
    ''' sheet row number and a message. A first pass checks the five header slots. A second pass,
    ''' run only if the string is still empty, checks the fields each provider role requires, the
    ''' exchange rate and the order of the three dates. Second-pass row numbers count up from
    ''' SchemaManager.GetStartRow() instead of reading slot 30, so they match the sheet when rows
    ''' are consecutive from the start row.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows As TextRow())

        Dim iCurrentRow As Integer = SchemaManager.GetStartRow()

        ' Dates are held as whole numbers, with -1 meaning blank or not convertible. Every date
        ' comparison below first requires the later date to be above -1.
        Dim startinvDate As Integer
        Dim tradeDate As Integer
        Dim effectiveDate As Integer
        Dim maturityDate As Integer

        startinvDate = -1
        tradeDate = -1
        effectiveDate = -1
        maturityDate = -1

        Dim prrHeaderProviderRoleAndResponsibility As String = ""
        Dim eITHeaderEndInvestorIdCode As String = ""
        Dim eITHeaderEndInvestorUniqueIdType As String = ""
        Dim eITHeaderEndInvestorName As String = ""
        Dim eITHeaderEndInvestorType As String = ""
        Dim fArrHeaderFundId As String = ""
        Dim fArrHeaderFundUniqueIdType As String = ""
        Dim fArrHeaderFundName As String = ""
        Dim fArrHeaderFundManagementOrBroker As String = ""
        Dim artHeaderArrangementType As String = ""
        Dim lfIdHeaderExchangeRate As String = ""
        Dim artHeaderDescription As String = ""

        'Check the header values within this foreach loop
        For Each row In textRows

            ' Header errors use the fixed row numbers 1 to 5, the sheet rows of B1 to B5, whatever
            ' the start row is.
            If StringUtility.nullToEmptyString(row.cells(0).ToString()) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (1).ToString & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If

            If StringUtility.nullToEmptyString(row.cells(1).ToString()) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (2).ToString & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If

            If StringUtility.nullToEmptyString(row.cells(2).ToString()) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (3).ToString & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If

            If StringUtility.nullToEmptyString(row.cells(3).ToString()) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (4).ToString & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If

            If StringUtility.nullToEmptyString(row.cells(4).ToString()) = "" Then
                customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & (5).ToString & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            Else
                ' A date in the form YYYY-MM-DD loses its hyphens and becomes the number YYYYMMDD,
                ' so a later date is a larger number. Text that does not convert leaves
                ' startinvDate unchanged, which is -1 on the first row, and no error is reported
                ' for it.
                Try
                    startinvDate = CInt(row.cells(4).ToString().Replace("-", ""))
                Catch ex As Exception
                    'Can't convert to Date
                End Try
            End If

            ' Stops after the first row with any header error, since every content row repeats the
            ' same header slots. It also stops at once if the string already held text on entry.
            If customValidationErrors <> "" Then
                Exit For
            End If
        Next

        ' The content rules run only when no header error has been recorded.
        If customValidationErrors = "" Then

            For Each row In textRows

                ' Reset for each row, so a blank date cell does not reuse the previous row's
                ' value.
                tradeDate = -1
                effectiveDate = -1
                maturityDate = -1

                ' Rows from GetDataContent have no Nothing slots, so these reads normally
                ' complete. If one threw, the empty Catch would end the reads for that row, and
                ' the later fields would keep the previous row's values.
                Try
                    prrHeaderProviderRoleAndResponsibility = StringUtility.nullToEmptyString(row.cells(5).ToString())
                    eITHeaderEndInvestorIdCode = StringUtility.nullToEmptyString(row.cells(6).ToString())
                    eITHeaderEndInvestorUniqueIdType = StringUtility.nullToEmptyString(row.cells(7).ToString())
                    eITHeaderEndInvestorName = StringUtility.nullToEmptyString(row.cells(8).ToString())
                    eITHeaderEndInvestorType = StringUtility.nullToEmptyString(row.cells(9).ToString())

                    fArrHeaderFundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                    fArrHeaderFundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                    fArrHeaderFundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                    fArrHeaderFundManagementOrBroker = StringUtility.nullToEmptyString(row.cells(13).ToString())

                    If StringUtility.nullToEmptyString(row.cells(20).ToString()) <> "" Then
                        Try
                            tradeDate = CInt(row.cells(20).ToString().Replace("-", ""))
                        Catch ex As Exception
                            'Can't convert to Date
                        End Try
                    End If

                    If StringUtility.nullToEmptyString(row.cells(21).ToString()) <> "" Then
                        Try
                            effectiveDate = CInt(row.cells(21).ToString().Replace("-", ""))
                        Catch ex As Exception
                            'Can't convert to Date
                        End Try
                    End If

                    If StringUtility.nullToEmptyString(row.cells(22).ToString()) <> "" Then
                        Try
                            maturityDate = CInt(row.cells(22).ToString().Replace("-", ""))
                        Catch ex As Exception
                            'Can't convert to Date
                        End Try
                    End If

                    artHeaderArrangementType = StringUtility.nullToEmptyString(row.cells(23).ToString())

                    lfIdHeaderExchangeRate = StringUtility.nullToEmptyString(row.cells(28).ToString())
                    artHeaderDescription = StringUtility.nullToEmptyString(row.cells(29).ToString())
                Catch ex As Exception
                End Try

                ' Field rules apply only when a provider role is set, and each missing field adds
                ' its own message. 0703600004 and 0703600005 require End Investor Id, Unique Id
                ' Type and Name. 0703600003 and 0703600005 require End Investor Type. The
                ' Arrangement Type rule also sits inside this block, so it is not checked on a row
                ' with no provider role.
                If prrHeaderProviderRoleAndResponsibility <> "" Then
                    If (eITHeaderEndInvestorIdCode = "") And (prrHeaderProviderRoleAndResponsibility = "0703600004" Or prrHeaderProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If

                    If (eITHeaderEndInvestorUniqueIdType = "") And (prrHeaderProviderRoleAndResponsibility = "0703600004" Or prrHeaderProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If

                    If (eITHeaderEndInvestorName = "") And (prrHeaderProviderRoleAndResponsibility = "0703600004" Or prrHeaderProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If

                    If (eITHeaderEndInvestorType = "") And (prrHeaderProviderRoleAndResponsibility = "0703600003" Or prrHeaderProviderRoleAndResponsibility = "0703600005") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If


                    ' For code 0703600003, Fund Id, Fund Unique Id Type and Fund Name are all
                    ' required. The fund management field below is required for either 0703600002
                    ' or 0703600003.
                    If (fArrHeaderFundId = "" And prrHeaderProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If

                    If (fArrHeaderFundUniqueIdType = "" And prrHeaderProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If

                    If (fArrHeaderFundName = "" And prrHeaderProviderRoleAndResponsibility = "0703600003") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data."
                    End If

                    If (fArrHeaderFundManagementOrBroker = "" And (prrHeaderProviderRoleAndResponsibility = "0703600002" Or prrHeaderProviderRoleAndResponsibility = "0703600003")) Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003, Fund Management Company/Broker Company must have data."
                    End If

                    ' Compares the raw Arrangement Type text. Codes survive as text because
                    ' RenderTemplate set the whole column to the text format.
                    If (artHeaderDescription = "" And artHeaderArrangementType = "0503700029") Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "If Arrangement Type is 0503700029, Description must have data."
                    End If
                End If

                'Check the Exchange rate must be More thant 0
                Try
                    ' AndAlso skips the conversion for an empty rate. A rate that cannot be parsed
                    ' as a number throws into the empty Catch and adds no error. Any number at or
                    ' below 0, such as 0, -0.5 or -2, is reported.
                    If lfIdHeaderExchangeRate <> "" AndAlso System.Convert.ToDecimal(lfIdHeaderExchangeRate) <= 0 Then
                        customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "Exchange Rate Must be More than 0."
                    End If
                Catch
                End Try

                'Check Trade Date <= Data Set Date
                If (tradeDate > startinvDate) And (tradeDate > -1) Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "Trade Date must be <= Data Set Date."
                End If

                'Check if Effective >= Trade Date
                If (effectiveDate < tradeDate) And (effectiveDate > -1) Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "Effective Date must be >= Trade Date."
                End If

                'Check if Maturity >= Effective Date
                If (maturityDate < effectiveDate) And (maturityDate > -1) Then
                    customValidationErrors = customValidationErrors & SystemConstant.RowSeparator & iCurrentRow.ToString & SystemConstant.ColumnSeparator & "Maturity Date must be >= Effective Date."
                End If

                ' Advances once per row, matching GetDataContent's row-by-row reading from the
                ' start row.
                iCurrentRow = iCurrentRow + 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' XmlDocument.Validate calls this for each schema problem found in ValidateXML. It works out
    ''' which sheet row the problem belongs to and appends one entry to schemaValidationErrors with
    ''' four fields after the row number: the message, the failing node's XML and the parent
    ''' element's XML. The entry format is row number, message, node XML and parent XML, separated
    ''' by ColumnSeparator.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Dim line As Integer = 0

        Try
            Dim validationException As Xml.Schema.XmlSchemaValidationException = e.Exception
            ' If anything in this method throws, the error is dropped. The outer Catch is empty
            ' and nothing is appended. A source node with no element parent, such as an attribute
            ' or the root element, gets an empty parent text.
            Dim xmlSourceObject As Xml.XmlNode = validationException.SourceObject
            ' For a bad attribute this is the attribute text, such as name="...". For an element
            ' it is the whole element with its content.
            Dim sourceObject As String = xmlSourceObject.OuterXml
            Dim parentNode As Xml.XmlElement = TryCast(xmlSourceObject.ParentNode, Xml.XmlElement)
            Dim parentXmlSrc As String = If(parentNode Is Nothing, "", parentNode.OuterXml)
            Dim lineNumber As String = ""

            'Getting lineNumber from attribute value on xml content or row element
            If parentXmlSrc.IndexOf("LineNo") <> 0 Then
                Try
                    ' Example: a parent that starts <Element LineNo="12"> gives the text after
                    ' LineNo=" and is cut at the first ">, leaving 12.
                    Dim parentStartData As String = parentXmlSrc.Substring(parentXmlSrc.IndexOf("LineNo="""))
                    Dim parentStartDataItem As String = parentStartData.Replace("LineNo=""", "")
                    Dim parentDataFinalItem As String = parentStartDataItem.Substring(0, parentStartDataItem.IndexOf("""" & ">"))
                    lineNumber = parentDataFinalItem
                Catch ex As Exception

                End Try
            End If

            'Getting lineNumber by manual row processing when lineNumber on content is invalid or unknown
            If lineNumber = "" Then
                ' Used when no LineNo was found. The node text is upper-cased and tested in this
                ' order, and the first match wins, giving the sheet row of the matching header
                ' cell. The rows match those CustomValidateExcelContent uses for header errors.
                ' Example: a DataSetDate element contains none of the earlier words, so it gets 5.
                ' A node matching none of them keeps an empty row number.
                If sourceObject.ToUpper.IndexOf("NAME") > -1 Then
                    lineNumber = "1"
                ElseIf sourceObject.ToUpper.IndexOf("TYPE") > -1 Then
                    lineNumber = "2"
                ElseIf sourceObject.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    lineNumber = "3"
                ElseIf sourceObject.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    lineNumber = "4"
                ElseIf sourceObject.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    lineNumber = "5"
                End If
            End If

            ' Appends even when lineNumber is empty, so every schema problem that gets this far is
            ' recorded.
            schemaValidationErrors = schemaValidationErrors & SystemConstant.RowSeparator & lineNumber & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & sourceObject & SystemConstant.ColumnSeparator & parentXmlSrc

        Catch ex As Exception
        End Try
    End Sub
End Class
