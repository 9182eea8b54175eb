Imports common
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Partial Public Class DSR

    ''' <summary>
    ''' 【HTMLファイル生成】XML生成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateXml(textRows As TextRow()) As String

        ' The root is filled in place by both passes and is the object serialized at the end; when
        ' textRows is empty the header loop assigns nothing, and only DF_DSR_Content is set, to an
        ' empty array.
        Dim root As ClsDSR.DF_DSR = New ClsDSR.DF_DSR()
        ' True only when the input is a single row whose cells 5 to 35 are all empty; the content
        ' pass is then skipped and DF_DSR_Content stays unset, so the XML carries only the header.
        Dim isBlankRow As Boolean = False

        ' Only the building of the tree is inside this Try; serialization below runs outside it.
        Try

            '''''''''''''''DSR(国債CSV)用'''''''''''''''
            ' テンプレートのCSVからドキュメント情報を読み込む
            For Each textRow As TextRow In textRows

                ' VB's And evaluates every operand, so all five cells are read and trimmed even
                ' after one is found blank; the header is accepted only when none of them is blank
                ' after trimming.
                Dim flg11 As Boolean = textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" _
                    And textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" _
                And textRow.cells(4).Trim <> ""

                ' Only the first row is ever examined here: it either fills the header and jumps
                ' out of the loop to StartLine, or fails the check and ends the function with
                ' Nothing, so later rows' cells 0 to 4 are never read for the header.
                If flg11 Then
                    ' These cells were just checked as non-blank, so the header values written
                    ' here are never empty.
                    root.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString())
                    root.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString())
                    root.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString())

                    root.CommonHeader = New ClsDSR.DataSetCommonHeader()
                    root.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString())
                    root.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString())

                    ' The DSR header object is created empty; nothing else in this function sets
                    ' its members.
                    root.DF_DSR_Header = New ClsDSR.DF_DSRDF_DSR_Header()


                    'Add 2015/12/29 拡張項目②
                    isBlankRow = ((textRows.Length = 1) And
                        (textRow.cells(5).ToString + textRow.cells(6).ToString + textRow.cells(7).ToString + textRow.cells(8).ToString +
                        textRow.cells(9).ToString + textRow.cells(10).ToString + textRow.cells(11).ToString + textRow.cells(12).ToString +
                        textRow.cells(13).ToString + textRow.cells(14).ToString + textRow.cells(15).ToString + textRow.cells(16).ToString +
                        textRow.cells(17).ToString + textRow.cells(18).ToString + textRow.cells(19).ToString + textRow.cells(20).ToString +
                        textRow.cells(21).ToString + textRow.cells(22).ToString + textRow.cells(23).ToString + textRow.cells(24).ToString +
                        textRow.cells(25).ToString + textRow.cells(26).ToString + textRow.cells(27).ToString + textRow.cells(28).ToString +
                        textRow.cells(29).ToString + textRow.cells(30).ToString + textRow.cells(31).ToString + textRow.cells(32).ToString +
                        textRow.cells(33).ToString + textRow.cells(34).ToString + textRow.cells(35).ToString = ""))

                    If isBlankRow Then
                        isBlankRow = True
                    End If
                    'End Add 2015/12/29
                    GoTo StartLine
                Else
                    Return Nothing
                End If
            Next

