' Maps two XML report layouts to and from objects through XmlSerializer. The first layout nests
' per-investor fund holdings with cost and market values. The second is rooted at a DF_RPI element
' and carries cumulative interest, dividend, gain or loss, derivatives and other amounts per fund.
' Data nests downward: DF_RPI owns a common header, an empty header element and an array of
' content record groups; each group owns end-investor records, and each of those owns line-level
' DataGroupDetails records. Every class only holds private fields behind public properties with no
' validation, so amounts and dates travel as strings exactly as the caller sets them. Element and
' attribute names come from the property names and serialization attributes, so renaming a
' property changes the XML it reads and writes.
Imports System.Xml.Serialization
Imports System.Xml
Namespace ClsOBTAFEN

    ''' <summary>
    ''' AnonymousType:=True maps this class to a type declared inline inside its parent element, so
    ''' it has no schema type name of its own. It holds one end investor's identity strings plus the
    ''' holdings reported for that investor.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_OBTAFENContentRecordGroupEndInvestorGroupDetails

        Private endInvestorIdField As String

        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        ''' <summary>
        ''' Backing array for DataGroupInfo. When it is Nothing, the wrapper element is left out on
        ''' write. When it is an empty array, an empty DataGroupInfo element is written instead.
        ''' </summary>
        Private dataGroupInfoField() As DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        Public Property EndInvestorId() As String
            Get
                Return Me.endInvestorIdField
            End Get
            Set(ByVal value As String)
                Me.endInvestorIdField = Value
            End Set
        End Property

        Public Property EndInvestorUniqueIdType() As String
            Get
                Return Me.endInvestorUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorUniqueIdTypeField = Value
            End Set
        End Property

        Public Property EndInvestorName() As String
            Get
                Return Me.endInvestorNameField
            End Get
            Set(ByVal value As String)
                Me.endInvestorNameField = Value
            End Set
        End Property

        Public Property EndInvestorType() As String
            Get
                Return Me.endInvestorTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorTypeField = Value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a DataGroupInfo wrapper element with one DataGroupDetails child per array
        ''' entry. IsNullable:=False means a Nothing entry in the array is not written as an xsi:nil
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DataGroupDetails", IsNullable:=False)> _
        Public Property DataGroupInfo() As DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value As DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails())
                Me.dataGroupInfoField = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One holding line under an end investor: fund identity, the security and its currency, then
    ''' cost and market values. Each property without an attribute becomes a child element named
    ''' after the property, written in declaration order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_OBTAFENContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        Private fundIdField As String

        Private fundUniqueIdTypeField As String

        Private fundNameField As String

        Private fundManagementOrBrokerCompanyField As String

        Private assetTypeField As String

        Private securitiesCodeField As String

        Private securitiesIdentificationTypeField As String

        Private currencyIdField As String

        Private securitiesObligationField As String

        ''' <summary>
        ''' Cost and market values are plain strings, so this class does no numeric parsing,
        ''' rounding or currency conversion. A value such as 1234.50 is written exactly as set, and
        ''' UsdEquivalentCostValue holds only what the caller stores in it.
        ''' </summary>
        Private originalCurrencyCostValueField As String

        Private usdEquivalentCostValueField As String

        Private originalCurrencyMarketValueField As String

        Private descriptionField As String

        Private lineNoField As String

        Public Property FundId() As String
            Get
                Return Me.fundIdField
            End Get
            Set(ByVal value As String)
                Me.fundIdField = Value
            End Set
        End Property

        Public Property FundUniqueIdType() As String
            Get
                Return Me.fundUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.fundUniqueIdTypeField = Value
            End Set
        End Property

        Public Property FundName() As String
            Get
                Return Me.fundNameField
            End Get
            Set(ByVal value As String)
                Me.fundNameField = Value
            End Set
        End Property

        Public Property FundManagementOrBrokerCompany() As String
            Get
                Return Me.fundManagementOrBrokerCompanyField
            End Get
            Set(ByVal value As String)
                Me.fundManagementOrBrokerCompanyField = Value
            End Set
        End Property

        Public Property AssetType() As String
            Get
                Return Me.assetTypeField
            End Get
            Set(ByVal value As String)
                Me.assetTypeField = Value
            End Set
        End Property

        Public Property SecuritiesCode() As String
            Get
                Return Me.securitiesCodeField
            End Get
            Set(ByVal value As String)
                Me.securitiesCodeField = Value
            End Set
        End Property

        Public Property SecuritiesIdentificationType() As String
            Get
                Return Me.securitiesIdentificationTypeField
            End Get
            Set(ByVal value As String)
                Me.securitiesIdentificationTypeField = Value
            End Set
        End Property

        Public Property CurrencyId() As String
            Get
                Return Me.currencyIdField
            End Get
            Set(ByVal value As String)
                Me.currencyIdField = Value
            End Set
        End Property

        Public Property SecuritiesObligation() As String
            Get
                Return Me.securitiesObligationField
            End Get
            Set(ByVal value As String)
                Me.securitiesObligationField = Value
            End Set
        End Property

        Public Property OriginalCurrencyCostValue() As String
            Get
                Return Me.originalCurrencyCostValueField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyCostValueField = Value
            End Set
        End Property

        Public Property UsdEquivalentCostValue() As String
            Get
                Return Me.usdEquivalentCostValueField
            End Get
            Set(ByVal value As String)
                Me.usdEquivalentCostValueField = Value
            End Set
        End Property

        Public Property OriginalCurrencyMarketValue() As String
            Get
                Return Me.originalCurrencyMarketValueField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyMarketValueField = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = Value
            End Set
        End Property

        ''' <summary>
        ''' Written as a LineNo attribute on the DataGroupDetails element, not as a child element.
        ''' The schema type is xsd:integer but the property is a string, so a third holding line
        ''' carries the text "3". Nothing here checks its order or uniqueness against sibling lines,
        ''' and Nothing leaves the attribute out.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                Me.lineNoField = Value
            End Set
        End Property
    End Class

End Namespace

Namespace ClsRPI

    ''' <summary>
    ''' Root element DF_RPI with no XML namespace. A serializer built for this type reads and writes
    ''' the whole report tree starting here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class DF_RPI

        ''' <summary>
        ''' CommonHeader and DF_RPI_Header become child elements named after their properties. They
        ''' are written ahead of DF_RPI_Content, following the property order below.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        Private dF_RPI_HeaderField As DF_RPIDF_RPI_Header

        Private dF_RPI_ContentField() As DF_RPIContentRecordGroup

        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' Seeds the three root attributes so a newly built report carries them without the caller
        ''' setting anything. On deserialization this constructor runs before the XML is read, so
        ''' attributes present in the input overwrite these values and absent ones keep the
        ''' defaults.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.nameField = "Return on Portfolio and Deritive Investment Abroad"
            Me.typeField = "No Fixed CL with sub-repeating"
            Me.schemaVersionField = "ALL 1.0"
        End Sub

        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                Me.commonHeaderField = Value
            End Set
        End Property

        Public Property DF_RPI_Header() As DF_RPIDF_RPI_Header
            Get
                Return Me.dF_RPI_HeaderField
            End Get
            Set(ByVal value As DF_RPIDF_RPI_Header)
                Me.dF_RPI_HeaderField = Value
            End Set
        End Property

        ''' <summary>
        ''' Written as a DF_RPI_Content wrapper holding one ContentRecordGroup element per entry.
        ''' Nothing omits the wrapper entirely.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_RPI_Content() As DF_RPIContentRecordGroup()
            Get
                Return Me.dF_RPI_ContentField
            End Get
            Set(ByVal value As DF_RPIContentRecordGroup())
                Me.dF_RPI_ContentField = Value
            End Set
        End Property

        ''' <summary>
        ''' name, type and schemaVersion are attributes on the root element, using the lowercase
        ''' property names as attribute names. Setting one to Nothing drops that attribute from the
        ''' output.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property schemaVersion() As String
            Get
                Return Me.schemaVersionField
            End Get
            Set(ByVal value As String)
                Me.schemaVersionField = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike the other classes this is not an anonymous type, so it maps to a schema type named
    ''' DataSetCommonHeader. It carries the organization id and the data set date as plain strings,
    ''' and the code imposes no date format.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class DataSetCommonHeader

        Private organizationIdField As String

        Private dataSetDateField As String

        Public Property OrganizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set(ByVal value As String)
                Me.organizationIdField = Value
            End Set
        End Property

        Public Property DataSetDate() As String
            Get
                Return Me.dataSetDateField
            End Get
            Set(ByVal value As String)
                Me.dataSetDateField = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Has no members, so when set it serializes as an empty DF_RPI_Header element and when Nothing
    ''' the element is left out. It still round-trips because the class has an implicit public
    ''' parameterless constructor, which XmlSerializer requires.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_RPIDF_RPI_Header
    End Class

    ''' <summary>
    ''' One content group: the provider role text followed by the end investors it covers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_RPIContentRecordGroup

        ''' <summary>
        ''' ProviderRoleAndResponsibility is written before EndInvestorGroupInfo because elements
        ''' follow the property declaration order.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        Private endInvestorGroupInfoField() As DF_RPIContentRecordGroupEndInvestorGroupDetails

        Public Property ProviderRoleAndResponsibility() As String
            Get
                Return Me.providerRoleAndResponsibilityField
            End Get
            Set(ByVal value As String)
                Me.providerRoleAndResponsibilityField = Value
            End Set
        End Property

        ''' <summary>
        ''' EndInvestorGroupInfo wrapper element, with one EndInvestorGroupDetails child for each
        ''' entry that is not Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("EndInvestorGroupDetails", IsNullable:=False)> _
        Public Property EndInvestorGroupInfo() As DF_RPIContentRecordGroupEndInvestorGroupDetails()
            Get
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value As DF_RPIContentRecordGroupEndInvestorGroupDetails())
                Me.endInvestorGroupInfoField = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the end-investor class in the other namespace, but its DataGroupInfo holds the
    ''' income-style DataGroupDetails defined below. The two classes are therefore separate types,
    ''' each mapped on its own.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_RPIContentRecordGroupEndInvestorGroupDetails

        Private endInvestorIdField As String

        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        Private dataGroupInfoField() As DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        Public Property EndInvestorId() As String
            Get
                Return Me.endInvestorIdField
            End Get
            Set(ByVal value As String)
                Me.endInvestorIdField = Value
            End Set
        End Property

        Public Property EndInvestorUniqueIdType() As String
            Get
                Return Me.endInvestorUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorUniqueIdTypeField = Value
            End Set
        End Property

        Public Property EndInvestorName() As String
            Get
                Return Me.endInvestorNameField
            End Get
            Set(ByVal value As String)
                Me.endInvestorNameField = Value
            End Set
        End Property

        Public Property EndInvestorType() As String
            Get
                Return Me.endInvestorTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorTypeField = Value
            End Set
        End Property

        ''' <summary>
        ''' Each entry becomes a DataGroupDetails element inside a DataGroupInfo wrapper. A record
        ''' with no funds can pass an empty array to emit an empty wrapper, or Nothing to emit no
        ''' wrapper at all.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DataGroupDetails", IsNullable:=False)> _
        Public Property DataGroupInfo() As DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value As DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails())
                Me.dataGroupInfoField = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One fund line under an end investor: fund identity, country, currency, five cumulative
    ''' amounts and a free-text description, with LineNo as an attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class DF_RPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        Private fundIdField As String

        Private fundUniqueIdTypeField As String

        Private fundNameField As String

        Private fundManagementOrBrokerCompanyField As String

        Private countryIdField As String

        Private currencyIdField As String

        ''' <summary>
        ''' Every cumulative amount is a string, so a figure like -250.00 for a loss keeps its sign
        ''' and decimals exactly as given. Nothing here totals the amounts across lines or compares
        ''' them with CurrencyId.
        ''' </summary>
        Private cumulativeInterestIncomeAmountField As String

        Private cumulativeDividendAmountField As String

        Private cumulativeGainOrLossAmountField As String

        Private cumulativeDerivativesIncomeOrExpenseAmountField As String

        Private cumulativeOtherIncomeOrExpenseAmountField As String

        Private descriptionField As String

        Private lineNoField As String

        Public Property FundId() As String
            Get
                Return Me.fundIdField
            End Get
            Set(ByVal value As String)
                Me.fundIdField = Value
            End Set
        End Property

        Public Property FundUniqueIdType() As String
            Get
                Return Me.fundUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.fundUniqueIdTypeField = Value
            End Set
        End Property

        Public Property FundName() As String
            Get
                Return Me.fundNameField
            End Get
            Set(ByVal value As String)
                Me.fundNameField = Value
            End Set
        End Property

        Public Property FundManagementOrBrokerCompany() As String
            Get
                Return Me.fundManagementOrBrokerCompanyField
            End Get
            Set(ByVal value As String)
                Me.fundManagementOrBrokerCompanyField = Value
            End Set
        End Property

        Public Property CountryId() As String
            Get
                Return Me.countryIdField
            End Get
            Set(ByVal value As String)
                Me.countryIdField = Value
            End Set
        End Property

        Public Property CurrencyId() As String
            Get
                Return Me.currencyIdField
            End Get
            Set(ByVal value As String)
                Me.currencyIdField = Value
            End Set
        End Property

        Public Property CumulativeInterestIncomeAmount() As String
            Get
                Return Me.cumulativeInterestIncomeAmountField
            End Get
            Set(ByVal value As String)
                Me.cumulativeInterestIncomeAmountField = Value
            End Set
        End Property

        Public Property CumulativeDividendAmount() As String
            Get
                Return Me.cumulativeDividendAmountField
            End Get
            Set(ByVal value As String)
                Me.cumulativeDividendAmountField = Value
            End Set
        End Property

        Public Property CumulativeGainOrLossAmount() As String
            Get
                Return Me.cumulativeGainOrLossAmountField
            End Get
            Set(ByVal value As String)
                Me.cumulativeGainOrLossAmountField = Value
            End Set
        End Property

        Public Property CumulativeDerivativesIncomeOrExpenseAmount() As String
            Get
                Return Me.cumulativeDerivativesIncomeOrExpenseAmountField
            End Get
            Set(ByVal value As String)
                Me.cumulativeDerivativesIncomeOrExpenseAmountField = Value
            End Set
        End Property

        Public Property CumulativeOtherIncomeOrExpenseAmount() As String
            Get
                Return Me.cumulativeOtherIncomeOrExpenseAmountField
            End Get
            Set(ByVal value As String)
                Me.cumulativeOtherIncomeOrExpenseAmountField = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = Value
            End Set
        End Property

        ''' <summary>
        ''' LineNo is an attribute of DataGroupDetails, declared xsd:integer in the schema but
        ''' stored as a string. Nothing leaves the attribute out, and any text set here is carried
        ''' as given.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                Me.lineNoField = Value
            End Set
        End Property
    End Class

End Namespace
