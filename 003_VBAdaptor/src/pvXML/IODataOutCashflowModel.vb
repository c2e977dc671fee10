' Maps the IODataOutCashflowModel block to and from XML through XmlSerializer. The root class
' holds the CFI_ and CFIn_ groups, and every other class here is the anonymous type of one element
' below it, named by joining the owning class name with that element's name. CFIn_ lists are
' always SISPair items inside a wrapper element, while the CFI_ lists inside the nested classes
' are bare repeated elements. Getters hand back the stored array or object reference, so editing
' an array after assigning it changes what is written. Arrays and nested objects missing from the
' input stay Nothing, and ones left Nothing are omitted on write.
Imports System.Xml.Serialization

Namespace pvXML
''' <summary>
''' Root of the block. Because AnonymousType is set, XmlSerializer gives this class no schema type
''' name of its own, so the XML is matched only through the element that holds it and the property
''' names below. DebuggerStepThrough makes the debugger step over every accessor in these classes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModel
    
    Private cFI_ParaField As IODataOutCashflowModelCFI_Para
    
    Private cFIn_CureRateTieringField As IODataOutCashflowModelCFIn_CureRateTiering
    
    Private cFIn_RecoveryVectorField As IODataOutCashflowModelCFIn_RecoveryVector
    
    Private cFIn_DefaultTimingVectorField As IODataOutCashflowModelCFIn_DefaultTimingVector
    
    Private cFIn_PrepaymentsHighField() As SISPair
    
    Private cFI_PrepaymentsHighLowField() As IODataOutCashflowModelCFI_PrepaymentsHighLow
    
    Private cFI_DefaultTimingVectorField() As IODataOutCashflowModelCFI_DTVStress
    
    Private cFI_RecoveryVectorField As IODataOutCashflowModelCFI_RecoveryVector
    
    Private cFI_CureRateTieringField As IODataOutCashflowModelCFI_CureRateTiering
    
    Private cFI_RDRWARFField() As IIDItem
    
    Private cFI_RRRWARRField() As IIDItem
    
    Public Property CFI_Para() As IODataOutCashflowModelCFI_Para
        Get
            Return Me.cFI_ParaField
        End Get
        Set
            Me.cFI_ParaField = value
        End Set
    End Property
    
    Public Property CFIn_CureRateTiering() As IODataOutCashflowModelCFIn_CureRateTiering
        Get
            Return Me.cFIn_CureRateTieringField
        End Get
        Set
            Me.cFIn_CureRateTieringField = value
        End Set
    End Property
    
    Public Property CFIn_RecoveryVector() As IODataOutCashflowModelCFIn_RecoveryVector
        Get
            Return Me.cFIn_RecoveryVectorField
        End Get
        Set
            Me.cFIn_RecoveryVectorField = value
        End Set
    End Property
    
    Public Property CFIn_DefaultTimingVector() As IODataOutCashflowModelCFIn_DefaultTimingVector
        Get
            Return Me.cFIn_DefaultTimingVectorField
        End Get
        Set
            Me.cFIn_DefaultTimingVectorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Wrapped list: written as a CFIn_PrepaymentsHigh element holding one SISPair element per
    ''' item. Any Nothing item is dropped on write, so indexes can shift after a round trip; for
    ''' example, {a, Nothing, b} comes back as {a, b}.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_PrepaymentsHigh() As SISPair()
        Get
            Return Me.cFIn_PrepaymentsHighField
        End Get
        Set
            Me.cFIn_PrepaymentsHighField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Unwrapped list: each item is its own CFI_PrepaymentsHighLow element placed directly inside
    ''' the root element, so three items produce three sibling elements and there is no enclosing
    ''' list element to test for.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CFI_PrepaymentsHighLow")>  _
    Public Property CFI_PrepaymentsHighLow() As IODataOutCashflowModelCFI_PrepaymentsHighLow()
        Get
            Return Me.cFI_PrepaymentsHighLowField
        End Get
        Set
            Me.cFI_PrepaymentsHighLowField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The wrapper element keeps the property name CFI_DefaultTimingVector, but each item inside it
    ''' is named CFI_DTVStress by this attribute. Renaming either the property or the attribute
    ''' string changes which XML is accepted.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CFI_DTVStress", IsNullable:=false)>  _
    Public Property CFI_DefaultTimingVector() As IODataOutCashflowModelCFI_DTVStress()
        Get
            Return Me.cFI_DefaultTimingVectorField
        End Get
        Set
            Me.cFI_DefaultTimingVectorField = value
        End Set
    End Property
    
    Public Property CFI_RecoveryVector() As IODataOutCashflowModelCFI_RecoveryVector
        Get
            Return Me.cFI_RecoveryVectorField
        End Get
        Set
            Me.cFI_RecoveryVectorField = value
        End Set
    End Property
    
    Public Property CFI_CureRateTiering() As IODataOutCashflowModelCFI_CureRateTiering
        Get
            Return Me.cFI_CureRateTieringField
        End Get
        Set
            Me.cFI_CureRateTieringField = value
        End Set
    End Property
    
    ''' <summary>
    ''' CFI_RDRWARF and CFI_RRRWARR both use IIDItem as the item element name. Only their wrapper
    ''' elements, which come from the property names, tell the two lists apart.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("IIDItem", IsNullable:=false)>  _
    Public Property CFI_RDRWARF() As IIDItem()
        Get
            Return Me.cFI_RDRWARFField
        End Get
        Set
            Me.cFI_RDRWARFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("IIDItem", IsNullable:=false)>  _
    Public Property CFI_RRRWARR() As IIDItem()
        Get
            Return Me.cFI_RRRWARRField
        End Get
        Set
            Me.cFI_RRRWARRField = value
        End Set
    End Property
End Class

''' <summary>
''' Parameter group under CFI_Para: four nested groups, each with its own anonymous class, plus two
''' single TyDec values. A one-value group still adds its own element level, so the cure rate sits
''' at CFI_Para/CFI_CuredRDRMult/CFI_CureRate.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_Para
    
    Private cFI_CuredRDRMultField As IODataOutCashflowModelCFI_ParaCFI_CuredRDRMult
    
    Private cFI_RecoveryField As IODataOutCashflowModelCFI_ParaCFI_Recovery
    
    Private cFI_DefaultTimingField As IODataOutCashflowModelCFI_ParaCFI_DefaultTiming
    
    Private cFI_CPRAssumptionsField As IODataOutCashflowModelCFI_ParaCFI_CPRAssumptions
    
    ''' <summary>
    ''' Both WACCompression values are direct child elements of CFI_Para, with no group element of
    ''' their own, unlike the four values above.
    ''' </summary>
    Private wACCompressionPrepaymentField As TyDec
    
    Private wACCompressionDefaultsField As TyDec
    
    Public Property CFI_CuredRDRMult() As IODataOutCashflowModelCFI_ParaCFI_CuredRDRMult
        Get
            Return Me.cFI_CuredRDRMultField
        End Get
        Set
            Me.cFI_CuredRDRMultField = value
        End Set
    End Property
    
    Public Property CFI_Recovery() As IODataOutCashflowModelCFI_ParaCFI_Recovery
        Get
            Return Me.cFI_RecoveryField
        End Get
        Set
            Me.cFI_RecoveryField = value
        End Set
    End Property
    
    Public Property CFI_DefaultTiming() As IODataOutCashflowModelCFI_ParaCFI_DefaultTiming
        Get
            Return Me.cFI_DefaultTimingField
        End Get
        Set
            Me.cFI_DefaultTimingField = value
        End Set
    End Property
    
    Public Property CFI_CPRAssumptions() As IODataOutCashflowModelCFI_ParaCFI_CPRAssumptions
        Get
            Return Me.cFI_CPRAssumptionsField
        End Get
        Set
            Me.cFI_CPRAssumptionsField = value
        End Set
    End Property
    
    Public Property WACCompressionPrepayment() As TyDec
        Get
            Return Me.wACCompressionPrepaymentField
        End Get
        Set
            Me.wACCompressionPrepaymentField = value
        End Set
    End Property
    
    Public Property WACCompressionDefaults() As TyDec
        Get
            Return Me.wACCompressionDefaultsField
        End Get
        Set
            Me.wACCompressionDefaultsField = value
        End Set
    End Property
End Class

''' <summary>
''' Its one property gives CFI_CureRate its enclosing CFI_CuredRDRMult element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_ParaCFI_CuredRDRMult
    
    Private cFI_CureRateField As TyDec
    
    Public Property CFI_CureRate() As TyDec
        Get
            Return Me.cFI_CureRateField
        End Get
        Set
            Me.cFI_CureRateField = value
        End Set
    End Property
End Class

''' <summary>
''' Gives CFI_Time_To_Recovery its enclosing CFI_Recovery element, in the same one-value pattern as
''' CFI_CuredRDRMult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_ParaCFI_Recovery
    
    Private cFI_Time_To_RecoveryField As TyDec
    
    Public Property CFI_Time_To_Recovery() As TyDec
        Get
            Return Me.cFI_Time_To_RecoveryField
        End Get
        Set
            Me.cFI_Time_To_RecoveryField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds the two CFI_YearOneHC stress values side by side. Each is read from its own element, so
