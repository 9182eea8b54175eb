Imports BelviRex

''' <summary>
''' Covers the FCD report through the shared ReportChecks helpers. Sample's bad cell is row 9,
''' column 14, where 018099 replaces the deposit account type 018041.
''' </summary>
Public Class FCDTests

    Public Shared ReadOnly Sample As New ReportSample("FCD", {
        New String() {"0703600004", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "BKKBSGSG", "Bangkok Bank Singapore", "SG", "123-4-56789", "018042", "0502000001", "6", "0504100002", "2024-12-31", "0500800001", "3.75", "", "USD", "500000", "", "500000", "500000", ""},
        New String() {"0703600004", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "CHASUS33", "JPMorgan Chase", "US", "998877", "018041", "0502000002", "", "", "", "0500800003", "", "0.25", "USD", "", "10000", "90000", "90000", "SOFR"},
        New String() {"0703600001", "", "", "", "", "", "", "", "", "", "Bank X", "JP", "A1", "018043", "0502000003", "", "", "", "0500800014", "", "", "JPY", "1000000", "", "1000000", "6450.33", "Tiered"}},
        9, 14, "018099", "DepositAccountType")

    Private Shared Function Rows(t As TestHost) As TextRow()
        Return FCD.GetDataContent(t.Workbook.Sheets, ReportChecks.SheetIndex(t, "FCD"))
    End Function

    Private Shared Function SchemaErrors(t As TestHost) As String()
        FCD.schemaValidationErrors = ""
        FCD.ValidateXML("", t.Pane.RemoveTextTimeInDate(FCD.GenerateXml_byValidation(Rows(t))))
        ' With schema:=True, entries pair the row with the element name, such as
        ' "9|DepositAccountType". Custom entries pair the row with the message.
        Return ReportChecks.Entries(FCD.schemaValidationErrors, schema:=True)
    End Function

    Private Shared Function CustomErrors(t As TestHost) As String()
        FCD.customValidationErrors = ""
        FCD.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Entries(FCD.customValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutSheetFromSchemaAndPutsPaneFirst()
        Using t As New TestHost()
            t.Click("btnGenFCD")
            ReportChecks.AssertTemplate(t, "FCD", 27, "M_V0CPT", 58, 19, "Interest Rate Type")
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassSchemaAndRulesWrongCodeAndDateFailOnTheirRows()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Assert.Empty(SchemaErrors(t))
            Assert.Empty(CustomErrors(t))
            ' Before any cell is spoiled, the generated XML, read back as lines, must match what
            ' the good rows predict.
            Assert.Equal(ReportChecks.Expected(Sample.GoodRows), ReportChecks.Lines(ReportChecks.Load(FCD.GenerateXml_byValidation(Rows(t)))))
            t.Sheet("FCD").Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' Day 32 makes R8's Deposit Maturity Date invalid, so errors come back for row 8 and
            ' then row 9.
            t.Sheet("FCD").Cells(8, 18).Value = "2024-12-32"
            Assert.Equal({"8|DepositMaturityDate", "9|DepositAccountType"}, SchemaErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub MissingHeaderValuesAreReportedOnTheirRowsAndSkipTheRowRules()
        Using t As New TestHost()
            ReportChecks.LayoutWithoutHeader(t, Sample)
            Assert.Equal(ReportChecks.HeaderErrors, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub ProviderRoleRequiresItsInvestorAndFundFields()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, ReportChecks.RoleRows)
            Assert.Equal(ReportChecks.RoleErrors(" Fund Management Company/Broker Company"), CustomErrors(t))
        End Using
    End Sub

    ''' <summary>These rules hold on rows with or without a role.</summary>
    <Fact>
    Public Sub FixedDepositNeedsTermUnitAndMaturity()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ' Each Change gives the good row with the listed column and value pairs replaced. Row
            ' 8 loses term, unit and maturity. Row 9 loses its role in column 1 and its unit. Row
            ' 10 switches to account type 018041.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 16, "", 17, "", 18, ""),
                ReportChecks.Change(good, 1, "", 17, ""),
                ReportChecks.Change(good, 14, "018041", 16, "", 17, "", 18, ""))
            ' Row 9 still fails without a role. Row 10 is not reported, because 018041 does not
            ' trigger these rules.
            Assert.Equal({
                "8|If Deposit Account Type is 018042, Term must have data.",
                "8|If Deposit Account Type is 018042, Term Unit must have data.",
                "8|If Deposit Account Type is 018042, Deposit Maturity Date must have data.",
                "9|If Deposit Account Type is 018042, Term Unit must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub InterestRateTypeNeedsRateMarginOrDescription()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ' Row 8 keeps type 0500800001 without its rate. Rows 9 and 10 take margin types with
            ' column 21 blank. Row 11's 0500800013 keeps rate 3.75 and row 13's 0500800002 needs
            ' no rate, so neither is reported. Row 12 takes 0500800015 with column 27 blank.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 20, ""),
                ReportChecks.Change(good, 19, "0500800003"),
                ReportChecks.Change(good, 19, "0500800012"),
                ReportChecks.Change(good, 19, "0500800013"),
                ReportChecks.Change(good, 19, "0500800015"),
                ReportChecks.Change(good, 19, "0500800002", 20, ""))
            ' The message is compared character for character, so its spacing and wording must
            ' stay as emitted.
            Dim margin = "|If Interest RateType is 0500800003 or 0500800004 or 0500800005  or 0500800006 or 0500800007 or 0500800008 or 0500800009 or 0500800010 or 0500800011 or 0500800012, Interest Rate Margin must have data."
            Assert.Equal({
                "8|If Interest RateType is 0500800001, Interest Rate must have data.",
                "9" & margin, "10" & margin,
                "12|If Interest Rate Type is 0500800014 or 0500800015, Description must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsByRoleThenInvestor()
        Dim rowsIn = ReportChecks.GroupedRows(Sample.GoodRows(0), "0703600005")
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, rowsIn)
            Dim doc = ReportChecks.Load(FCD.GenerateXml(Rows(t)))
            ReportChecks.AssertHeader(t, "FCD", doc)
            ' Groups follow adjacency. Row 14 returns to role 0703600004 but opens a new group
            ' instead of joining rows 8 to 11. Rows 15 and 16, with no role or investor, form one
            ' group.
            Assert.Equal({"0703600004: INV001(8,9) INV002(10,11)", "0703600005: INV002(12,13)", "0703600004: INV002(14)", ": (15,16)"}, ReportChecks.Groups(doc))
            ' Every input row still appears in the output lines, whatever group it lands in.
            Assert.Equal(ReportChecks.Expected(rowsIn), ReportChecks.Lines(doc))
        End Using
    End Sub

End Class
