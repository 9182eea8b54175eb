Imports BelviRex

''' <summary>
''' Runs OPI's template, schema validation, custom rules and XML generation through the shared
''' ReportChecks helpers, with one good sample and one bad cell.
''' </summary>
Public Class OPITests

    ''' <summary>
    ''' Row 9 is the second good row. Its column 10 normally holds "0703900002", and the test
    ''' replaces it with "0703999999", which the schema must reject as a FundType.
    ''' </summary>
    Public Shared ReadOnly Sample As New ReportSample("OPI", {
        New String() {"0703600003", "INV001", "0702500001", "Investor One", "0703300001", "F001", "0702500007", "Fund One", "ABC Asset Management", "0703900001", "36", "1250000000.75", "45.5", "80", "Term fund"},
        New String() {"0703600003", "INV001", "0702500001", "Investor One", "0703300001", "F002", "0702500007", "Fund Two", "ABC Asset Management", "0703900002", "", "98000000", "12", "", ""},
        New String() {"0703600002", "", "", "", "", "", "", "", "XYZ Securities", "", "", "", "", "", ""}},
        9, 10, "0703999999", "FundType")

    Private Shared Function Rows(t As TestHost) As TextRow()
        Return OPI.GetDataContent(t.Workbook.Sheets, ReportChecks.SheetIndex(t, "OPI"))
    End Function

    Private Shared Function SchemaErrors(t As TestHost) As String()
        ' The shared error field collects results across calls, so it is cleared before each
        ' validation.
        OPI.schemaValidationErrors = ""
        OPI.ValidateXML("", t.Pane.RemoveTextTimeInDate(OPI.GenerateXml_byValidation(Rows(t))))
        Return ReportChecks.Entries(OPI.schemaValidationErrors, schema:=True)
    End Function

    Private Shared Function CustomErrors(t As TestHost) As String()
        ' Cleared for the same reason, before the custom rules run.
        OPI.customValidationErrors = ""
        OPI.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Entries(OPI.customValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutSheetFromSchemaAndPutsPaneFirst()
        Using t As New TestHost()
            t.Click("btnGenOPI")
            ReportChecks.AssertTemplate(t, "OPI", 15, "O_V0FDT", 54, 10, "Fund Type")
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassSchemaAndRulesWrongCodeAndDateFailOnTheirRows()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Assert.Empty(SchemaErrors(t))
            Assert.Empty(CustomErrors(t))
            ' Besides passing both checks, the good rows must come out in the validation XML line
            ' by line as the sheet holds them.
            Assert.Equal(ReportChecks.Expected(Sample.GoodRows), ReportChecks.Lines(ReportChecks.Load(OPI.GenerateXml_byValidation(Rows(t)))))
            t.Sheet("OPI").Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            t.Sheet("OPI").Cells(5, 2).Value = "2024-06-31"
            ' Schema errors compare as "row|element": the bad date on row 5, then the bad fund
            ' type on row 9.
            Assert.Equal({"5|DataSetDate", "9|FundType"}, SchemaErrors(t))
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
            Assert.Equal(ReportChecks.RoleErrors("Fund Management Company Broker Company"), CustomErrors(t))
        End Using
    End Sub

    ''' <summary>TermUnit is read from the Net Asset Value column (the sheet has no unit column), so both are left blank.</summary>
    <Fact>
    Public Sub MutualFundNeedsFundTypeAndTermFundNeedsTermOnRowsWithARole()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ' Rows 8 and 9 keep their role; rows 10 and 11 make the same changes with column 1
            ' cleared. Only rows 8 and 9 report errors, which shows the rules apply only to rows
            ' with a role.
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 10, ""),
                ReportChecks.Change(good, 11, "", 12, ""),
                ReportChecks.Change(good, 1, "", 10, ""),
                ReportChecks.Change(good, 1, "", 11, "", 12, ""))
            ' Row 8 lost the fund type that end investor type 0703300001 requires. Row 9 kept fund
            ' type 0703900001 but lost its term, so both term messages appear.
            Assert.Equal({
                "8|If End Investor Type is 0703300001, Fund Type must have data",
                "9|If Fund Type is 0703900001, Term must have data",
                "9|If Fund Type is 0703900001, TermUnit must have data"}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsByRoleThenInvestor()
        ' The rows mix the sample's role with 0703600004, which shows how a role change between
        ' rows splits the groups.
        Dim rowsIn = ReportChecks.GroupedRows(Sample.GoodRows(0), "0703600004")
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, rowsIn)
            Dim doc = ReportChecks.Load(OPI.GenerateXml(Rows(t)))
            ReportChecks.AssertHeader(t, "OPI", doc)
            ' Only adjacent rows merge. Role 0703600003 shows up as two separate groups because
            ' 0703600004 rows sit between them, and rows 15 and 16, which have no role or
            ' investor, share the last group.
            Assert.Equal({"0703600003: INV001(8,9) INV002(10,11)", "0703600004: INV002(12,13)", "0703600003: INV002(14)", ": (15,16)"}, ReportChecks.Groups(doc))
            Assert.Equal(ReportChecks.Expected(rowsIn), ReportChecks.Lines(doc))
        End Using
    End Sub

End Class