' Reached either by the jump out of the header loop or, when textRows is empty, by falling out of
' the loop with isBlankRow still False.
StartLine:
            'Add 2015/12/29 拡張項目②
            If Not isBlankRow Then
                ' Key strings for the current row and the previous row; comparing each pair
                ' decides whether a row opens a new group or adds details to the current one. The
                ' previous keys all start empty, so the first row takes the first branch below.
                Dim Securities_Type As String = ""
                Dim Securities_Code As String = ""
                Dim SecuritiesCouponGroupInfo As String = ""
                Dim OldSecurities_Type As String = ""
                Dim OldSecurities_Code As String = ""
                Dim OldSecuritiesCouponGroupInfo As String = ""
                Dim OldSecurities_Guarantee As String = ""
                Dim OldSecurities_Underlying As String = ""
                Dim Securities_Guarantee As String = ""
                Dim Securities_Underlying As String = ""

                ' VB array bounds are upper indexes, so each array below has textRows.Length + 1
                ' slots, enough for one entry per row; slots never written stay Nothing.
                Dim SecuritiesCount = textRows.Length
                Dim DF_DSRContentRecordGroup(SecuritiesCount) As ClsDSR.DF_DSRContentRecordGroup
                Dim DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
                Dim DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(SecuritiesCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
                Dim DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(SecuritiesCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
                Dim DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(SecuritiesCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails

                ' Next write positions in the detail arrays and in the group array. Only
                ' SecuritiesIdentificationCount is reset when a new group starts; the coupon,
                ' guarantee and underlying counters carry over, so a new group's first entry of
                ' those kinds lands at the carried index of its freshly allocated array.
                Dim SecuritiesIdentificationCount = 0
                Dim CouponRateCount = 0
                Dim GuaranteeRateCount = 0
                Dim UnderlyingRateCount = 0
                Dim DSRContentCount = 0

                ' For example, rows (type T, code A, coupon C1), (T, B, C1) and (U, C, C2) give
                ' two groups: the second row only adds code B as identification 1 of group 0
                ' because its type and coupon keys match, and the third row's different type opens
                ' group 1 with identification 0 and its coupon at index 0.
                For Each textRow As TextRow In textRows
                    ' Each key is a plain concatenation of its cells, so two rows compare equal
                    ' whenever the joined text matches, even if the text is split differently
                    ' across the cells.
                    Securities_Code = StringUtility.nullToEmptyString(textRow.cells(5).ToString) & StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                    SecuritiesCouponGroupInfo = StringUtility.nullToEmptyString(textRow.cells(16).ToString) & StringUtility.nullToEmptyString(textRow.cells(17).ToString) & StringUtility.nullToEmptyString(textRow.cells(18).ToString) & StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                    Securities_Guarantee = StringUtility.nullToEmptyString(textRow.cells(20).ToString) & StringUtility.nullToEmptyString(textRow.cells(21).ToString) & StringUtility.nullToEmptyString(textRow.cells(22).ToString) & StringUtility.nullToEmptyString(textRow.cells(23).ToString) & StringUtility.nullToEmptyString(textRow.cells(24).ToString)
                    Securities_Underlying = StringUtility.nullToEmptyString(textRow.cells(25).ToString) & StringUtility.nullToEmptyString(textRow.cells(26).ToString) & StringUtility.nullToEmptyString(textRow.cells(27).ToString) & StringUtility.nullToEmptyString(textRow.cells(28).ToString)
                    ' The type key covers the group-level fields in cells 7 to 15 and 29 to 34, so
                    ' any change there starts a new group. The line number in cell 35 is in no
                    ' key, so a row differing from the previous one only there is merged without
                    ' adding any details.
                    Securities_Type =
                        StringUtility.nullToEmptyString(textRow.cells(7).ToString) & StringUtility.nullToEmptyString(textRow.cells(8).ToString) & StringUtility.nullToEmptyString(textRow.cells(9).ToString) & StringUtility.nullToEmptyString(textRow.cells(10).ToString) & StringUtility.nullToEmptyString(textRow.cells(11).ToString) &
                        StringUtility.nullToEmptyString(textRow.cells(12).ToString) & StringUtility.nullToEmptyString(textRow.cells(13).ToString) & StringUtility.nullToEmptyString(textRow.cells(14).ToString) & StringUtility.nullToEmptyString(textRow.cells(15).ToString) &
                        StringUtility.nullToEmptyString(textRow.cells(29).ToString) & StringUtility.nullToEmptyString(textRow.cells(30).ToString) & StringUtility.nullToEmptyString(textRow.cells(31).ToString) & StringUtility.nullToEmptyString(textRow.cells(32).ToString) & StringUtility.nullToEmptyString(textRow.cells(33).ToString) & StringUtility.nullToEmptyString(textRow.cells(34).ToString)

                    ' True on the first row, and also on any row after one whose keys were all
                    ' empty; this branch writes at the current counters without advancing them, so
                    ' in the latter case it replaces the group at DSRContentCount.
                    If (OldSecurities_Type + OldSecurities_Code + OldSecuritiesCouponGroupInfo + OldSecurities_Guarantee + OldSecurities_Underlying = "") Then
                        ' Every group-level property is taken from the row that opens the group;
                        ' later rows stay in this group only while their type key matches, so they
                        ' add detail entries but never change these fields.
                        DF_DSRContentRecordGroup(DSRContentCount) = New ClsDSR.DF_DSRContentRecordGroup()
                        With DF_DSRContentRecordGroup(DSRContentCount)

                            DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails()
                            With DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount)
                                ' Each detail entry records LineNo from cell 35, so after merging,
                                ' every entry still shows which input row produced it.
                                .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                                .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                            End With
                            ' This assigns the local array itself; later rows of the same group
                            ' write further entries into that same local array and assign it to
                            ' the group again.
                            .SecuritiesIdentificationGroupInfo = DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails

                            .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                            .DebtSecuritiesName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                            .IssuerId = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                            .IssuerUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                            .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                            .CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                            .IssueDate = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                            .PerpetualBondFlag = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                            .MaturityDate = StringUtility.nullToEmptyString(textRow.cells(15).ToString)

                            DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails()
                            With DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount)
                                .CouponRateType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                .CouponCurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                .CouponRate = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                .CouponRateMargin = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                            End With
                            .SecuritiesCouponGroupInfo = DF_DSRContentRecordGroupSecuritiesCouponGroupDetails

                            ' Guarantee details are attached only when cells 20 to 24 hold some
                            ' text; otherwise SecuritiesGuaranteeGroupInfo is left unset, which
                            ' the same-type branch later checks to decide whether to advance the
                            ' guarantee counter.
                            If Securities_Guarantee <> "" Then
                                DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount)
                                    .GuarantorName = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .GuarantorCountryId = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .BusinessSectorOfGuarantor = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .GuaranteeCurrencyId = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                    .GuaranteeAmount = StringUtility.nullToEmptyString(textRow.cells(24).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesGuaranteeGroupInfo = DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
                            End If

                            ' Underlying details follow the same rule: when cells 25 to 28 are all
                            ' empty, SecuritiesUnderlyingGroupInfo stays unset.
                            If Securities_Underlying <> "" Then
                                DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount)
                                    .UnderlyingType = StringUtility.nullToEmptyString(textRow.cells(25).ToString)
                                    .UnderlyingName = StringUtility.nullToEmptyString(textRow.cells(26).ToString)
                                    .UnderlyingOwnerName = StringUtility.nullToEmptyString(textRow.cells(27).ToString)
                                    .UnderlyingCountryId = StringUtility.nullToEmptyString(textRow.cells(28).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesUnderlyingGroupInfo = DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails
                            End If

                            .ConvertibleBondFlag = StringUtility.nullToEmptyString(textRow.cells(29).ToString)
                            .StructuredBondFlag = StringUtility.nullToEmptyString(textRow.cells(30).ToString)
                            .SecuritizationBondFlag = StringUtility.nullToEmptyString(textRow.cells(31).ToString)
                            .Description = StringUtility.nullToEmptyString(textRow.cells(32).ToString)
                            .PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(33).ToString)
                            .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(34).ToString)


                        End With
                    ElseIf (OldSecurities_Type <> Securities_Type) Then
                        ' A type change closes the current group; the next slot is always the one
                        ' right after it, so groups fill the array from index 0 without gaps.
                        DSRContentCount = DSRContentCount + 1
                        ' Only the identification index restarts, matching the identification
                        ' array recreated just below.
                        SecuritiesIdentificationCount = 0

                        DF_DSRContentRecordGroup(DSRContentCount) = New ClsDSR.DF_DSRContentRecordGroup()
                        With DF_DSRContentRecordGroup(DSRContentCount)

                            ' Fresh detail arrays keep the new group's entries out of the arrays
                            ' already attached to earlier groups.
                            DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails = New ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesCount) {}
                            DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails()
                            With DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount)
                                .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                                .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                            End With
                            .SecuritiesIdentificationGroupInfo = DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails

                            .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                            .DebtSecuritiesName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                            .IssuerId = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                            .IssuerUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                            .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                            .CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                            .IssueDate = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                            .PerpetualBondFlag = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                            .MaturityDate = StringUtility.nullToEmptyString(textRow.cells(15).ToString)

                            DF_DSRContentRecordGroupSecuritiesCouponGroupDetails = New ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(SecuritiesCount) {}
                            DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails()
                            With DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount)
                                .CouponRateType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                .CouponCurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                .CouponRate = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                .CouponRateMargin = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                            End With
                            .SecuritiesCouponGroupInfo = DF_DSRContentRecordGroupSecuritiesCouponGroupDetails

                            ' The guarantee array is replaced even when this row has no guarantee,
                            ' so the new group starts with no guarantee entries; the underlying
                            ' array below is handled the same way.
                            DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails = New ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(SecuritiesCount) {}
                            If Securities_Guarantee <> "" Then
                                DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount)
                                    .GuarantorName = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                    .GuarantorCountryId = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                    .BusinessSectorOfGuarantor = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                    .GuaranteeCurrencyId = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                    .GuaranteeAmount = StringUtility.nullToEmptyString(textRow.cells(24).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesGuaranteeGroupInfo = DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
                            End If

                            DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails = New ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(SecuritiesCount) {}
                            If Securities_Underlying <> "" Then
                                DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount)
                                    .UnderlyingType = StringUtility.nullToEmptyString(textRow.cells(25).ToString)
                                    .UnderlyingName = StringUtility.nullToEmptyString(textRow.cells(26).ToString)
                                    .UnderlyingOwnerName = StringUtility.nullToEmptyString(textRow.cells(27).ToString)
                                    .UnderlyingCountryId = StringUtility.nullToEmptyString(textRow.cells(28).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesUnderlyingGroupInfo = DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails
                            End If

                            .ConvertibleBondFlag = StringUtility.nullToEmptyString(textRow.cells(29).ToString)
                            .StructuredBondFlag = StringUtility.nullToEmptyString(textRow.cells(30).ToString)
                            .SecuritizationBondFlag = StringUtility.nullToEmptyString(textRow.cells(31).ToString)
                            .Description = StringUtility.nullToEmptyString(textRow.cells(32).ToString)
                            .PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(33).ToString)
                            .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(34).ToString)

                        End With
                    Else
                        ' With an unchanged type, each sub-key is compared on its own, so one row
                        ' can add an identification, a coupon, a guarantee and an underlying entry
                        ' to the current group at once, or nothing at all.
                        If (OldSecurities_Code <> Securities_Code) Then
                            SecuritiesIdentificationCount = SecuritiesIdentificationCount + 1

                            With DF_DSRContentRecordGroup(DSRContentCount)
                                DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails(SecuritiesIdentificationCount)
                                    .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                                    .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesIdentificationGroupInfo = DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
                            End With

                        End If

                        ' Coupons are compared only with the row immediately before, so a coupon
                        ' that returns after a different one, as in C1, C2, C1, is added again as
                        ' a third entry.
                        If (OldSecuritiesCouponGroupInfo <> SecuritiesCouponGroupInfo) Then
                            CouponRateCount = CouponRateCount + 1

                            With DF_DSRContentRecordGroup(DSRContentCount)
                                DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails()
                                With DF_DSRContentRecordGroupSecuritiesCouponGroupDetails(CouponRateCount)
                                    .CouponRateType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                                    .CouponCurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                                    .CouponRate = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                                    .CouponRateMargin = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                                    .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                End With
                                .SecuritiesCouponGroupInfo = DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
                            End With
                        End If

                        ' A change to an empty guarantee key adds nothing, but the previous key is
                        ' still updated at the end of the loop, so a guarantee that returns after
                        ' a row without one counts as changed and is added again.
                        If (OldSecurities_Guarantee <> Securities_Guarantee) Then
                            If (Securities_Guarantee <> "") Then
                                With DF_DSRContentRecordGroup(DSRContentCount)
                                    ' The counter advances only when the group already has
                                    ' guarantees, so the first guarantee of a group whose opening
                                    ' row had none goes into the current index instead of skipping
                                    ' a slot.
                                    If Not IsNothing(.SecuritiesGuaranteeGroupInfo) Then
                                        GuaranteeRateCount = GuaranteeRateCount + 1
                                    End If

                                    DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails()
                                    With DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails(GuaranteeRateCount)
                                        .GuarantorName = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                                        .GuarantorCountryId = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                                        .BusinessSectorOfGuarantor = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                                        .GuaranteeCurrencyId = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                                        .GuaranteeAmount = StringUtility.nullToEmptyString(textRow.cells(24).ToString)
                                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                    End With
                                    .SecuritiesGuaranteeGroupInfo = DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails

                                End With
                            End If
                        End If

                        If (OldSecurities_Underlying <> Securities_Underlying) Then
                            If (Securities_Underlying <> "") Then
                                With DF_DSRContentRecordGroup(DSRContentCount)
                                    ' Same rule as for guarantees: the first underlying entry of a
                                    ' group that had none is stored at the current index.
                                    If Not IsNothing(.SecuritiesUnderlyingGroupInfo) Then
                                        UnderlyingRateCount = UnderlyingRateCount + 1
                                    End If

                                    DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount) = New ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails()
                                    With DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails(UnderlyingRateCount)
                                        .UnderlyingType = StringUtility.nullToEmptyString(textRow.cells(25).ToString)
                                        .UnderlyingName = StringUtility.nullToEmptyString(textRow.cells(26).ToString)
                                        .UnderlyingOwnerName = StringUtility.nullToEmptyString(textRow.cells(27).ToString)
                                        .UnderlyingCountryId = StringUtility.nullToEmptyString(textRow.cells(28).ToString)
                                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                                    End With
                                    .SecuritiesUnderlyingGroupInfo = DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails

                                End With
                            End If
                        End If
                    End If

                    ' Updated on every row, whichever branch ran, so each comparison above is
                    ' always with the row immediately before.
                    OldSecurities_Type = Securities_Type
                    OldSecurities_Code = Securities_Code
                    OldSecuritiesCouponGroupInfo = SecuritiesCouponGroupInfo
                    OldSecurities_Guarantee = Securities_Guarantee
                    OldSecurities_Underlying = Securities_Underlying

                Next

                ' The group array has textRows.Length + 1 slots but only the written ones are
                ' filled; this first pass counts the filled slots so the result can be sized
                ' exactly.
                Dim DF_DSRContentCountAct As Integer = 0

                For Each SecuritiesIdentificationGroupDetails As ClsDSR.DF_DSRContentRecordGroup In DF_DSRContentRecordGroup
                    If Not IsNothing(SecuritiesIdentificationGroupDetails) Then
                        DF_DSRContentCountAct = DF_DSRContentCountAct + 1
                    End If
                Next

                ' With no groups the upper bound is -1, which VB treats as an empty array, so
                ' DF_DSR_Content then holds zero elements rather than staying unset.
                Dim DF_DSRContentRecordGroupInfo(DF_DSRContentCountAct - 1) As ClsDSR.DF_DSRContentRecordGroup
                DF_DSRContentCountAct = 0
                For Each SecuritiesIdentificationGroupDetails As ClsDSR.DF_DSRContentRecordGroup In DF_DSRContentRecordGroup
                    If Not IsNothing(SecuritiesIdentificationGroupDetails) Then
                        ' Groups sit at indexes 0 through DSRContentCount with no gaps, so
                        ' indexing by the running count reaches the same groups, in the same
                        ' order, as the loop variable.
                        DF_DSRContentRecordGroupInfo(DF_DSRContentCountAct) = DF_DSRContentRecordGroup(DF_DSRContentCountAct)
                        DF_DSRContentCountAct = DF_DSRContentCountAct + 1
                    End If
                Next

                root.DF_DSR_Content = DF_DSRContentRecordGroupInfo

            End If

        Catch ex As Exception
            ' Any exception from building the tree, such as a row too short for the cell indexes
            ' read above, is passed on to the caller rather than handled here.
            Throw ex
        End Try

        '''''''''''''''''''''''''''''''''''''''''''
        'XMLを生成
        Dim serializer As XmlSerializer = New XmlSerializer(root.GetType)
        ' The builder only ever receives the single serialized string before it is returned.
        Dim xml As StringBuilder = New StringBuilder()

        ' XmlSerializer takes the encoding named in the XML declaration from the writer's Encoding
        ' property, while the text itself is still collected as a .NET string.
        Using writer As StringWriter = New Utf8StringWriter
            serializer.Serialize(writer, root)
            ' The Replace calls strip the xsi and xsd namespace declarations XmlSerializer adds to
            ' the root element by default; the spaces that preceded them remain inside the root
            ' tag. The Using block disposes the writer after the returned string has been built.
            xml.Append(writer.ToString)
            'オマケ
            Return xml.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        End Using

    End Function

End Class
