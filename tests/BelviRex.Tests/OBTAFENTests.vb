Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Each test builds a new TestHost, clicks the OBTAFEN template button and works on that one sheet,
''' so no state carries over between tests.
''' </summary>
Public Class OBTAFENTests

    ''' <summary>Rows 8 and 9: one end investor's two data lines; row 10: another end investor of that role; row 11: another role.</summary>
    Public Shared ReadOnly Sample As New ReportSample("OBTAFEN", {
        New String() {"0703600004", "INV01", "0702500001", "John Smith", "0703300002", "", "", "", "", "0703200001", "US0378331005", "0703400001", "USD", "0703700001", "1000.50", "1000.50", "1200", ""},
        New String() {"0703600004", "INV01", "0702500001", "John Smith", "0703300002", "", "", "", "", "0703200002", "", "", "THB", "", "35000", "950.25", "35000", "Savings deposit"},
        New String() {"0703600004", "INV02", "0702500004", "Jane Doe", "0703300005", "", "", "", "", "0703200004", "", "", "USD", "", "500", "500", "500", ""},
        New String() {"0703600003", "", "", "", "0703300001", "F01", "0702500002", "Fund A", "ABC Asset Management", "0703200001", "LU0000000001", "0703400001", "EUR", "0703700003", "-20.5", "0", "1000", ""}},
        9, 13, "XXX", "CurrencyId")

    ''' <summary>
    ''' The sheet is looked up by name after the click, so the button has to have run before any
    ''' cell is filled or read.
    ''' </summary>
    Private Shared Function Template(t As TestHost) As Worksheet
        t.Click("btnGenOBTAFEN")
        Return t.Sheet("OBTAFEN")
    End Function

    ''' <summary>
    ''' Values go from column A rightwards (Excel columns are 1-based, hence c + 1). Cells past the
    ''' last value are left as they were, so Put(sheet, 8, "0703600004") sets only A8.
    ''' </summary>
    Private Shared Sub Put(sheet As Worksheet, row As Integer, ParamArray values As String())
        For c = 0 To values.Length - 1
            sheet.Cells(row, c + 1).Value = values(c)
        Next
    End Sub

    ''' <summary>
    ''' The rows are read afresh on every call, so each check sees the cells as the test last edited
    ''' them.
    ''' </summary>
    Private Shared Function Rows(t As TestHost) As TextRow()
        Return OBTAFEN.GetDataContent(t.Workbook.Sheets, t.Sheet("OBTAFEN").Index)
    End Function

    ''' <summary>The sheet's schema errors as the ribbon's Validate XML finds them: row, message, element XML, parent XML.</summary>
    Private Shared Function SchemaErrors(t As TestHost) As String()()
        Dim xml = t.Pane.RemoveTextTimeInDate(OBTAFEN.GenerateXml_byValidation(Rows(t)))
        ' ValidateXML adds its findings to this shared field. Clearing it first keeps errors from
        ' an earlier call in the same test from being counted twice.
        OBTAFEN.schemaValidationErrors = ""
        OBTAFEN.ValidateXML("", xml)
        Return ReportChecks.Records(OBTAFEN.schemaValidationErrors)
    End Function

    ''' <summary>The sheet's custom errors, each as "row: message".</summary>
    Private Shared Function CustomErrors(t As TestHost) As String()
        ' The custom error field is shared in the same way and is cleared for the same reason.
        OBTAFEN.customValidationErrors = ""
        OBTAFEN.CustomValidateExcelContent(Rows(t))
        ' The joined form reads like "8: If Asset Type is 0703200001, Securities Code must have
        ' data.", which is the shape the assertions compare.
        Return ReportChecks.Records(OBTAFEN.customValidationErrors).Select(Function(f) String.Join(": ", f)).ToArray()
    End Function

    ''' <summary>
    ''' Checks the header in column B, the headings on row 7, the hidden currency list and its
    ''' dropdown, the cell locking, the ribbon buttons and the pane, all without any dialog opening.
    ''' </summary>
    <Fact>
    Public Sub TemplateButtonLaysOutHeaderHeadingsCodeListsAndLocks()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' Going to the first of this month, adding a month and stepping back one day gives the
            ' last day of the current month. For any day in February this lands on the 28th or
            ' 29th.
            Dim monthEnd = New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1)
            ' Row 4 is expected blank, since the organization id is left for the user to type.
            Assert.Equal({"Outstanding of Portfolio Investment Abroad", "No Fixed CL with sub-repeating", "ALL 1.0", "", monthEnd.ToString("yyyy-MM-dd")}, Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2)))
            Assert.Equal({"Provider Role and Responsibility", "Currency Id", "Description"}, {1, 13, 18}.Select(Function(c) sheet.GetText(7, c).Trim()))

            Dim currencies = SchemaManager.GetClassificationValueList("DfOBTAFEN", "M_V0053")
            Assert.Contains("USD: (US Dollar)", currencies)
            ' The extra blank row checked after the list shows that nothing is written below its
            ' last entry. Column 56 is BD, the column named in the validation formula.
            Assert.Equal(currencies.Concat({""}), Enumerable.Range(1, currencies.Length + 1).Select(Function(r) sheet.GetText(r, 56)))
            Assert.True(sheet.IsColumnHidden(56))
            Assert.Equal("=$BD$1:$BD$" & currencies.Length, sheet.GetValidationFormula(8, 13))
            ' Only content rows get the dropdown; header row 6 has none.
            Assert.Null(sheet.GetValidationFormula(6, 13))

            Assert.True(sheet.ProtectContents)
            ' Rows 4 and 5 stay unlocked so the user can enter the organization id and the data
            ' set date. Row 8, the first content row, is unlocked as well, while the rows around
            ' them are locked.
            Assert.Equal({True, True, False, False, True, True, False}, {1, 3, 4, 5, 6, 7, 8}.Select(Function(r) sheet.IsLocked(r, 2)))
            Assert.True({t.Ribbon.btnOpen, t.Ribbon.btnSaveDraft, t.Ribbon.btnValidation, t.Ribbon.btnCreateDataFile, t.Ribbon.btnShowHide}.All(Function(b) b.Enabled))
            Assert.IsType(Of PaneCtrl)(t.ThisWorkbook.ActionsPane.Controls(0))
            Assert.Empty(t.Dialogs)
        End Using
    End Sub

    ''' <summary>
    ''' The correct sample passes the schema. After that, one bad code and one impossible date each
    ''' give exactly one error, on their own rows and in row order.
    ''' </summary>
    <Fact>
    Public Sub GoodRowsPassTheSchemaAndAWrongCodeOrDateIsAnErrorOnItsRow()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            Assert.Empty(SchemaErrors(t))

            sheet.Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' June has only 30 days, so this date cannot be valid even though its format is.
            sheet.Cells(5, 2).Value = "2024-06-31"
            Dim errors = SchemaErrors(t)
            Assert.Equal({"5", "9"}, errors.Select(Function(e) e(0)))
            Assert.Equal({"<DataSetDate>2024-06-31</DataSetDate>", "<CurrencyId>XXX</CurrencyId>"}, errors.Select(Function(e) e(2)))
            ' The second error's message names the rejected element in quotes.
            Assert.Contains("'CurrencyId'", errors(1)(1))
        End Using
    End Sub

    ''' <summary>
    ''' Emptying the five header cells gives one message per row, in row order, and nothing else.
    ''' </summary>
    <Fact>
    Public Sub BlankHeaderCellsAreReportedOnceOnTheirRowsAndSkipTheContentRules()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            Assert.Empty(CustomErrors(t))

            For row = 1 To 5
                sheet.Cells(row, 2).Value = ""
            Next
            sheet.Cells(8, 2).Value = ""   ' breaks a content rule as well
            ' No message appears for row 8 even though its column B was emptied, which shows that
            ' header errors stop the content rules from running.
            Assert.Equal({"1: Must have Header Name", "2: Must have Header Type", "3: Must have Header SchemaVersion", "4: Must have Header OraganizationId", "5: Must have Header Data Set Date"}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub EachProviderRoleRequiresItsEndInvestorAndFundFields()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' Filling the organization id keeps header errors from hiding the role rules under
            ' test.
            sheet.Cells(4, 2).Value = "0000123"
            ' Each row holds only a role code in column A with every other field blank, so every
            ' message must come from a role rule.
            Put(sheet, 8, "0703600004")
            Put(sheet, 9, "0703600005")
            Put(sheet, 10, "0703600003")
            Put(sheet, 11, "0703600002")
            Put(sheet, 12, "0703600001")
            Const role = "If Provider Role and Responsibility is "
            ' Roles 0703600004 and 0703600005 need the end investor id, its type and its name.
            ' Roles 0703600003 and 0703600005 need the end investor type. Role 0703600003 needs
            ' the three fund fields, and roles 0703600002 and 0703600003 need the company. Row 12
            ' (0703600001) has no messages at all. The message text is compared exactly,
            ' punctuation included.
            Assert.Equal({
                "8: " & role & "0703600004 or 0703600005, End Investor Id must have data.",
                "8: " & role & "0703600004 or 0703600005, End Investor Unique Id Type must have data.",
                "8: " & role & "0703600004 or 0703600005, End Investor Name must have data.",
                "9: " & role & "0703600004 or 0703600005, End Investor Id must have data.",
                "9: " & role & "0703600004 or 0703600005, End Investor Unique Id Type must have data.",
                "9: " & role & "0703600004 or 0703600005, End Investor Name must have data.",
                "9: " & role & "0703600003 or 0703600005, End Investor Type must have data.",
                "10: " & role & "0703600003 or 0703600005, End Investor Type must have data.",
                "10: " & role & "0703600003, Fund Id must have data.",
                "10: If Role and Responsibility is 0703600003, Fund Unique Id Type must have data.",
                "10: " & role & "0703600003, Fund Name must have data",
                "10: " & role & "0703600002 or 0703600003, Fund Management Company/Broker Company must have data.",
                "11: " & role & "0703600002 or 0703600003, Fund Management Company/Broker Company must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub ListedSecuritiesNeedCodeAndIdentificationTypeOnRowsWithARole()
        Using t As New TestHost()
            Dim sheet = Template(t)
            sheet.Cells(4, 2).Value = "0000123"
            ' Column J holds the asset type and column K the securities code. Row 8 lacks both
            ' required fields, row 9 lacks only the identification type, and row 10 has another
            ' asset type, so it gets no message.
            Put(sheet, 8, "0703600001", "", "", "", "", "", "", "", "", "0703200001")
            Put(sheet, 9, "0703600001", "", "", "", "", "", "", "", "", "0703200001", "US0378331005")
            Put(sheet, 10, "0703600001", "", "", "", "", "", "", "", "", "0703200002")
            ' Row 11 has the listed asset type but no role, and it gets no messages, because these
            ' rules apply only to rows with a role.
            Put(sheet, 11, "", "", "", "", "", "", "", "", "", "0703200001")
            Assert.Equal({
                "8: If Asset Type is 0703200001, Securities Code must have data.",
                "8: If Asset Type is 0703200001, Securities Identification Type must have data.",
                "9: If Asset Type is 0703200001, Securities Identification Type must have data."}, CustomErrors(t))
        End Using
    End Sub

    ''' <summary>
    ''' Groups are keyed by provider role, and inside each group by end investor, with each data
    ''' line carrying its sheet row number.
    ''' </summary>
    <Fact>
    Public Sub GenerateXmlNestsDataLinesByEndInvestorAndProviderRole()
        Using t As New TestHost()
            Sample.Fill(Template(t))
            Dim doc As New XmlDocument()
            doc.LoadXml(OBTAFEN.GenerateXml(Rows(t)))
            Dim root = doc.DocumentElement
            ' The joined header text gives the organization id first, then the data set date.
            Assert.Equal({"Outstanding of Portfolio Investment Abroad", "No Fixed CL with sub-repeating", "ALL 1.0", "0000123,2024-06-30"},
                         {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"), Texts(root, "CommonHeader/*")})
            ' Rows 8 and 9 share INV01, so they nest under one investor entry. Row 10 is a second
            ' investor under the same role, and row 11's different role opens a new group with an
            ' empty investor id.
            Assert.Equal({"0703600004:INV01=8,9|INV02=10", "0703600003:=11"},
                         root.SelectNodes("DF_OBTAFEN_Content/ContentRecordGroup").Cast(Of XmlElement)().Select(
                             Function(g) g("ProviderRoleAndResponsibility").InnerText & ":" & String.Join("|", g.SelectNodes("EndInvestorGroupInfo/EndInvestorGroupDetails").Cast(Of XmlElement)().Select(
                                 Function(i) i("EndInvestorId").InnerText & "=" & Texts(i, "DataGroupInfo/DataGroupDetails/@LineNo")))))
            ' Values come out in sheet row order.
            Assert.Equal("USD,THB,USD,EUR", Texts(root, "//DataGroupDetails/CurrencyId"))
            ' OriginalCurrencyMarketValue is taken from column Q, the 17th value of each sample
            ' row.
            Assert.Equal("1200,35000,500,1000", Texts(root, "//DataGroupDetails/OriginalCurrencyMarketValue"))

            ' Two rows with no role and no end investor share one group.
            Put(t.Sheet("OBTAFEN"), 12, "", "", "", "", "", "F02")
            Put(t.Sheet("OBTAFEN"), 13, "", "", "", "", "", "F03")
            doc.LoadXml(OBTAFEN.GenerateXml(Rows(t)))
            ' The two blank-role rows land together in the last group, whose line numbers read
            ' "12,13" rather than each row forming a group of its own.
            Assert.Equal("12,13", Texts(doc.DocumentElement, "DF_OBTAFEN_Content/ContentRecordGroup[last()]//@LineNo"))
        End Using
    End Sub

End Class
