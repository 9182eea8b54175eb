Imports System.Xml
Imports BelviRex
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Covers the DSR report from template to XML, and each test opens its own TestHost. Sample's bad
''' cell is row 8, column 12 (Coupon Rate Type), where 0500800099 replaces the listed 0500800001.
''' </summary>
Public Class DSRTests

    ''' <summary>
    ''' Rows 8 to 10: one bond under two codes (8, 9), with a second guarantee (9), a second coupon and
    ''' a first underlying (10); row 11: a perpetual note.
    ''' </summary>
    Public Shared ReadOnly Sample As New ReportSample("DSR", {
        New String() {"XS0000000001", "0703400001", "0500200001", "Bond A 2030", "ISS01", "0702500005", "USD", "US", "2020-01-15", "0", "2030-01-15", "0500800001", "USD", "3.25", "", "Guarantor X", "GB", "0703100005", "USD", "1000000", "", "", "", "", "0", "0", "0", "", "", ""},
        New String() {"BONDA30", "0703400004", "0500200001", "Bond A 2030", "ISS01", "0702500005", "USD", "US", "2020-01-15", "0", "2030-01-15", "0500800001", "USD", "3.25", "", "Guarantor Y", "SG", "0703100004", "USD", "500000", "", "", "", "", "0", "0", "0", "", "", ""},
        New String() {"BONDA30", "0703400004", "0500200001", "Bond A 2030", "ISS01", "0702500005", "USD", "US", "2020-01-15", "0", "2030-01-15", "0500800003", "USD", "", "0.75", "Guarantor Y", "SG", "0703100004", "USD", "500000", "0500900001", "Pool A", "Bank B", "US", "0", "0", "0", "", "", ""},
        New String() {"XS0000000002", "0703400001", "0500200003", "Perpetual Note", "ISS02", "0702500001", "EUR", "DE", "2019-05-01", "1", "", "0500800005", "EUR", "", "1.5", "", "", "", "", "", "0500900001", "Pool C", "Bank D", "DE", "0", "1", "1", "", "OLD0001", "0703400005"}},
        8, 12, "0500800099", "CouponRateType")

    ''' <summary>
    ''' Every test starts here, because the template button lays out the header, headings and code
    ''' lists that filling and validation rely on.
    ''' </summary>
    Private Shared Function Template(t As TestHost) As Worksheet
        t.Click("btnGenDSR")
        Return t.Sheet("DSR")
    End Function

    ''' <summary>
    ''' Reads the sheet as it is at the moment of the call, so a validation run after a cell change
    ''' sees the new value.
    ''' </summary>
    Private Shared Function Rows(t As TestHost) As TextRow()
        Return DSR.GetDataContent(t.Workbook.Sheets, t.Sheet("DSR").Index)
    End Function

    ''' <summary>The sheet's schema errors as the ribbon's Validate XML finds them: row, message, element XML, parent XML.</summary>
    Private Shared Function SchemaErrors(t As TestHost) As String()()
        Dim xml = t.Pane.RemoveTextTimeInDate(DSR.GenerateXml_byValidation(Rows(t)))
        ' The error text is shared state on DSR. Clearing it first keeps errors from an earlier
        ' run out of the result.
        DSR.schemaValidationErrors = ""
        DSR.ValidateXML("", xml)
        Return ReportChecks.Records(DSR.schemaValidationErrors)
    End Function

    ''' <summary>The sheet's custom errors, each as "row: message".</summary>
    Private Shared Function CustomErrors(t As TestHost) As String()
        ' Cleared for the same reason, since the errors are read back from this shared field after
        ' the call.
        DSR.customValidationErrors = ""
        DSR.CustomValidateExcelContent(Rows(t))
        ' Joining each record's fields with ": " turns row 8 and its message into "8: If ...",
        ' which is the form the assertions compare.
        Return ReportChecks.Records(DSR.customValidationErrors).Select(Function(f) String.Join(": ", f)).ToArray()
    End Function

    ''' <summary>
    ''' A row of the cells the custom rules read: Perpetual Bond Flag (10), Maturity Date (11), Coupon
    ''' Rate Type (12), Coupon Rate (14), Coupon Rate Margin (15), Description (28), Previous Securities
    ''' Code (29) and its Identification Type (30).
    ''' </summary>
    Private Shared Sub RuleRow(sheet As Worksheet, row As Integer, ParamArray values As String())
        ' Values go to these columns in order, and columns past the last value are left unwritten.
        ' For example, RuleRow(sheet, 8, "0", "") sets J8 to 0 and K8 to blank.
        Dim columns = {10, 11, 12, 14, 15, 28, 29, 30}
        sheet.Cells(row, 1).Value = "XS" & row
        For i = 0 To values.Length - 1
            sheet.Cells(row, columns(i)).Value = values(i)
        Next
    End Sub

    <Fact>
    Public Sub TemplateButtonLaysOutHeaderHeadingsCodeListsAndLocks()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' Taking the first of this month, moving one month on and one day back gives this
            ' month's last day, which the template writes to B5.
            Dim monthEnd = New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1)
            Assert.Equal({"Debt Securities Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "", monthEnd.ToString("yyyy-MM-dd")}, Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2)))
            Assert.Equal({"Securities Code", "Coupon Rate Type", "Previous Securities Identification Type"}, {1, 12, 30}.Select(Function(c) sheet.GetText(7, c).Trim()))

            Dim couponTypes = SchemaManager.GetClassificationValueList("DfDSR", "M_V0CPT")
            Assert.Contains("0500800001: (Fixed rate)", couponTypes)
            ' The coupon rate types fill hidden column 56 (BD) from row 1, one per row, and the
            ' cell after the last one is blank, so the list has no stray entry.
            Assert.Equal(couponTypes.Concat({""}), Enumerable.Range(1, couponTypes.Length + 1).Select(Function(r) sheet.GetText(r, 56)))
            Assert.True(sheet.IsColumnHidden(56))
            ' A data cell's drop-down spans exactly BD1 to the last list row, while header row 6
            ' gets none.
            Assert.Equal("=$BD$1:$BD$" & couponTypes.Length, sheet.GetValidationFormula(8, 12))
            Assert.Null(sheet.GetValidationFormula(6, 12))
            ' The last of the seventeen lists: the previous identification types.
            Assert.Equal("=$BN$1:$BN$" & SchemaManager.GetClassificationValueList("DfDSR", "O_V0SIT").Length, sheet.GetValidationFormula(8, 30))
            Assert.True(sheet.IsColumnHidden(66))

            Assert.True(sheet.ProtectContents)
            ' On the protected sheet, B1, B3, B6 and B7 are locked, while B4, B5 and data row 8
            ' stay editable.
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
            ' Slashes in place of hyphens make I9's Issue Date fail the schema's date type.
            sheet.Cells(9, 9).Value = "2020/01/15"
            Dim errors = SchemaErrors(t)
            ' Errors come back in row order: the coupon code on row 8, then the date on row 9,
            ' each with its element XML in the third field.
            Assert.Equal({"8", "9"}, errors.Select(Function(e) e(0)))
            Assert.Equal({"<CouponRateType>0500800099</CouponRateType>", "<IssueDate>2020/01/15</IssueDate>"}, errors.Select(Function(e) e(2)))
            Assert.Contains("'CouponRateType'", errors(0)(1))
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
            sheet.Cells(8, 11).Value = ""   ' breaks a content rule as well
            ' Only the five header messages appear, one per row. Row 8's missing maturity date is
            ' not reported, so a blank header skips the content rules.
            Assert.Equal({"1: Must have Header Name", "2: Must have Header Type", "3: Must have Header SchemaVersion", "4: Must have Header OraganizationId", "5: Must have Header Data Set Date"}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub NonPerpetualBondNeedsMaturityAndPreviousCodeNeedsItsType()
        Using t As New TestHost()
            Dim sheet = Template(t)
            ' B4 is the one header cell the template leaves blank. Filling it completes the header
            ' so the content rules run.
            sheet.Cells(4, 2).Value = "0000123"
            ' Row 8 is not perpetual and has no maturity date, so it fails. Row 9 is perpetual, so
            ' its blank maturity date is allowed.
            RuleRow(sheet, 8, "0", "")
            RuleRow(sheet, 9, "1", "")
            ' Row 10 has a Previous Securities Code without its type and fails. Row 11 has the
            ' type without a code and passes, because the rule runs one way only.
            RuleRow(sheet, 10, "0", "2030-01-15", "", "", "", "", "OLD0001", "")
            RuleRow(sheet, 11, "1", "", "", "", "", "", "", "0703400005")
            Assert.Equal({
                "8: If Perpetual Bond Flag is False, Maturity date must have data.",
                "10: If Previous Securities Code has data, Previous Securities Identification Type must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub CouponRateTypeDecidesWhetherRateMarginOrDescriptionIsNeeded()
        Using t As New TestHost()
            Dim sheet = Template(t)
            sheet.Cells(4, 2).Value = "0000123"
            ' Rows 8 and 9 leave the required Coupon Rate blank. Row 10 supplies 2.5 in column 14
            ' and passes.
            RuleRow(sheet, 8, "1", "", "0500800001")
            RuleRow(sheet, 9, "1", "", "0500800013")
            RuleRow(sheet, 10, "1", "", "0500800013", "2.5")
            ' Rows 11 and 12 need a margin in column 15. Row 12's 2.5 sits in column 14, the
            ' Coupon Rate, so row 12 still fails.
            RuleRow(sheet, 11, "1", "", "0500800003")
            RuleRow(sheet, 12, "1", "", "0500800012", "2.5")
            ' Row 13 needs a Description and has none. Row 14's Tiered in column 28 meets that
            ' rule, and row 15's 0500800002 triggers no rule.
            RuleRow(sheet, 13, "1", "", "0500800014")
            RuleRow(sheet, 14, "1", "", "0500800015", "", "", "Tiered")
            RuleRow(sheet, 15, "1", "", "0500800002")
            ' The message is compared character for character, so its spacing and codes must stay
            ' exactly as the rule emits them.
            Const margin = ": If Coupon Rate Type is equal to 0500800003 or  0500800004 or 0500800005 or 0500800006 or 0500800007 or 0500800008 or 0500800009 or 05008000010 or 05008000011 or 0500800012, Coupon Rate Margin must have data."
            Assert.Equal({
                "8: If Coupon Rate Type is equal to 0500800001 or 0500800013, Coupon Rate must have data.",
                "9: If Coupon Rate Type is equal to 0500800001 or 0500800013, Coupon Rate must have data.",
                "11" & margin,
                "12" & margin,
                "13: If Coupon Rate Type is equal to 0500800014 or 0500800015, Description must have data."}, CustomErrors(t))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateXmlGroupsRowsByBondWithIdentificationCouponGuaranteeAndUnderlyingSubGroups()
        Using t As New TestHost()
            Sample.Fill(Template(t))
            Dim doc As New XmlDocument()
            doc.LoadXml(DSR.GenerateXml(Rows(t)))
            Dim root = doc.DocumentElement
            ' Sample.Fill supplies 0000123 and 2024-06-30 as the CommonHeader values, in place of
            ' the template's blank id and month end.
            Assert.Equal({"Debt Securities Registry", "No Fixed CL with sub-repeating", "ALL 1.0", "0000123,2024-06-30"},
                         {root.GetAttribute("name"), root.GetAttribute("type"), root.GetAttribute("schemaVersion"), Texts(root, "CommonHeader/*")})
            ' Per bond, the LineNo of its identification, coupon, guarantee and underlying entries.
            Assert.Equal({"8,9/8,10/8,9/10", "11/11//11"},
                         root.SelectNodes("DF_DSR_Content/ContentRecordGroup").Cast(Of XmlElement)().Select(
                             Function(g) String.Join("/", {"Identification", "Coupon", "Guarantee", "Underlying"}.Select(
                                 Function(s) Texts(g, "Securities" & s & "GroupInfo/Securities" & s & "GroupDetails/@LineNo")))))
            Assert.Equal("Bond A 2030,Perpetual Note", Texts(root, "//DebtSecuritiesName"))
            Assert.Equal("XS0000000001,BONDA30,XS0000000002", Texts(root, "//SecuritiesCode"))
            ' Row 9's repeated coupon type is not written again, so three types appear for four
            ' rows.
            Assert.Equal("0500800001,0500800003,0500800005", Texts(root, "//CouponRateType"))
            Assert.Equal("Guarantor X,Guarantor Y", Texts(root, "//GuarantorName"))
            Assert.Equal("Pool A,Pool C", Texts(root, "//UnderlyingName"))
            ' Bond A still carries a PreviousSecuritiesCode element, with empty text, ahead of the
            ' note's OLD0001.
            Assert.Equal(",OLD0001", Texts(root, "//PreviousSecuritiesCode"))
        End Using
    End Sub

End Class
