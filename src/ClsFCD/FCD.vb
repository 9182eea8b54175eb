' Maps one Foreign Currency Deposit data set to and from XML through XmlSerializer, with DF_FCD as
' the root element. Data nests three levels under the root's DF_FCD_Content array. Each
' ContentRecordGroup holds a provider role string and EndInvestorGroupDetails entries, and each of
' those holds DataGroupDetails entries carrying account, term, interest and amount values.
' Serializing walks down from DF_FCD, and reading builds the same tree after the DF_FCD
' constructor has set the root attribute defaults. Every value, including dates, rates and
' amounts, is kept as a String that no accessor here parses or checks.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace ClsFCD

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DataSetCommonHeader

        ''' <summary>
        ''' Held as plain text. OrganizationId and DataSetDate are written as child elements of
        ''' CommonHeader when set and omitted when Nothing. This DataSetCommonHeader is a separate
        ''' type from the same-named classes in the other Cls namespaces, so an instance cannot be
        ''' shared across them.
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
    Partial Public Class DF_FCDDF_FCD_Header
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FCDContentRecordGroup

        ''' <summary>
        ''' Written as a ProviderRoleAndResponsibility child of the ContentRecordGroup element. Any
        ''' text is accepted, and Nothing omits the element.
        ''' </summary>
        Private providerRoleAndResponsibilityField As String

        ''' <summary>
        ''' Serialized as an EndInvestorGroupInfo wrapper containing one EndInvestorGroupDetails
        ''' element per entry, in array order. Nothing writes no wrapper and a zero-length array
        ''' writes an empty one. Because IsNullable is False, a Nothing entry in the array is
        ''' skipped rather than written as a nil element.
        ''' </summary>
        Private endInvestorGroupInfoField() As DF_FCDContentRecordGroupEndInvestorGroupDetails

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
        Public Property EndInvestorGroupInfo() As DF_FCDContentRecordGroupEndInvestorGroupDetails()
            Get
                Return Me.endInvestorGroupInfoField
            End Get
            Set(ByVal value As DF_FCDContentRecordGroupEndInvestorGroupDetails())
                Me.endInvestorGroupInfoField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FCDContentRecordGroupEndInvestorGroupDetails

        ''' <summary>
        ''' The four identity strings become child elements of EndInvestorGroupDetails. None is
        ''' required by this class, so an entry with only EndInvestorName set still serializes, just
        ''' without the other three elements.
        ''' </summary>
        Private endInvestorIdField As String

        Private endInvestorUniqueIdTypeField As String

        Private endInvestorNameField As String

        Private endInvestorTypeField As String

        ''' <summary>
        ''' Holds the data group lines for this one investor. For example, a record group whose 2
        ''' investors have 3 and 1 entries here yields 2 EndInvestorGroupDetails and 4
        ''' DataGroupDetails elements in total. The setter stores the caller's array reference, so
        ''' changing its elements afterwards changes what is serialized.
        ''' </summary>
        Private dataGroupInfoField() As DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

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
        Public Property DataGroupInfo() As DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails()
            Get
                Return Me.dataGroupInfoField
            End Get
            Set(ByVal value As DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails())
                Me.dataGroupInfoField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Partial Public Class DF_FCDContentRecordGroupEndInvestorGroupDetailsDataGroupDetails

        ''' <summary>
        ''' One data line for an investor. Each property becomes a child element of
        ''' DataGroupDetails, except LineNo, which becomes an attribute of that element. Unset
        ''' properties are omitted, so a line can carry any subset of the fields.
        ''' </summary>
        Private fundIdField As String

        Private fundUniqueIdTypeField As String

        Private fundNameField As String

        Private fundManagementOrBrokerCompanyField As String

        ''' <summary>
        ''' CounterPartySwiftCode and CounterPartyName are stored independently. Nothing here checks
        ''' the code's length or format, or that it agrees with the name.
        ''' </summary>
        Private counterPartySwiftCodeField As String

        Private counterPartyNameField As String

        Private countryIdField As String

        ''' <summary>
        ''' AccountNumber is text, so leading zeros and separators are kept exactly as assigned.
        ''' </summary>
        Private accountNumberField As String

        Private depositAccountTypeField As String

        Private accountTypeField As String

        ''' <summary>
        ''' Term and TermUnit are kept as two separate strings and are never combined or validated
        ''' here, so a Term without a TermUnit is written as given.
        ''' </summary>
        Private termField As String

        Private termUnitField As String

        ''' <summary>
        ''' DepositMaturityDate is not a Date, and its text goes to XML unchanged. Its format is set
        ''' entirely by whoever assigns it, and nothing compares it with the data set date.
        ''' </summary>
        Private depositMaturityDateField As String

        ''' <summary>
        ''' The three interest fields are text, so a value such as 2.50 is written back with its
        ''' trailing zero and no rounding, since no numeric conversion takes place.
        ''' </summary>
        Private interestRateTypeField As String

        Private interestRateField As String

        Private interestRateMarginField As String

        ''' <summary>
        ''' CurrencyId is a free string, and no list of allowed codes is checked here.
        ''' </summary>
        Private currencyIdField As String

        ''' <summary>
        ''' The four amounts are stored independently. Nothing derives
        ''' OriginalCurrencyOutstandingAmount from the deposit and withdrawal amounts, or
        ''' UsdEquivalentOutstandingAmount from a rate, so each is serialized exactly as assigned.
        ''' For example, deposit 1000, withdrawal 200 and outstanding left Nothing writes no
        ''' outstanding element at all.
        ''' </summary>
        Private originalCurrencyDepositAmountField As String

        Private originalCurrencyWithdrawalAmountField As String

        Private originalCurrencyOutstandingAmountField As String

        Private usdEquivalentOutstandingAmountField As String

        ''' <summary>
        ''' Description is free text. The serializer escapes XML-special characters on writing and
        ''' restores them on reading, so the field holds the unescaped text.
        ''' </summary>
        Private descriptionField As String

        ''' <summary>
        ''' The serializer is told this is xs:integer, but it is held as a String that this class
        ''' does not check, and Nothing leaves the LineNo attribute off. No code here assigns the
        ''' numbers, so numbering is whatever the caller sets per line.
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
        Public Property CounterPartySwiftCode() As String
            Get
                Return Me.counterPartySwiftCodeField
            End Get
            Set(ByVal value As String)
                Me.counterPartySwiftCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CounterPartyName() As String
            Get
                Return Me.counterPartyNameField
            End Get
            Set(ByVal value As String)
                Me.counterPartyNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CountryId() As String
            Get
                Return Me.countryIdField
            End Get
            Set(ByVal value As String)
                Me.countryIdField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AccountNumber() As String
            Get
                Return Me.accountNumberField
            End Get
            Set(ByVal value As String)
                Me.accountNumberField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DepositAccountType() As String
            Get
                Return Me.depositAccountTypeField
            End Get
            Set(ByVal value As String)
                Me.depositAccountTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AccountType() As String
            Get
                Return Me.accountTypeField
            End Get
            Set(ByVal value As String)
                Me.accountTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Term() As String
            Get
                Return Me.termField
            End Get
            Set(ByVal value As String)
                Me.termField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TermUnit() As String
            Get
                Return Me.termUnitField
            End Get
            Set(ByVal value As String)
                Me.termUnitField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DepositMaturityDate() As String
            Get
                Return Me.depositMaturityDateField
            End Get
            Set(ByVal value As String)
                Me.depositMaturityDateField = value
            End Set
        End Property

        '''<remarks/>
        Public Property InterestRateType() As String
            Get
                Return Me.interestRateTypeField
            End Get
            Set(ByVal value As String)
                Me.interestRateTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property InterestRate() As String
            Get
                Return Me.interestRateField
            End Get
            Set(ByVal value As String)
                Me.interestRateField = value
            End Set
        End Property

        '''<remarks/>
        Public Property InterestRateMargin() As String
            Get
                Return Me.interestRateMarginField
            End Get
            Set(ByVal value As String)
                Me.interestRateMarginField = value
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
        Public Property OriginalCurrencyDepositAmount() As String
            Get
                Return Me.originalCurrencyDepositAmountField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyDepositAmountField = value
            End Set
        End Property

        '''<remarks/>
        Public Property OriginalCurrencyWithdrawalAmount() As String
            Get
                Return Me.originalCurrencyWithdrawalAmountField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyWithdrawalAmountField = value
            End Set
        End Property

        '''<remarks/>
        Public Property OriginalCurrencyOutstandingAmount() As String
            Get
                Return Me.originalCurrencyOutstandingAmountField
            End Get
            Set(ByVal value As String)
                Me.originalCurrencyOutstandingAmountField = value
            End Set
        End Property

        '''<remarks/>
        Public Property UsdEquivalentOutstandingAmount() As String
            Get
                Return Me.usdEquivalentOutstandingAmountField
            End Get
            Set(ByVal value As String)
                Me.usdEquivalentOutstandingAmountField = value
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
    Partial Public Class DF_FCD

        ''' <summary>
        ''' The root element is written as DF_FCD with no namespace. CommonHeader and DF_FCD_Header
        ''' become child elements named after their properties and are omitted when Nothing.
        ''' </summary>
        Private commonHeaderField As DataSetCommonHeader

        ''' <summary>
        ''' The header type has no members, so an assigned instance writes an empty DF_FCD_Header
        ''' element and Nothing writes none. Assigning New DF_FCDDF_FCD_Header is how the element is
        ''' made to appear.
        ''' </summary>
        Private dF_FCD_HeaderField As DF_FCDDF_FCD_Header

        ''' <summary>
        ''' Written as a DF_FCD_Content wrapper with one ContentRecordGroup child per non-Nothing
        ''' entry. For example, 3 groups give 3 children, a zero-length array gives an empty
        ''' wrapper, and Nothing omits the wrapper.
        ''' </summary>
        Private dF_FCD_ContentField() As DF_FCDContentRecordGroup

        ''' <summary>
        ''' These three back XML attributes on the root element, not child elements.
        ''' </summary>
        Private nameField As String

        Private typeField As String

        Private schemaVersionField As String

        ''' <summary>
        ''' XmlSerializer creates the root through this parameterless constructor before reading.
        ''' Incoming name, type or schemaVersion attributes replace these defaults, and missing ones
        ''' keep them. A new DF_FCD writes all three unless a caller sets one to Nothing.
        ''' </summary>
        Sub New()
            MyBase.New()
            nameField = "Foreign Currency Deposit"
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

        Public Property DF_FCD_Header() As DF_FCDDF_FCD_Header
            Get
                Return Me.dF_FCD_HeaderField
            End Get
            Set(ByVal value As DF_FCDDF_FCD_Header)
                Me.dF_FCD_HeaderField = value
            End Set
        End Property

        ''' <summary>
        ''' ContentRecordGroup is used as the element name for each item in place of the type name
        ''' DF_FCDContentRecordGroup. Changing it or the property name changes the element names
        ''' both written and expected when reading.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
        Public Property DF_FCD_Content() As DF_FCDContentRecordGroup()
            Get
                Return Me.dF_FCD_ContentField
            End Get
            Set(ByVal value As DF_FCDContentRecordGroup())
                Me.dF_FCD_ContentField = value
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
