Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Tests the FFR report through a TestHost. The template button lays out the sheet, and the three
''' sample rows are filled in. The rows read back from the sheet then feed schema validation, custom
''' validation and XML generation. The FFR module collects its errors in shared text fields, so each
''' helper clears the field it reads, runs the check, and splits the text into records with
''' ReportChecks.Records. Template has to run before Rows and the error helpers, because they look
''' the sheet up by the name "FFR".
''' </summary>
Public Class FFRTests

    ''' <summary>Rows 8 and 9: one fund under two codes; row 10: another fund.</summary>
    Public Shared ReadOnly Sample As New ReportSample("FFR", {
        New String() {"LU0000000001", "0703400001", "0500200021", "Global Equity Fund", "AM01", "0702500005", "EUR", "LU", "0704000001", "", "", ""},
        New String() {"GLEQF", "0703400004", "0500200021", "Global Equity Fund", "AM01", "0702500005", "EUR", "LU", "0704000001", "", "", ""},
        New String() {"KY0000000002", "0703400001", "0500200023", "Asia REIT", "AM02", "0702500002", "SGD", "KY", "0704000005", "Merged", "OLD2", "0703400005"}},
        8, 9, "0704000098", "InvestmentPolicy")

    ''' <summary>
    ''' Clicking the button is what creates and lays out the FFR sheet; the worksheet returned is
    ''' the one the tests fill.
    ''' </summary>
    Private Shared Function Template(t As TestHost) As Worksheet
        t.Click("btnGenFFR")
        Return t.Sheet("FFR")
    End Function

    Private Shared Function Rows(t As TestHost) As TextRow()
        ' The sheet is read at call time, so every check after a cell change calls Rows again
        ' rather than reusing an earlier result.
        Return FFR.GetDataContent(t.Workbook.Sheets, t.Sheet("FFR").Index)
    End Function

    ''' <summary>The sheet's schema errors as the ribbon's Validate XML finds them: row, message, element XML, parent XML.</summary>
    Private Shared Function SchemaErrors(t As TestHost) As String()()
        Dim xml = t.Pane.RemoveTextTimeInDate(FFR.GenerateXml_byValidation(Rows(t)))
        ' The module appends to this shared field, so it is cleared first to keep entries from
        ' earlier calls out of the result.
        FFR.schemaValidationErrors = ""
        FFR.ValidateXML("", xml)
        ' Records skips the text before the first row separator, so an empty field gives an empty
        ' array and Assert.Empty passes.
        Return ReportChecks.Records(FFR.schemaValidationErrors)
    End Function

    ''' <summary>The sheet's custom errors, each as "row: message".</summary>
    Private Shared Function CustomErrors(t As TestHost) As String()
        FFR.customValidationErrors = ""
        FFR.CustomValidateExcelContent(Rows(t))
        Return ReportChecks.Records(FFR.customValidationErrors).Select(Function(f) String.Join(": ", f)).ToArray()
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutHeaderHeadingsCodeListsAndLocks()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' The last day of the current month: in February 2024, 1 February plus one month is 1
            ' March, and one day less is 2024-02-29.
            Dim monthEnd = New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1)
            ' Column B of rows 1 to 5 holds the name, type, schema version, an empty Organization
            ' Id and that month end.
            Assert.Equal({"Foreign Fund Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "", monthEnd.ToString("yyyy-MM-dd")}, Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2)))
            Assert.Equal({"Securities Code", "Investment Policy", "Previous Securities Identification Type"}, {1, 9, 12}.Select(Function(c) sheet.GetText(7, c).Trim()))

            Dim policies = SchemaManager.GetClassificationValueList("DfFFR", "M_V0IVP")
            Assert.Contains("0704000001: (Equity fund)", policies)
            ' The list fills column 55 from row 1 down, and the row just after its last entry is
            ' blank.
            Assert.Equal(policies.Concat({""}), Enumerable.Range(1, policies.Length + 1).Select(Function(r) sheet.GetText(r, 55)))
            Assert.True(sheet.IsColumnHidden(55))
            ' Column 55 is BC (2 × 26 + 3), so the drop-down on I8 points at BC1 down to the last
            ' list row.
            Assert.Equal("=$BC$1:$BC$" & policies.Length, sheet.GetValidationFormula(8, 9))
            Assert.Null(sheet.GetValidationFormula(6, 9))

            Assert.True(sheet.ProtectContents)
            ' On the protected sheet, B1, B3, B6 and B7 are locked, while B4, B5 and B8 stay open
            ' for input.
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

            ' Puts the sample's bad value into I8 (row 8, column 9), the Investment Policy column.
            sheet.Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' A date without dashes in B5 makes header row 5 fail the schema.
            sheet.Cells(5, 2).Value = "20240630"
            Dim errors = SchemaErrors(t)
            Assert.Equal({"5", "8"}, errors.Select(Function(e) e(0)))
            ' The third field of each record is the offending element's XML, carrying the value as
            ' it was written.
            Assert.Equal({"<DataSetDate>20240630</DataSetDate>", "<InvestmentPolicy>0704000098</InvestmentPolicy>"}, errors.Select(Function(e) e(2)))
            Assert.Contains("'InvestmentPolicy'", errors(1)(1))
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
            sheet.Cells(10, 12).Value = ""   ' breaks a content rule as well
            ' Only the five header entries appear and the cleared L10 adds none, because blank
            ' header cells stop the row rules from running.
            Assert.Equal({"1: Must have Header Name", "2: Must have Header Type", "3: Must have Header SchemaVersion", "4: Must have Header OraganizationId", "5: Must have Header Data Set Date"}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub PreviousCodeNeedsItsIdentificationTypeButNotTheOtherWayRound()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ' A type in L8 with no code in K8 raises nothing.
            sheet.Cells(8, 12).Value = "0703400005"
            ' A code in K9 with no type in L9 gives the single expected error.
            sheet.Cells(9, 11).Value = "OLD9"
            Assert.Equal({"9: If Previous Securities Code has data, Previous Securities Identification Type must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsOnlyAdjacentRowsOfOneFundUnderTheirCodes()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ' Row 8 again, after another fund: a group of its own.
            For c = 1 To 12
                sheet.Cells(11, c).Value = Sample.GoodRows(0)(c - 1)
            Next
            Dim doc As New XmlDocument()
            doc.LoadXml(FFR.GenerateXml(Rows(t)))
            Dim root = doc.DocumentElement
            ' The children of CommonHeader, joined by commas, give the Organization Id and data
            ' set date filled into B4 and B5.
            Assert.Equal({"Foreign Fund Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "0000123,2024-06-30"},
                         {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"), Texts(root, "CommonHeader/*")})
            ' Rows 8 and 9 share a group because they are adjacent and hold the same fund. Row 11
            ' starts a new group even though its fund matches row 8.
            Assert.Equal({"Global Equity Fund:8,9", "Asia REIT:10", "Global Equity Fund:11"},
                         root.SelectNodes("DF_FFR_Content/ContentRecordGroup").Cast(Of XmlElement)().Select(
                             Function(g) g("FundName").InnerText & ":" & Texts(g, "SecuritiesIdentificationGroupInfo/SecuritiesIdentificationGroupDetails/@LineNo")))
            ' The identification details keep one SecuritiesCode per sheet row, in row order.
            Assert.Equal("LU0000000001,GLEQF,KY0000000002,LU0000000001", Texts(root, "//SecuritiesCode"))
            ' Fund-level fields appear once per group, so four rows give three values.
            Assert.Equal("AM01,AM02,AM01", Texts(root, "//AssetManagementUniqueId"))
            Assert.Equal("0704000001,0704000005,0704000001", Texts(root, "//InvestmentPolicy"))
            ' Only row 10 has a previous identification type, so the groups for rows 8–9 and row
            ' 11 give empty texts.
            Assert.Equal(",0703400005,", Texts(root, "//PreviousSecuritiesIdentificationType"))
        End Using
    End Sub

End Class
