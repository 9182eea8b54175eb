Imports BelviRex

''' <summary>
''' Tests the HPI report through ReportChecks. Layout lays out and fills the sheet, and the checks
''' compare error entries and the XML flattened back into rows. SchemaErrors and CustomErrors each
''' clear the HPI module's shared error field before running. They then turn its text into
''' "row|element" or "row|message" entries.
''' </summary>
Public Class HPITests

    ''' <summary>
    ''' Three good rows for sheet rows 8 to 10, with 25 columns each. The trailing arguments send
    ''' the bad value "ZZ" to row 9, column 13.
    ''' </summary>
    Public Shared ReadOnly Sample As New ReportSample("HPI", {
        New String() {"0703600005", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "CP01", "0702500006", "Bank A", "SG", "FX-001", "", "2024-06-03", "2024-06-05", "2024-09-05", "0503700001", "USD", "1000000", "THB", "36500000", "36.5", ""},
        New String() {"0703600005", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "CP02", "0702500005", "Bank B", "HK", "FX-002", "FX-001", "2024-06-10", "", "", "0503700029", "EUR", "", "THB", "", "", "Collar"},
        New String() {"0703600001", "", "", "", "", "", "", "", "", "CP03", "0702500002", "Bank C", "TH", "", "", "", "", "", "0503700002", "JPY", "5000000", "USD", "31000", "161.29", ""}},
        9, 13, "ZZ", "CountryId")

    Private Shared Function Rows(t As TestHost) As TextRow()
        Return HPI.GetDataContent(t.Workbook.Sheets, ReportChecks.SheetIndex(t, "HPI"))
    End Function

    Private Shared Function SchemaErrors(t As TestHost) As String()
        HPI.schemaValidationErrors = ""
        HPI.ValidateXML("", t.Pane.RemoveTextTimeInDate(HPI.GenerateXml_byValidation(Rows(t))))
        ' With schema:=True, each entry keeps the element name from the element XML, cut at the
        ' first ">", space or "/"; "<CountryId>ZZ</CountryId>" gives "CountryId".
        Return ReportChecks.Entries(HPI.schemaValidationErrors, schema:=True)
    End Function

    Private Shared Function CustomErrors(t As TestHost) As String()
        HPI.customValidationErrors = ""
        HPI.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Entries(HPI.customValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutSheetFromSchemaAndPutsPaneFirst()
        Using t As New TestHost()
            t.Click("btnGenHPI")
            ' The 25 columns end in Description. The M_V0ART list goes into hidden column 56,
            ' which is BD (2 × 26 + 4), and feeds the drop-down on column 19.
            ReportChecks.AssertTemplate(t, "HPI", 25, "M_V0ART", 56, 19, "Arrangement Type")
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassSchemaAndRulesWrongCodeAndDateFailOnTheirRows()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Assert.Empty(SchemaErrors(t))
            Assert.Empty(CustomErrors(t))
            ' The good rows survive generation unchanged: Lines gives "8: …", "9: …" and "10: …"
            ' with each cell's text.
            Assert.Equal(ReportChecks.Expected(Sample.GoodRows), ReportChecks.Lines(ReportChecks.Load(HPI.GenerateXml_byValidation(Rows(t)))))
            t.Sheet("HPI").Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' P10 gets month 13, so TradeDate fails on row 10 alongside CountryId on row 9.
            t.Sheet("HPI").Cells(10, 16).Value = "2024-13-01"
            Assert.Equal({"9|CountryId", "10|TradeDate"}, SchemaErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub MissingHeaderValuesAreReportedOnTheirRowsAndSkipTheRowRules()
        Using t As New TestHost()
            ReportChecks.LayoutWithoutHeader(t, Sample)
            ' Row 9 from LayoutWithoutHeader breaks the role rules, yet only the five header
            ' entries come back.
            Assert.Equal(ReportChecks.HeaderErrors, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub ProviderRoleRequiresItsInvestorAndFundFields()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, ReportChecks.RoleRows)
            Assert.Equal(ReportChecks.RoleErrors("Fund Management Company/Broker Company"), CustomErrors(t))
        End Using
    End Sub

    ''' <summary>The description rule needs a role; the rate rule judges whole numbers on any row.</summary>
    <Fact>
    Public Sub OtherArrangementNeedsDescriptionAndExchangeRateMustBeAboveZero()
        Dim good = Sample.GoodRows(1)
        Using t As New TestHost()
            ' This lays out rows 8 to 12. Only row 8, which keeps its role, is held to the
            ' description rule, so row 9 passes. Rows 10 and 11 fail the rate with 0 and -2, and
            ' row 12 passes with 0.5.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 25, ""),
                ReportChecks.Change(good, 1, "", 25, ""),
                ReportChecks.Change(good, 24, "0"),
                ReportChecks.Change(good, 1, "", 24, "-2"),
                ReportChecks.Change(good, 24, "0.5"))
            Assert.Equal({
                "8|If Arrangement Type is 0503700029, Description must have data.",
                "10|Exchange Rate Must be More than 0.",
                "11|Exchange Rate Must be More than 0."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub TradeEffectiveAndMaturityDatesKeepTheirOrder()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ' The data set date is 2024-06-30 and the good dates are 06-03, 06-05 and 09-05. Row 8
            ' trades after the data set date, row 9's effective date 06-02 precedes trade 06-03,
            ' and row 10's maturity 06-04 precedes effective 06-05. Row 11's equal dates pass, and
            ' row 12, with blank trade and maturity dates, raises nothing.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 16, "2024-07-01", 17, "2024-07-02", 18, "2024-07-03"),
                ReportChecks.Change(good, 17, "2024-06-02"),
                ReportChecks.Change(good, 1, "", 18, "2024-06-04"),
                ReportChecks.Change(good, 16, "2024-06-30", 17, "2024-06-30", 18, "2024-06-30"),
                ReportChecks.Change(good, 16, "", 17, "2024-06-01", 18, ""))
            Assert.Equal({
                "8|Trade Date must be <= Data Set Date.",
                "9|Effective Date must be >= Trade Date.",
                "10|Maturity Date must be >= Effective Date."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsByRoleThenInvestor()
        Dim rowsIn = ReportChecks.GroupedRows(Sample.GoodRows(0), "0703600004")
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, rowsIn)
            Dim doc = ReportChecks.Load(HPI.GenerateXml(Rows(t)))
            ReportChecks.AssertHeader(t, "HPI", doc)
            ' In rows 8 to 11 the role stays the same, so the investor change only splits the
            ' investor details. The switch to role 0703600004 at row 12, and back at row 14, each
            ' open a new group. Blank rows 15 and 16 form one group with no role.
            Assert.Equal({"0703600005: INV001(8,9) INV002(10,11)", "0703600004: INV002(12,13)", "0703600005: INV002(14)", ": (15,16)"}, ReportChecks.Groups(doc))
            Assert.Equal(ReportChecks.Expected(rowsIn), ReportChecks.Lines(doc))
        End Using
    End Sub

End Class
