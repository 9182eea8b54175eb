Imports BelviRex

''' <summary>
''' Runs RPI's template, schema validation, custom rules and XML generation through the shared
''' ReportChecks helpers, with one good sample and one bad cell.
''' </summary>
Public Class RPITests

    ''' <summary>
    ''' Row 9's column 10 holds "JP" in the good sample. The test replaces it with "ZZ", which the
    ''' schema must reject as a CountryId.
    ''' </summary>
    Public Shared ReadOnly Sample As New ReportSample("RPI", {
        New String() {"0703600004", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "US", "USD", "1200.50", "300", "-150.25", "0", "", "Q2 returns"},
        New String() {"0703600004", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "JP", "JPY", "", "", "1000000", "", "25", ""},
        New String() {"0703600001", "", "", "", "", "", "", "", "", "TH", "THB", "10", "", "", "", "", ""}},
        9, 10, "ZZ", "CountryId")

    Private Shared Function Rows(t As TestHost) As TextRow()
        Return RPI.GetDataContent(t.Workbook.Sheets, ReportChecks.SheetIndex(t, "RPI"))
    End Function

    Private Shared Function SchemaErrors(t As TestHost) As String()
        ' The shared error field collects results across calls, so it is cleared before each
        ' validation.
        RPI.schemaValidationErrors = ""
        RPI.ValidateXML("", t.Pane.RemoveTextTimeInDate(RPI.GenerateXml_byValidation(Rows(t))))
        Return ReportChecks.Entries(RPI.schemaValidationErrors, schema:=True)
    End Function

    Private Shared Function CustomErrors(t As TestHost) As String()
        ' Cleared for the same reason, before the custom rules run.
        RPI.customValidationErrors = ""
        RPI.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Entries(RPI.customValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutSheetFromSchemaAndPutsPaneFirst()
        Using t As New TestHost()
            t.Click("btnGenRPI")
            ReportChecks.AssertTemplate(t, "RPI", 17, "M_V0053", 55, 11, "Currency Id")
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassSchemaAndRulesWrongCodeAndDateFailOnTheirRows()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Assert.Empty(SchemaErrors(t))
            Assert.Empty(CustomErrors(t))
            Assert.Equal(ReportChecks.Expected(Sample.GoodRows), ReportChecks.Lines(ReportChecks.Load(RPI.GenerateXml_byValidation(Rows(t)))))
            t.Sheet("RPI").Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            t.Sheet("RPI").Cells(5, 2).Value = "2024-06-31"
            ' The bad date is reported on row 5 and the bad country code on row 9, each by its
            ' element name.
            Assert.Equal({"5|DataSetDate", "9|CountryId"}, SchemaErrors(t))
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
            Assert.Equal(ReportChecks.RoleErrors("Fund Management Company/Broker Company"), CustomErrors(t))
        End Using
    End Sub

    ''' <summary>Only whole amounts are judged; a decimal or blank amount adds nothing.</summary>
    <Fact>
    Public Sub InterestAndDividendAmountsMustBeAboveZeroWithOrWithoutARole()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ' Row 8 sets the interest amount (column 12) to 0. Row 9 has no role and a dividend
            ' (column 13) of -5. Row 10 has a decimal interest amount and a blank dividend.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 12, "0"),
                ReportChecks.Change(good, 1, "", 13, "-5"),
                ReportChecks.Change(good, 12, "12.50", 13, ""))
            ' Row 9 still fails with no role, so this rule does not depend on one. Row 10 adds
            ' nothing, as the summary above says.
            Assert.Equal({
                "8|Cumulative Interest Income Amount Must be More than 0.",
                "9|Cumulative Dividend Amount Must be More than 0."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsByRoleThenInvestor()
        ' The rows mix the sample's role with 0703600005, which shows how a role change between
        ' rows splits the groups.
        Dim rowsIn = ReportChecks.GroupedRows(Sample.GoodRows(0), "0703600005")
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, rowsIn)
            Dim doc = ReportChecks.Load(RPI.GenerateXml(Rows(t)))
            ReportChecks.AssertHeader(t, "RPI", doc)
            ' Role 0703600004 forms two groups because the 0703600005 rows lie between them. The
            ' rows with no role and no investor come last as one group.
            Assert.Equal({"0703600004: INV001(8,9) INV002(10,11)", "0703600005: INV002(12,13)", "0703600004: INV002(14)", ": (15,16)"}, ReportChecks.Groups(doc))
            Assert.Equal(ReportChecks.Expected(rowsIn), ReportChecks.Lines(doc))
        End Using
    End Sub

End Class
