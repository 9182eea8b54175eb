Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Covers the ESR report in the same way as the DSR tests. Sample's bad cell is row 10, column 8
''' (Country Id of Registration), where JPN replaces JP.
''' </summary>
Public Class ESRTests

    ''' <summary>Rows 8 and 9: one share under two codes; row 10: another share.</summary>
    Public Shared ReadOnly Sample As New ReportSample("ESR", {
        New String() {"US0378331005", "0703400001", "0500200011", "Apple Inc", "ISS10", "0702500005", "USD", "US", "", "", ""},
        New String() {"AAPL", "0703400004", "0500200011", "Apple Inc", "ISS10", "0702500005", "USD", "US", "", "", ""},
        New String() {"JP0000000001", "0703400001", "0500200012", "Sample KK Pref", "ISS11", "0702500002", "JPY", "JP", "Renamed", "OLD1", "0703400005"}},
        10, 8, "JPN", "CountryIdOfRegistration")

    ''' <summary>
    ''' Each test calls this first so the header, headings and code lists exist before any cell is
    ''' filled.
    ''' </summary>
    Private Shared Function Template(t As TestHost) As Worksheet
        t.Click("btnGenESR")
        Return t.Sheet("ESR")
    End Function

    Private Shared Function Rows(t As TestHost) As TextRow()
        ' Read fresh on each call, so cells changed after Fill are seen.
        Return ESR.GetDataContent(t.Workbook.Sheets, t.Sheet("ESR").Index)
    End Function

    ''' <summary>The sheet's schema errors as the ribbon's Validate XML finds them: row, message, element XML, parent XML.</summary>
    Private Shared Function SchemaErrors(t As TestHost) As String()()
        Dim xml = t.Pane.RemoveTextTimeInDate(ESR.GenerateXml_byValidation(Rows(t)))
        ' Cleared first so errors left in the shared field by an earlier run are not read back.
        ESR.schemaValidationErrors = ""
        ESR.ValidateXML("", xml)
        Return ReportChecks.Records(ESR.schemaValidationErrors)
    End Function

    ''' <summary>The sheet's custom errors, each as "row: message".</summary>
    Private Shared Function CustomErrors(t As TestHost) As String()
        ESR.customValidationErrors = ""
        ESR.CustomValidateExcelContent(Rows(t))
        ' Each record's fields are joined with ": ", giving entries such as "9: If ...".
        Return ReportChecks.Records(ESR.customValidationErrors).Select(Function(f) String.Join(": ", f)).ToArray()
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutHeaderHeadingsCodeListsAndLocks()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' The last day of this month comes from the first day, one month on and one day back.
            ' The template writes it to B5.
            Dim monthEnd = New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1)
            Assert.Equal({"Equity Securities Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "", monthEnd.ToString("yyyy-MM-dd")}, Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2)))
            Assert.Equal({"Securities Code", "Country Id of Registration", "Previous Securities Identification Type"}, {1, 8, 11}.Select(Function(c) sheet.GetText(7, c).Trim()))

            Dim countries = SchemaManager.GetClassificationValueList("DfESR", "M_V0249")
            Assert.Contains("JP: (Japan)", countries)
            ' The countries fill hidden column 54 (BB) from row 1, followed by a blank cell.
            Assert.Equal(countries.Concat({""}), Enumerable.Range(1, countries.Length + 1).Select(Function(r) sheet.GetText(r, 54)))
            Assert.True(sheet.IsColumnHidden(54))
            ' Only data rows get the drop-down, which covers BB1 to the last country. Header row 6
            ' has none.
            Assert.Equal("=$BB$1:$BB$" & countries.Length, sheet.GetValidationFormula(8, 8))
            Assert.Null(sheet.GetValidationFormula(6, 8))

            Assert.True(sheet.ProtectContents)
            ' B4, B5 and data row 8 stay editable on the protected sheet, while B1, B3, B6 and B7
            ' are locked.
            Assert.Equal({True, True, False, False, True, True, False}, {1, 3, 4, 5, 6, 7, 8}.Select(Function(r) sheet.IsLocked(r, 2)))
            Assert.True({t.Ribbon.btnOpen, t.Ribbon.btnSaveDraft, t.Ribbon.btnValidation, t.Ribbon.btnCreateDataFile, t.Ribbon.btnShowHide}.All(Function(b) b.Enabled))
            Assert.IsType(Of PaneCtrl)(t.ThisWorkbook.ActionsPane.Controls(0))
            Assert.Empty(t.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub GoodRowsPassTheSchemaAndAWrongCodeOrDateIsAnErrorOnItsRow()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            Assert.Empty(SchemaErrors(t))

            sheet.Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' A month without its leading zero fails the date type. The error is reported against
            ' header row 5, ahead of row 10.
            sheet.Cells(5, 2).Value = "2024-6-30"
            Dim errors = SchemaErrors(t)
            Assert.Equal({"5", "10"}, errors.Select(Function(e) e(0)))
            Assert.Equal({"<DataSetDate>2024-6-30</DataSetDate>", "<CountryIdOfRegistration>JPN</CountryIdOfRegistration>"}, errors.Select(Function(e) e(2)))
            ' The second error, for row 10, names the failing element in quotes.
            Assert.Contains("'CountryIdOfRegistration'", errors(1)(1))
        End Using
    End Sub

    <Fact>
    Public Sub BlankHeaderCellsAreReportedOnceOnTheirRowsAndSkipTheContentRules()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            Assert.Empty(CustomErrors(t))

            For row = 1 To 5
                sheet.Cells(row, 2).Value = ""
            Next
            sheet.Cells(10, 11).Value = ""   ' breaks a content rule as well
            ' Only header errors come back, even though row 10 now has OLD1 without its type,
            ' because a blank header skips the content rules.
            Assert.Equal({"1: Must have Header Name", "2: Must have Header Type", "3: Must have Header SchemaVersion", "4: Must have Header OraganizationId", "5: Must have Header Data Set Date"}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub PreviousCodeNeedsItsIdentificationTypeButNotTheOtherWayRound()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ' Row 8 gains a type with no code and passes. Row 9 gains OLD9 with no type and is the
            ' only failure.
            sheet.Cells(8, 11).Value = "0703400005"
            sheet.Cells(9, 10).Value = "OLD9"
            Assert.Equal({"9: If Previous Securities Code has data, Previous Securities Identification Type must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsOfOneShareUnderTheirCodes()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ' A repeat of row 10 adds nothing.
            For c = 1 To 11
                ' GoodRows(2) holds row 10's values, copied cell by cell to row 11.
                sheet.Cells(11, c).Value = Sample.GoodRows(2)(c - 1)
            Next
            Dim doc As New XmlDocument()
            doc.LoadXml(ESR.GenerateXml(Rows(t)))
            Dim root = doc.DocumentElement
            Assert.Equal({"Equity Securities Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "0000123,2024-06-30"},
                         {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"), Texts(root, "CommonHeader/*")})
            ' Rows 8 and 9 share one group under Apple Inc with two identification lines. Row 11
            ' repeats row 10 exactly and gets no line of its own.
            Assert.Equal({"Apple Inc:8,9", "Sample KK Pref:10"},
                         root.SelectNodes("DF_ESR_Content/ContentRecordGroup").Cast(Of XmlElement)().Select(
                             Function(g) g("EquitySecuritiesName").InnerText & ":" & Texts(g, "SecuritiesIdentificationGroupInfo/SecuritiesIdentificationGroupDetails/@LineNo")))
            ' Three codes appear for four rows, because the repeated row 11 is not written.
            Assert.Equal("US0378331005,AAPL,JP0000000001", Texts(root, "//SecuritiesCode"))
            Assert.Equal("0703400001,0703400004,0703400001", Texts(root, "//SecuritiesIdentificationType"))
            Assert.Equal("US,JP", Texts(root, "//CountryIdOfRegistration"))
            ' The first share keeps an empty PreviousSecuritiesCode, and the second share has
            ' OLD1.
            Assert.Equal(",OLD1", Texts(root, "//PreviousSecuritiesCode"))
        End Using
    End Sub

End Class
