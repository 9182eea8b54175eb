' Maps one Hedging of Portfolio and Derivative Investment Abroad data set to and from XML through
' XmlSerializer, rooted at DF_HPI. Below the root's DF_HPI_Content array, each ContentRecordGroup
' holds a provider role string and an EndInvestorGroupInfo array. Each EndInvestorGroupDetails
' entry in turn holds its own DataGroupInfo array, so the tree nests three repeating levels.
' Reading builds DF_HPI through its constructor first, so the root attributes start from defaults.
' The classes store values as given, with no parsing or checks.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace ClsHPI

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' Two raw strings written as CommonHeader child elements when set. This class is a
        ''' separate type from the same-named headers in the other Cls namespaces.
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
    Partial Public Class DF_HPIDF_HPI_Header
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_HPIContentRecordGroup

        ''' <summary>
        ''' Written as a ProviderRoleAndResponsibility child of ContentRecordGroup, or omitted when
        ''' Nothing.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        ''' <summary>
        ''' Becomes an EndInvestorGroupInfo wrapper holding one EndInvestorGroupDetails child per
        ''' entry. Nothing omits the wrapper, a zero-length array leaves it empty, and Nothing
        ''' entries are skipped because the item is non-nullable.
        ''' </summary>
        Private endInvestorGroupInfoField() As DF_HPIContentRecordGroupEndInvestorGroupDetails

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
        Public Property EndInvestorGroupInfo() As DF_HPIContentRecordGroupEndInvestorGroupDetails()
            Get
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value As DF_HPIContentRecordGroupEndInvestorGroupDetails())
                Me.endInvestorGroupInfoField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_HPIContentRecordGroupEndInvestorGroupDetails

        ''' <summary>
        ''' The four investor strings are independent child elements. Any of them may be left
        ''' Nothing and is then omitted, and nothing here checks that an id comes with its id type.
        ''' </summary>
        Private endInvestorIdField As String

        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        ''' <summary>
        ''' Serialized as a DataGroupInfo wrapper with one DataGroupDetails child per entry. For
        ''' instance, 2 investors holding 2 and 3 entries give 5 DataGroupDetails elements under one
        ''' record group. The setter keeps the caller's array reference, so later edits to that
        ''' array show in the next serialization.
        ''' </summary>
        Private dataGroupInfoField() As DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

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
        Public Property DataGroupInfo() As DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value As DF_HPIContentRecordGroupEndInvestorGroupDetailsDataGroupDetails())
                Me.dataGroupInfoField = value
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
    Partial Public Class DF_HPI

        ''' <summary>
        ''' Root element DF_HPI with no namespace. CommonHeader and DF_HPI_Header are child elements
        ''' omitted when Nothing, and DF_HPI_Header's member-less type writes an empty element when
        ''' assigned.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        Private dF_HPI_HeaderField As DF_HPIDF_HPI_Header

        ''' <summary>
        ''' Written as a DF_HPI_Content wrapper with one ContentRecordGroup child per entry. A
        ''' zero-length array gives an empty wrapper and Nothing gives none.
        ''' </summary>
        Private dF_HPI_ContentField() As DF_HPIContentRecordGroup

        ''' <summary>
        ''' These back the name, type and schemaVersion attributes on the root element.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' XmlSerializer uses this parameterless constructor when reading, so name, type and
        ''' schemaVersion keep these defaults unless the incoming root element carries those
        ''' attributes.
        ''' </summary>
        Sub New()
            MyBase.New()
            nameField = "Hedging of Portfolio and Derivative Investment Abroad"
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

        Public Property DF_HPI_Header() As DF_HPIDF_HPI_Header
            Get
                Return Me.dF_HPI_HeaderField
            End Get
            Set(ByVal value As DF_HPIDF_HPI_Header)
                Me.dF_HPI_HeaderField = value
            End Set
        End Property

        ''' <summary>
        ''' Items are named ContentRecordGroup in place of the type name, and changing this name
        ''' changes both the written and the accepted element names.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_HPI_Content() As DF_HPIContentRecordGroup()
            Get
                Return Me.dF_HPI_ContentField
            End Get
            Set(ByVal value As DF_HPIContentRecordGroup())
                Me.dF_HPI_ContentField = value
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
