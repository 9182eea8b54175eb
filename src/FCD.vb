' Builds a fixed 27-column Excel entry sheet for one data set, reads it back as flat text rows,
' turns those rows into an XML document through the ClsFCD classes, and checks the result.
' RenderTemplate lays out the sheet. GetDataHeader and GetDataContent read the five header cells
' in B1:B5 and the content rows into TextRow arrays of 33 slots: 0-4 hold the header, 5-31 hold
' sheet columns 1-27, and 32 holds the sheet row number. GenerateXml nests consecutive rows by
' role and end investor, while GenerateXml_byValidation gives each row its own group. ValidateXML
' sends each schema error to ValidationEventHandler, and CustomValidateExcelContent applies
' cross-field rules. Both add their findings to shared Shared strings that nothing in this class
' clears.
Imports System.Windows.Forms
Imports BelviRex.SystemConstant
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports BelviRex.ClsFCD
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Every member is Shared, so the two error strings are one copy for the whole process, and every
''' caller sees what earlier validation runs left in them.
''' </summary>
Public Class FCD

    ''' <summary>
    ''' Schema errors added by ValidationEventHandler, one record per error: RowSeparator, then
    ''' sheet row, message, failing node XML and parent XML, each after a ColumnSeparator. The field
    ''' starts as Nothing, which VB string concatenation and = comparison treat as empty text.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    ''' <summary>
    ''' Rule errors from CustomValidateExcelContent, each stored as RowSeparator, row number,
    ''' ColumnSeparator, message. That method also tests whether this text is empty to decide
    ''' whether the header checks passed, so text left from an earlier run changes what it checks.
    ''' </summary>
    Public Shared customValidationErrors As String
    ''' <summary>
    ''' Number of content columns on the sheet, A to AA. Text rows are sized with ReDim
    ''' cells(totalColumn + 5), which gives an upper bound of 32 and 33 slots: 5 header, 27 content,
    ''' 1 row number. Adding a column means changing this value and every fixed slot index in the
    ''' methods below.
    ''' </summary>
    Public Shared totalColumn As Integer = 27 'Set Number of column
#Region "create Excel Sheet with LockCell and add DataValidation"
    ''' <summary>
    ''' Lays out the active sheet in this order: header values in B1:B3, a text-formatted
    ''' Organization Id and Data Set Date in B4:B5, code lists in hidden columns from 50 on,
    ''' drop-downs on the coded columns, column titles on the content header row, and the row locks.
    ''' Errors in the list block are shown in a message box and the layout goes on. Any other error
    ''' is shown in a message box, not thrown.
    ''' </summary>
    Public Shared Sub RenderTemplate()

        ' This runs before any cell is written. The Lock_Rows calls at the end of the layout set
        ' the row locks again.
        WorkbookContentManager.UnLock_All()

        'add the header row
        Dim pRow As Integer
        Dim pColumn As Integer

        ' The sheet name selects the target sheet. The data file name is the schema name passed to
        ' SchemaManager for the header attributes and the code lists.
        Dim pSheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim pSchemaName As String = Globals.ThisWorkbook.currentDataFileName

        ' GetSheetIndexByName sets this before any cell is touched. The -1 only remains if no
        ' workbook is active, and then nothing uses it.
        Dim sheetIndex As Integer = -1

        ' Code lists start at column 50. startcolumn keeps that start so pColumn can walk the list
        ' columns twice: once to write the lists and once to point the drop-downs at them.
        pColumn = 50
        Dim startcolumn As Integer = 50

        Try
            ' With no active workbook the whole layout is skipped without any message.
            Dim excel_currentWorkbook As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not excel_currentWorkbook Is Nothing Then
                Dim excel_Workbook As Microsoft.Office.Interop.Excel.Workbook = excel_currentWorkbook
                Dim excel_AllWorksheets As Microsoft.Office.Interop.Excel.Sheets = excel_Workbook.Sheets

                ' The sheet is found by name in the active workbook. Every later write goes
                ' through this index into the Sheets collection.
                sheetIndex = WorkbookContentManager.GetSheetIndexByName(excel_currentWorkbook, pSheetName)

                ' The culture is set before the Data Set Date text is built and before cells are
                ' written.
                WorkbookContentManager.SetCultureInfo("en-AU")
                Dim strSchema_Name As String = ""
                Dim strSchema_Type As String = ""
                Dim strSchema_Version As String = ""

                Dim Lst_ReportingFundMngCompany As String() = Nothing 'DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails.FundManagementOrBrokerCompany
                ' Each variable holds one code list read from the schema. Each list is written
                ' down its own hidden column and sizes the drop-down that points at that column.
                Dim Lst_RoleAndResponsibility As String() = Nothing
                Dim Lst_Deposit_Account_Typ As String() = Nothing
                Dim Lst_AccType As String() = Nothing
                Dim Lst_Deposit_Acc_Typ As String() = Nothing
                Dim Lst_Country_Id As String() = Nothing
                Dim Lst_Term_Type_Id As String() = Nothing
                Dim Lst_InterestRateTyp As String() = Nothing
                Dim Lst_Unit As String() = Nothing
                Dim Lst_Currency_Typ As String() = Nothing
                Dim Lst_CounterPartySwiftCode As String() = Nothing 'DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails.CounterPartySwiftCode 

                ' The three header values are the schema's name, type and schemaVersion
                ' attributes. All three are read with the same third argument, "fixed".
                strSchema_Name = SchemaManager.GetAttributeValue(pSchemaName, "name", "fixed")
                strSchema_Type = SchemaManager.GetAttributeValue(pSchemaName, "type", "fixed")
                strSchema_Version = SchemaManager.GetAttributeValue(pSchemaName, "schemaVersion", "fixed")

                ' Errors from here to the last drop-down go to the inner Catch. That Catch reports
                ' them and lets the titles, hiding and locks below still run.
                Try
                    ' Each list is read by its code. O_V0225 is read twice and fills both the
                    ' second and the fourth list column.
                    Lst_RoleAndResponsibility = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0PRR") 'Lst_RoleAndResponsibility 
                    Lst_Deposit_Account_Typ = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "O_V0225") 'Lst_Deposit_Account_Typ
                    Lst_AccType = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "O_V0EIT") 'Lst_AccType
                    Lst_Deposit_Acc_Typ = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "O_V0225") 'Lst_Deposit_Acc_Typ
                    Lst_Country_Id = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0249") 'Lst_Country_Id
                    Lst_Term_Type_Id = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0DCT") 'Lst_Term_Type_Id 
                    Lst_InterestRateTyp = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0ACT") 'Lst_InterestRateTyp 
                    Lst_Unit = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "O_V0TMU") 'Lst_Unit 
                    Lst_Currency_Typ = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0CPT") 'Lst_Currency_Typ 
                    Lst_CounterPartySwiftCode = BelviRex.SchemaManager.GetClassificationValueList(pSchemaName, "M_V0053") 'Lst_CounterPartySwiftCode 

                    ' Header values go in column B, rows 1 to 3, beside the labels that are set
                    ' later in column A.
                    excel_AllWorksheets.Item(sheetIndex).Cells(1, 2) = strSchema_Name
                    excel_AllWorksheets.Item(sheetIndex).Cells(2, 2) = strSchema_Type
                    excel_AllWorksheets.Item(sheetIndex).Cells(3, 2) = strSchema_Version

                    ' B4, the Organization Id input, is blanked on every render. It is formatted
                    ' as text so an id typed there keeps any leading zeros.
                    excel_AllWorksheets.Item(sheetIndex).Cells(4, 2) = ""
                    excel_AllWorksheets.Item(sheetIndex).Cells(4, 2).NumberFormat = "@"

                    ' The text format has to be set before the value is written. Text like
                    ' yyyy-MM-dd written into a General cell is turned by Excel into a date
                    ' serial, and GetDataHeader would then read back a different value.
                    excel_AllWorksheets.Item(sheetIndex).Cells(5, 2).NumberFormat = "@"

                    ' The value is the year, a dash, then the month and day of the returned date,
                    ' two digits each. For example, a returned date in month 6 on day 30 gives the
                    ' year followed by -06-30.
                    Dim toDay As Date = DateTimeUtility.LastDayOfMonth(Now())
                    excel_AllWorksheets.Item(sheetIndex).Cells(5, 2) = (toDay.Year).ToString & "-" & toDay.ToString("MM-dd")

                    If Not IsNothing(Lst_ReportingFundMngCompany) Then
                        For I As Integer = 0 To Lst_ReportingFundMngCompany.Length - 1
                            excel_AllWorksheets.Item(sheetIndex).Cells(I + 1, pColumn - 1) = Lst_ReportingFundMngCompany(I)
                        Next
                    End If

                    ' Each list runs from row 1 down, one code per row, so a list of n codes fills
                    ' rows 1 to n of its column. The drop-down formulas below build exactly that
                    ' range from the list's Length.
                    For i As Integer = 0 To Lst_RoleAndResponsibility.Length - 1
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_RoleAndResponsibility(i)
                    Next

                    ' Each increment moves to the next list column. The role codes are in column
                    ' 50, and the following nine lists take columns 51 to 59 in the order of these
                    ' loops.
                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Deposit_Account_Typ.Length - 1
                        ' Holds the first O_V0225 list, in column 51.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Deposit_Account_Typ(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_AccType.Length - 1
                        ' Holds the O_V0EIT list, in column 52.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_AccType(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Deposit_Acc_Typ.Length - 1
                        ' Holds the second O_V0225 list, in column 53.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Deposit_Acc_Typ(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Country_Id.Length - 1
                        ' Holds the M_V0249 list, in column 54.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Country_Id(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Term_Type_Id.Length - 1
                        ' Holds the M_V0DCT list, in column 55.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Term_Type_Id(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_InterestRateTyp.Length - 1
                        ' Holds the M_V0ACT list, in column 56.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_InterestRateTyp(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Unit.Length - 1
                        ' Holds the O_V0TMU list, in column 57.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Unit(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_Currency_Typ.Length - 1
                        ' Holds the M_V0CPT list, in column 58.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_Currency_Typ(i)
                    Next

                    pColumn = pColumn + 1

                    For i As Integer = 0 To Lst_CounterPartySwiftCode.Length - 1
                        ' Holds the M_V0053 list, in column 59, the last list column.
                        excel_AllWorksheets.Item(sheetIndex).Cells(i + 1, pColumn) = Lst_CounterPartySwiftCode(i)
                    Next

                    ' Rewinds to column 50 so the drop-down block steps through the list columns
                    ' in the same order they were written. Each increment there has to match one
                    ' increment above.
                    pColumn = startcolumn

                    '==== Apply Validation ====

                    'Provider Role and Responsibility = 0703600004, 0703600005
                    'End Investor Id Required
                    'End Investor Unique Id Type Required
                    'End Investor Name Required
                    'End Investor Type Optional

                    'Provider Role and Responsibility = 0703600003, 0703600005
                    'End Investor Type Required

                    'Provider Role and Responsibility = 0703600003
                    'Fund Id Required
                    'Fund Unique Id Type Required
                    'Fund Name Required

                    'Provider Role and Responsibility = 0703600002,0703600003 
                    'Fund Management Company/Broker Company Required

                    'Provider Role and Responsibility at column 1 and treat as list box
                    Dim ProviderRoleAndResponsibility As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(1)
                    ' Excel refuses Validation.Add on cells that already carry a rule, so any
                    ' earlier rule on the column is deleted first. This also makes a repeated
                    ' render replace rules instead of failing.
                    ProviderRoleAndResponsibility.Validation.Delete()
                    ' Whole column A gets a list with a stop alert, which rejects typed values not
                    ' in the list. Formula1 is an absolute range over column 50, rows 1 to the
                    ' role list length. For example, 6 role codes and column 50 written as AX give
                    ' =$AX$1:$AX$6.
                    ProviderRoleAndResponsibility.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_RoleAndResponsibility.Length.ToString() & "")

                    ' Width 20 is set and AutoFit runs straight after it. The AutoFit loop near
                    ' the end fits column 1 again.
                    ProviderRoleAndResponsibility.ColumnWidth = 20
                    ProviderRoleAndResponsibility.AutoFit()
                    'End Investor Unique Id Type at column 3 and treat as list box
                    pColumn = pColumn + 1
                    ' Column C takes its list from column 51, and its range length comes from the
                    ' first O_V0225 list.
                    Dim EndInvestorUniqueIdType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(3)
                    EndInvestorUniqueIdType.Validation.Delete()
                    EndInvestorUniqueIdType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Deposit_Account_Typ.Length.ToString() & "")

                    EndInvestorUniqueIdType.ColumnWidth = 20
                    'End Investor Type at column 5 and treat as list box
                    pColumn = pColumn + 1
                    ' Column E takes its list from column 52, sized by the O_V0EIT list.
                    Dim EndInvestorType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(5)
                    EndInvestorType.Validation.Delete()
                    EndInvestorType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_AccType.Length.ToString() & "")

                    EndInvestorType.ColumnWidth = 20

                    'Fund Unique Id Type at column 7 and treat as list box
                    pColumn = pColumn + 1
                    ' Column G takes its list from column 53, sized by the second O_V0225 list.
                    Dim FundUniqueIdType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(7)
                    FundUniqueIdType.Validation.Delete()
                    FundUniqueIdType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Deposit_Acc_Typ.Length.ToString() & "")
                    FundUniqueIdType.ColumnWidth = 20
                    'Country Id at column 12 and treat as list box
                    pColumn = pColumn + 1
                    ' Column L takes its list from column 54, sized by the M_V0249 list.
                    Dim CountryId As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(12)
                    CountryId.Validation.Delete()
                    CountryId.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Country_Id.Length.ToString() & "")

                    CountryId.ColumnWidth = 20

                    'Deposit Account Type at column 14 and treat as list box
                    pColumn = pColumn + 1
                    ' Column N takes its list from column 55, sized by the M_V0DCT list.
                    Dim DepositAccountType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(14)
                    DepositAccountType.Validation.Delete()
                    DepositAccountType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Term_Type_Id.Length.ToString() & "")
                    DepositAccountType.ColumnWidth = 20
                    'Account Type at column 15 and treat as list box
                    pColumn = pColumn + 1
                    ' Column O takes its list from column 56, sized by the M_V0ACT list.
                    Dim AccountType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(15)
                    AccountType.Validation.Delete()
                    AccountType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_InterestRateTyp.Length.ToString() & "")
                    AccountType.ColumnWidth = 20

                    'Term Unit at column 17 and treat as list box
                    pColumn = pColumn + 1
                    ' Column Q takes its list from column 57, sized by the O_V0TMU list.
                    Dim TermUnit As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(17)
                    TermUnit.Validation.Delete()
                    TermUnit.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Unit.Length.ToString() & "")

                    TermUnit.ColumnWidth = 20
                    'Interest Rate Type at column 19 and treat as list box
                    pColumn = pColumn + 1
                    ' Column S takes its list from column 58, sized by the M_V0CPT list.
                    Dim InterestRateType As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(19)
                    InterestRateType.Validation.Delete()
                    InterestRateType.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_Currency_Typ.Length.ToString() & "")
                    InterestRateType.ColumnWidth = 20

                    'Currency Id at column 22 and treat as list box
                    pColumn = pColumn + 1
                    ' Column V takes its list from column 59, sized by the M_V0053 list. After
                    ' this step pColumn is 59, which the hiding loop later uses as its last
                    ' column.
                    Dim CurrencyId As Microsoft.Office.Interop.Excel.Range = excel_AllWorksheets.Item(sheetIndex).columns(22)
                    CurrencyId.Validation.Delete()
                    CurrencyId.Validation.Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(pColumn) & "$" & Lst_CounterPartySwiftCode.Length.ToString() & "")
                    CurrencyId.ColumnWidth = 20

                Catch ex As Exception
                    ' A message is shown here instead of rethrowing, so the layout goes on.
                    ' pColumn keeps whatever value it had when the error happened, and the hiding
                    ' loop uses that value as its end.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                Dim locknRange As Integer

                'clear all validation
                For locknRange = 0 To 30
                    ' The whole-column drop-downs also reach rows 1 to 6. This removes any rule
                    ' there for column indexes 0 to 30, so the header block takes free text.
                    excel_AllWorksheets.Item(sheetIndex).Range(WorkbookContentManager.ColumnIndexToColumnLetter(locknRange) & "1:" & WorkbookContentManager.ColumnIndexToColumnLetter(locknRange) & "6").Validation.Delete()
                Next

                If Not IsNothing(Lst_ReportingFundMngCompany) Then
                    excel_AllWorksheets.Item(sheetIndex).Cells(4, 2).Validation.Delete()

                    'adding new validation from Sheet
                    excel_AllWorksheets.Item(sheetIndex).Cells(4, 2).Validation. _
                                                                   Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, _
                                                                   AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, _
                                                                   [Operator]:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, _
                                                                   Formula1:="=$" & WorkbookContentManager.ColumnIndexToColumnLetter(startcolumn - 1) & "$1:$" & WorkbookContentManager.ColumnIndexToColumnLetter(startcolumn - 1) & "$" & Lst_ReportingFundMngCompany.Length.ToString() & "")
                End If

                ' One Range variable for each header label, each header value and each content
                ' column title. They are filled just below and styled one after another.
                Dim lblName, lblType, lblSchemaVersion, lblOrganizationId, lblDataSetDate, txtName, txtType, txtSchemaVersion, txtDataSetDate, _
                    lblProviderRoleAndReponsibility, End_Investor_Id, End_Investor_Unique_Id_Type, End_Investor_Name, End_Investor_Type, _
                    Fund_Id, Fund_Unique_Id_Type, FUND_NAME, FUND_MANAGEMENT_COMPANY_BROKER_COMPANY, Counter_Party_SWIFT_Code, Counter_Party_Name, Country_Id, _
                    Account_Number, Deposit_Account_Type, Account_Type, Term, Term_Unit, Deposit_Maturity_Date, Interest_Rate_Type, Interest_Rate, Interest_Rate_Margin, Currency_Id, _
                    Original_Currency_Deposit_Amount, Original_Currency_Withdrawal_Amount, Original_Currency_Outstanding_Amount, USD_Equivalent_Outstanding_Amount, _
                    Description As Range

                'For Header
                lblName = excel_AllWorksheets.Item(sheetIndex).Cells(1, 1)
                lblType = excel_AllWorksheets.Item(sheetIndex).Cells(2, 1)
                lblSchemaVersion = excel_AllWorksheets.Item(sheetIndex).Cells(3, 1)
                lblOrganizationId = excel_AllWorksheets.Item(sheetIndex).Cells(4, 1)
                lblDataSetDate = excel_AllWorksheets.Item(sheetIndex).Cells(5, 1)
                ' The txt ranges point at the values written earlier in B1:B3 and B5. B4 gets no
                ' value styling and keeps only its text format.
                txtName = excel_AllWorksheets.Item(sheetIndex).Cells(1, 2)
                txtType = excel_AllWorksheets.Item(sheetIndex).Cells(2, 2)
                txtSchemaVersion = excel_AllWorksheets.Item(sheetIndex).Cells(3, 2)
                txtDataSetDate = excel_AllWorksheets.Item(sheetIndex).Cells(5, 2)

                'For content header row
                pRow = Globals.ThisWorkbook.contentHeaderRow
                ' The title cells map one to one onto sheet columns 1 to 27, the order
                ' GetDataContent reads. Sheet column c lands in text row slot c + 4, the slot
                ' GenerateXml and CustomValidateExcelContent use for it.
                lblProviderRoleAndReponsibility = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 1)
                End_Investor_Id = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 2)
                End_Investor_Unique_Id_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 3)
                End_Investor_Name = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 4)
                End_Investor_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 5)
                Fund_Id = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 6)
                Fund_Unique_Id_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 7)
                FUND_NAME = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 8)
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 9)
                Counter_Party_SWIFT_Code = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 10)
                Counter_Party_Name = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 11)
                Country_Id = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 12)
                Account_Number = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 13)
                Deposit_Account_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 14)
                Account_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 15)
                Term = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 16)
                Term_Unit = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 17)
                Deposit_Maturity_Date = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 18)
                Interest_Rate_Type = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 19)
                Interest_Rate = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 20)
                Interest_Rate_Margin = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 21)
                Currency_Id = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 22)
                Original_Currency_Deposit_Amount = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 23)
                Original_Currency_Withdrawal_Amount = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 24)
                Original_Currency_Outstanding_Amount = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 25)
                USD_Equivalent_Outstanding_Amount = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 26)
                Description = excel_AllWorksheets.Item(sheetIndex).Cells(pRow, 27)

                'For Header
                lblName.Value = "Name"
                lblName.Validation.Delete()
                lblName.Interior.ColorIndex = 36
                lblName.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblName.Borders.ColorIndex = 48
                ' Column A's width is set here, but the AutoFit loop near the end decides the
                ' final width of columns 1 to 29.
                lblName.ColumnWidth = 16

                ' Value cells are left aligned and free of validation, and they keep the values
                ' written above.
                txtName.HorizontalAlignment = XlHAlign.xlHAlignLeft
                txtName.Interior.ColorIndex = 15
                txtName.Borders.ColorIndex = 2
                txtName.Validation.Delete()

                lblType.Value = "Type"
                lblType.Validation.Delete()
                lblType.Interior.ColorIndex = 36
                lblType.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblType.Borders.ColorIndex = 48

                txtType.HorizontalAlignment = XlHAlign.xlHAlignLeft
                txtType.Validation.Delete()
                txtType.Interior.ColorIndex = 15
                txtType.Borders.ColorIndex = 2

                lblSchemaVersion.Value = "Schema version"
                lblSchemaVersion.Validation.Delete()
                lblSchemaVersion.Interior.ColorIndex = 36
                lblSchemaVersion.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblSchemaVersion.Borders.ColorIndex = 48

                txtSchemaVersion.HorizontalAlignment = XlHAlign.xlHAlignLeft
                txtSchemaVersion.Validation.Delete()
                txtSchemaVersion.Interior.ColorIndex = 15
                txtSchemaVersion.Borders.ColorIndex = 2

                ' Organization Id has only a label here. Its input cell B4 keeps the empty value
                ' and the text format set earlier.
                lblOrganizationId.Value = "Organization Id"
                lblOrganizationId.Validation.Delete()
                lblOrganizationId.Interior.ColorIndex = 36
                lblOrganizationId.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblOrganizationId.Borders.ColorIndex = 48

                lblDataSetDate.Value = "Data Set Date"
                lblDataSetDate.Validation.Delete()
                lblDataSetDate.Interior.ColorIndex = 36
                lblDataSetDate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblDataSetDate.Borders.ColorIndex = 48

                ' Text format is set again so the Data Set Date written earlier stays text.
                txtDataSetDate.NumberFormat = "@"
                txtDataSetDate.HorizontalAlignment = XlHAlign.xlHAlignLeft
                txtDataSetDate.Validation.Delete()

                ' The whole content column is formatted as text so codes such as 0703600004 or
                ' 018042 keep their leading zero when typed. CustomValidateExcelContent compares
                ' them as exact text, so a code without its zero would match no rule.
                lblProviderRoleAndReponsibility.EntireColumn.NumberFormat = "@"
                lblProviderRoleAndReponsibility.Value = StringUtility.MergeString("Provider Role and Responsibility", 25, 0)
                ' Validation is also removed from each title cell, because the whole-column
                ' drop-downs reach the title row.
                lblProviderRoleAndReponsibility.Validation.Delete()
                lblProviderRoleAndReponsibility.Interior.ColorIndex = 36
                lblProviderRoleAndReponsibility.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                lblProviderRoleAndReponsibility.Borders.ColorIndex = 48

                End_Investor_Id.EntireColumn.NumberFormat = "@"
                End_Investor_Id.Value = StringUtility.MergeString("End Investor Id", 25, 0)
                End_Investor_Id.Validation.Delete()
                End_Investor_Id.Interior.ColorIndex = 36
                End_Investor_Id.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                End_Investor_Id.Borders.ColorIndex = 48

                End_Investor_Unique_Id_Type.EntireColumn.NumberFormat = "@"
                End_Investor_Unique_Id_Type.Value = StringUtility.MergeString("End Investor Unique Id Type", 25, 0)
                End_Investor_Unique_Id_Type.Validation.Delete()
                End_Investor_Unique_Id_Type.Interior.ColorIndex = 36
                End_Investor_Unique_Id_Type.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                End_Investor_Unique_Id_Type.Borders.ColorIndex = 48

                End_Investor_Name.EntireColumn.NumberFormat = "@"
                End_Investor_Name.Value = StringUtility.MergeString("End Investor Name", 25, 0)
                End_Investor_Name.Validation.Delete()
                End_Investor_Name.Interior.ColorIndex = 36
                End_Investor_Name.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                End_Investor_Name.Borders.ColorIndex = 48

                End_Investor_Type.EntireColumn.NumberFormat = "@"
                End_Investor_Type.Value = StringUtility.MergeString("End Investor Type", 25, 0)
                End_Investor_Type.Validation.Delete()
                End_Investor_Type.Interior.ColorIndex = 36
                End_Investor_Type.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                End_Investor_Type.Borders.ColorIndex = 48

                Fund_Id.EntireColumn.NumberFormat = "@"
                Fund_Id.Value = StringUtility.MergeString("Fund Id", 25, 0)
                Fund_Id.Validation.Delete()
                Fund_Id.Interior.ColorIndex = 36
                Fund_Id.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Fund_Id.Borders.ColorIndex = 48

                Fund_Unique_Id_Type.EntireColumn.NumberFormat = "@"
                Fund_Unique_Id_Type.Value = StringUtility.MergeString("Fund Unique Id Type", 25, 0)
                Fund_Unique_Id_Type.Validation.Delete()
                Fund_Unique_Id_Type.Interior.ColorIndex = 36
                Fund_Unique_Id_Type.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Fund_Unique_Id_Type.Borders.ColorIndex = 48

                FUND_NAME.EntireColumn.NumberFormat = "@"
                FUND_NAME.Value = StringUtility.MergeString("Fund Name", 25, 0)
                FUND_NAME.Validation.Delete()
                FUND_NAME.Interior.ColorIndex = 36
                FUND_NAME.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                FUND_NAME.Borders.ColorIndex = 48

                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.EntireColumn.NumberFormat = "@"
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.Value = StringUtility.MergeString("Fund Management Company/Broker Company", 25, 0)
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.Validation.Delete()
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.Interior.ColorIndex = 36
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                FUND_MANAGEMENT_COMPANY_BROKER_COMPANY.Borders.ColorIndex = 48

                Counter_Party_SWIFT_Code.EntireColumn.NumberFormat = "@"
                Counter_Party_SWIFT_Code.Value = StringUtility.MergeString("Counter Party SWIFT Code", 25, 0)
                Counter_Party_SWIFT_Code.Validation.Delete()
                Counter_Party_SWIFT_Code.Interior.ColorIndex = 36
                Counter_Party_SWIFT_Code.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Counter_Party_SWIFT_Code.Borders.ColorIndex = 48

                Counter_Party_Name.EntireColumn.NumberFormat = "@"
                Counter_Party_Name.Value = StringUtility.MergeString("Counter Party Name", 25, 0)
                Counter_Party_Name.Validation.Delete()
                Counter_Party_Name.Interior.ColorIndex = 36
                Counter_Party_Name.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Counter_Party_Name.Borders.ColorIndex = 48

                Country_Id.EntireColumn.NumberFormat = "@"
                Country_Id.Value = StringUtility.MergeString("Country Id", 25, 0)
                Country_Id.Validation.Delete()
                Country_Id.Interior.ColorIndex = 36
                Country_Id.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Country_Id.Borders.ColorIndex = 48

                Account_Number.EntireColumn.NumberFormat = "@"
                Account_Number.Value = StringUtility.MergeString("Account Number", 25, 0)
                Account_Number.Validation.Delete()
                Account_Number.Interior.ColorIndex = 36
                Account_Number.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Account_Number.Borders.ColorIndex = 48

                Deposit_Account_Type.EntireColumn.NumberFormat = "@"
                Deposit_Account_Type.Value = StringUtility.MergeString("Deposit Account Type", 25, 0)
                Deposit_Account_Type.Validation.Delete()
                Deposit_Account_Type.Interior.ColorIndex = 36
                Deposit_Account_Type.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Deposit_Account_Type.Borders.ColorIndex = 48

                Account_Type.EntireColumn.NumberFormat = "@"
                Account_Type.Value = StringUtility.MergeString("Account Type", 25, 0)
                Account_Type.Validation.Delete()
                Account_Type.Interior.ColorIndex = 36
                Account_Type.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Account_Type.Borders.ColorIndex = 48

                Term.EntireColumn.NumberFormat = "@"
                Term.Value = StringUtility.MergeString("Term", 25, 0)
                Term.Validation.Delete()
                Term.Interior.ColorIndex = 36
                Term.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Term.Borders.ColorIndex = 48

                Term_Unit.EntireColumn.NumberFormat = "@"
                Term_Unit.Value = StringUtility.MergeString("Term Unit", 25, 0)
                Term_Unit.Validation.Delete()
                Term_Unit.Interior.ColorIndex = 36
                Term_Unit.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Term_Unit.Borders.ColorIndex = 48

                Deposit_Maturity_Date.EntireColumn.NumberFormat = "@"
                Deposit_Maturity_Date.Value = StringUtility.MergeString("Deposit Maturity Date", 25, 0)
                Deposit_Maturity_Date.Validation.Delete()
                Deposit_Maturity_Date.Interior.ColorIndex = 36
                Deposit_Maturity_Date.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Deposit_Maturity_Date.Borders.ColorIndex = 48

                Interest_Rate_Type.EntireColumn.NumberFormat = "@"
                Interest_Rate_Type.Value = StringUtility.MergeString("Interest Rate Type", 25, 0)
                Interest_Rate_Type.Validation.Delete()
                Interest_Rate_Type.Interior.ColorIndex = 36
                Interest_Rate_Type.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Interest_Rate_Type.Borders.ColorIndex = 48

                Interest_Rate.EntireColumn.NumberFormat = "@"
                Interest_Rate.Value = StringUtility.MergeString("Interest Rate", 25, 0)
                Interest_Rate.Validation.Delete()
                Interest_Rate.Interior.ColorIndex = 36
                Interest_Rate.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Interest_Rate.Borders.ColorIndex = 48

                Interest_Rate_Margin.EntireColumn.NumberFormat = "@"
                Interest_Rate_Margin.Value = StringUtility.MergeString("Interest Rate Margin", 25, 0)
                Interest_Rate_Margin.Validation.Delete()
                Interest_Rate_Margin.Interior.ColorIndex = 36
                Interest_Rate_Margin.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Interest_Rate_Margin.Borders.ColorIndex = 48

                Currency_Id.EntireColumn.NumberFormat = "@"
                Currency_Id.Value = StringUtility.MergeString("Currency Id", 25, 0)
                Currency_Id.Validation.Delete()
                Currency_Id.Interior.ColorIndex = 36
                Currency_Id.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Currency_Id.Borders.ColorIndex = 48

                Original_Currency_Deposit_Amount.EntireColumn.NumberFormat = "@"
                Original_Currency_Deposit_Amount.Value = StringUtility.MergeString("Original Currency Deposit Amount", 25, 0)
                Original_Currency_Deposit_Amount.Validation.Delete()
                Original_Currency_Deposit_Amount.Interior.ColorIndex = 36
                Original_Currency_Deposit_Amount.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Original_Currency_Deposit_Amount.Borders.ColorIndex = 48

                Original_Currency_Withdrawal_Amount.EntireColumn.NumberFormat = "@"
                Original_Currency_Withdrawal_Amount.Value = StringUtility.MergeString("Original Currency Withdrawal Amount", 25, 0)
                Original_Currency_Withdrawal_Amount.Validation.Delete()
                Original_Currency_Withdrawal_Amount.Interior.ColorIndex = 36
                Original_Currency_Withdrawal_Amount.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Original_Currency_Withdrawal_Amount.Borders.ColorIndex = 48

                Original_Currency_Outstanding_Amount.EntireColumn.NumberFormat = "@"
                Original_Currency_Outstanding_Amount.Value = StringUtility.MergeString("Original Currency Outstanding Amount", 25, 0)
                Original_Currency_Outstanding_Amount.Validation.Delete()
                Original_Currency_Outstanding_Amount.Interior.ColorIndex = 36
                Original_Currency_Outstanding_Amount.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Original_Currency_Outstanding_Amount.Borders.ColorIndex = 48

                USD_Equivalent_Outstanding_Amount.EntireColumn.NumberFormat = "@"
                USD_Equivalent_Outstanding_Amount.Value = StringUtility.MergeString("USD Equivalent Outstanding Amount", 25, 0)
                USD_Equivalent_Outstanding_Amount.Validation.Delete()
                USD_Equivalent_Outstanding_Amount.Interior.ColorIndex = 36
                USD_Equivalent_Outstanding_Amount.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                USD_Equivalent_Outstanding_Amount.Borders.ColorIndex = 48

                Description.EntireColumn.NumberFormat = "@"
                Description.Value = StringUtility.MergeString("Description", 25, 0)
                Description.Validation.Delete()
                Description.Interior.ColorIndex = 36
                Description.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft
                Description.Borders.ColorIndex = 48

                'Hide the list columns
                Dim l As Integer
                ' Hides columns 49 up to pColumn. After a full run that is columns 49 to 59, which
                ' keeps the code lists out of view while the drop-downs still read them.
                For l = startcolumn - 1 To pColumn
                    excel_AllWorksheets.Item(sheetIndex).Columns(l).Hidden = True
                Next

                ' This runs after every title and width is set, so these fits give the final
                ' widths of columns 1 to 29.
                For l = 1 To 29
                    excel_AllWorksheets.Item(sheetIndex).Columns(l).AutoFit()
                Next

                ' Lock Existing Cell 
                WorkbookContentManager.Lock_Rows(True, 1, pRow)

                'Lock complex Account and Transaction 
                WorkbookContentManager.Lock_Rows(False, 4, pRow - 2)

                ' Leaves the selection on cell A8 once the layout is done.
                excel_AllWorksheets.Item(sheetIndex).Range("A8:A8").Select()

            End If

        Catch ex As Exception
            ' Errors outside the list block, for example from the sheet lookup or the title cells,
            ' end the layout here with a message. Nothing is rethrown to the caller.
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the header as zero or one TextRow, in the same 33-slot layout as content rows, with
    ''' all content slots blank. GenerateXml treats a lone row like this as a header-only document.
    ''' </summary>
    Public Shared Function GetDataHeader(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()
        'Header
        'Name
        'Type
        'SchemaVersion 
        'OrganizationId
        'DataSetDate

        Dim isEndLoop As Boolean = False
        ' An untyped ArrayList gathers the rows, which are copied into a typed array at the end.
        Dim arlist As New ArrayList()
        Dim pLine As TextRow

        WorkbookContentManager.SetCultureInfo("en-AU")

        ' The body runs at most once. Either all five header cells are empty and the loop ends
        ' with no row, or one row is built and isEndLoop is set at the end of it.
        While Not isEndLoop
            Dim strSchemaName, strOrganizationID, strSchemaVersion, strDataSetDate, strType As String
            strSchemaName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
            'Type
            strType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
            'SchemaVersion
            strSchemaVersion = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
            'OrganizationId
            strOrganizationID = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
            'DataSetDate
            strDataSetDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

            ' All five cells must be empty to count as no header. A sheet with only a Data Set
            ' Date still gives a row, with blanks in the other four slots.
            Dim rowIsEmpty As Boolean = (strSchemaName = String.Empty) And (strType = String.Empty) And (strSchemaVersion = String.Empty) And (strOrganizationID = String.Empty) And (strDataSetDate = String.Empty)

            If rowIsEmpty Then

                isEndLoop = True

            End If

            If Not isEndLoop Then

                pLine = New TextRow()
                ' An upper bound of 32 gives 33 slots, the same shape as content rows, so the
                ' generators and validators can index any row the same way.
                ReDim pLine.cells(totalColumn + 5)
                'Header
                pLine.cells(0) = strSchemaName
                pLine.cells(1) = strType
                pLine.cells(2) = strSchemaVersion

                pLine.cells(3) = strOrganizationID
                pLine.cells(4) = strDataSetDate

                'End investor level
                pLine.cells(5) = ""
                pLine.cells(6) = ""
                pLine.cells(7) = ""
                pLine.cells(8) = ""
                pLine.cells(9) = ""

                'Account level
                pLine.cells(10) = ""
                pLine.cells(11) = ""
                pLine.cells(12) = ""
                pLine.cells(13) = ""
                pLine.cells(14) = ""
                pLine.cells(15) = ""
                pLine.cells(16) = ""
                pLine.cells(17) = ""
                pLine.cells(18) = ""
                pLine.cells(19) = ""
                pLine.cells(20) = ""
                pLine.cells(21) = ""
                pLine.cells(22) = ""
                'Deposit
                pLine.cells(23) = ""
                pLine.cells(24) = ""
                pLine.cells(25) = ""
                pLine.cells(26) = ""
                pLine.cells(27) = ""
                pLine.cells(28) = ""
                pLine.cells(29) = ""
                pLine.cells(30) = ""
                pLine.cells(31) = ""
                'Line number at the end.
                pLine.cells(32) = ""
                pLine = pLine.removeDescription()
                arlist.Add(pLine)
                isEndLoop = True
            End If
        End While

        ' For zero rows the bounds 0 To -1 give an empty array, not Nothing.
        Dim header(0 To arlist.Count() - 1) As TextRow
        For i As Integer = 0 To arlist.Count - 1
            header(i) = arlist(i)
        Next
        Return header
    End Function

    ''' <summary>
    ''' Returns one TextRow for each filled sheet row from the start row down. Each row carries the
    ''' five header values, the 27 cell values as text, and its own sheet row number in slot 32.
    ''' </summary>
    Public Shared Function GetDataContent(ByVal activeSheets As Microsoft.Office.Interop.Excel.Sheets, ByVal pSheetIndex As Integer) As TextRow()

        'Content columns
        'Provider Role and Responsibility
        'End Investor Id
        'End Investor Unique Id Type
        'End Investor Name
        'End Investor Type
        'Fund Id
        'Fund Unique Id Type
        'Fund Name
        'Fund Management Company/Broker Company
        'Counter Party SWIFT Code
        'Counter Party Name
        'Country Id
        'Account Number
        'Deposit Account Type
        'Account Type
        'Term
        'Term Unit
        'Deposit Maturity Date
        'Interest Rate Type
        'Interest Rate
        'Interest Rate Margin
        'Currency Id
        'Original Currency Deposit Amount
        'Original Currency Withdrawal Amount
        'Original Currency Outstanding Amount
        'USD Equivalent Outstanding Amount
        'Description

        Dim isEndLoop As Boolean = False
        Dim arlist As New ArrayList()
        Dim pLine As TextRow
        ' GetStartRow gives the first data row. CustomValidateExcelContent starts counting rows
        ' from the same value, so its error rows match the rows read here.
        Dim pRowIndex As Integer = SchemaManager.GetStartRow()

        WorkbookContentManager.SetCultureInfo("en-AU")

        ' The header cells are read once and copied into every content row, so each TextRow is
        ' complete on its own and the generators can take the header from any row.
        Dim strSchemaName, strOrganizationID, strSchemaVersion, strDataSetDate, strType As String
        strSchemaName = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(1, 2).Value)
        'Type
        strType = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(2, 2).Value)
        'SchemaVersion
        strSchemaVersion = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(3, 2).Value)
        'OrganizationId
        strOrganizationID = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(4, 2).Value)
        'DataSetDate
        strDataSetDate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(5, 2).Value)

        ' Reading stops at the first row whose 27 cells are all empty. Rows below such a gap are
        ' never read.
        While Not isEndLoop

            'End investor
            Dim ProviderRoleAndReponsibility, EndInvestorld, End_investor_Unique_id_Type, End_investor_Name, End_investor_Type As String
            'Fund
            Dim FundId, Fund_Unique_id_Type, FUND_NAME, FUND_MANAGEMENT_COMPANY_BROKER_COMPANY, Counterparty_SWIFT_Code As String
            'Account and deposit
            Dim Counterparty_Name, Country_Id, Account_Number, Deposit_Account_Type, Account_Type, Term, Term_Unit, Deposit_Maturity_Date As String
            Dim Interest_Rate_Type, Interest_Rate, Interest_Rate_Margin, Currency_Id, Original_Currency_Deposit_Amount, Original_Currency_Withdrawal_Amount As String
            Dim Original_Currency_Outstanding_Amount, USD_Equivalent_Outstanding_Amount As String
            Dim Description As String

            ' Each cell value passes through nullToEmptyString, so a blank cell compares equal to
            ' String.Empty in the empty-row test below.
            ProviderRoleAndReponsibility = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(pRowIndex, 1).Value)
            EndInvestorld = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(pRowIndex, 2).Value)
            End_investor_Unique_id_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).Cells(pRowIndex, 3).value)
            End_investor_Name = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 4).value)
            End_investor_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 5).value)
            FundId = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 6).value)
            Fund_Unique_id_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 7).value)
            FUND_NAME = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 8).value)
            FUND_MANAGEMENT_COMPANY_BROKER_COMPANY = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 9).value)
            Counterparty_SWIFT_Code = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 10).value)
            Counterparty_Name = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 11).value)
            Country_Id = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 12).value)
            Account_Number = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 13).value)
            Deposit_Account_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 14).value)
            Account_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 15).value)
            Term = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 16).value)
            Term_Unit = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 17).value)
            Deposit_Maturity_Date = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 18).value)
            Interest_Rate_Type = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 19).value)
            Interest_Rate = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 20).value)
            Interest_Rate_Margin = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 21).value)
            Currency_Id = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 22).value)
            Original_Currency_Deposit_Amount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 23).value)
            Original_Currency_Withdrawal_Amount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 24).value)
            Original_Currency_Outstanding_Amount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 25).value)
            USD_Equivalent_Outstanding_Amount = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 26).value)
            Description = StringUtility.nullToEmptyString(activeSheets(pSheetIndex).cells(pRowIndex, 27).value)

            ' VB And does not short-circuit, so every comparison runs. A single non-empty cell
            ' anywhere in columns 1 to 27 keeps the row and the loop going.
            Dim rowIsEmpty As Boolean = (ProviderRoleAndReponsibility = String.Empty) And (EndInvestorld = String.Empty) And (End_investor_Unique_id_Type = String.Empty) And (End_investor_Name = String.Empty) And _
                                        (End_investor_Type = String.Empty) And (ProviderRoleAndReponsibility = String.Empty) And (FundId = String.Empty) And (Fund_Unique_id_Type = String.Empty) And _
                                        (FUND_NAME = String.Empty) And (FUND_MANAGEMENT_COMPANY_BROKER_COMPANY = String.Empty) And (Counterparty_SWIFT_Code = String.Empty) And (Counterparty_Name = String.Empty) And _
                                        (Country_Id = String.Empty) And (Deposit_Account_Type = String.Empty) And (Account_Type = String.Empty) And (Account_Number = String.Empty) And (Term = String.Empty) And (Term_Unit = String.Empty) And (Deposit_Maturity_Date = String.Empty) And (Interest_Rate_Type = String.Empty) And (Interest_Rate = String.Empty) And _
                                        (Interest_Rate_Margin = String.Empty) And (Currency_Id = String.Empty) And (Original_Currency_Deposit_Amount = String.Empty) And (Original_Currency_Withdrawal_Amount = String.Empty) And (Original_Currency_Outstanding_Amount = String.Empty) And _
                                        (USD_Equivalent_Outstanding_Amount = String.Empty) And (Description = String.Empty)

            If rowIsEmpty Then

                isEndLoop = True

            End If

            If Not isEndLoop Then

                pLine = New TextRow()
                ReDim pLine.cells(totalColumn + 5)
                '0-4 Header
                pLine.cells(0) = strSchemaName
                pLine.cells(1) = strType
                pLine.cells(2) = strSchemaVersion
                pLine.cells(3) = strOrganizationID
                pLine.cells(4) = strDataSetDate

                'End investor level
                pLine.cells(5) = ProviderRoleAndReponsibility
                pLine.cells(6) = EndInvestorld
                pLine.cells(7) = End_investor_Unique_id_Type
                pLine.cells(8) = End_investor_Name
                pLine.cells(9) = End_investor_Type

                'Account level
                pLine.cells(10) = FundId
                pLine.cells(11) = Fund_Unique_id_Type
                pLine.cells(12) = FUND_NAME
                pLine.cells(13) = FUND_MANAGEMENT_COMPANY_BROKER_COMPANY
                pLine.cells(14) = Counterparty_SWIFT_Code
                pLine.cells(15) = Counterparty_Name
                pLine.cells(16) = Country_Id
                pLine.cells(17) = Account_Number
                pLine.cells(18) = Deposit_Account_Type
                pLine.cells(19) = Account_Type
                pLine.cells(20) = Term
                pLine.cells(21) = Term_Unit
                pLine.cells(22) = Deposit_Maturity_Date
                'Deposit
                pLine.cells(23) = Interest_Rate_Type
                pLine.cells(24) = Interest_Rate
                pLine.cells(25) = Interest_Rate_Margin
                pLine.cells(26) = Currency_Id
                pLine.cells(27) = Original_Currency_Deposit_Amount
                pLine.cells(28) = Original_Currency_Withdrawal_Amount
                pLine.cells(29) = Original_Currency_Outstanding_Amount
                pLine.cells(30) = USD_Equivalent_Outstanding_Amount
                pLine.cells(31) = Description

                ' The sheet row number travels as LineNo into the XML. ValidationEventHandler
                ' reads it back to report which sheet row a schema error belongs to.
                pLine.cells(32) = pRowIndex.ToString() 'LineNo
                pLine = pLine.removeDescription()
                arlist.Add(pLine)
            End If
            ' The counter advances after the ending row too, but the loop exits straight after
            ' that.
            pRowIndex = pRowIndex + 1
        End While

        ' A sheet with no content rows gives an empty array here.
        Dim xheaders(0 To arlist.Count() - 1) As TextRow
        For i As Integer = 0 To arlist.Count - 1
            xheaders(i) = arlist(i)
        Next

        Return xheaders
    End Function

    ''' <summary>
    ''' Builds the DF_FCD object tree from text rows and returns it as XML text. Rows are taken in
    ''' order: consecutive rows with the same role share a content group, consecutive rows with the
    ''' same end investor key inside that group share an end investor entry, and each row adds one
    ''' data entry. Returns Nothing if the first row lacks a header value.
    ''' </summary>
    Public Shared Function GenerateXml(ByVal textRows() As TextRow) As String
        Dim DF_FCDyDocument As New ClsFCD.DF_FCD
        Dim isEndLoop As Boolean = False

        Try
            ' Only the first row is used for the header. The loop either exits after that row or
            ' returns Nothing.
            For Each row As TextRow In textRows
                ' All five header slots must be non-blank after Trim. If any is blank, no XML is
                ' built and the caller gets Nothing.
                If Not row.cells(0).Trim() = String.Empty _
                            And Not row.cells(1).Trim() = String.Empty _
                            And Not row.cells(2).Trim() = String.Empty _
                            And Not row.cells(3).Trim() = String.Empty _
                            And Not row.cells(4).Trim() = String.Empty Then

                    ' Name, type and schemaVersion are set on the root object. Organization Id and
                    ' Data Set Date go into a new common header, and an empty DF_FCD_Header object
                    ' is attached.
                    DF_FCDyDocument.name = StringUtility.nullToEmptyString(row.cells(0).ToString())
                    DF_FCDyDocument.type = StringUtility.nullToEmptyString(row.cells(1).ToString())
                    DF_FCDyDocument.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString())

                    DF_FCDyDocument.CommonHeader = New ClsFCD.DataSetCommonHeader()
                    DF_FCDyDocument.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString())
                    DF_FCDyDocument.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString())
                    DF_FCDyDocument.DF_FCD_Header = New ClsFCD.DF_FCDDF_FCD_Header()

                    ' A lone row whose slots 5 to 32 join to empty text is header only, like the
                    ' row GetDataHeader builds; content is then skipped. Rows from GetDataContent
                    ' always hold a row number in slot 32, so they never match.
                    If textRows.Length = 1 _
                        And row.cells(5).ToString() + row.cells(6).ToString() + row.cells(7).ToString() + row.cells(8).ToString() + row.cells(9).ToString() + row.cells(10).ToString() + row.cells(11).ToString() + row.cells(12).ToString() + row.cells(13).ToString() + row.cells(14).ToString() + row.cells(15).ToString() + _
                        row.cells(16).ToString() + row.cells(17).ToString() + row.cells(18).ToString() + row.cells(19).ToString() + row.cells(20).ToString() + row.cells(21).ToString() + row.cells(22).ToString() + row.cells(23).ToString() + row.cells(24).ToString() + row.cells(25).ToString() + row.cells(26).ToString() + row.cells(27).ToString() + _
                        row.cells(28).ToString() + row.cells(29).ToString() + row.cells(30).ToString() + row.cells(31).ToString() + row.cells(32).ToString() = String.Empty Then

                        isEndLoop = True
                    End If

                    Exit For
                Else
                    Return Nothing
                End If
            Next

            If Not isEndLoop Then

                ' Keys of the previous row. Both start empty, and the first row takes the first
                ' branch anyway because slot 0 is still unfilled.
                Dim pProviderRoleAndReponsibility As String = ""
                Dim pEndInvestorId As String = ""
                Dim pCurrentProviderRoleAndReponsibility As String = ""
                Dim pCurrentEndInvestorId As String = ""

                'Start dataRow array
                Dim totalRow As Integer = textRows.Length
                ' A VB bound of totalRow gives totalRow + 1 slots. That is enough for every array,
                ' because each row adds at most one entry to any of them.
                Dim DF_FCDContentRecordGroupArray(totalRow) As ClsFCD.DF_FCDContentRecordGroup
                Dim DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(totalRow) As ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails
                Dim DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(totalRow) As ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

                ' These counters point at the current slot in the group array, the end investor
                ' array and the data array.
                Dim dataRowCoRowCount As Integer = 0
                Dim dataRowCoSubRowCount As Integer = 0
                Dim dataRowCoSub2RowCount As Integer = 0

                For Each row As TextRow In textRows
                    'Keys of the current row
                    pCurrentProviderRoleAndReponsibility = StringUtility.nullToEmptyString(row.cells(5).ToString())
                    ' The end investor key is a plain join of Id, Unique Id Type, Name and Type. A
                    ' change in any of the four starts a new end investor entry.
                    pCurrentEndInvestorId = StringUtility.nullToEmptyString(row.cells(6).ToString()) & StringUtility.nullToEmptyString(row.cells(7).ToString()) & StringUtility.nullToEmptyString(row.cells(8).ToString()) & StringUtility.nullToEmptyString(row.cells(9).ToString())

                    ' Only the first row lands here, while slot 0 of the group array is still
                    ' empty, and it fills slot 0 of all three arrays.
                    If DF_FCDContentRecordGroupArray(0) Is Nothing Then

                        ' Slot 0 of all three arrays is filled. The group receives the end
                        ' investor array and the end investor receives the data array, and later
                        ' rows add to these same arrays until a branch replaces them.
                        DF_FCDContentRecordGroupArray(dataRowCoRowCount) = New ClsFCD.DF_FCDContentRecordGroup()
                        With DF_FCDContentRecordGroupArray(dataRowCoRowCount)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(row.cells(5).ToString())

                            DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails()
                            With DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount)
                                .EndInvestorId = StringUtility.nullToEmptyString(row.cells(6).ToString())
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(row.cells(7).ToString())
                                .EndInvestorName = StringUtility.nullToEmptyString(row.cells(8).ToString())
                                .EndInvestorType = StringUtility.nullToEmptyString(row.cells(9).ToString())

                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
                                With DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount)
                                    .FundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(row.cells(13).ToString())
                                    .CounterPartySwiftCode = StringUtility.nullToEmptyString(row.cells(14).ToString())
                                    .CounterPartyName = StringUtility.nullToEmptyString(row.cells(15).ToString())
                                    .CountryId = StringUtility.nullToEmptyString(row.cells(16).ToString())
                                    .AccountNumber = StringUtility.nullToEmptyString(row.cells(17).ToString())
                                    .DepositAccountType = StringUtility.nullToEmptyString(row.cells(18).ToString())
                                    .AccountType = StringUtility.nullToEmptyString(row.cells(19).ToString())
                                    .Term = StringUtility.nullToEmptyString(row.cells(20).ToString())
                                    .TermUnit = StringUtility.nullToEmptyString(row.cells(21).ToString())
                                    .DepositMaturityDate = StringUtility.nullToEmptyString(row.cells(22).ToString())
                                    'Deposit block
                                    .InterestRateType = StringUtility.nullToEmptyString(row.cells(23).ToString())
                                    .InterestRate = StringUtility.nullToEmptyString(row.cells(24).ToString())
                                    .InterestRateMargin = StringUtility.nullToEmptyString(row.cells(25).ToString())
                                    .CurrencyId = StringUtility.nullToEmptyString(row.cells(26).ToString())
                                    .OriginalCurrencyDepositAmount = StringUtility.nullToEmptyString(row.cells(27).ToString())
                                    .OriginalCurrencyWithdrawalAmount = StringUtility.nullToEmptyString(row.cells(28).ToString())
                                    .OriginalCurrencyOutstandingAmount = StringUtility.nullToEmptyString(row.cells(29).ToString())
                                    .UsdEquivalentOutstandingAmount = StringUtility.nullToEmptyString(row.cells(30).ToString())
                                    .Description = StringUtility.nullToEmptyString(row.cells(31).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(32).ToString())

                                End With
                                ' Every branch assigns the arrays again after filling its slot, so
                                ' the group and the end investor always end up holding the array
                                ' as it stands after the latest row.
                                .DataGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                            End With

                            .EndInvestorGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsArray
                        End With

                    ElseIf Not pProviderRoleAndReponsibility = pCurrentProviderRoleAndReponsibility Then
                        '=================================================
                        dataRowCoRowCount = dataRowCoRowCount + 1
                        ' A role that differs from the previous row's opens a new group in the
                        ' next slot, with both inner counters back at 0. For example, roles A, A,
                        ' B give groups in slots 0 and 1. Equal roles on rows that are not
                        ' adjacent open separate groups.
                        dataRowCoSubRowCount = 0
                        dataRowCoSub2RowCount = 0
                        DF_FCDContentRecordGroupArray(dataRowCoRowCount) = New ClsFCD.DF_FCDContentRecordGroup()
                        With DF_FCDContentRecordGroupArray(dataRowCoRowCount)
                            .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(row.cells(5).ToString())
                            'Reset
                            DF_FCDContentRecordGroupEndInvestorGroupDetailsArray = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails(totalRow) {}
                            ' A fresh end investor array was made just above, so the new group
                            ' does not write into the previous group's entries. The previous group
                            ' keeps the array it was given.
                            DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails()
                            With DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount)
                                .EndInvestorId = StringUtility.nullToEmptyString(row.cells(6).ToString())
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(row.cells(7).ToString())
                                .EndInvestorName = StringUtility.nullToEmptyString(row.cells(8).ToString())
                                .EndInvestorType = StringUtility.nullToEmptyString(row.cells(9).ToString())

                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalRow) {}
                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()

                                With DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount)
                                    .FundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(row.cells(13).ToString())
                                    .CounterPartySwiftCode = StringUtility.nullToEmptyString(row.cells(14).ToString())
                                    .CounterPartyName = StringUtility.nullToEmptyString(row.cells(15).ToString())
                                    .CountryId = StringUtility.nullToEmptyString(row.cells(16).ToString())
                                    .AccountNumber = StringUtility.nullToEmptyString(row.cells(17).ToString())
                                    .DepositAccountType = StringUtility.nullToEmptyString(row.cells(18).ToString())
                                    .AccountType = StringUtility.nullToEmptyString(row.cells(19).ToString())
                                    .Term = StringUtility.nullToEmptyString(row.cells(20).ToString())
                                    .TermUnit = StringUtility.nullToEmptyString(row.cells(21).ToString())
                                    .DepositMaturityDate = StringUtility.nullToEmptyString(row.cells(22).ToString())

                                    'Deposit block
                                    .InterestRateType = StringUtility.nullToEmptyString(row.cells(23).ToString())
                                    .InterestRate = StringUtility.nullToEmptyString(row.cells(24).ToString())
                                    .InterestRateMargin = StringUtility.nullToEmptyString(row.cells(25).ToString())
                                    .CurrencyId = StringUtility.nullToEmptyString(row.cells(26).ToString())
                                    .OriginalCurrencyDepositAmount = StringUtility.nullToEmptyString(row.cells(27).ToString())
                                    .OriginalCurrencyWithdrawalAmount = StringUtility.nullToEmptyString(row.cells(28).ToString())
                                    .OriginalCurrencyOutstandingAmount = StringUtility.nullToEmptyString(row.cells(29).ToString())
                                    .UsdEquivalentOutstandingAmount = StringUtility.nullToEmptyString(row.cells(30).ToString())
                                    .Description = StringUtility.nullToEmptyString(row.cells(31).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(32).ToString())
                                End With
                                .DataGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                            End With
                            .EndInvestorGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsArray
                        End With

                    ElseIf Not pEndInvestorId = pCurrentEndInvestorId Then
                        '=================================================
                        dataRowCoSubRowCount = dataRowCoSubRowCount + 1
                        ' Same role but a different end investor key adds an end investor in the
                        ' next slot of the current group's array, and only the data array starts
                        ' again. For example, keys X then Y under one role give end investors 0
                        ' and 1.
                        dataRowCoSub2RowCount = 0
                        With DF_FCDContentRecordGroupArray(dataRowCoRowCount)
                            DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails()
                            With DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount)
                                .EndInvestorId = StringUtility.nullToEmptyString(row.cells(6).ToString())
                                .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(row.cells(7).ToString())
                                .EndInvestorName = StringUtility.nullToEmptyString(row.cells(8).ToString())
                                .EndInvestorType = StringUtility.nullToEmptyString(row.cells(9).ToString())

                                ' A fresh data array, so this end investor's data entries start at
                                ' slot 0 and do not share slots with the previous end investor.
                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(totalRow) {}
                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
                                'Transaction
                                With DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount)
                                    .FundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(row.cells(13).ToString())
                                    .CounterPartySwiftCode = StringUtility.nullToEmptyString(row.cells(14).ToString())
                                    .CounterPartyName = StringUtility.nullToEmptyString(row.cells(15).ToString())
                                    .CountryId = StringUtility.nullToEmptyString(row.cells(16).ToString())
                                    .AccountNumber = StringUtility.nullToEmptyString(row.cells(17).ToString())
                                    .DepositAccountType = StringUtility.nullToEmptyString(row.cells(18).ToString())
                                    .AccountType = StringUtility.nullToEmptyString(row.cells(19).ToString())
                                    .Term = StringUtility.nullToEmptyString(row.cells(20).ToString())
                                    .TermUnit = StringUtility.nullToEmptyString(row.cells(21).ToString())
                                    .DepositMaturityDate = StringUtility.nullToEmptyString(row.cells(22).ToString())
                                    'Deposit
                                    .InterestRateType = StringUtility.nullToEmptyString(row.cells(23).ToString())
                                    .InterestRate = StringUtility.nullToEmptyString(row.cells(24).ToString())
                                    .InterestRateMargin = StringUtility.nullToEmptyString(row.cells(25).ToString())
                                    .CurrencyId = StringUtility.nullToEmptyString(row.cells(26).ToString())
                                    .OriginalCurrencyDepositAmount = StringUtility.nullToEmptyString(row.cells(27).ToString())
                                    .OriginalCurrencyWithdrawalAmount = StringUtility.nullToEmptyString(row.cells(28).ToString())
                                    .OriginalCurrencyOutstandingAmount = StringUtility.nullToEmptyString(row.cells(29).ToString())
                                    .UsdEquivalentOutstandingAmount = StringUtility.nullToEmptyString(row.cells(30).ToString())
                                    .Description = StringUtility.nullToEmptyString(row.cells(31).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(32).ToString())
                                End With
                                .DataGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                            End With
                            .EndInvestorGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsArray
                        End With

                    Else
                        ' Same role and same end investor key: the row becomes the next data entry
                        ' under the current end investor, and both parent arrays stay as they are.
                        dataRowCoSub2RowCount = dataRowCoSub2RowCount + 1
                        With DF_FCDContentRecordGroupArray(dataRowCoRowCount)
                            With DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount)
                                DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
                                With DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount)
                                    .FundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                                    .FundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                                    .FundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                                    .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(row.cells(13).ToString())
                                    .CounterPartySwiftCode = StringUtility.nullToEmptyString(row.cells(14).ToString())
                                    .CounterPartyName = StringUtility.nullToEmptyString(row.cells(15).ToString())
                                    .CountryId = StringUtility.nullToEmptyString(row.cells(16).ToString())
                                    .AccountNumber = StringUtility.nullToEmptyString(row.cells(17).ToString())
                                    .DepositAccountType = StringUtility.nullToEmptyString(row.cells(18).ToString())
                                    .AccountType = StringUtility.nullToEmptyString(row.cells(19).ToString())
                                    .Term = StringUtility.nullToEmptyString(row.cells(20).ToString())
                                    .TermUnit = StringUtility.nullToEmptyString(row.cells(21).ToString())
                                    .DepositMaturityDate = StringUtility.nullToEmptyString(row.cells(22).ToString())
                                    'Deposit
                                    .InterestRateType = StringUtility.nullToEmptyString(row.cells(23).ToString())
                                    .InterestRate = StringUtility.nullToEmptyString(row.cells(24).ToString())
                                    .InterestRateMargin = StringUtility.nullToEmptyString(row.cells(25).ToString())
                                    .CurrencyId = StringUtility.nullToEmptyString(row.cells(26).ToString())
                                    .OriginalCurrencyDepositAmount = StringUtility.nullToEmptyString(row.cells(27).ToString())
                                    .OriginalCurrencyWithdrawalAmount = StringUtility.nullToEmptyString(row.cells(28).ToString())
                                    .OriginalCurrencyOutstandingAmount = StringUtility.nullToEmptyString(row.cells(29).ToString())
                                    .UsdEquivalentOutstandingAmount = StringUtility.nullToEmptyString(row.cells(30).ToString())
                                    .Description = StringUtility.nullToEmptyString(row.cells(31).ToString())
                                    .LineNo = StringUtility.nullToEmptyString(row.cells(32).ToString())
                                End With
                                .DataGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                            End With
                            .EndInvestorGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsArray
                        End With
                    End If

                    'Remember the keys of this row
                    pProviderRoleAndReponsibility = pCurrentProviderRoleAndReponsibility
                    ' Keys are compared only with the row just before, so grouping follows sheet
                    ' order.
                    pEndInvestorId = pCurrentEndInvestorId

                Next

                'Remove empty groups
                Dim totalDataRowGroupDetailNotNullRow As Integer = 0
                ' Only the group array is compacted. The end investor and data arrays keep their
                ' unused Nothing slots.
                For Each DataRowGroup As ClsFCD.DF_FCDContentRecordGroup In DF_FCDContentRecordGroupArray
                    If Not IsNothing(DataRowGroup) Then
                        totalDataRowGroupDetailNotNullRow = totalDataRowGroupDetailNotNullRow + 1
                    End If
                Next

                ' For example, 3 rows with roles A, A, B give 4 slots, 2 of them filled, and a
                ' 2-element array. With no rows the bound is -1, which gives an empty array.
                Dim DF_FCDContentRecordGroup(totalDataRowGroupDetailNotNullRow - 1) As ClsFCD.DF_FCDContentRecordGroup
                totalDataRowGroupDetailNotNullRow = 0
                For Each DataRowGroup As ClsFCD.DF_FCDContentRecordGroup In DF_FCDContentRecordGroupArray
                    If Not IsNothing(DataRowGroup) Then
                        ' Groups are filled from slot 0 with no gaps, so the n-th filled group
                        ' sits at index n, and one counter can index both arrays.
                        DF_FCDContentRecordGroup(totalDataRowGroupDetailNotNullRow) = DF_FCDContentRecordGroupArray(totalDataRowGroupDetailNotNullRow)
                        totalDataRowGroupDetailNotNullRow = totalDataRowGroupDetailNotNullRow + 1
                    End If
                Next
                DF_FCDyDocument.DF_FCD_Content = DF_FCDContentRecordGroup
                '---End Fund Group
            End If
        Catch ex As Exception
            Throw ex

        End Try

        ' Serialization runs even when content was skipped, so a header-only row still yields a
        ' document with no content groups.
        Dim serializer As New XmlSerializer(DF_FCDyDocument.GetType())
        Dim StrBuilder As New StringBuilder()
        ' The serializer writes into a Utf8StringWriter, and the text is collected from it before
        ' the writer is disposed.
        Using Writer As StringWriter = New Utf8StringWriter()
            serializer.Serialize(Writer, DF_FCDyDocument)
            StrBuilder.Append(Writer.ToString())
            ' XmlSerializer adds xsi and xsd namespace declarations to the root by default. Both
            ' are removed from the text, but the space before each one stays.
            Return StrBuilder.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using

    End Function


    ''' <summary>
    ''' Builds the same document shape as GenerateXml, but each text row becomes its own group with
    ''' one end investor and one data entry, and rows are never merged by key. The header handling
    ''' is the same, and there is no header-only check, so every row, even a blank one, produces a
    ''' group.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows() As TextRow) As String

        Dim DF_FCDyDocument As New ClsFCD.DF_FCD
        Try
            ' As in GenerateXml, only the first row supplies the header, and a blank header slot
            ' makes the method return Nothing.
            For Each row As TextRow In textRows
                If Not row.cells(0).Trim() = String.Empty _
                            And Not row.cells(1).Trim() = String.Empty _
                            And Not row.cells(2).Trim() = String.Empty _
                            And Not row.cells(3).Trim() = String.Empty _
                            And Not row.cells(4).Trim() = String.Empty Then

                    DF_FCDyDocument.name = StringUtility.nullToEmptyString(row.cells(0).ToString())
                    DF_FCDyDocument.type = StringUtility.nullToEmptyString(row.cells(1).ToString())
                    DF_FCDyDocument.schemaVersion = StringUtility.nullToEmptyString(row.cells(2).ToString())

                    DF_FCDyDocument.CommonHeader = New ClsFCD.DataSetCommonHeader()
                    DF_FCDyDocument.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(row.cells(3).ToString())
                    DF_FCDyDocument.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(row.cells(4).ToString())
                    DF_FCDyDocument.DF_FCD_Header = New ClsFCD.DF_FCDDF_FCD_Header()
                    Exit For

                Else
                    Return Nothing
                End If
            Next

            ' A bound of totalDataRow gives one slot more than there are rows, and that last slot
            ' always stays Nothing.
            Dim totalDataRow As Integer = textRows.Length
            Dim DF_FCDContentRecordGroupArray(totalDataRow) As ClsFCD.DF_FCDContentRecordGroup
            Dim DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(totalDataRow) As ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails
            Dim DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(totalDataRow) As ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

            Dim dataRowCoRowCount As Integer = 0
            Dim dataRowCoSubRowCount As Integer = 0
            Dim dataRowCoSub2RowCount As Integer = 0

            For Each row As TextRow In textRows

                ' The end investor and data counters stay 0 throughout, so each group gets freshly
                ' built one-slot arrays on every row.
                DF_FCDContentRecordGroupArray(dataRowCoRowCount) = New ClsFCD.DF_FCDContentRecordGroup()
                With DF_FCDContentRecordGroupArray(dataRowCoRowCount)
                    .ProviderRoleAndResponsibility = StringUtility.nullToEmptyString(row.cells(5).ToString())
                    ' A bound of 0 gives a one-element array holding only this row's end investor.
                    DF_FCDContentRecordGroupEndInvestorGroupDetailsArray = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails(dataRowCoSubRowCount) {}
                    DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetails()
                    With DF_FCDContentRecordGroupEndInvestorGroupDetailsArray(dataRowCoSubRowCount)
                        .EndInvestorId = StringUtility.nullToEmptyString(row.cells(6).ToString())
                        .EndInvestorUniqueIdType = StringUtility.nullToEmptyString(row.cells(7).ToString())
                        .EndInvestorName = StringUtility.nullToEmptyString(row.cells(8).ToString())
                        .EndInvestorType = StringUtility.nullToEmptyString(row.cells(9).ToString())
                        ' The data array likewise holds one entry, and its LineNo is this row's
                        ' sheet row.
                        DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails(dataRowCoSub2RowCount) {}
                        DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount) = New ClsFCD.DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
                        With DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray(dataRowCoSub2RowCount)
                            .FundId = StringUtility.nullToEmptyString(row.cells(10).ToString())
                            .FundUniqueIdType = StringUtility.nullToEmptyString(row.cells(11).ToString())
                            .FundName = StringUtility.nullToEmptyString(row.cells(12).ToString())
                            .FundManagementOrBrokerCompany = StringUtility.nullToEmptyString(row.cells(13).ToString())
                            .CounterPartySwiftCode = StringUtility.nullToEmptyString(row.cells(14).ToString())
                            .CounterPartyName = StringUtility.nullToEmptyString(row.cells(15).ToString())
                            .CountryId = StringUtility.nullToEmptyString(row.cells(16).ToString())
                            .AccountNumber = StringUtility.nullToEmptyString(row.cells(17).ToString())
                            .DepositAccountType = StringUtility.nullToEmptyString(row.cells(18).ToString())
                            .AccountType = StringUtility.nullToEmptyString(row.cells(19).ToString())
                            .Term = StringUtility.nullToEmptyString(row.cells(20).ToString())
                            .TermUnit = StringUtility.nullToEmptyString(row.cells(21).ToString())
                            .DepositMaturityDate = StringUtility.nullToEmptyString(row.cells(22).ToString())
                            .InterestRateType = StringUtility.nullToEmptyString(row.cells(23).ToString())
                            .InterestRate = StringUtility.nullToEmptyString(row.cells(24).ToString())
                            .InterestRateMargin = StringUtility.nullToEmptyString(row.cells(25).ToString())
                            .CurrencyId = StringUtility.nullToEmptyString(row.cells(26).ToString())
                            .OriginalCurrencyDepositAmount = StringUtility.nullToEmptyString(row.cells(27).ToString())
                            .OriginalCurrencyWithdrawalAmount = StringUtility.nullToEmptyString(row.cells(28).ToString())
                            .OriginalCurrencyOutstandingAmount = StringUtility.nullToEmptyString(row.cells(29).ToString())
                            .UsdEquivalentOutstandingAmount = StringUtility.nullToEmptyString(row.cells(30).ToString())
                            .Description = StringUtility.nullToEmptyString(row.cells(31).ToString())
                            .LineNo = StringUtility.nullToEmptyString(row.cells(32).ToString())
                        End With
                        .DataGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetailsArray
                    End With
                    .EndInvestorGroupInfo = DF_FCDContentRecordGroupEndInvestorGroupDetailsArray
                End With

                ' Only the group slot advances, one for each row.
                dataRowCoRowCount = dataRowCoRowCount + 1

            Next


            ' Every row fills a slot and the trailing slot stays Nothing. For example, 3 rows give
            ' 4 slots and a 3-group result.
            Dim totalDataRowGroupDetailNotNullRow As Integer = 0
            For Each DataRowGroup As ClsFCD.DF_FCDContentRecordGroup In DF_FCDContentRecordGroupArray
                If Not IsNothing(DataRowGroup) Then
                    totalDataRowGroupDetailNotNullRow = totalDataRowGroupDetailNotNullRow + 1
                End If
            Next

            Dim DF_FCDContentRecordGroup(totalDataRowGroupDetailNotNullRow - 1) As ClsFCD.DF_FCDContentRecordGroup
            totalDataRowGroupDetailNotNullRow = 0

            For Each DataRowGroup As ClsFCD.DF_FCDContentRecordGroup In DF_FCDContentRecordGroupArray
                If Not IsNothing(DataRowGroup) Then
                    ' Groups fill slots 0 to n - 1 with no gaps, so the compaction counter indexes
                    ' both arrays alike.
                    DF_FCDContentRecordGroup(totalDataRowGroupDetailNotNullRow) = DF_FCDContentRecordGroupArray(totalDataRowGroupDetailNotNullRow)
                    totalDataRowGroupDetailNotNullRow = totalDataRowGroupDetailNotNullRow + 1
                End If
            Next
            DF_FCDyDocument.DF_FCD_Content = DF_FCDContentRecordGroup
            '---End Fund Group

        Catch ex As Exception
            Throw ex
        End Try

        ' Serialization and namespace stripping work as in GenerateXml.
        Dim serializer As New XmlSerializer(DF_FCDyDocument.GetType())
        Dim StrBuilder As New StringBuilder()
        Using Writer As StringWriter = New Utf8StringWriter()
            serializer.Serialize(Writer, DF_FCDyDocument)
            StrBuilder.Append(Writer.ToString())
            Return StrBuilder.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using

    End Function

    ''' <summary>
    ''' Parses the XML text and checks it against the schema file for the current temp data file.
    ''' Errors go to ValidationEventHandler and end up in schemaValidationErrors instead of being
    ''' thrown.
    ''' </summary>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, _
                                  ByVal strXML As String)

        ' A backslash is added if the schema directory text lacks one, so the file name joins
        ' correctly. For example, a directory "dir" becomes "dir\".
        Dim pSchemaDir = SystemConstant.SchemaDirectory.Trim()
        If pSchemaDir.EndsWith("\") = False Then
            pSchemaDir = pSchemaDir & "\"
        End If
        ' The xsdPath argument is replaced here. The schema file is always built from
        ' SchemaDirectory, tempDataFileName and .xsd.
        xsdPath = pSchemaDir & Globals.ThisWorkbook.tempDataFileName & ".xsd"

        ' The reader over the schema file stays open until validation ends and is disposed with
        ' the Using block.
        Using r As XmlReader = XmlReader.Create(xsdPath)
            Dim d As XmlDocument = New XmlDocument()
            ' With no resolver, LoadXml does not fetch external resources such as a DTD.
            d.XmlResolver = Nothing

            d.LoadXml(strXML)
            ' The empty target namespace adds the schema for elements in no namespace.
            d.Schemas.Add("", r)
            ' Because a handler is given, each schema error is passed to it and validation
            ' continues instead of throwing at the first error.
            d.Validate(AddressOf ValidationEventHandler)
        End Using
    End Sub

    ''' <summary>
    ''' Applies cross-field rules to text rows in the GetDataContent layout and adds one record per
    ''' broken rule to customValidationErrors. The header is checked first. Row rules run only if
    ''' customValidationErrors is still empty afterwards.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows() As TextRow)

        ' Row numbers count up from the start row, one per text row. This matches the sheet
        ' because GetDataContent reads consecutive rows from that same start.
        Dim pRowNumber As Integer = SchemaManager.GetStartRow() 'We start with the first data row

        ' These hold the current row's slots and are overwritten for each row.
        Dim pHeaderItem_ProviderRole As String = ""
        Dim pHeaderItem_EndInvestorld As String = ""
        Dim pHeaderItem_End_investor_Unique_id_Type As String = ""
        Dim pHeaderItem_End_investor_Name As String = ""
        Dim pHeaderItem_End_investor_Type As String = ""
        Dim pHeaderItem_Fund_Id As String = ""
        Dim pHeaderItem_Fund_Unique_Id_Type As String = ""
        Dim pHeaderItem_FUND_NAME As String = ""
        Dim pHeaderItem_FUND_MNGENTCOMP As String = ""
        Dim pHeaderItem_Deposit_Account_Type As String = ""
        Dim pHeaderItem_Term As String = ""
        Dim pHeaderItem_Term_Unit As String = ""
        Dim pHeaderItem_Deposit_Maturity_Date As String = ""
        Dim pHeaderItem_Interest_Rate_Type As String = ""
        Dim pHeaderItem_Interest_Rate As String = ""
        Dim pHeaderItem_Interest_Rate_Margin As String = ""
        Dim pHeaderItem_Description As String = ""

        Dim RowValue As TextRow

        'Validation at the header level
        For Each RowValue In textRows 'For each TextRow Item in TextRowArray
            ' Header errors are reported on rows 1 to 5, the sheet rows of Name, Type, Schema
            ' version, Organization Id and Data Set Date.
            If StringUtility.nullToEmptyString(RowValue.cells(0).ToString()) = "" Then
                customValidationErrors = customValidationErrors & RowSeparator & (1).ToString() & ColumnSeparator & "Must have Header Name"
            End If
            If StringUtility.nullToEmptyString(RowValue.cells(1).ToString()) = "" Then
                customValidationErrors = customValidationErrors & RowSeparator & (2).ToString() & ColumnSeparator & "Must have Header Type"
            End If
            If StringUtility.nullToEmptyString(RowValue.cells(2).ToString()) = "" Then
                customValidationErrors = customValidationErrors & RowSeparator & (3).ToString() & ColumnSeparator & "Must have Header SchemaVersion"
            End If
            If StringUtility.nullToEmptyString(RowValue.cells(3).ToString()) = "" Then
                customValidationErrors = customValidationErrors & RowSeparator & (4).ToString() & ColumnSeparator & "Must have Header OraganizationId"
            End If
            If StringUtility.nullToEmptyString(RowValue.cells(4).ToString()) = "" Then
                customValidationErrors = customValidationErrors & RowSeparator & (5).ToString() & ColumnSeparator & "Must have Header Data Set Date"
            End If

            ' Checking stops at the first row with a header error. Every content row carries the
            ' same header, so one report covers them all. Text already in customValidationErrors
            ' before the call also ends this loop and skips every row rule below.
            If Not customValidationErrors = "" Then
                Exit For
            End If
        Next

        ' Row rules run only when the header left no error.
        If customValidationErrors = "" Then
            For Each RowValue In textRows

                Try

                    ' Slots follow the GetDataContent layout, where slot = sheet column + 4. Slots
                    ' 14-17, 19 and 26-30 are not read, so counterparty, country, account number,
                    ' account type, currency and amounts have no rule here.
                    pHeaderItem_ProviderRole = StringUtility.nullToEmptyString(RowValue.cells(5).ToString())
                    pHeaderItem_EndInvestorld = StringUtility.nullToEmptyString(RowValue.cells(6).ToString())
                    pHeaderItem_End_investor_Unique_id_Type = StringUtility.nullToEmptyString(RowValue.cells(7).ToString())
                    pHeaderItem_End_investor_Name = StringUtility.nullToEmptyString(RowValue.cells(8).ToString())
                    pHeaderItem_End_investor_Type = StringUtility.nullToEmptyString(RowValue.cells(9).ToString())
                    pHeaderItem_Fund_Id = StringUtility.nullToEmptyString(RowValue.cells(10).ToString())
                    pHeaderItem_Fund_Unique_Id_Type = StringUtility.nullToEmptyString(RowValue.cells(11).ToString())
                    pHeaderItem_FUND_NAME = StringUtility.nullToEmptyString(RowValue.cells(12).ToString())
                    pHeaderItem_FUND_MNGENTCOMP = StringUtility.nullToEmptyString(RowValue.cells(13).ToString())
                    pHeaderItem_Deposit_Account_Type = StringUtility.nullToEmptyString(RowValue.cells(18).ToString())
                    pHeaderItem_Term = StringUtility.nullToEmptyString(RowValue.cells(20).ToString())
                    pHeaderItem_Term_Unit = StringUtility.nullToEmptyString(RowValue.cells(21).ToString())
                    pHeaderItem_Deposit_Maturity_Date = StringUtility.nullToEmptyString(RowValue.cells(22).ToString())
                    pHeaderItem_Interest_Rate_Type = StringUtility.nullToEmptyString(RowValue.cells(23).ToString())
                    pHeaderItem_Interest_Rate = StringUtility.nullToEmptyString(RowValue.cells(24).ToString())
                    pHeaderItem_Interest_Rate_Margin = StringUtility.nullToEmptyString(RowValue.cells(25).ToString())
                    ' Description comes from slot 31, which is sheet column 27.
                    pHeaderItem_Description = StringUtility.nullToEmptyString(RowValue.cells(31).ToString())

                Catch ex As Exception


                End Try

                'VALIDATION
                If Not pHeaderItem_ProviderRole = "" Then

                    'Provider Role and Responsibility = 0703600004, 0703600005

                    'End Investor Id Required
                    If pHeaderItem_EndInvestorld = "" And (pHeaderItem_ProviderRole = "0703600004" Or pHeaderItem_ProviderRole = "0703600005") Then
                        ' Role rules apply only when a role is given. For example, role 0703600005
                        ' with an empty End Investor Name and an empty End Investor Type gives two
                        ' errors for the same row, because that role is in both rule sets.
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Id must have data."
                    End If

                    'End Investor Unique Id Type Required
                    If pHeaderItem_End_investor_Unique_id_Type = "" And (pHeaderItem_ProviderRole = "0703600004" Or pHeaderItem_ProviderRole = "0703600005") Then
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Unique Id Type must have data."
                    End If

                    'End Investor Name Required
                    If pHeaderItem_End_investor_Name = "" And (pHeaderItem_ProviderRole = "0703600004" Or pHeaderItem_ProviderRole = "0703600005") Then
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600004 or 0703600005, End Investor Name must have data."
                    End If

                    'Provider Role and Responsibility = 0703600003, 0703600005

                    'End Investor Type Required
                    If pHeaderItem_End_investor_Type = "" And (pHeaderItem_ProviderRole = "0703600003" Or pHeaderItem_ProviderRole = "0703600005") Then
                        ' Roles 0703600003 and 0703600005 share the End Investor Type rule. Role
                        ' 0703600003 also needs Fund Id, Fund Unique Id Type and Fund Name,
                        ' checked next.
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600003 or 0703600005, End Investor Type must have data."
                    End If

                    'Provider Role and Responsibility = 0703600003

                    'Fund Id Required
                    If pHeaderItem_Fund_Id = "" And pHeaderItem_ProviderRole = "0703600003" Then
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Id must have data."
                    End If

                    'Fund Unique Id Type Required
                    If pHeaderItem_Fund_Unique_Id_Type = "" And pHeaderItem_ProviderRole = "0703600003" Then
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Unique Id Type must have data."
                    End If

                    'Fund Name Required
                    If pHeaderItem_FUND_NAME = "" And pHeaderItem_ProviderRole = "0703600003" Then
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600003, Fund Name must have data."
                    End If

                    'Provider Role and Responsibility = 0703600002,0703600003 

                    'Fund Management Company/Broker Company Required
                    If pHeaderItem_FUND_MNGENTCOMP = "" And (pHeaderItem_ProviderRole = "0703600002" Or pHeaderItem_ProviderRole = "0703600003") Then
                        ' Roles 0703600002 and 0703600003 both require slot 13, the Fund
                        ' Management Company/Broker Company.
                        customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Provider Role and Responsibility is 0703600002 or 0703600003,  Fund Management Company/Broker Company must have data."
                    End If

                End If

                ' These rules run whether or not a role is given. Deposit Account Type 018042
                ' requires Term, Term Unit and Deposit Maturity Date, so a row with that type and
                ' all three empty gets three errors.
                If pHeaderItem_Term = "" And pHeaderItem_Deposit_Account_Type = "018042" Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Deposit Account Type is 018042, Term must have data."
                End If

                If pHeaderItem_Term_Unit = "" And pHeaderItem_Deposit_Account_Type = "018042" Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Deposit Account Type is 018042, Term Unit must have data."
                End If

                ' Interest Rate Type 0500800001 requires an Interest Rate.
                If pHeaderItem_Interest_Rate = "" And pHeaderItem_Interest_Rate_Type = "0500800001" Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Interest RateType is 0500800001, Interest Rate must have data."
                End If

                ' Ten types, 0500800003 to 0500800012, require a margin. Codes are matched as
                ' exact text, so a type entered without its leading zero matches none of them.
                If pHeaderItem_Interest_Rate_Margin = "" And (pHeaderItem_Interest_Rate_Type = "0500800003" Or pHeaderItem_Interest_Rate_Type = "0500800004" Or pHeaderItem_Interest_Rate_Type = "0500800005" Or pHeaderItem_Interest_Rate_Type = "0500800006" Or pHeaderItem_Interest_Rate_Type = "0500800007" Or pHeaderItem_Interest_Rate_Type = "0500800008" Or pHeaderItem_Interest_Rate_Type = "0500800009" Or pHeaderItem_Interest_Rate_Type = "0500800010" Or pHeaderItem_Interest_Rate_Type = "0500800011" Or pHeaderItem_Interest_Rate_Type = "0500800012") Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Interest RateType is 0500800003 or 0500800004 or 0500800005  or 0500800006 or 0500800007 or 0500800008 or 0500800009 or 0500800010 or 0500800011 or 0500800012, Interest Rate Margin must have data."
                End If

                If pHeaderItem_Deposit_Maturity_Date = "" And pHeaderItem_Deposit_Account_Type = "018042" Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Deposit Account Type is 018042, Deposit Maturity Date must have data."
                End If

                ' Interest Rate Type 0500800014 or 0500800015 requires a Description in sheet
                ' column 27.
                If pHeaderItem_Description = "" And (pHeaderItem_Interest_Rate_Type = "0500800014" Or pHeaderItem_Interest_Rate_Type = "0500800015") Then
                    customValidationErrors = customValidationErrors & RowSeparator & pRowNumber.ToString() & ColumnSeparator & "If Interest Rate Type is 0500800014 or 0500800015, Description must have data."
                End If

                ' The row number advances once per text row, after all of that row's rules have
                ' run.
                pRowNumber = pRowNumber + 1
            Next

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Turns each schema error into a record holding the sheet row, the message, the failing node's
    ''' XML and its parent's XML, and adds it to schemaValidationErrors. The row is taken from the
    ''' parent's LineNo where present; otherwise header elements are mapped to rows 1 to 5.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(sender As Object, e As System.Xml.Schema.ValidationEventArgs)

        Dim pRowNumber As Integer = 0

        ' Errors are recorded when the source object is an XML node, such as an element or an
        ' attribute. Otherwise a cast throws and this Catch ends the handler.
        Try
            Dim pValidationException As System.Xml.Schema.XmlSchemaValidationException
            Dim pErrorNode As System.Xml.XmlNode

            Dim pErrorElementXML As String
            Dim pErrorChildElementXML As String

            ' Both casts must succeed for a record to be written.
            pValidationException = CType(e.Exception, System.Xml.Schema.XmlSchemaValidationException)
            pErrorNode = CType(pValidationException.SourceObject, System.Xml.XmlNode)

            ' Outer XML includes the node's own markup and children, so the record shows the
            ' failing value itself.
            pErrorElementXML = pErrorNode.OuterXml
            ' The row number is looked up in the parent's outer XML, not in the failing element's
            ' own XML. A parent that is not an element, as for an attribute or the root element,
            ' gives an empty text.
            pErrorChildElementXML = If(TypeOf pErrorNode.ParentNode Is System.Xml.XmlElement, pErrorNode.ParentNode.OuterXml, "")

            ' Stays empty unless a LineNo is found in the parent XML or a header field is
            ' recognised below.
            Dim pErrorLineNumber As String = ""

            ' IndexOf never returns 0 here, as outer XML starts with "<" and an empty text gives
            ' -1. The test is true whether or not LineNo is present.
            If pErrorChildElementXML.IndexOf("LineNo") <> 0 Then

                Try
                    ' If LineNo=" is absent, the -1 index makes Substring throw, and the empty
                    ' Catch leaves the row number empty for the fallback below.
                    Dim pStartPosition = pErrorChildElementXML.IndexOf("LineNo=""")

                    'e.g. ... LineNo="13">...  gives 13
                    Dim pAdjustQuote = pErrorChildElementXML.Substring(pStartPosition).Replace("LineNo=""", "")
                    ' The cut is made at the first quote followed by >. The row number comes out
                    ' clean only when LineNo is the last attribute of its start tag.
                    Dim pQuotePosition = pAdjustQuote.Substring(0, pAdjustQuote.IndexOf("""" & ">"))

                    ' The row number is kept as text exactly as it appears in the XML.
                    pErrorLineNumber = pQuotePosition

                Catch ex As Exception

                End Try

            End If

            ' Without a LineNo, the failing node's XML is searched without regard to case, and the
            ' first match wins, so NAME anywhere, even inside a value, gives row 1 before TYPE is
            ' tried. For example, <OrganizationId>X1</OrganizationId> matches only ORGANIZATIONID
            ' and gives row 4.
            If pErrorLineNumber = "" Then

                If pErrorElementXML.ToUpper().IndexOf("NAME") > -1 Then
                    pErrorLineNumber = "1"
                ElseIf pErrorElementXML.ToUpper().IndexOf("TYPE") > -1 Then
                    pErrorLineNumber = "2"
                ElseIf pErrorElementXML.ToUpper().IndexOf("SCHEMAVERSION") > -1 Then
                    pErrorLineNumber = "3"
                ElseIf pErrorElementXML.ToUpper().IndexOf("ORGANIZATIONID") > -1 Then
                    pErrorLineNumber = "4"
                ElseIf pErrorElementXML.ToUpper().IndexOf("DATASETDATE") > -1 Then
                    pErrorLineNumber = "5"
                End If

            End If

            ' The record has four fields after the RowSeparator, split by ColumnSeparator: row,
            ' message, node XML and parent XML. The row field may be empty.
            schemaValidationErrors = schemaValidationErrors & RowSeparator & pErrorLineNumber & ColumnSeparator & e.Message & ColumnSeparator & pErrorElementXML & ColumnSeparator & pErrorChildElementXML

        Catch ex As Exception

        End Try

    End Sub

End Class
