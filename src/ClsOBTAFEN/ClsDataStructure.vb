' Holds object models that XmlSerializer writes out as report XML and reads back, and each
' namespace carries its own full copy of the types for one report. A root class sets its name,
' type and schemaVersion attributes in its constructor and holds a CommonHeader with organization
' id and dataset date, an empty header element and a content array. Content record groups nest
' end-investor groups, which hold numbered detail rows; the issuer registry nests identification
' rows instead. Every property returns or keeps exactly the reference or string it is given, with
' no conversion or checking, so callers build the tree and hand the root to the serializer.
Namespace ClsOBTAFEN
    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_OBTAFEN
        ''' <summary>
        ''' Written as the CommonHeader child element of the root; when left Nothing the element is
        ''' omitted. The setter keeps the reference passed in, so later changes to that header
        ''' object show up in whatever is serialized afterwards.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' The header type has no members. When set, it serializes as an empty DF_OBTAFEN_Header
        ''' element. When left Nothing, the element is omitted.
        ''' </summary>
        Private dF_OBTAFEN_HeaderField As DF_PIADF_OBTAFEN_Header

        ''' <summary>
        ''' Written as a DF_OBTAFEN_Content wrapper element holding one ContentRecordGroup element per
        ''' array entry. Leaving the array as Nothing drops the wrapper entirely. An empty array
        ''' writes the wrapper with no children. Because IsNullable is False, Nothing entries inside
        ''' the array are skipped instead of being written as nil elements.
        ''' </summary>
        Private dF_OBTAFEN_ContentField() As DF_OBTAFENContentRecordGroup

        ''' <summary>
        ''' Backing value for the name attribute on the DF_OBTAFEN root element. Filled by the
        ''' constructor, so a freshly built object always writes the attribute unless a caller sets
        ''' it to Nothing.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Backing value for the type attribute on the root; like name it starts from the
        ''' constructor default and is dropped from the output only when set to Nothing.
        ''' </summary>
        Private typeField As String

        ''' <summary>
        ''' Backing value for the schemaVersion attribute on the root element; an empty string would
        ''' still be written, as schemaVersion="".
        ''' </summary>
        Private schemaVersionField As String

        '''<remarks/>
        Public Sub New()
            ' The serializer calls this parameterless constructor before it reads any attributes,
            ' so when a document read back lacks name, type or schemaVersion, the object keeps
            ' these defaults rather than Nothing.
            MyBase.New()
            ' Report title written as the name attribute; each root class in this file sets its
            ' own title here, which is the only thing that tells the roots' headings apart.
            Me.nameField = "Outstanding of Portfolio Investment Abroad"
            ' Every root constructor shown in this file assigns this same type string, so the
            ' attribute does not distinguish one report from another.
            Me.typeField = "No Fixed CL with sub-repeating"
            ' Every root constructor shown here assigns this same schemaVersion value, so changing
            ' the schema version means editing each root class separately.
            Me.schemaVersionField = "ALL 1.0"
        End Sub

        '''<remarks/>
        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                ' Stores the reference without copying or validating it; assigning Nothing removes
                ' the CommonHeader element from the next serialization.
                Me.commonHeaderField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DF_OBTAFEN_Header() As DF_PIADF_OBTAFEN_Header
            Get
                Return Me.dF_OBTAFEN_HeaderField
            End Get
            Set(ByVal value As DF_PIADF_OBTAFEN_Header)
                ' Assigning any DF_PIADF_OBTAFEN_Header instance, even a freshly constructed one,
                ' makes the empty header element appear; there is nothing else to fill in.
                Me.dF_OBTAFEN_HeaderField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_OBTAFEN_Content() As DF_OBTAFENContentRecordGroup()
            Get
                ' Returns the stored array itself, not a copy, so replacing an entry through the
                ' returned array changes what will be serialized.
                Return Me.dF_OBTAFEN_ContentField
            End Get
            Set(ByVal value() As DF_OBTAFENContentRecordGroup)
                ' Keeps the caller's array reference; elements added to a new array after this
                ' call are seen, but resizing with ReDim creates a new array that this property
                ' will not see until it is assigned again.
                Me.dF_OBTAFEN_ContentField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                ' Overwrites the constructor's title; setting Nothing drops the name attribute
                ' from the output entirely.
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
                ' Returns whatever was last stored, which after deserialization is the document's
                ' attribute value if it had one, otherwise the constructor default.
                Return Me.schemaVersionField
            End Get
            Set(ByVal value As String)
                Me.schemaVersionField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' DataSetCommonHeader has no AnonymousType setting, so unlike the other nested classes it
        ''' maps to a named schema type. The organization id is written as an OrganizationId child
        ''' element and omitted when Nothing.
        ''' </summary>
        Private organizationIdField As String

        ''' <summary>
        ''' The date is kept as text and written verbatim, so the format in the XML is whatever
        ''' string the caller set; no date parsing or formatting happens in this class.
        ''' </summary>
        Private dataSetDateField As String

        '''<remarks/>
        Public Property OrganizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set(ByVal value As String)
                ' No trimming or length check is applied, so leading or trailing spaces reach the
                ' XML unchanged.
                Me.organizationIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DataSetDate() As String
            Get
                Return Me.dataSetDateField
            End Get
            Set(ByVal value As String)
                ' Like every setter here it just assigns; a value such as an empty string produces
                ' an empty DataSetDate element rather than omitting it.
                Me.dataSetDateField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Partial Public Class DF_PIADF_OBTAFEN_Header
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    Partial Public Class DF_OBTAFENContentRecordGroup

        ''' <summary>
        ''' Written as a ProviderRoleAndResponsibility child element of each ContentRecordGroup;
        ''' Nothing omits it, while an empty string writes an empty element.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        ''' <summary>
        ''' Written as an EndInvestorGroupInfo wrapper holding one EndInvestorGroupDetails element
        ''' per entry. Nothing drops the wrapper, an empty array writes it with no children, and
        ''' Nothing entries are skipped because IsNullable is False.
        ''' </summary>
        Private endInvestorGroupInfoField() As DF_OBTAFENContentRecordGroupEndInvestorGroupDetails


        '''<remarks/>
        Public Property ProviderRoleAndResponsibility() As String
            Get
                Return Me.providerRoleAndResponsibilityField
            End Get
            Set(ByVal value As String)
                Me.providerRoleAndResponsibilityField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("EndInvestorGroupDetails", IsNullable:=False)> _
        Public Property EndInvestorGroupInfo() As DF_OBTAFENContentRecordGroupEndInvestorGroupDetails()
            Get
                ' Returns the live array, so callers filling entries in place after assignment
                ' change the serialized output directly.
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value() As DF_OBTAFENContentRecordGroupEndInvestorGroupDetails)
                Me.endInvestorGroupInfoField = value
            End Set
        End Property
    End Class

End Namespace

Namespace ClsMPI
    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Partial Public Class DF_MPI

        ''' <summary>
        ''' Root of the movement report, written as DF_MPI with no namespace. It mirrors DF_OBTAFEN but
        ''' uses its own nested types, so records cannot be moved between the two report objects
        ''' without copying field by field.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' Same empty header shape as in the OBTAFEN report; assign any instance to emit an empty
        ''' DF_MPI_Header element, or leave Nothing to omit it.
        ''' </summary>
        Private dF_MPI_HeaderField As DF_MPIDF_MPI_Header

        ''' <summary>
        ''' Written as a DF_MPI_Content wrapper with one ContentRecordGroup per entry; the Nothing,
        ''' empty-array and Nothing-entry rules are the same as for the OBTAFEN content array.
        ''' </summary>
        Private dF_MPI_ContentField() As DF_MPIContentRecordGroup

        ''' <summary>
        ''' Backing value for the root's name attribute, defaulted by the constructor to the
        ''' movement report title.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        ''' <summary>
        ''' Backing value for the schemaVersion attribute; the constructor's default is the same
        ''' string the other roots use.
        ''' </summary>
        Private schemaVersionField As String

        '''<remarks/>
        Public Sub New()
            ' Runs before deserialization fills any members, so absent attributes keep the
            ' defaults assigned just below.
            MyBase.New()
            ' The movement report's title; this string is what separates it in the name attribute
            ' from the outstanding and overview reports, whose type and schemaVersion values are
            ' identical.
            Me.nameField = "Movement of Portfolio Investment Abroad"
            Me.typeField = "No Fixed CL with sub-repeating"
            Me.schemaVersionField = "ALL 1.0"
        End Sub

        '''<remarks/>
        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                Me.commonHeaderField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DF_MPI_Header() As DF_MPIDF_MPI_Header
            Get
                Return Me.dF_MPI_HeaderField
            End Get
            Set(ByVal value As DF_MPIDF_MPI_Header)
                Me.dF_MPI_HeaderField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_MPI_Content() As DF_MPIContentRecordGroup()
            Get
                Return Me.dF_MPI_ContentField
            End Get
            Set(ByVal value() As DF_MPIContentRecordGroup)
                ' Stores the reference only; the array is not copied, so later writes into it
                ' affect the next serialization.
                Me.dF_MPI_ContentField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                ' Setting Nothing removes the name attribute; setting an empty string writes
                ' name="".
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

    '''<remarks/>
    <System.Serializable()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' This header is separate from the ones in the other report namespaces; see the note on
        ''' the OBTAFEN copy.
        ''' </summary>
        Private organizationIdField As String

        ''' <summary>
        ''' Dataset date held as plain text; no date format is enforced, so the XML carries exactly
        ''' the string assigned.
        ''' </summary>
        Private dataSetDateField As String

        '''<remarks/>
        Public Property OrganizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set(ByVal value As String)
                ' Assigns as given; this header type is distinct from the OBTAFEN one even though
                ' the members match, so instances cannot be shared between the two roots.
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

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DF_MPIDF_MPI_Header
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DF_MPIContentRecordGroup

        ''' <summary>
        ''' Written as a ProviderRoleAndResponsibility child element of each ContentRecordGroup in
        ''' the movement report; omitted when Nothing.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        ''' <summary>
        ''' Serialized as an EndInvestorGroupInfo wrapper with EndInvestorGroupDetails items;
        ''' Nothing entries are skipped, Nothing for the whole array drops the wrapper.
        ''' </summary>
        Private endInvestorGroupInfoField() As DF_MPIContentRecordGroupEndInvestorGroupDetails

        '''<remarks/>
        Public Sub New()
            ' XmlSerializer needs a public parameterless constructor to rebuild record groups when
            ' reading; this one does nothing beyond calling the base constructor.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Property ProviderRoleAndResponsibility() As String
            Get
                Return Me.providerRoleAndResponsibilityField
            End Get
            Set(ByVal value As String)
                Me.providerRoleAndResponsibilityField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("EndInvestorGroupDetails", IsNullable:=False)> _
        Public Property EndInvestorGroupInfo() As DF_MPIContentRecordGroupEndInvestorGroupDetails()
            Get
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value() As DF_MPIContentRecordGroupEndInvestorGroupDetails)
                Me.endInvestorGroupInfoField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DF_MPIContentRecordGroupEndInvestorGroupDetails

        ''' <summary>
        ''' Each of the string members below becomes a child element of EndInvestorGroupDetails with
        ''' the same name as its property, omitted when Nothing.
        ''' </summary>
        Private endInvestorIdField As String

        ''' <summary>
        ''' Stored independently of EndInvestorId; nothing here checks that the two are set
        ''' together, so either can appear in the XML without the other.
        ''' </summary>
        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        ''' <summary>
        ''' Written as a DataGroupInfo wrapper with one DataGroupDetails element per entry; Nothing
        ''' entries are skipped because IsNullable is False, and Nothing for the array drops the
        ''' wrapper.
        ''' </summary>
        Private dataGroupInfoField() As DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        '''<remarks/>
        Public Property EndInvestorId() As String
            Get
                Return Me.endInvestorIdField
            End Get
            Set(ByVal value As String)
                Me.endInvestorIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorUniqueIdType() As String
            Get
                Return Me.endInvestorUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorUniqueIdTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorName() As String
            Get
                Return Me.endInvestorNameField
            End Get
            Set(ByVal value As String)
                Me.endInvestorNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorType() As String
            Get
                Return Me.endInvestorTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorTypeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("DataGroupDetails", IsNullable:=False)> _
        Public Property DataGroupInfo() As DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                ' Returns the live array so rows can be edited in place before serialization.
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value() As DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails)
                Me.dataGroupInfoField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DF_MPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        ''' <summary>
        ''' Every member of this row class is a String, so dates, amounts and rates all travel as
        ''' text and are written exactly as assigned, with no parsing or rounding.
        ''' </summary>
        Private fundIdField As String

        Private fundUniqueIdTypeField As String

        Private fundNameField As String

        Private fundManagementOrBrokerCompanyField As String

        ''' <summary>
        ''' Asset type and the securities code fields are independent strings; no combination of
        ''' them is validated in this class.
        ''' </summary>
        Private assetTypeField As String

        Private securitiesCodeField As String

        Private securitiesIdentificationTypeField As String

        ''' <summary>
        ''' Currency code kept as free text; no list of allowed codes is checked here.
        ''' </summary>
        Private currencyIdField As String

        Private transactionTypeField As String

        ''' <summary>
        ''' Trade and value dates are separate strings; no check orders one before the other, so a
        ''' value date earlier than the trade date is written unchanged.
        ''' </summary>
        Private tradeDateField As String

        Private valueDateField As String

        ''' <summary>
        ''' No numeric conversion happens, so the decimal separator and number of digits in the
        ''' output are exactly those of the text set, for example "3.250" stays "3.250".
        ''' </summary>
        Private yieldToMaturityField As String

        ''' <summary>
        ''' Cost value carried as text; "1,000.00" and "1000" are both written unchanged, because
        ''' nothing here reformats amounts.
        ''' </summary>
        Private originalCurrencyCostValueField As String

        Private descriptionField As String

        ''' <summary>
        ''' Backing value for the LineNo attribute on each DataGroupDetails element; the schema type
        ''' is integer while the code holds a String.
        ''' </summary>
        Private lineNoField As String

        '''<remarks/>
        Public Property FundId() As String
            Get
                Return Me.fundIdField
            End Get
            Set(ByVal value As String)
                Me.fundIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FundUniqueIdType() As String
            Get
                Return Me.fundUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.fundUniqueIdTypeField = value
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
        Public Property FundManagementOrBrokerCompany() As String
            Get
                Return Me.fundManagementOrBrokerCompanyField
            End Get
            Set(ByVal value As String)
                Me.fundManagementOrBrokerCompanyField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AssetType() As String
            Get
                Return Me.assetTypeField
            End Get
            Set(ByVal value As String)
                Me.assetTypeField = value
            End Set
        End Property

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
        Public Property CurrencyId() As String
            Get
                Return Me.currencyIdField
            End Get
            Set(ByVal value As String)
                Me.currencyIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TransactionType() As String
            Get
                Return Me.transactionTypeField
            End Get
            Set(ByVal value As String)
                Me.transactionTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TradeDate() As String
            Get
                Return Me.tradeDateField
            End Get
            Set(ByVal value As String)
                Me.tradeDateField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValueDate() As String
            Get
                Return Me.valueDateField
            End Get
            Set(ByVal value As String)
                Me.valueDateField = value
            End Set
        End Property

        '''<remarks/>
        Public Property YieldToMaturity() As String
            Get
                Return Me.yieldToMaturityField
            End Get
            Set(ByVal value As String)
                Me.yieldToMaturityField = value
            End Set
        End Property

        '''<remarks/>
        Public Property OriginalCurrencyCostValue() As String
            Get
                Return Me.originalCurrencyCostValueField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyCostValueField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                ' Empty string writes an empty Description element; Nothing omits it.
                Me.descriptionField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                ' Returns the stored text as is; nothing derives it from the row's position in
                ' DataGroupInfo, so numbering is the caller's job.
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                ' No numeric check is made, so text that is not an integer reaches the serializer
                ' unchanged; callers have to supply digits like "1" or "2" themselves.
                Me.lineNoField = value
            End Set
        End Property
    End Class

