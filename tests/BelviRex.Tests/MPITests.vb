Imports System.Globalization
Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

Public Class MPITests

    Public Shared ReadOnly Sample As New ReportSample("MPI", {
        New String() {"0703600005", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "0703200001", "US0378331005", "0703400001", "USD", "0703500001", "2024-06-10", "2024-06-12", "4.25", "1500000.50", "Bought bonds"},
        New String() {"0703600005", "INV001", "0702500001", "Investor One", "0703300005", "F001", "0702500007", "Fund One", "ABC Asset Management", "0703200003", "", "", "EUR", "0703500002", "2024-06-15", "2024-06-17", "", "250000", ""},
        New String() {"0703600001", "", "", "", "", "", "", "", "", "0703200099", "", "", "THB", "0703500004", "", "", "", "", ""}},
        9, 13, "XXX", "CurrencyId")

    Private Shared Function Rows(t As TestHost) As TextRow()
        Return MPI.GetDataContent(t.Workbook.Sheets, ReportChecks.SheetIndex(t, "MPI"))
    End Function

    Private Shared Function SchemaErrors(t As TestHost) As String()
        MPI.schemaValidationErrors = ""
        MPI.ValidateXML("", t.Pane.RemoveTextTimeInDate(MPI.GenerateXml_byValidation(Rows(t))))
        Return ReportChecks.Entries(MPI.schemaValidationErrors, schema:=True)
    End Function

    Private Shared Function CustomErrors(t As TestHost) As String()
        MPI.customValidationErrors = ""
        MPI.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Entries(MPI.customValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutSheetFromSchemaAndPutsPaneFirst()
        Using t As New TestHost()
            t.Click("btnGenMPI")
            ReportChecks.AssertTemplate(t, "MPI", 19, "M_V0ITT", 57, 14, "Transaction Type")
        End Using
    End Sub

    ''' <summary>Pressed again, the template is laid out afresh keeping the Organization Id, which also carries over to the next type.</summary>
    <Fact>
    Public Sub TemplateButtonPressedAgainThenAnotherTypeBothWork()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Dim firstPane = t.Pane
            t.Click("btnGenMPI")
            Assert.NotSame(firstPane, t.Pane)
            Assert.Equal(1, t.Workbook.Sheets.Cast(Of Worksheet)().Count(Function(s) s.Name = "MPI"))
            ReportChecks.AssertTemplate(t, "MPI", 19, "M_V0ITT", 57, 14, "Transaction Type")
            Assert.Equal({"0000123", ""}, {t.Sheet("MPI").GetText(4, 2), t.Sheet("MPI").GetText(8, 1)})
            t.Click("btnGenOPI")
            ReportChecks.AssertTemplate(t, "OPI", 15, "O_V0FDT", 54, 10, "Fund Type")
            Assert.Equal("0000123", t.Sheet("OPI").GetText(4, 2))
            Assert.Equal("Provider Role and Responsibility", t.Sheet("MPI").GetText(7, 1).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub TemplateButtonWithoutTheSchemaSaysSoAndAddsNoSheet()
        Using t As New TestHost()
            File.Delete(Path.Combine(TestHost.SchemaFolder, "DfMPI.xsd"))
            t.Click("btnGenMPI")
            Assert.Equal({"Warning: XML Schema ""DfMPI"" NOT Exist, Please Update XML Schemas"}, t.Dialogs.Select(Function(d) d.Trim()))
            Assert.Equal(1, t.Workbook.Sheets.Count)
            Assert.False(t.ThisWorkbook.isDraft)
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassSchemaAndRulesWrongCodeAndDateFailOnTheirRows()
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample)
            Assert.Empty(SchemaErrors(t))
            Assert.Empty(CustomErrors(t))
            Assert.Equal(ReportChecks.Expected(Sample.GoodRows), ReportChecks.Lines(ReportChecks.Load(MPI.GenerateXml_byValidation(Rows(t)))))
            t.Sheet("MPI").Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            t.Sheet("MPI").Cells(8, 15).Value = "2024-02-30"
            Assert.Equal({"8|TradeDate", "9|CurrencyId"}, SchemaErrors(t))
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

    ''' <summary>These rules hold on rows with or without a role.</summary>
    <Fact>
    Public Sub AssetTypeNeedsSecuritiesAndDatesKeepTheirOrder()
        Dim good = Sample.GoodRows(0)
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample,
                ReportChecks.Change(good, 1, "", 11, "", 12, ""),
                ReportChecks.Change(good, 1, "", 15, "2024-07-01", 16, "2024-07-01"),
                ReportChecks.Change(good, 15, "2024-06-20", 16, "2024-06-19"),
                ReportChecks.Change(good, 15, "2024-06-30", 16, "2024-06-30"),
                ReportChecks.Change(good, 15, "", 16, "2024-06-01"))
            Assert.Equal({
                "8|If Asset Type is 0703200001, Securities Code must have data.",
                "8|If Asset Type is 0703200001, Securities Identification Type must have data.",
                "9|Trade Date must be <= Data Set Date.",
                "10|Value Date must be >= Trade Date."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsByRoleThenInvestor()
        Dim rowsIn = ReportChecks.GroupedRows(Sample.GoodRows(0), "0703600004")
        Using t As New TestHost()
            ReportChecks.Layout(t, Sample, rowsIn)
            Dim doc = ReportChecks.Load(MPI.GenerateXml(Rows(t)))
            ReportChecks.AssertHeader(t, "MPI", doc)
            Assert.Equal({"0703600005: INV001(8,9) INV002(10,11)", "0703600004: INV002(12,13)", "0703600005: INV002(14)", ": (15,16)"}, ReportChecks.Groups(doc))
            Assert.Equal(ReportChecks.Expected(rowsIn), ReportChecks.Lines(doc))
        End Using
    End Sub

End Class

''' <summary>
''' Checks shared by the report test classes (MPI, OPI, RPI, HPI, FCD): the template read back from
''' the stand-in, error texts split into entries, and the XML of GenerateXml flattened back into rows.
''' </summary>
Friend Module ReportChecks

    Function SheetIndex(t As TestHost, type As String) As Integer
        Return WorkbookContentManager.GetSheetIndexByName(t.Workbook, type)
    End Function

    ''' <summary>Lays out the sheet with the type's template button and fills B4, B5 and the rows (the sample's good rows by default).</summary>
    Sub Layout(t As TestHost, sample As ReportSample, ParamArray rows As String()())
        t.Click("btnGen" & sample.Type)
        Call New ReportSample(sample.Type, If(rows.Length = 0, sample.GoodRows, rows), 0, 0, "", "").Fill(t.Sheet(sample.Type))
    End Sub

    ''' <summary>Lays out and fills the sheet with a good row and a row that breaks a role rule, then clears B1:B5.</summary>
    Sub LayoutWithoutHeader(t As TestHost, sample As ReportSample)
        Layout(t, sample, sample.GoodRows(0), {"0703600005"})
        For r = 1 To 5
            t.Sheet(sample.Type).Cells(r, 2).Value = ""
        Next
    End Sub

    ''' <summary>One entry per blank header cell, on its row; the row rules are skipped.</summary>
    Friend ReadOnly HeaderErrors As String() = {"1|Must have Header Name", "2|Must have Header Type", "3|Must have Header SchemaVersion",
                                        "4|Must have Header OraganizationId", "5|Must have Header Data Set Date"}

    ''' <summary>Rows 8-13: each role code with nothing else, 0703600004 with only Unique Id Type missing, 0703600001, and a row with no role.</summary>
    Friend ReadOnly RoleRows As String()() = {New String() {"0703600005"}, New String() {"0703600003"}, New String() {"0703600002"}, New String() {"0703600004", "I1", "", "Name"}, New String() {"0703600001"}, New String() {"", "I2"}}

    ''' <summary>What RoleRows breaks, with the module's own wording of the fund management company field.</summary>
    Function RoleErrors(fundManagement As String) As String()
        Dim p = "|If Provider Role and Responsibility is "
        Return {"8" & p & "0703600004 or 0703600005, End Investor Id must have data.",
                "8" & p & "0703600004 or 0703600005, End Investor Unique Id Type must have data.",
                "8" & p & "0703600004 or 0703600005, End Investor Name must have data.",
                "8" & p & "0703600003 or 0703600005, End Investor Type must have data.",
                "9" & p & "0703600003 or 0703600005, End Investor Type must have data.",
                "9" & p & "0703600003, Fund Id must have data.",
                "9" & p & "0703600003, Fund Unique Id Type must have data.",
                "9" & p & "0703600003, Fund Name must have data.",
                "9" & p & "0703600002 or 0703600003, " & fundManagement & " must have data.",
                "10" & p & "0703600002 or 0703600003, " & fundManagement & " must have data.",
                "11" & p & "0703600004 or 0703600005, End Investor Unique Id Type must have data."}
    End Function

    ''' <summary>
    ''' Rows 8-16 from a good row (role A, investor INV001), each with its own Fund Id: INV001 twice,
    ''' INV002 twice, then role B (INV002) twice, role A (INV002) again, then twice no role and no investor.
    ''' </summary>
    Function GroupedRows(row As String(), roleB As String) As String()()
        Dim other = Change(row, 2, "INV002")
        Dim blank = Change(row, 1, "", 2, "", 3, "", 4, "", 5, "")
        Return {row, row, other, other, Change(other, 1, roleB), Change(other, 1, roleB), other, blank, blank}.Select(Function(r, i) Change(r, 6, "F" & (8 + i))).ToArray()
    End Function

    ''' <summary>A copy of a row with (column, value) pairs changed; columns count from 1.</summary>
    Function Change(row As String(), ParamArray changes As Object()) As String()
        Dim copy = CType(row.Clone(), String())
        For i = 0 To changes.Length - 1 Step 2
            copy(CInt(changes(i)) - 1) = CStr(changes(i + 1))
        Next
        Return copy
    End Function

    ''' <summary>A module's error text as its entries, each split into its fields: row, message, and for schema errors the element and parent XML.</summary>
    Function Records(text As String) As String()()
        Return If(text, "").Split(CChar(SystemConstant.RowSeparator)).Skip(1).Select(Function(e) e.Split(CChar(SystemConstant.ColumnSeparator))).ToArray()
    End Function

    ''' <summary>A module's error text as "row|message" entries, or "row|element" for schema errors.</summary>
    Function Entries(text As String, Optional schema As Boolean = False) As String()
        Return Records(text).
            Select(Function(f) f(0) & "|" & If(schema, f(2).Substring(1, f(2).IndexOfAny({">"c, " "c, "/"c}) - 1), f(1))).ToArray()
    End Function

    Private Function FixedValue(type As String, attribute As String) As String
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(TestHost.SchemaFolder, "Df" & type & ".xsd"))
        Return doc.SelectSingleNode("//*[local-name()='attribute'][@name='" & attribute & "']/@fixed").Value
    End Function

    Private Function Letter(column As Integer) As String
        Return Chr(64 + (column - 1) \ 26) & Chr(65 + (column - 1) Mod 26)
    End Function

    ''' <summary>
    ''' The sheet the template button laid out: B1:B3 from the schema's fixed attributes, B5 the last
    ''' day of this month, headings on row 7 up to Description in lastColumn, the list in its hidden
    ''' column with a drop-down from row 7 down on its coded column, rows 1-3 and 7 locked with B4:B5
    ''' open, the data buttons on, the tracked sheet, and one fresh pane at index 0; no dialog.
    ''' </summary>
    Sub AssertTemplate(t As TestHost, type As String, lastColumn As Integer, list As String, listColumn As Integer, dropColumn As Integer, dropHeading As String)
        Dim s = t.Sheet(type)
        Assert.Empty(t.Dialogs)
        Assert.Same(s, t.Workbook.ActiveSheet)
        Assert.Equal({FixedValue(type, "name"), FixedValue(type, "type"), FixedValue(type, "schemaVersion")}, {s.GetText(1, 2), s.GetText(2, 2), s.GetText(3, 2)})
        Dim today = Date.Today
        Assert.Equal(New Date(today.Year, today.Month, Date.DaysInMonth(today.Year, today.Month)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), s.GetText(5, 2))
        Assert.Equal({"Provider Role and Responsibility", dropHeading, "Description", ""}, {s.GetText(7, 1).Trim(), s.GetText(7, dropColumn).Trim(), s.GetText(7, lastColumn).Trim(), s.GetText(7, lastColumn + 1)})
        Dim codes = SchemaManager.GetClassificationValueList("Df" & type, list)
        Assert.Equal(codes, Enumerable.Range(1, codes.Length).Select(Function(r) s.GetText(r, listColumn)))
        Assert.Equal("", s.GetText(codes.Length + 1, listColumn))
        Assert.True(s.IsColumnHidden(listColumn))
        Assert.Equal("=$" & Letter(listColumn) & "$1:$" & Letter(listColumn) & "$" & codes.Length, s.GetValidationFormula(8, dropColumn))
        Assert.Null(s.GetValidationFormula(6, dropColumn))
        Assert.Equal({True, True, True, False, False, True, False}, {s.IsLocked(1, 1), s.IsLocked(3, 2), s.IsLocked(7, dropColumn), s.IsLocked(4, 2), s.IsLocked(5, 2), s.ProtectContents, s.IsLocked(8, 1)})
        Dim rb = t.Ribbon
        Assert.All({rb.btnOpen, rb.btnSaveDraft, rb.btnValidation, rb.btnCreateDataFile, rb.btnShowHide}, Sub(b) Assert.True(b.Enabled))
        Assert.Equal({type, "Df" & type}, {t.ThisWorkbook.tempSheetName, t.ThisWorkbook.tempDataFileName})
        Assert.False(t.ThisWorkbook.isDraft)
        Assert.Equal(1, t.ThisWorkbook.ActionsPane.Controls.Count)
        Assert.IsType(Of PaneCtrl)(t.ThisWorkbook.ActionsPane.Controls(0))
    End Sub

    ''' <summary>The inner texts of the nodes at xpath, joined by commas.</summary>
    Function Texts(node As XmlNode, xpath As String) As String
        Return String.Join(",", node.SelectNodes(xpath).Cast(Of XmlNode)().Select(Function(n) n.InnerText))
    End Function

    Function Load(xml As String) As XmlDocument
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Return doc
    End Function

    ''' <summary>The root's attributes and CommonHeader match B1:B5 of the sheet.</summary>
    Sub AssertHeader(t As TestHost, type As String, doc As XmlDocument)
        Dim root = doc.DocumentElement, s = t.Sheet(type)
        Assert.Equal("DF_" & type, root.Name)
        Assert.Equal({s.GetText(1, 2), s.GetText(2, 2), s.GetText(3, 2), "0000123", "2024-06-30"},
                     {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"),
                      root.SelectSingleNode("CommonHeader/OrganizationId").InnerText, root.SelectSingleNode("CommonHeader/DataSetDate").InnerText})
        Assert.NotNull(root.SelectSingleNode("DF_" & type & "_Header"))
    End Sub

    ''' <summary>Each record group as "role: investorId(LineNos) investorId(LineNos)".</summary>
    Function Groups(doc As XmlDocument) As String()
        Return doc.SelectNodes("//ContentRecordGroup").Cast(Of XmlElement)().Select(Function(g) g("ProviderRoleAndResponsibility").InnerText & ": " &
            String.Join(" ", g.SelectNodes("EndInvestorGroupInfo/EndInvestorGroupDetails").Cast(Of XmlElement)().Select(Function(d) d("EndInvestorId").InnerText & "(" &
                String.Join(",", d.SelectNodes("DataGroupInfo/DataGroupDetails/@LineNo").Cast(Of XmlNode)().Select(Function(n) n.Value)) & ")"))).ToArray()
    End Function

    ''' <summary>Each data entry as "LineNo: role|investor fields|entry fields", the fields in element order.</summary>
    Function Lines(doc As XmlDocument) As String()
        Return doc.SelectNodes("//DataGroupDetails").Cast(Of XmlElement)().Select(Function(d)
            Dim investor = d.ParentNode.ParentNode
            Dim fields = {investor.ParentNode.ParentNode.FirstChild}.Concat(investor.ChildNodes.Cast(Of XmlNode)().Where(Function(n) n.Name <> "DataGroupInfo")).Concat(d.ChildNodes.Cast(Of XmlNode)())
            Return d.GetAttribute("LineNo") & ": " & String.Join("|", fields.Select(Function(n) n.InnerText))
        End Function).ToArray()
    End Function

    ''' <summary>The rows as Lines gives them, the first on sheet row 8.</summary>
    Function Expected(rows As String()()) As String()
        Return rows.Select(Function(r, i) (8 + i) & ": " & String.Join("|", r)).ToArray()
    End Function

End Module