''' either one can be present without the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_ParaCFI_DefaultTiming
    
    Private cFI_YearOneHC_Stress1Field As TyDec
    
    Private cFI_YearOneHC_Stress2Field As TyDec
    
    Public Property CFI_YearOneHC_Stress1() As TyDec
        Get
            Return Me.cFI_YearOneHC_Stress1Field
        End Get
        Set
            Me.cFI_YearOneHC_Stress1Field = value
        End Set
    End Property
    
    Public Property CFI_YearOneHC_Stress2() As TyDec
        Get
            Return Me.cFI_YearOneHC_Stress2Field
        End Get
        Set
            Me.cFI_YearOneHC_Stress2Field = value
        End Set
    End Property
End Class

''' <summary>
''' Holds CFI_Base_Case and CFI_Stressed_Case as sibling elements under CFI_CPRAssumptions. Each is
''' read independently of the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_ParaCFI_CPRAssumptions
    
    Private cFI_Base_CaseField As TyDec
    
    Private cFI_Stressed_CaseField As TyDec
    
    Public Property CFI_Base_Case() As TyDec
        Get
            Return Me.cFI_Base_CaseField
        End Get
        Set
            Me.cFI_Base_CaseField = value
        End Set
    End Property
    
    Public Property CFI_Stressed_Case() As TyDec
        Get
            Return Me.cFI_Stressed_CaseField
        End Get
        Set
            Me.cFI_Stressed_CaseField = value
        End Set
    End Property