End Namespace

Namespace ClsOPI

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Partial Public Class DF_OPI

        ''' <summary>
        ''' Written as the CommonHeader element of DF_OPI, using this namespace's own
        ''' DataSetCommonHeader type.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' Empty header type; any assigned instance emits an empty DF_OPI_Header element, while
        ''' Nothing omits it.
        ''' </summary>
        Private dF_OPI_HeaderField As DF_OPIDF_OPI_Header

        ''' <summary>
        ''' Written as a DF_OPI_Content wrapper with ContentRecordGroup children; the same Nothing
        ''' and empty-array rules as the other roots apply.
        ''' </summary>
        Private dF_OPI_ContentField() As DF_OPIContentRecordGroup

        ''' <summary>
        ''' Backing value for the root's name attribute, defaulted below to the overview report
        ''' title.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        '''<remarks/>
        Public Sub New()
            ' Used by the serializer before it reads members, so defaults survive for attributes
            ' missing from an input document.
            MyBase.New()
            ' Only the title differs from the other roots; the type and schemaVersion strings
            ' below match theirs.
            Me.nameField = "Overview of Portfolio and Derivative Investment Abroad"
            Me.typeField = "No Fixed CL with sub-repeating"
            Me.schemaVersionField = "ALL 1.0"
        End Sub

        '''<remarks/>
        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                Me.commonHeaderField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DF_OPI_Header() As DF_OPIDF_OPI_Header
            Get
                Return Me.dF_OPI_HeaderField
            End Get
            Set(ByVal value As DF_OPIDF_OPI_Header)
                Me.dF_OPI_HeaderField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_OPI_Content() As DF_OPIContentRecordGroup()
            Get
                Return Me.dF_OPI_ContentField
            End Get
            Set(ByVal value() As DF_OPIContentRecordGroup)
                ' Keeps the caller's array reference without copying it.
                Me.dF_OPI_ContentField = value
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

    '''<remarks/>
    <System.Serializable()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' Organization id for the overview report, written as an OrganizationId element and
        ''' omitted when Nothing.
        ''' </summary>
        Private organizationIdField As String

        ''' <summary>
        ''' Date stored as text and written verbatim; no format is imposed here.
        ''' </summary>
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

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Partial Public Class DF_OPIDF_OPI_Header
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Partial Public Class DF_OPIContentRecordGroup

        ''' <summary>
        ''' Written as a ProviderRoleAndResponsibility element under each ContentRecordGroup of the
        ''' overview report.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        ''' <summary>
        ''' EndInvestorGroupInfo wrapper with EndInvestorGroupDetails items; Nothing entries are
        ''' skipped and a Nothing array drops the wrapper.
        ''' </summary>
        Private endInvestorGroupInfoField() As DF_OPIContentRecordGroupEndInvestorGroupDetails

        '''<remarks/>
        Public Sub New()
            ' Public parameterless constructor needed by XmlSerializer when reading; it only calls
            ' the base constructor.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Property ProviderRoleAndResponsibility() As String
            Get
                Return Me.providerRoleAndResponsibilityField
            End Get
            Set(ByVal value As String)
                Me.providerRoleAndResponsibilityField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("EndInvestorGroupDetails", IsNullable:=False)> _
        Public Property EndInvestorGroupInfo() As DF_OPIContentRecordGroupEndInvestorGroupDetails()
            Get
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value() As DF_OPIContentRecordGroupEndInvestorGroupDetails)
                Me.endInvestorGroupInfoField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DF_OPIContentRecordGroupEndInvestorGroupDetails

        ''' <summary>
        ''' Same end-investor fields as in the movement report, but declared on this namespace's own
        ''' type, so objects must be copied member by member to move between the two.
        ''' </summary>
        Private endInvestorIdField As String

        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        ''' <summary>
        ''' Rows of this end investor, written as a DataGroupInfo wrapper with DataGroupDetails
        ''' children; Nothing entries are skipped.
        ''' </summary>
        Private dataGroupInfoField() As DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        '''<remarks/>
        Public Property EndInvestorId() As String
            Get
                Return Me.endInvestorIdField
            End Get
            Set(ByVal value As String)
                Me.endInvestorIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorUniqueIdType() As String
            Get
                Return Me.endInvestorUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorUniqueIdTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorName() As String
            Get
                Return Me.endInvestorNameField
            End Get
            Set(ByVal value As String)
                Me.endInvestorNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EndInvestorType() As String
            Get
                Return Me.endInvestorTypeField
            End Get
            Set(ByVal value As String)
                Me.endInvestorTypeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("DataGroupDetails", IsNullable:=False)> _
        Public Property DataGroupInfo() As DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value() As DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails)
                Me.dataGroupInfoField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Serializable()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Partial Public Class DF_OPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        ''' <summary>
        ''' Overview rows carry fund data rather than transactions, and every member is a String
        ''' written exactly as assigned.
        ''' </summary>
        Private fundIdField As String

        Private fundUniqueIdTypeField As String

        Private fundNameField As String

        Private fundManagementOrBrokerCompanyField As String

        ''' <summary>
        ''' Fund type and fund term are free text; no allowed values are checked here.
        ''' </summary>
        Private fundTypeField As String

        Private termOfMutualFundField As String

        ''' <summary>
        ''' Net asset value kept as text, so no rounding or conversion happens between what is set
        ''' and what is written.
        ''' </summary>
        Private netAssetValueField As String

        ''' <summary>
        ''' Percentage stored as text with no range check; setting "12.5" writes 12.5, and "150" is
        ''' written just as readily.
        ''' </summary>
        Private percentageOfNavOfForeignInvestmentField As String

        ''' <summary>
        ''' Independent of the measured percentage above; nothing compares the two values.
        ''' </summary>
        Private percentageOfNavOfForeignInvestmentPolicyField As String

        Private descriptionField As String

        ''' <summary>
        ''' Backing value for the LineNo attribute of each overview row; the schema type is integer
        ''' while the code stores a String.
        ''' </summary>
        Private lineNoField As String

        '''<remarks/>
        Public Property FundId() As String
            Get
                Return Me.fundIdField
            End Get
            Set(ByVal value As String)
                Me.fundIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FundUniqueIdType() As String
            Get
                Return Me.fundUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.fundUniqueIdTypeField = value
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
        Public Property FundManagementOrBrokerCompany() As String
            Get
                Return Me.fundManagementOrBrokerCompanyField
            End Get
            Set(ByVal value As String)
                Me.fundManagementOrBrokerCompanyField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FundType() As String
            Get
                Return Me.fundTypeField
            End Get
            Set(ByVal value As String)
                Me.fundTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TermOfMutualFund() As String
            Get
                Return Me.termOfMutualFundField
            End Get
            Set(ByVal value As String)
                Me.termOfMutualFundField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NetAssetValue() As String
            Get
                Return Me.netAssetValueField
            End Get
            Set(ByVal value As String)
                Me.netAssetValueField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PercentageOfNavOfForeignInvestment() As String
            Get
                Return Me.percentageOfNavOfForeignInvestmentField
            End Get
            Set(ByVal value As String)
                Me.percentageOfNavOfForeignInvestmentField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PercentageOfNavOfForeignInvestmentPolicy() As String
            Get
                Return Me.percentageOfNavOfForeignInvestmentPolicyField
            End Get
            Set(ByVal value As String)
                Me.percentageOfNavOfForeignInvestmentPolicyField = value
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
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                ' Returns stored text only; numbering is not derived from the row's index in
                ' DataGroupInfo.
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                ' No check that the text is an integer; callers supply values such as "1", "2"
                ' themselves.
                Me.lineNoField = value
            End Set
        End Property
    End Class

