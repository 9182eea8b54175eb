' Turns spreadsheet rows (TextRow objects whose cells are read by fixed column index) into a
' ClsDSR.DF_DSR object, serializes it to an XML string, and checks content both against an XSD and
' with cross-field rules. GenerateXml_byValidation builds the header from the first row and one
' content record group per row, then serializes. ValidateXML loads that XML with a schema and
' routes each schema error to ValidationEventHandler. CustomValidateExcelContent and
' ValidationEventHandler report problems by appending "row separator, line, column separator,
' message" entries to the shared strings customValidationErrors and schemaValidationErrors, which
' callers read afterwards.
Imports System.Text

Partial Public Class DSR

    ''' <summary>
    ''' Returns the serialized XML, or Nothing when any of header cells 0 to 4 in the first row is
    ''' blank; exceptions raised while building the object are passed on to the caller.
    ''' </summary>
    Public Shared Function GenerateXml_byValidation(ByVal textRows() As TextRow) As String
        ' Root object that collects the header fields and the content array and is finally handed
        ' to XmlSerializer.
        Dim sampleobj As New ClsDSR.DF_DSR
        Try


            ' Only the first row is inspected here, because the loop either exits after filling
            ' the header or returns Nothing; later rows' header cells are never read by this
            ' method.
            For Each textRow As TextRow In textRows

                ' VB's And does not short-circuit, so all five cells are trimmed and compared even
                ' when an earlier one is already blank.
                If (textRow.cells(0).Trim <> "" And textRow.cells(1).Trim <> "" _
                    And textRow.cells(2).Trim <> "" And textRow.cells(3).Trim <> "" _
                    And textRow.cells(4).Trim <> "") Then
                    ' write info into blank record
                    sampleobj.name = StringUtility.nullToEmptyString(textRow.cells(0).ToString)
                    sampleobj.type = StringUtility.nullToEmptyString(textRow.cells(1).ToString)
                    sampleobj.schemaVersion = StringUtility.nullToEmptyString(textRow.cells(2).ToString)

                    ' A new header object is created so the organization id and data set date have
                    ' somewhere to go; without it these assignments would hit a null reference.
                    sampleobj.CommonHeader = New ClsDSR.DataSetCommonHeader
                    sampleobj.CommonHeader.OrganizationId = StringUtility.nullToEmptyString(textRow.cells(3).ToString)
                    sampleobj.CommonHeader.DataSetDate = StringUtility.nullToEmptyString(textRow.cells(4).ToString)

                    ' An empty DF_DSR_Header is attached so the header element exists in the
                    ' serialized output.
                    sampleobj.DF_DSR_Header = New ClsDSR.DF_DSRDF_DSR_Header

                    Exit For
                Else
                    '' if there are validation error, return nothing
                    Return Nothing
                End If
            Next

            ' get record count
            Dim recordCount As Int32 = textRows.Length
            ' create record arrays with record count as upper bound
            Dim DF_DSRContentRecordGroupArr(recordCount) As ClsDSR.DF_DSRContentRecordGroup

            ' VB array bounds are upper bounds, so each array here has recordCount + 1 slots; for
            ' 3 rows the record array holds indexes 0 to 3 and slot 3 stays Nothing until it is
            ' compacted away below.
            Dim DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetailsArr(recordCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
            Dim DF_DSRContentRecordGroupSecuritiesCouponGroupDetailsArr(recordCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
            Dim DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetailsArr(recordCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
            Dim DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetailsArr(recordCount) As ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails


            ' i advances once per row to address the record array, while j is never changed and
            ' stays 0 for the detail arrays.
            Dim i As Int32 = 0, j As Int32 = 0

            For Each textRow As TextRow In textRows

                ' add record into content
                DF_DSRContentRecordGroupArr(i) = New ClsDSR.DF_DSRContentRecordGroup
                With DF_DSRContentRecordGroupArr(i)
                    ' add SecuritiesIdentificationGroupInfo info into DF_DSR_Content

                    ReDim DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetailsArr(j)
                    ' The ReDim just above uses j = 0, so each row gets a new one-element detail
                    ' array; that is why each record group ends up with its own single detail
                    ' object rather than sharing one.
                    DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetailsArr(j) = _
                        New ClsDSR.DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
                    With DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetailsArr(j)
                        .SecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(5).ToString)
                        .SecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(6).ToString)
                        ' Cell 35 holds the row's line number and is copied into each of the four
                        ' detail groups; ValidationEventHandler later looks for a LineNo="..."
                        ' attribute in a failing node's parent XML to report the spreadsheet row.
                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                    End With
                    ' The whole one-element array is assigned, so the record's identification
                    ' group holds exactly the detail object just built.
                    .SecuritiesIdentificationGroupInfo = DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetailsArr


                    ' add record info into DF_DSR_Content
                    .FinancialMarketInstrumentType = StringUtility.nullToEmptyString(textRow.cells(7).ToString)
                    .DebtSecuritiesName = StringUtility.nullToEmptyString(textRow.cells(8).ToString)
                    .IssuerId = StringUtility.nullToEmptyString(textRow.cells(9).ToString)
                    .IssuerUniqueIdType = StringUtility.nullToEmptyString(textRow.cells(10).ToString)
                    .CurrencyId = StringUtility.nullToEmptyString(textRow.cells(11).ToString)
                    .CountryIdOfRegistration = StringUtility.nullToEmptyString(textRow.cells(12).ToString)
                    .IssueDate = StringUtility.nullToEmptyString(textRow.cells(13).ToString)
                    .PerpetualBondFlag = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                    .MaturityDate = StringUtility.nullToEmptyString(textRow.cells(15).ToString)


                    ' add SecuritiesCouponGroupInfo info into DF_DSR_Content

                    ReDim DF_DSRContentRecordGroupSecuritiesCouponGroupDetailsArr(j)
                    DF_DSRContentRecordGroupSecuritiesCouponGroupDetailsArr(j) = _
                        New ClsDSR.DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
                    With DF_DSRContentRecordGroupSecuritiesCouponGroupDetailsArr(j)
                        .CouponRateType = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                        .CouponCurrencyId = StringUtility.nullToEmptyString(textRow.cells(17).ToString)
                        .CouponRate = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                        .CouponRateMargin = StringUtility.nullToEmptyString(textRow.cells(19).ToString)
                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                    End With
                    ' Same pattern as the identification group: a fresh one-element array holding
                    ' the coupon details of this row.
                    .SecuritiesCouponGroupInfo = DF_DSRContentRecordGroupSecuritiesCouponGroupDetailsArr

                    ' add SecuritiesGuaranteeGroupInfo info into DF_DSR_Content

                    ReDim DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetailsArr(j)
                    DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetailsArr(j) = _
                        New ClsDSR.DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
                    With DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetailsArr(j)
                        .GuarantorName = StringUtility.nullToEmptyString(textRow.cells(20).ToString)
                        .GuarantorCountryId = StringUtility.nullToEmptyString(textRow.cells(21).ToString)
                        .BusinessSectorOfGuarantor = StringUtility.nullToEmptyString(textRow.cells(22).ToString)
                        .GuaranteeCurrencyId = StringUtility.nullToEmptyString(textRow.cells(23).ToString)
                        .GuaranteeAmount = StringUtility.nullToEmptyString(textRow.cells(24).ToString)
                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                    End With
                    ' Guarantee details from cells 20 to 24, again as a one-element array per
                    ' record.
                    .SecuritiesGuaranteeGroupInfo = DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetailsArr

                    ' add SecuritiesUnderlyingGroupInfo info into DF_DSR_Content

                    ReDim DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetailsArr(j)
                    DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetailsArr(j) = _
                        New ClsDSR.DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails
                    With DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetailsArr(j)
                        .UnderlyingType = StringUtility.nullToEmptyString(textRow.cells(25).ToString)
                        .UnderlyingName = StringUtility.nullToEmptyString(textRow.cells(26).ToString)
                        .UnderlyingOwnerName = StringUtility.nullToEmptyString(textRow.cells(27).ToString)
                        .UnderlyingCountryId = StringUtility.nullToEmptyString(textRow.cells(28).ToString)
                        .LineNo = StringUtility.nullToEmptyString(textRow.cells(35).ToString)
                    End With
                    ' Underlying details from cells 25 to 28, again as a one-element array per
                    ' record.
                    .SecuritiesUnderlyingGroupInfo = DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetailsArr

                    ' Cells 29 to 34 fill the remaining record fields after the four groups, so
                    ' every column from 5 to 35 is consumed per row.
                    .ConvertibleBondFlag = StringUtility.nullToEmptyString(textRow.cells(29).ToString)
                    .StructuredBondFlag = StringUtility.nullToEmptyString(textRow.cells(30).ToString)
                    .SecuritizationBondFlag = StringUtility.nullToEmptyString(textRow.cells(31).ToString)
                    .Description = StringUtility.nullToEmptyString(textRow.cells(32).ToString)
                    .PreviousSecuritiesCode = StringUtility.nullToEmptyString(textRow.cells(33).ToString)
                    .PreviousSecuritiesIdentificationType = StringUtility.nullToEmptyString(textRow.cells(34).ToString)


                End With
                ' update count
                i = i + 1

            Next

            ' if there are nothing value in myDF_DSRContentRecordGroupArr(i), just delete it

            Dim number As Int32 = 0

            ' Counts the filled slots; because every row fills one slot, this equals the row
            ' count, e.g. 3 rows give number = 3 while the array has 4 slots.
            For Each myDF_DSRContentRecordGroupItem As ClsDSR.DF_DSRContentRecordGroup In DF_DSRContentRecordGroupArr
                If Not IsNothing(myDF_DSRContentRecordGroupItem) Then
                    number = number + 1
                End If
            Next

            ' declare new array to store data
            Dim myDF_DSRContentRecordGroupArrNew(number - 1) As ClsDSR.DF_DSRContentRecordGroup
            ' The counter is reused as the write index for the compacted array, so it must be
            ' reset before the copy loop.
            number = 0

            For Each myDF_DSRContentRecordGroupItem As ClsDSR.DF_DSRContentRecordGroup In DF_DSRContentRecordGroupArr
                If Not IsNothing(myDF_DSRContentRecordGroupItem) Then
                    ' Reading from index number instead of the loop item is correct only because
                    ' filled slots are contiguous from 0, so the k-th non-null item sits at index
                    ' k.
                    myDF_DSRContentRecordGroupArrNew(number) = DF_DSRContentRecordGroupArr(number)
                    number = number + 1
                End If
            Next
            ' write info to sampleobj
            sampleobj.DF_DSR_Content = myDF_DSRContentRecordGroupArrNew

        Catch ex As Exception
            ' Any failure while building the object leaves this method here, so serialization
            ' below runs only on a fully built object.
            Throw ex
        End Try
        ' create an xml serializer
        Dim myxmlserialize As New System.Xml.Serialization.XmlSerializer(sampleobj.GetType)

        ' instance xml instance string
        Dim strbuf As New StringBuilder
        ' The writer is created outside the Try so the Finally block can dispose it whether
        ' serialization succeeds or throws.
        Dim strWriters As New Utf8StringWriter
        ' After serializing, the standard xsi and xsd namespace declarations that XmlSerializer
        ' writes on the root element are removed from the text before it is returned.
        Try
            ' sample object generate xml string
            myxmlserialize.Serialize(strWriters, sampleobj)
            ' append XML instance into xml string
            strbuf.Append(strWriters.ToString())

            ' replace namespace
            Return strbuf.ToString().Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "").Replace("xmlns:xsd=""http://www.w3.org/2001/XMLSchema""", "")
        Finally
            ' The writer is disposed in Finally so its resources are released even when Serialize
            ' throws.
            If Not strWriters Is Nothing Then
                CType(strWriters, System.IDisposable).Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Validate xml - DSR
    ''' </summary>
    ''' <param name="xsdPath">Xsd file path</param>
    ''' <param name="strXML">Validating xml string</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateXML(ByVal xsdPath As String, ByVal strXML As String)
        ' The schema directory is trimmed and given a trailing backslash so that appending the
        ' file name always produces a valid Windows path.
        Dim tempDataDirectory As String = SystemConstant.SchemaDirectory().Trim
        If Not tempDataDirectory.EndsWith("\") Then tempDataDirectory = tempDataDirectory & "\"
        ' The schema path is rebuilt from the schema directory and the workbook's tempDataFileName
        ' plus ".xsd", overriding whatever value came in through the xsdPath parameter.
        xsdPath = tempDataDirectory & Globals.ThisWorkbook.tempDataFileName & ".xsd"
        Dim xmlFile As System.Xml.XmlReader
        'Create the XmlReader object.
        xmlFile = System.Xml.XmlReader.Create(xsdPath)
        ' Create the XmlDocument.
        Dim doc As New System.Xml.XmlDocument()
        Try
            ' With no resolver, LoadXml does not fetch external resources such as DTDs or entities
            ' referenced by the XML.
            doc.XmlResolver = Nothing
            ' LoadXml throws on XML that is not well formed; that exception leaves the method
            ' after the reader is closed in Finally.
            doc.LoadXml(strXML)
            'Add the schema to the collection. 
            doc.Schemas.Add("", xmlFile)
        Finally
            ' The reader is closed once the schema has been added, since Schemas.Add has already
            ' read the schema from it.
            xmlFile.Close()
        End Try
        ' Validate the XML file. 
        doc.Validate(AddressOf ValidationEventHandler)
    End Sub

    ''' <summary>
    ''' Runs rule checks that the schema cannot express, appending errors to customValidationErrors;
    ''' row-level rules run only when no header errors exist.
    ''' </summary>
    Public Shared Sub CustomValidateExcelContent(ByVal textRows() As TextRow)
        ' get Start Row
        Dim startRow As Integer = SchemaManager.GetStartRow

        ' These locals are declared outside the row loop, so if reading a row's cells fails
        ' partway they keep the values from the previous row.
        Dim Perpetual_Bond_Flag As String = ""
        Dim Maturity_Date As String = ""
        Dim Coupon_Rate_Type As String = ""
        Dim Coupon_Rate_Margin As String = ""
        Dim Coupon_Rate As String = ""
        Dim Previous_Securities_Code As String = ""
        Dim Previous_Securities_Identification_Type As String = ""
        Dim Description As String = ""

        Dim RowErrFlag As Boolean = False

        ' Custom check of header cells
        For Each textRow As TextRow In textRows
            ' header name is null

            If StringUtility.nullToEmptyString(textRow.cells(0).ToString) = "" Then
                ' Header errors use fixed codes 1 to 5 in the line position, matching the codes
                ' ValidationEventHandler assigns to header elements.
                customValidationErrors &= SystemConstant.RowSeparator & "1" & SystemConstant.ColumnSeparator & "Must have Header Name"
            End If
            ' header type is null

            If StringUtility.nullToEmptyString(textRow.cells(1).ToString) = "" Then
                customValidationErrors &= SystemConstant.RowSeparator & "2" & SystemConstant.ColumnSeparator & "Must have Header Type"
            End If
            ' header schema version is null
            If StringUtility.nullToEmptyString(textRow.cells(2).ToString) = "" Then
                customValidationErrors &= SystemConstant.RowSeparator & "3" & SystemConstant.ColumnSeparator & "Must have Header SchemaVersion"
            End If
            ' header Organization Id is null
            If StringUtility.nullToEmptyString(textRow.cells(3).ToString) = "" Then
                customValidationErrors &= SystemConstant.RowSeparator & "4" & SystemConstant.ColumnSeparator & "Must have Header OraganizationId"
            End If
            ' header Data Set Date is null

            If StringUtility.nullToEmptyString(textRow.cells(4).ToString) = "" Then

                customValidationErrors &= SystemConstant.RowSeparator & "5" & SystemConstant.ColumnSeparator & "Must have Header Data Set Date"
            End If
            ' if there are any validation
            If customValidationErrors <> "" Then
                ' Stops at the first row that leaves any error text, so header problems are
                ' reported once instead of once per row; if customValidationErrors already had
                ' text on entry, only the first row is checked.
                Exit For
            End If
        Next

        ' if there are no validation error, continue check other group
        If customValidationErrors = "" Then
            ' Each row is checked independently; startRow tracks which spreadsheet row each
            ' message refers to.
            For Each textRow As TextRow In textRows
                Try

                    ' A row with too few cells throws here; the empty Catch swallows it and the
                    ' checks below run with whatever values were last assigned.
                    Perpetual_Bond_Flag = StringUtility.nullToEmptyString(textRow.cells(14).ToString)
                    Maturity_Date = StringUtility.nullToEmptyString(textRow.cells(15).ToString)
                    Coupon_Rate_Type = StringUtility.nullToEmptyString(textRow.cells(16).ToString)
                    Coupon_Rate = StringUtility.nullToEmptyString(textRow.cells(18).ToString)
                    Coupon_Rate_Margin = StringUtility.nullToEmptyString(textRow.cells(19).ToString)

                    Description = StringUtility.nullToEmptyString(textRow.cells(32).ToString)
                    Previous_Securities_Code = StringUtility.nullToEmptyString(textRow.cells(33).ToString)
                    Previous_Securities_Identification_Type = StringUtility.nullToEmptyString(textRow.cells(34).ToString)
                Catch ex As Exception

                End Try
                ' A perpetual bond flag of "0" means not perpetual, so that row then needs a
                ' maturity date.
                If Maturity_Date = "" And Perpetual_Bond_Flag = "0" Then
                    customValidationErrors &= SystemConstant.RowSeparator & startRow.ToString & SystemConstant.ColumnSeparator & "If Perpetual Bond Flag is False, Maturity date must have data."
                End If

                ' Coupon rate types 0500800001 and 0500800013 need a coupon rate value.
                If Coupon_Rate = "" And (Coupon_Rate_Type = "0500800001" Or Coupon_Rate_Type = "0500800013") Then
                    customValidationErrors &= SystemConstant.RowSeparator & startRow.ToString & SystemConstant.ColumnSeparator & "If Coupon Rate Type is equal to 0500800001 or 0500800013, Coupon Rate must have data."
                End If
                ' Coupon rate types 0500800003 to 0500800012 need a coupon rate margin.
                If Coupon_Rate_Margin = "" And (Coupon_Rate_Type = "0500800003" Or Coupon_Rate_Type = "0500800004" Or Coupon_Rate_Type = "0500800005" Or Coupon_Rate_Type = "0500800006" _
                                                Or Coupon_Rate_Type = "0500800007" Or Coupon_Rate_Type = "0500800008" Or Coupon_Rate_Type = "0500800009" Or Coupon_Rate_Type = "0500800010" Or Coupon_Rate_Type = "0500800011" _
                                                Or Coupon_Rate_Type = "0500800012") Then
                    customValidationErrors &= SystemConstant.RowSeparator & startRow.ToString & SystemConstant.ColumnSeparator & "If Coupon Rate Type is equal to 0500800003 or  0500800004 or 0500800005 or 0500800006 or 0500800007 or 0500800008 or 0500800009 or 05008000010 or 05008000011 or 0500800012, Coupon Rate Margin must have data."
                End If

                ' Coupon rate types 0500800014 and 0500800015 need a description.
                If Description = "" And (Coupon_Rate_Type = "0500800014" Or Coupon_Rate_Type = "0500800015") Then
                    customValidationErrors &= SystemConstant.RowSeparator & startRow.ToString & SystemConstant.ColumnSeparator & "If Coupon Rate Type is equal to 0500800014 or 0500800015, Description must have data."
                End If
                ' A previous securities code is only meaningful with its identification type, so
                ' one without the other is reported.
                If Previous_Securities_Identification_Type = "" And Previous_Securities_Code <> "" Then
                    customValidationErrors &= SystemConstant.RowSeparator & startRow.ToString & SystemConstant.ColumnSeparator & "If Previous Securities Code has data, Previous Securities Identification Type must have data."
                End If
                ' Moves to the next spreadsheet row, e.g. with a start row of 5 the third data row
                ' is reported as row 7.
                startRow = startRow + 1

            Next

        End If

    End Sub

    ''' <summary>
    ''' Sample Schema Validation Error Handler
    ''' </summary>
    ''' <param name="sender">message sender</param>
    ''' <param name="e">validation error event</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)

        Dim tempStartRow As Integer = 0

        'Display the validation error.
        Try
            ' get exception
            Dim validationException As Xml.Schema.XmlSchemaValidationException
            ' Schema errors raised by XmlDocument.Validate carry an XmlSchemaValidationException,
            ' whose SourceObject is the node that failed.
            validationException = e.Exception

            ' get SourceObject
            Dim sourceObject As System.Xml.XmlNode
            ' SourceObject is used without a null check; if it is Nothing the next line throws and
            ' the outer Catch drops this error without recording it.
            sourceObject = validationException.SourceObject

            '' get Error header name
            Dim ErrName As String = sourceObject.OuterXml
            '' get LineNo of Error header name
            Dim parentNodeXML As String
            parentNodeXML = ""
            ' Only an element parent's XML is kept, so an attribute or text node whose parent is
            ' not an element yields an empty parentNodeXML and no LineNo lookup.
            If TypeOf sourceObject.ParentNode Is Xml.XmlElement Then parentNodeXML = sourceObject.ParentNode.OuterXml
            Dim lineNo As String = ""
            ' if the parent node has a LineNo, use it
            If parentNodeXML.IndexOf("LineNo") <> 0 Then
                'get lineNo
                Try
                    ' The test above passes whenever the text does not start with "LineNo",
                    ' including when it is absent; then IndexOf gives -1, Substring throws, and
                    ' the inner Catch leaves lineNo empty.
                    Dim buf1 As String = parentNodeXML.Substring(parentNodeXML.IndexOf("LineNo="""))
                    Dim buf2 As String = buf1.Replace("LineNo=""", "")
                    ' Takes the text up to the first quote followed by ">", so parent XML like
                    ' <Group LineNo="12">... gives "12"; a clean value needs LineNo to be the last
                    ' attribute in that start tag.
                    Dim buf3 As String = buf2.Substring(0, buf2.IndexOf("""" + ">"))
                    lineNo = buf3
                Catch ex As Exception
                End Try
            End If

            ' Without a LineNo, the failing node's XML is matched against header field names to
            ' choose codes 1 to 5, the same codes CustomValidateExcelContent uses.
            If lineNo = "" Then
                ' set header cell
                ' case 1: header name
                If ErrName.ToUpper.IndexOf("NAME") > -1 Then
                    ' NAME is tested first, so any node XML containing "NAME" anywhere is reported
                    ' as header name even if it also matches a later case.
                    lineNo = "1"
                    '' case 2: header type
                ElseIf ErrName.ToUpper.IndexOf("TYPE") > -1 Then
                    lineNo = "2"
                    '' case 3: schema version
                ElseIf ErrName.ToUpper.IndexOf("SCHEMAVERSION") > -1 Then
                    lineNo = "3"
                    '' case 4: organization id
                ElseIf ErrName.ToUpper.IndexOf("ORGANIZATIONID") > -1 Then
                    lineNo = "4"
                    '' case 5: data set date
                ElseIf ErrName.ToUpper.IndexOf("DATASETDATE") > -1 Then
                    ' If none of the names match, lineNo stays empty and the error is still
                    ' recorded with the message, node XML and parent XML.
                    lineNo = "5"
                End If
            End If



            '' add validation message into schemaValidationErrors
            schemaValidationErrors &= SystemConstant.RowSeparator & lineNo & SystemConstant.ColumnSeparator & e.Message & SystemConstant.ColumnSeparator & ErrName & SystemConstant.ColumnSeparator & parentNodeXML
        Catch ex As Exception

        End Try
    End Sub
End Class