End Class

''' <summary>
''' Four SISPair lists, each inside its own wrapper element. Nothing in the serializer makes them
''' share a length. IODataOutCashflowModelCFI_CureRateTiering carries lists with the same four names
''' after the CFI_ prefix, but as bare TyDec elements, so data cannot move between the two classes
''' without converting item types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFIn_CureRateTiering
    
    Private cFIn_InputRDRField() As SISPair
    
    Private cFIn_InputRRRField() As SISPair
    
    Private cFIn_CRTiersField() As SISPair
    
    Private cFIn_CuredRDRField() As SISPair
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_InputRDR() As SISPair()
        Get
            Return Me.cFIn_InputRDRField
        End Get
        Set
            Me.cFIn_InputRDRField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_InputRRR() As SISPair()
        Get
            Return Me.cFIn_InputRRRField
        End Get
        Set
            Me.cFIn_InputRRRField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_CRTiers() As SISPair()
        Get
            Return Me.cFIn_CRTiersField
        End Get
        Set
            Me.cFIn_CRTiersField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_CuredRDR() As SISPair()
        Get
            Return Me.cFIn_CuredRDRField
        End Get
        Set
            Me.cFIn_CuredRDRField = value
        End Set
    End Property
End Class

''' <summary>
''' CFIn_Time and CFIn_WARR are separate wrapped SISPair lists. The serializer keeps no link between
''' them, so any pairing by index is up to the code that reads them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFIn_RecoveryVector
    
    Private cFIn_TimeField() As SISPair
    
    Private cFIn_WARRField() As SISPair
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_Time() As SISPair()
        Get
            Return Me.cFIn_TimeField
        End Get
        Set
            Me.cFIn_TimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_WARR() As SISPair()
        Get
            Return Me.cFIn_WARRField
        End Get
        Set
            Me.cFIn_WARRField = value
        End Set
    End Property
End Class

''' <summary>
''' Three wrapped SISPair lists, each read into its own array. If one wrapper is absent, that
''' property stays Nothing while the others still load.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFIn_DefaultTimingVector
    
    Private cFIn_DTVStressField() As SISPair
    
    Private cFIn_DTVStress1Field() As SISPair
    
    Private cFIn_DTVStress2Field() As SISPair
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_DTVStress() As SISPair()
        Get
            Return Me.cFIn_DTVStressField
        End Get
        Set
            Me.cFIn_DTVStressField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_DTVStress1() As SISPair()
        Get
            Return Me.cFIn_DTVStress1Field
        End Get
        Set
            Me.cFIn_DTVStress1Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CFIn_DTVStress2() As SISPair()
        Get
            Return Me.cFIn_DTVStress2Field
        End Get
        Set
            Me.cFIn_DTVStress2Field = value
        End Set
    End Property
End Class

''' <summary>
''' One item of the unwrapped CFI_PrepaymentsHighLow list. Its two lists are unwrapped too, so an
''' item with two high values and one low value is written as two CFI_PrepaymentsHigh elements and
''' one CFI_PrepaymentsLow element, all direct children of the item.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_PrepaymentsHighLow
    
    Private cFI_PrepaymentsHighField() As TyDec
    
    Private cFI_PrepaymentsLowField() As TyDec
    
    ''' <summary>
    ''' Deserialization gathers every CFI_PrepaymentsHigh child of this item into the array, so its
    ''' length equals the number of such elements found.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CFI_PrepaymentsHigh")>  _
    Public Property CFI_PrepaymentsHigh() As TyDec()
        Get
            Return Me.cFI_PrepaymentsHighField
        End Get
        Set
            Me.cFI_PrepaymentsHighField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_PrepaymentsLow")>  _
    Public Property CFI_PrepaymentsLow() As TyDec()
        Get
            Return Me.cFI_PrepaymentsLowField
        End Get
        Set
            Me.cFI_PrepaymentsLowField = value
        End Set
    End Property