End Namespace

Namespace ClsHPI
    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Partial Class DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails
        ''' <summary>
        ''' Detail row class whose 21 String fields fall into three groups: fund, counterparty, then
        ''' arrangement data. All are written as child elements exactly as set, except LineNo, which
        ''' is an attribute.
        ''' </summary>
        Private fundIdField As String
        Private fundUniqueIdTypeField As String
        Private fundNameField As String
        Private fundManagementOrBrokerCompanyField As String

        ''' <summary>
        ''' Counterparty id, id type and name are stored independently; nothing requires them to be
        ''' set together.
        ''' </summary>
        Private counterPartyIdField As String
        Private counterPartyUniqueIdTypeField As String
        Private counterPartyNameField As String

        ''' <summary>
        ''' Country code held as free text with no lookup or validation here.
        ''' </summary>
        Private countryIdField As String
        Private fiArrangementNumberField As String
        ''' <summary>
        ''' Holds only text; nothing checks that it matches the FiArrangementNumber of another row.
        ''' </summary>
        Private relatedFiArrangementNumberField As String
        Private tradeDateField As String
        Private effectiveDateField As String
        ''' <summary>
        ''' Trade, effective and maturity dates are separate strings; no check orders them, so any
        ''' combination is written as given.
        ''' </summary>
        Private maturityDateField As String
        Private arrangementTypeField As String
        Private buyCurrencyIdField As String
        ''' <summary>
        ''' Buy and sell amounts and the exchange rate are not linked in code: setting BuyAmount
        ''' "100" and ExchangeRate "1.5" leaves SellAmount Nothing, and the element is then omitted.
        ''' </summary>
        Private buyAmountField As String
        Private sellCurrencyIdField As String
        Private sellAmountField As String
        ''' <summary>
        ''' Rate kept as text, so its precision in the output is exactly that of the string
        ''' assigned.
        ''' </summary>
        Private exchangeRateField As String
        Private descriptionField As String
        ''' <summary>
        ''' Backing value for the LineNo attribute; the schema type is integer while the code holds
        ''' a String.
        ''' </summary>
        Private lineNoField As String
        ''' <remarks/>
        Public Property FundId() As String
            Get
                Return Me.fundIdField
            End Get
            Set(ByVal value As String)
                Me.fundIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property FundUniqueIdType() As String
            Get
                Return Me.fundUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.fundUniqueIdTypeField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property FundName() As String
            Get
                Return Me.fundNameField
            End Get
            Set(ByVal value As String)
                Me.fundNameField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property FundManagementOrBrokerCompany() As String
            Get
                Return Me.fundManagementOrBrokerCompanyField
            End Get
            Set(ByVal value As String)
                Me.fundManagementOrBrokerCompanyField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property CounterPartyId() As String
            Get
                Return Me.counterPartyIdField
            End Get
            Set(ByVal value As String)
                Me.counterPartyIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property CounterPartyUniqueIdType() As String
            Get
                Return Me.counterPartyUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.counterPartyUniqueIdTypeField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property CounterPartyName() As String
            Get
                Return Me.counterPartyNameField
            End Get
            Set(ByVal value As String)
                Me.counterPartyNameField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property CountryId() As String
            Get
                Return Me.countryIdField
            End Get
            Set(ByVal value As String)
                Me.countryIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property FiArrangementNumber() As String
            Get
                Return Me.fiArrangementNumberField
            End Get
            Set(ByVal value As String)
                Me.fiArrangementNumberField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property RelatedFiArrangementNumber() As String
            Get
                Return Me.relatedFiArrangementNumberField
            End Get
            Set(ByVal value As String)
                Me.relatedFiArrangementNumberField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property TradeDate() As String
            Get
                Return Me.tradeDateField
            End Get
            Set(ByVal value As String)
                Me.tradeDateField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property EffectiveDate() As String
            Get
                Return Me.effectiveDateField
            End Get
            Set(ByVal value As String)
                Me.effectiveDateField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property MaturityDate() As String
            Get
                Return Me.maturityDateField
            End Get
            Set(ByVal value As String)
                Me.maturityDateField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property ArrangementType() As String
            Get
                Return Me.arrangementTypeField
            End Get
            Set(ByVal value As String)
                Me.arrangementTypeField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property BuyCurrencyId() As String
            Get
                Return Me.buyCurrencyIdField
            End Get
            Set(ByVal value As String)
                Me.buyCurrencyIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property BuyAmount() As String
            Get
                Return Me.buyAmountField
            End Get
            Set(ByVal value As String)
                Me.buyAmountField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property SellCurrencyId() As String
            Get
                Return Me.sellCurrencyIdField
            End Get
            Set(ByVal value As String)
                Me.sellCurrencyIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property SellAmount() As String
            Get
                Return Me.sellAmountField
            End Get
            Set(ByVal value As String)
                Me.sellAmountField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property ExchangeRate() As String
            Get
                Return Me.exchangeRateField
            End Get
            Set(ByVal value As String)
                Me.exchangeRateField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                ' No numeric validation; non-digit text is passed on to the serializer unchanged.
                Me.lineNoField = value
            End Set
        End Property
    End Class
