Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Tests the ISR report through a TestHost. The template button lays out the sheet, the sample's
''' three rows are filled in, and schema validation, custom validation and XML generation read those
''' rows back. The ISR module keeps its errors in shared text fields that accumulate, so callers
''' clear a field before a check and split it into records with ReportChecks.Records. Template must
''' run before Rows, which finds the sheet by the name "ISR".
''' </summary>
Public Class ISRTests

    ''' <summary>Rows 8 and 9: one issuer under two ids; row 10: another issuer.</summary>
    Public Shared ReadOnly Sample As New ReportSample("ISR", {
        New String() {"5493000000000000001", "0702500005", "Issuer One", "US", "0703100005"},
        New String() {"12-3456789", "0702500001", "Issuer One", "US", "0703100005"},
        New String() {"AM-77", "0702500002", "Fund Manager Two", "SG", "0703100004"}},
        10, 5, "0703100099", "BusinessSectorOfIssuer")

    Private Shared Function Template(t As TestHost) As Worksheet
        ' The button click creates and lays out the ISR sheet that the tests then fill.
        t.Click("btnGenISR")
        Return t.Sheet("ISR")
    End Function

    Private Shared Function Rows(t As TestHost) As TextRow()
        ' The sheet is read at call time, so each check after a cell change calls Rows again.
        Return ISR.GetDataContent(t.Workbook.Sheets, t.Sheet("ISR").Index)
    End Function

    ''' <summary>The sheet's schema errors as the ribbon's Validate XML finds them: row, message, element XML, parent XML.</summary>
    Private Shared Function SchemaErrors(t As TestHost) As String()()
        Dim xml = t.Pane.RemoveTextTimeInDate(ISR.GenerateXml_byValidation(Rows(t)))
        ' The field is cleared before validating, since the module adds to it rather than
        ' replacing it.
        ISR.schemaValidationErrors = ""
        ISR.ValidateXML("", xml)
        Return ReportChecks.Records(ISR.schemaValidationErrors)
    End Function

    <Fact>
    Public Sub TemplateButtonLaysOutHeaderHeadingsCodeListsAndLocks()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' In June, for example, 1 June plus a month is 1 July, and one day less gives 30 June.
            Dim monthEnd = New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1)
            Assert.Equal({"Issuer Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "", monthEnd.ToString("yyyy-MM-dd")}, Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2)))
            Assert.Equal({"Issuer Unique Id/Asset Management Unique Id", "Business Sector of Issuer"}, {1, 5}.Select(Function(c) sheet.GetText(7, c).Trim()))

            Dim sectors = SchemaManager.GetClassificationValueList("DfISR", "M_V0BSS")
            Assert.Contains("0703100005: (Non-financial corporation)", sectors)
            ' The sector list runs down column 52 from row 1, with a blank row after it.
            Assert.Equal(sectors.Concat({""}), Enumerable.Range(1, sectors.Length + 1).Select(Function(r) sheet.GetText(r, 52)))
            Assert.True(sheet.IsColumnHidden(52))
            ' Column 52 is AZ (1 × 26 + 26), so the drop-down on E8 covers AZ1 to the last sector
            ' row.
            Assert.Equal("=$AZ$1:$AZ$" & sectors.Length, sheet.GetValidationFormula(8, 5))
            Assert.Null(sheet.GetValidationFormula(6, 5))

            Assert.True(sheet.ProtectContents)
            ' The locking matches the other templates: B1, B3, B6 and B7 are locked, while B4, B5
            ' and B8 are open.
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

            ' E10 (row 10, column 5) gets the bad sector value.
            sheet.Cells(Sample.BadRow, Sample.BadColumn).Value = Sample.BadValue
            ' February 30 does not exist, so the header date in B5 fails even though it has the
            ' right shape.
            sheet.Cells(5, 2).Value = "2024-02-30"
            Dim errors = SchemaErrors(t)
            ' Row 5 comes before row 10 in the error order.
            Assert.Equal({"5", "10"}, errors.Select(Function(e) e(0)))
            Assert.Equal({"<DataSetDate>2024-02-30</DataSetDate>", "<BusinessSectorOfIssuer>0703100099</BusinessSectorOfIssuer>"}, errors.Select(Function(e) e(2)))
            Assert.Contains("'BusinessSectorOfIssuer'", errors(1)(1))
        End Using
    End Sub

    <Fact>
    Public Sub BlankHeaderCellsAreTheOnlyCustomErrorsAndAreReportedOnceOnTheirRows()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ISR.customValidationErrors = ""
            ISR.CustomValidateExcelContent(Rows(t))
            ' The field is compared with the empty string rather than only checked for no records,
            ' so good rows must leave it holding no text at all.
            Assert.Equal("", ISR.customValidationErrors)

            For row = 1 To 5
                sheet.Cells(row, 2).Value = ""
            Next
            ' The field is not cleared again: the first call left it empty, so it now holds only
            ' this call's entries.
            ISR.CustomValidateExcelContent(Rows(t))
            Assert.Equal({"1: Must have Header Name", "2: Must have Header Type", "3: Must have Header SchemaVersion", "4: Must have Header OraganizationId", "5: Must have Header Data Set Date"},
                         ReportChecks.Records(ISR.customValidationErrors).Select(Function(f) String.Join(": ", f)))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsAdjacentRowsOfOneIssuerUnderTheirIds()
        Using t As New TestHost()
            Dim sheet = Template(t)
            Sample.Fill(sheet)
            ' The first issuer again, after another: a group of its own.
            For c = 1 To 5
                ' Copies the first sample row into row 11, after row 10's other issuer.
                sheet.Cells(11, c).Value = Sample.GoodRows(0)(c - 1)
            Next
            Dim doc As New XmlDocument()
            doc.LoadXml(ISR.GenerateXml(Rows(t)))
            Dim root = doc.DocumentElement
            Assert.Equal({"Issuer Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "0000123,2024-06-30"},
                         {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"), Texts(root, "CommonHeader/*")})
            ' Each group carries the name, country and sector once. Rows 8 and 9 share a group
            ' because they are adjacent with the same issuer fields, while row 11 starts its own
            ' though it matches row 8.
            Assert.Equal({"Issuer One US 0703100005:8,9", "Fund Manager Two SG 0703100004:10", "Issuer One US 0703100005:11"},
                         root.SelectNodes("DF_ISR_Content/ContentRecordGroup").Cast(Of XmlElement)().Select(
                             Function(g) g("Name").InnerText & " " & g("CountryIdOfIssuer").InnerText & " " & g("BusinessSectorOfIssuer").InnerText & ":" &
                                 Texts(g, "IssuerIdentificationGroupInfo/IssuerIdentificationGroupDetails/@LineNo")))
            ' Ids and their types stay one per sheet row, in row order, under the group details.
            Assert.Equal("5493000000000000001,12-3456789,AM-77,5493000000000000001", Texts(root, "//IssuerOrAssetManagementUniqueId"))
            Assert.Equal("0702500005,0702500001,0702500002,0702500005", Texts(root, "//IssuerOrAssetManagementUniqueIdType"))
        End Using
    End Sub

End Class
