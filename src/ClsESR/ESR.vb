' Maps one Equity Securities Registry data set to and from XML through XmlSerializer, with DF_ESR
' as the root element. The root holds a CommonHeader, an empty DF_ESR_Header element and a
' DF_ESR_Content array of ContentRecordGroup records. Each record carries its own
' SecuritiesIdentificationGroupInfo array of code and identification-type pairs. Serialization
' walks these objects down from DF_ESR, and reading builds them in the same shape after the DF_ESR
' constructor has set the three root attributes to defaults. Every leaf value is a String that no
' accessor here parses, validates or formats.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace ClsESR

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' Both values are held as raw text. DataSetDate is not a Date, so its format is whatever
        ''' the caller stores, and it is written back unchanged. Each Cls namespace declares its own
        ''' DataSetCommonHeader, so this type cannot be assigned to the CommonHeader of another
        ''' namespace's root without copying the two strings.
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
    Partial Public Class DF_ESRDF_ESR_Header
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_ESRContentRecordGroup

        ''' <summary>
        ''' When this is Nothing, no SecuritiesIdentificationGroupInfo element is written, and a
        ''' zero-length array gives an empty one. An array of 3 gives three
        ''' SecuritiesIdentificationGroupDetails children in array order. Because the item is
        ''' declared with IsNullable False, Nothing entries inside the array are skipped rather than
        ''' written as nil elements.
        ''' </summary>
        Private securitiesIdentificationGroupInfoField() As DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

        ''' <summary>
        ''' Each remaining string becomes a child element named after its property. A field left
        ''' Nothing is omitted from the output, and when reading, an absent element leaves the field
        ''' Nothing.
        ''' </summary>
        Private financialMarketInstrumentTypeField As String

        Private equitySecuritiesNameField As String

        Private issuerIdField As String

        Private issuerUniqueIdTypeField As String

        Private currencyIdField As String

        Private countryIdOfRegistrationField As String

        Private descriptionField As String

        ''' <summary>
        ''' This pair sits at record level, apart from the pairs in
        ''' SecuritiesIdentificationGroupInfo, and no code here keeps them consistent with each
        ''' other, so either may be set alone.
        ''' </summary>
        Private previousSecuritiesCodeField As String

        Private previousSecuritiesIdentificationTypeField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesIdentificationGroupDetails", IsNullable:=False)> _
        Public Property SecuritiesIdentificationGroupInfo() As DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails()
            Get
                Return Me.securitiesIdentificationGroupInfoField
            End Get
            Set(ByVal value As DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails())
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
        Public Property EquitySecuritiesName() As String
            Get
                Return Me.equitySecuritiesNameField
            End Get
            Set(ByVal value As String)
                Me.equitySecuritiesNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property IssuerId() As String
            Get
                Return Me.issuerIdField
            End Get
            Set(ByVal value As String)
                Me.issuerIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property IssuerUniqueIdType() As String
            Get
                Return Me.issuerUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.issuerUniqueIdTypeField = value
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
    Partial Public Class DF_ESRContentRecordGroupSecuritiesIdentificationGroupDetails

        ''' <summary>
        ''' One identification entry of a record group. SecuritiesCode and
        ''' SecuritiesIdentificationType become child elements, while LineNo is written as an
        ''' attribute on the SecuritiesIdentificationGroupDetails element itself.
        ''' </summary>
        Private securitiesCodeField As String

        Private securitiesIdentificationTypeField As String

        ''' <summary>
        ''' The serializer is told this is xs:integer, but the field is a String, so this class
        ''' accepts any text. A value of 1 is written as the attribute text 1, and Nothing leaves
        ''' the LineNo attribute out.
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

        ''' <remarks/>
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
    Partial Public Class DF_ESR

        ''' <summary>
        ''' The root element is named DF_ESR and has no namespace. CommonHeader and DF_ESR_Header
        ''' become child elements named after their properties, and either one left Nothing is
        ''' simply not written.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' The header type has no members, so an assigned instance serializes as an empty
        ''' DF_ESR_Header element and Nothing omits it. Assigning a new instance is how the element
        ''' is made to appear.
        ''' </summary>
        Private dF_ESR_HeaderField As DF_ESRDF_ESR_Header

        ''' <summary>
        ''' Serialized as a DF_ESR_Content wrapper holding one ContentRecordGroup element per
        ''' non-Nothing entry. For example, 2 records give 2 children, a zero-length array gives an
        ''' empty wrapper, and Nothing gives no wrapper.
        ''' </summary>
        Private dF_ESR_ContentField() As DF_ESRContentRecordGroup

        ''' <summary>
        ''' These three back the name, type and schemaVersion attributes of the root element rather
        ''' than child elements.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' XmlSerializer calls this parameterless constructor before reading, so attributes missing
        ''' from incoming XML keep these defaults and attributes that are present overwrite them. A
        ''' newly built DF_ESR therefore writes all three attributes unless a caller sets one to
        ''' Nothing.
        ''' </summary>
        Sub New()
            MyBase.New()
            nameField = "Equity Securities Registry"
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

        Public Property DF_ESR_Header() As DF_ESRDF_ESR_Header
            Get
                Return Me.dF_ESR_HeaderField
            End Get
            Set(ByVal value As DF_ESRDF_ESR_Header)
                Me.dF_ESR_HeaderField = value
            End Set
        End Property

        ''' <summary>
        ''' Inside the wrapper, the item name ContentRecordGroup replaces the type name
        ''' DF_ESRContentRecordGroup. Renaming either this item or the property changes the element
        ''' names both written and expected on reading.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_ESR_Content() As DF_ESRContentRecordGroup()
            Get
                Return Me.dF_ESR_ContentField
            End Get
            Set(ByVal value As DF_ESRContentRecordGroup())
                Me.dF_ESR_ContentField = value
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
