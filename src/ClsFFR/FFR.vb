' Maps one Foreign Fund Registry data set to and from XML through XmlSerializer, rooted at DF_FFR.
' The root carries CommonHeader, an empty DF_FFR_Header and a DF_FFR_Content array of
' ContentRecordGroup records. Each record holds fund-level strings plus its own
' SecuritiesIdentificationGroupInfo array of code and identification-type pairs, each numbered by
' a LineNo attribute. Reading creates DF_FFR through its constructor first, so the three root
' attributes start from defaults. All leaf values are Strings, stored and returned without
' parsing.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace ClsFFR

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' OrganizationId and DataSetDate are raw text written as child elements of CommonHeader
        ''' and omitted when Nothing. This type is distinct from the DataSetCommonHeader classes of
        ''' the other Cls namespaces even though their members match.
        ''' </summary>
        Private organizationIdField As String

        Private dataSetDateField As String

        '''<remarks/>
        Public Property OrganizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set(ByVal value As String)
                Me.organizationIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DataSetDate() As String
            Get
                Return Me.dataSetDateField
            End Get
            Set(ByVal value As String)
                Me.dataSetDateField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FFRDF_FFR_Header
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FFRContentRecordGroup

        ''' <summary>
        ''' Written as a SecuritiesIdentificationGroupInfo wrapper with one
        ''' SecuritiesIdentificationGroupDetails child per entry. For example, 2 entries give 2
        ''' children, zero entries give an empty wrapper, and Nothing gives no wrapper. Nothing
        ''' entries inside the array are skipped because the item is declared non-nullable.
        ''' </summary>
        Private securitiesIdentificationGroupInfoField() As DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails

        Private financialMarketInstrumentTypeField As String

        Private fundNameField As String

        ''' <summary>
        ''' AssetManagementUniqueId and AssetManagementUniqueIdType are independent strings. Nothing
        ''' here requires the type when the id is set, or the reverse.
        ''' </summary>
        Private assetManagementUniqueIdField As String

        Private assetManagementUniqueIdTypeField As String

        Private currencyIdField As String

        Private countryIdOfRegistrationField As String

        ''' <summary>
        ''' InvestmentPolicy and Description are free text. The serializer escapes XML-special
        ''' characters when writing, so the fields are stored here unescaped and come back unescaped
        ''' after reading.
        ''' </summary>
        Private investmentPolicyField As String

        Private descriptionField As String

        ''' <summary>
        ''' This pair sits at record level, apart from the pairs held in
        ''' SecuritiesIdentificationGroupInfo, and no code here keeps the two in step.
        ''' </summary>
        Private previousSecuritiesCodeField As String

        Private previousSecuritiesIdentificationTypeField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesIdentificationGroupDetails", IsNullable:=False)> _
        Public Property SecuritiesIdentificationGroupInfo() As DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails()
            Get
                Return Me.securitiesIdentificationGroupInfoField
            End Get
            Set(ByVal value As DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails())
                Me.securitiesIdentificationGroupInfoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FinancialMarketInstrumentType() As String
            Get
                Return Me.financialMarketInstrumentTypeField
            End Get
            Set(ByVal value As String)
                Me.financialMarketInstrumentTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FundName() As String
            Get
                Return Me.fundNameField
            End Get
            Set(ByVal value As String)
                Me.fundNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AssetManagementUniqueId() As String
            Get
                Return Me.assetManagementUniqueIdField
            End Get
            Set(ByVal value As String)
                Me.assetManagementUniqueIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AssetManagementUniqueIdType() As String
            Get
                Return Me.assetManagementUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.assetManagementUniqueIdTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CurrencyId() As String
            Get
                Return Me.currencyIdField
            End Get
            Set(ByVal value As String)
                Me.currencyIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CountryIdOfRegistration() As String
            Get
                Return Me.countryIdOfRegistrationField
            End Get
            Set(ByVal value As String)
                Me.countryIdOfRegistrationField = value
            End Set
        End Property

        '''<remarks/>
        Public Property InvestmentPolicy() As String
            Get
                Return Me.investmentPolicyField
            End Get
            Set(ByVal value As String)
                Me.investmentPolicyField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PreviousSecuritiesCode() As String
            Get
                Return Me.previousSecuritiesCodeField
            End Get
            Set(ByVal value As String)
                Me.previousSecuritiesCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PreviousSecuritiesIdentificationType() As String
            Get
                Return Me.previousSecuritiesIdentificationTypeField
            End Get
            Set(ByVal value As String)
                Me.previousSecuritiesIdentificationTypeField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FFRContentRecordGroupSecuritiesIdentificationGroupDetails

        ''' <summary>
        ''' One identification pair. SecuritiesCode and SecuritiesIdentificationType become child
        ''' elements, while LineNo becomes an attribute of the SecuritiesIdentificationGroupDetails
        ''' element.
        ''' </summary>
        Private securitiesCodeField As String

        Private securitiesIdentificationTypeField As String

        ''' <summary>
        ''' Declared to the serializer as xs:integer yet held as a String, so any text is accepted
        ''' here. A value of 1 is written as the attribute text 1, and Nothing leaves the attribute
        ''' out.
        ''' </summary>
        Private lineNoField As String

        '''<remarks/>
        Public Property SecuritiesCode() As String
            Get
                Return Me.securitiesCodeField
            End Get
            Set(ByVal value As String)
                Me.securitiesCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SecuritiesIdentificationType() As String
            Get
                Return Me.securitiesIdentificationTypeField
            End Get
            Set(ByVal value As String)
                Me.securitiesIdentificationTypeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                Me.lineNoField = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Partial Public Class DF_FFR

        ''' <summary>
        ''' The root element is DF_FFR with no namespace. CommonHeader and DF_FFR_Header are child
        ''' elements named after their properties and are left out when Nothing.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' Its type has no members, so an assigned instance gives an empty DF_FFR_Header element
        ''' and Nothing gives none.
        ''' </summary>
        Private dF_FFR_HeaderField As DF_FFRDF_FFR_Header

        ''' <summary>
        ''' Written as a DF_FFR_Content wrapper with one ContentRecordGroup child per entry,
        ''' following the same Nothing, empty-array and non-nullable item rules as
        ''' SecuritiesIdentificationGroupInfo.
        ''' </summary>
        Private dF_FFR_ContentField() As DF_FFRContentRecordGroup

        ''' <summary>
        ''' Backing fields for the name, type and schemaVersion attributes of the root element.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' Runs before XmlSerializer reads the attributes, so absent ones keep these defaults and
        ''' present ones replace them. A new DF_FFR writes all three unless one is set to Nothing.
        ''' </summary>
        Sub New()
            MyBase.New()
            nameField = "Foreign Fund Registry"
            typeField = "No Fixed CL with sub-repeating"
            schemaVersionField = "ALL 1.0"
        End Sub

        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                Me.commonHeaderField = value
            End Set
        End Property

        Public Property DF_FFR_Header() As DF_FFRDF_FFR_Header
            Get
                Return Me.dF_FFR_HeaderField
            End Get
            Set(ByVal value As DF_FFRDF_FFR_Header)
                Me.dF_FFR_HeaderField = value
            End Set
        End Property

        ''' <summary>
        ''' Each array item is named ContentRecordGroup rather than DF_FFRContentRecordGroup, and
        ''' renaming it alters the XML both written and accepted.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_FFR_Content() As DF_FFRContentRecordGroup()
            Get
                Return Me.dF_FFR_ContentField
            End Get
            Set(ByVal value As DF_FFRContentRecordGroup())
                Me.dF_FFR_ContentField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property schemaVersion() As String
            Get
                Return Me.schemaVersionField
            End Get
            Set(ByVal value As String)
                Me.schemaVersionField = value
            End Set
        End Property
    End Class


End Namespace
