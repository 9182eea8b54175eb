Namespace ClsDSR
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class DF_DSR
    
    Private commonHeaderField As DataSetCommonHeader
    
    Private dF_DSR_HeaderField As DF_DSRDF_DSR_Header
    
    Private dF_DSR_ContentField() As DF_DSRContentRecordGroup
    
    Private nameField As String = "Debt Securities Registry"
    
    Private typeField As String = "No Fixed CL with sub-repeating"
    
    Private schemaVersionField As String = "ALL 1.0"
    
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
    Public Property DF_DSR_Header() As DF_DSRDF_DSR_Header
        Get
            Return Me.dF_DSR_HeaderField
        End Get
        Set(ByVal value As DF_DSRDF_DSR_Header)
            Me.dF_DSR_HeaderField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("ContentRecordGroup", IsNullable:=False)> _
    Public Property DF_DSR_Content() As DF_DSRContentRecordGroup()
        Get
            Return Me.dF_DSR_ContentField
        End Get
        Set(ByVal value() As DF_DSRContentRecordGroup)
            Me.dF_DSR_ContentField = value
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
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Partial Public Class DataSetCommonHeader
    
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class DF_DSRDF_DSR_Header
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class DF_DSRContentRecordGroup
    
    Private securitiesIdentificationGroupInfoField() As DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
    
    Private financialMarketInstrumentTypeField As String
    
    Private debtSecuritiesNameField As String
    
    Private issuerIdField As String
    
    Private issuerUniqueIdTypeField As String
    
    Private currencyIdField As String
    
    Private countryIdOfRegistrationField As String
    
    Private issueDateField As String
    
    Private perpetualBondFlagField As String
    
    Private maturityDateField As String
    
    Private securitiesCouponGroupInfoField() As DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
    
    Private securitiesGuaranteeGroupInfoField() As DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
    
    Private securitiesUnderlyingGroupInfoField() As DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails
    
    Private convertibleBondFlagField As String
    
    Private structuredBondFlagField As String
    
    Private securitizationBondFlagField As String
    
    Private descriptionField As String
    
    Private previousSecuritiesCodeField As String
    
    Private previousSecuritiesIdentificationTypeField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesIdentificationGroupDetails", IsNullable:=False)> _
    Public Property SecuritiesIdentificationGroupInfo() As DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails()
        Get
            Return Me.securitiesIdentificationGroupInfoField
        End Get
        Set(ByVal value() As DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails)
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
    Public Property DebtSecuritiesName() As String
        Get
            Return Me.debtSecuritiesNameField
        End Get
        Set(ByVal value As String)
            Me.debtSecuritiesNameField = value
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
    Public Property IssueDate() As String
        Get
            Return Me.issueDateField
        End Get
        Set(ByVal value As String)
            Me.issueDateField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property PerpetualBondFlag() As String
        Get
            Return Me.perpetualBondFlagField
        End Get
        Set(ByVal value As String)
            Me.perpetualBondFlagField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property MaturityDate() As String
        Get
            Return Me.maturityDateField
        End Get
        Set(ByVal value As String)
            Me.maturityDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesCouponGroupDetails", IsNullable:=False)> _
    Public Property SecuritiesCouponGroupInfo() As DF_DSRContentRecordGroupSecuritiesCouponGroupDetails()
        Get
            Return Me.securitiesCouponGroupInfoField
        End Get
        Set(ByVal value() As DF_DSRContentRecordGroupSecuritiesCouponGroupDetails)
            Me.securitiesCouponGroupInfoField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesGuaranteeGroupDetails", IsNullable:=False)> _
    Public Property SecuritiesGuaranteeGroupInfo() As DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails()
        Get
            Return Me.securitiesGuaranteeGroupInfoField
        End Get
        Set(ByVal value() As DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails)
            Me.securitiesGuaranteeGroupInfoField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("SecuritiesUnderlyingGroupDetails", IsNullable:=False)> _
    Public Property SecuritiesUnderlyingGroupInfo() As DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails()
        Get
            Return Me.securitiesUnderlyingGroupInfoField
        End Get
        Set(ByVal value() As DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails)
            Me.securitiesUnderlyingGroupInfoField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property ConvertibleBondFlag() As String
        Get
            Return Me.convertibleBondFlagField
        End Get
        Set(ByVal value As String)
            Me.convertibleBondFlagField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property StructuredBondFlag() As String
        Get
            Return Me.structuredBondFlagField
        End Get
        Set(ByVal value As String)
            Me.structuredBondFlagField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SecuritizationBondFlag() As String
        Get
            Return Me.securitizationBondFlagField
        End Get
        Set(ByVal value As String)
            Me.securitizationBondFlagField = value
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
Partial Public Class DF_DSRContentRecordGroupSecuritiesIdentificationGroupDetails
    
    Private securitiesCodeField As String
    
    Private securitiesIdentificationTypeField As String
    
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class DF_DSRContentRecordGroupSecuritiesCouponGroupDetails
    
    Private couponRateTypeField As String
    
    Private couponCurrencyIdField As String
    
    Private couponRateField As String
    
    Private couponRateMarginField As String
    
    Private lineNoField As String
    
    '''<remarks/>
    Public Property CouponRateType() As String
        Get
            Return Me.couponRateTypeField
        End Get
        Set(ByVal value As String)
            Me.couponRateTypeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CouponCurrencyId() As String
        Get
            Return Me.couponCurrencyIdField
        End Get
        Set(ByVal value As String)
            Me.couponCurrencyIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CouponRate() As String
        Get
            Return Me.couponRateField
        End Get
        Set(ByVal value As String)
            Me.couponRateField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CouponRateMargin() As String
        Get
            Return Me.couponRateMarginField
        End Get
        Set(ByVal value As String)
            Me.couponRateMarginField = value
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class DF_DSRContentRecordGroupSecuritiesGuaranteeGroupDetails
    
    Private guarantorNameField As String
    
    Private guarantorCountryIdField As String
    
    Private businessSectorOfGuarantorField As String
    
    Private guaranteeCurrencyIdField As String
    
    Private guaranteeAmountField As String
    
    Private lineNoField As String
    
    '''<remarks/>
    Public Property GuarantorName() As String
        Get
            Return Me.guarantorNameField
        End Get
        Set(ByVal value As String)
            Me.guarantorNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property GuarantorCountryId() As String
        Get
            Return Me.guarantorCountryIdField
        End Get
        Set(ByVal value As String)
            Me.guarantorCountryIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property BusinessSectorOfGuarantor() As String
        Get
            Return Me.businessSectorOfGuarantorField
        End Get
        Set(ByVal value As String)
            Me.businessSectorOfGuarantorField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property GuaranteeCurrencyId() As String
        Get
            Return Me.guaranteeCurrencyIdField
        End Get
        Set(ByVal value As String)
            Me.guaranteeCurrencyIdField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property GuaranteeAmount() As String
        Get
            Return Me.guaranteeAmountField
        End Get
        Set(ByVal value As String)
            Me.guaranteeAmountField = value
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

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class DF_DSRContentRecordGroupSecuritiesUnderlyingGroupDetails
    
    Private underlyingTypeField As String
    
    Private underlyingNameField As String
    
    Private underlyingOwnerNameField As String
    
    Private underlyingCountryIdField As String
    
    Private lineNoField As String
    
    '''<remarks/>
    Public Property UnderlyingType() As String
        Get
            Return Me.underlyingTypeField
        End Get
        Set(ByVal value As String)
            Me.underlyingTypeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property UnderlyingName() As String
        Get
            Return Me.underlyingNameField
        End Get
        Set(ByVal value As String)
            Me.underlyingNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property UnderlyingOwnerName() As String
        Get
            Return Me.underlyingOwnerNameField
        End Get
        Set(ByVal value As String)
            Me.underlyingOwnerNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property UnderlyingCountryId() As String
        Get
            Return Me.underlyingCountryIdField
        End Get
        Set(ByVal value As String)
            Me.underlyingCountryIdField = value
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
End Namespace