End Namespace

Namespace ClsISR
    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Partial Class DF_ISR
        ''' <summary>
        ''' Root members of the issuer registry: common header element, empty header element and
        ''' content array, each omitted when Nothing.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader
        ''' <summary>
        ''' Empty header type; any assigned instance writes an empty DF_ISR_Header element.
        ''' </summary>
        Private dF_ISR_HeaderField As DF_ISRDF_ISR_Header
        ''' <summary>
        ''' Written as a DF_ISR_Content wrapper with ContentRecordGroup children; Nothing entries
        ''' are skipped because IsNullable is False.
        ''' </summary>
        Private dF_ISR_ContentField() As DF_ISRContentRecordGroup

        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' Also the constructor the serializer uses, so attribute defaults remain when an input
        ''' document omits them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Issuer registry title for the name attribute; type and schemaVersion match the other
            ' roots.
            nameField = "Issuer Registry"
            typeField = "No Fixed CL with sub-repeating"
            schemaVersionField = "ALL 1.0"
        End Sub
        ''' <remarks/>
        Public Property CommonHeader() As DataSetCommonHeader
            Get
                Return Me.commonHeaderField
            End Get
            Set(ByVal value As DataSetCommonHeader)
                Me.commonHeaderField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property DF_ISR_Header() As DF_ISRDF_ISR_Header
            Get
                Return Me.dF_ISR_HeaderField
            End Get
            Set(ByVal value As DF_ISRDF_ISR_Header)
                Me.dF_ISR_HeaderField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_ISR_Content() As DF_ISRContentRecordGroup()
            Get
                Return Me.dF_ISR_ContentField
            End Get
            Set(ByVal value As DF_ISRContentRecordGroup())
                ' Stores the caller's array reference without copying.
                Me.dF_ISR_ContentField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <remarks/>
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

    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Partial Class DataSetCommonHeader
        ''' <summary>
        ''' Organization id for the issuer registry header, written as an OrganizationId element.
        ''' </summary>
        Private organizationIdField As String

        ''' <summary>
        ''' Date kept as text and written verbatim.
        ''' </summary>
        Private dataSetDateField As String

        ''' <remarks/>
        Public Property OrganizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set(ByVal value As String)
                Me.organizationIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property DataSetDate() As String
            Get
                Return Me.dataSetDateField
            End Get
            Set(ByVal value As String)
                Me.dataSetDateField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Partial Class DF_ISRDF_ISR_Header
    End Class

    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Partial Class DF_ISRContentRecordGroup

        ''' <summary>
        ''' Unlike the other reports, a record here holds identification rows directly: an
        ''' IssuerIdentificationGroupInfo wrapper with IssuerIdentificationGroupDetails items,
        ''' Nothing entries skipped.
        ''' </summary>
        Private issuerIdentificationGroupInfoField() As DF_ISRContentRecordGroupIssuerIdentificationGroupDetails

        ''' <summary>
        ''' Serialized as a child element named Name, separate from the lowercase name attribute on
        ''' the DF_ISR root.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Country id and business sector are free text; no code list is checked here.
        ''' </summary>
        Private countryIdOfIssuerField As String

        Private businessSectorOfIssuerField As String

        ''' <summary>
        ''' Public parameterless constructor required by XmlSerializer; it only calls the base
        ''' constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub

        ''' <remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("IssuerIdentificationGroupDetails", IsNullable:=False)> _
        Public Property IssuerIdentificationGroupInfo() As DF_ISRContentRecordGroupIssuerIdentificationGroupDetails()
            Get
                Return Me.issuerIdentificationGroupInfoField
            End Get
            Set(ByVal value As DF_ISRContentRecordGroupIssuerIdentificationGroupDetails())
                Me.issuerIdentificationGroupInfoField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property CountryIdOfIssuer() As String
            Get
                Return Me.countryIdOfIssuerField
            End Get
            Set(ByVal value As String)
                Me.countryIdOfIssuerField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property BusinessSectorOfIssuer() As String
            Get
                Return Me.businessSectorOfIssuerField
            End Get
            Set(ByVal value As String)
                Me.businessSectorOfIssuerField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.SerializableAttribute()> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
    Public Partial Class DF_ISRContentRecordGroupIssuerIdentificationGroupDetails

        ''' <summary>
        ''' Identifier and its type are stored independently; nothing here requires both to be
        ''' present.
        ''' </summary>
        Private issuerOrAssetManagementUniqueIdField As String

        Private issuerOrAssetManagementUniqueIdTypeField As String

        ''' <summary>
        ''' Backing value for the LineNo attribute of each identification row; the schema type is
        ''' integer while the code holds a String.
        ''' </summary>
        Private lineNoField As String

        ''' <summary>
        ''' Parameterless constructor the serializer uses to rebuild each identification row.
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub

        ''' <remarks/>
        Public Property IssuerOrAssetManagementUniqueId() As String
            Get
                Return Me.issuerOrAssetManagementUniqueIdField
            End Get
            Set(ByVal value As String)
                Me.issuerOrAssetManagementUniqueIdField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property IssuerOrAssetManagementUniqueIdType() As String
            Get
                Return Me.issuerOrAssetManagementUniqueIdTypeField
            End Get
            Set(ByVal value As String)
                Me.issuerOrAssetManagementUniqueIdTypeField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")> _
        Public Property LineNo() As String
            Get
                ' Returns the stored text; numbering is not derived from the row's position in the
                ' array.
                Return Me.lineNoField
            End Get
            Set(ByVal value As String)
                ' No numeric check is made, so callers supply integer text such as "1" for
                ' schema-valid output.
                Me.lineNoField = value
            End Set
        End Property
    End Class
End Namespace