End Class

''' <summary>
''' Item type of the CFI_DefaultTimingVector list, written under the name CFI_DTVStress. CFI_Months
''' and CFI_PrctOfDefaults are separate unwrapped lists whose lengths are never compared, so a list
''' of 12 months with 11 percentages loads as is.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_DTVStress
    
    Private cFI_MonthsField() As TyDec
    
    Private cFI_PrctOfDefaultsField() As TyDec
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_Months")>  _
    Public Property CFI_Months() As TyDec()
        Get
            Return Me.cFI_MonthsField
        End Get
        Set
            Me.cFI_MonthsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_PrctOfDefaults")>  _
    Public Property CFI_PrctOfDefaults() As TyDec()
        Get
            Return Me.cFI_PrctOfDefaultsField
        End Get
        Set
            Me.cFI_PrctOfDefaultsField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds repeated CFI_Time elements and repeated CFI_WARR values, both unwrapped and placed
''' directly inside CFI_RecoveryVector. The two arrays are filled independently of each other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_RecoveryVector
    
    Private cFI_TimeField() As IODataOutCashflowModelCFI_RecoveryVectorCFI_Time
    
    Private cFI_WARRField() As TyDec
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_Time")>  _
    Public Property CFI_Time() As IODataOutCashflowModelCFI_RecoveryVectorCFI_Time()
        Get
            Return Me.cFI_TimeField
        End Get
        Set
            Me.cFI_TimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_WARR")>  _
    Public Property CFI_WARR() As TyDec()
        Get
            Return Me.cFI_WARRField
        End Get
        Set
            Me.cFI_WARRField = value
        End Set
    End Property
End Class

''' <summary>
''' Each CFI_Time item has its own child list that is also named CFI_RecoveryVector, so the path
''' reads CFI_RecoveryVector/CFI_Time/CFI_RecoveryVector. The inner name refers to this TyDec list,
''' not to the enclosing class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_RecoveryVectorCFI_Time
    
    Private cFI_RecoveryVectorField() As TyDec
    
    Private cFI_RecoveryLagField() As TyDec
    
    ''' <summary>
    ''' CFI_RecoveryLag and CFI_ForRecoveryLag are distinct element names, and each array collects
    ''' only the elements that match its own name exactly.
    ''' </summary>
    Private cFI_ForRecoveryLagField() As TyDec
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_RecoveryVector")>  _
    Public Property CFI_RecoveryVector() As TyDec()
        Get
            Return Me.cFI_RecoveryVectorField
        End Get
        Set
            Me.cFI_RecoveryVectorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_RecoveryLag")>  _
    Public Property CFI_RecoveryLag() As TyDec()
        Get
            Return Me.cFI_RecoveryLagField
        End Get
        Set
            Me.cFI_RecoveryLagField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_ForRecoveryLag")>  _
    Public Property CFI_ForRecoveryLag() As TyDec()
        Get
            Return Me.cFI_ForRecoveryLagField
        End Get
        Set
            Me.cFI_ForRecoveryLagField = value
        End Set
    End Property
End Class

''' <summary>
''' Same four list names as CFIn_CureRateTiering, but each list here is made of bare repeated TyDec
''' elements rather than SISPair items in a wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutCashflowModelCFI_CureRateTiering
    
    Private cFI_InputRDRField() As TyDec
    
    Private cFI_InputRRRField() As TyDec
    
    Private cFI_CRTiersField() As TyDec
    
    Private cFI_CuredRDRField() As TyDec
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_InputRDR")>  _
    Public Property CFI_InputRDR() As TyDec()
        Get
            Return Me.cFI_InputRDRField
        End Get
        Set
            Me.cFI_InputRDRField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_InputRRR")>  _
    Public Property CFI_InputRRR() As TyDec()
        Get
            Return Me.cFI_InputRRRField
        End Get
        Set
            Me.cFI_InputRRRField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_CRTiers")>  _
    Public Property CFI_CRTiers() As TyDec()
        Get
            Return Me.cFI_CRTiersField
        End Get
        Set
            Me.cFI_CRTiersField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CFI_CuredRDR")>  _
    Public Property CFI_CuredRDR() As TyDec()
        Get
            Return Me.cFI_CuredRDRField
        End Get
        Set
            Me.cFI_CuredRDRField = value
        End Set
    End Property
End Class
End Namespace
