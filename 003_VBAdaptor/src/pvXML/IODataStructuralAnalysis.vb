' Carries the IODataStructuralAnalysis block to and from XML through XmlSerializer.
' IODataStructuralAnalysisSAPara is the anonymous type of its SAPara child. The root mixes wrapped
' lists of RatScenOut, Note and RatScenAss items, single-level TyDec lists, and two-level TyDec
' grids whose rows and cells each get their own element name. Getters return the stored
' references, and elements missing from the input leave their properties at their defaults.
Imports System.Xml.Serialization

Namespace pvXML

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataStructuralAnalysis
    
    Private simSumField() As RatScenOut
    
    Private sAParaField As IODataStructuralAnalysisSAPara
    
    Private structureField() As Note
    
    Private assumptionsField() As RatScenAss
    
    ''' <summary>
    ''' The two-level fields are jagged arrays, so each row may hold a different number of values.
    ''' Code that reads TSAR, CDRRSDD, ONPSRDR or CRNSNERPB must check each row's length rather than
    ''' assume a rectangle.
    ''' </summary>
    Private tSARField()() As TyDec
    
    Private performingBalanceField() As TyDec
    
    Private cDRRSDDField()() As TyDec
    
    Private recoveriesField() As TyDec
    
    Private oNPSRDRField()() As TyDec
    
    Private cRNSNERPBField()() As TyDec
    
    ''' <summary>
    ''' Wrapped list with one RatScenOut element per item. Any Nothing item is skipped on write, so
    ''' an array of three with one Nothing reads back with two items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("RatScenOut", IsNullable:=false)>  _
    Public Property SimSum() As RatScenOut()
        Get
            Return Me.simSumField
        End Get
        Set
            Me.simSumField = value
        End Set
    End Property
    
    Public Property SAPara() As IODataStructuralAnalysisSAPara
        Get
            Return Me.sAParaField
        End Get
        Set
            Me.sAParaField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The brackets escape the VB keyword Structure. The XML element is plain Structure and
    ''' contains one Note element per item.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Note", IsNullable:=false)>  _
    Public Property [Structure]() As Note()
        Get
            Return Me.structureField
        End Get
        Set
            Me.structureField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("RatScenAss", IsNullable:=false)>  _
    Public Property Assumptions() As RatScenAss()
        Get
            Return Me.assumptionsField
        End Get
        Set
            Me.assumptionsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Outer items become row elements and inner items, at NestingLevel 1, become n elements. For
    ''' example, {{a, b}, {c}} is written as a TSAR element holding a row with n elements a and b,
    ''' then a row with n element c. CDRRSDD, ONPSRDR and CRNSNERPB use the same layout.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("n", IsNullable:=false, NestingLevel:=1)>  _
    Public Property TSAR() As TyDec()()
        Get
            Return Me.tSARField
        End Get
        Set
            Me.tSARField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Also uses row as its item name, but here each row holds one TyDec directly with no n child.
    ''' The same row name therefore carries a single value here but a list of n values in TSAR.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false)>  _
    Public Property PerformingBalance() As TyDec()
        Get
            Return Me.performingBalanceField
        End Get
        Set
            Me.performingBalanceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("n", IsNullable:=false, NestingLevel:=1)>  _
    Public Property CDRRSDD() As TyDec()()
        Get
            Return Me.cDRRSDDField
        End Get
        Set
            Me.cDRRSDDField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same one-value-per-row layout as PerformingBalance. Its length is not tied to
    ''' PerformingBalance or to the row count of any grid.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false)>  _
    Public Property Recoveries() As TyDec()
        Get
            Return Me.recoveriesField
        End Get
        Set
            Me.recoveriesField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("n", IsNullable:=false, NestingLevel:=1)>  _
    Public Property ONPSRDR() As TyDec()()
        Get
            Return Me.oNPSRDRField
        End Get
        Set
            Me.oNPSRDRField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("n", IsNullable:=false, NestingLevel:=1)>  _
    Public Property CRNSNERPB() As TyDec()()
        Get
            Return Me.cRNSNERPBField
        End Get
        Set
            Me.cRNSNERPBField = value
        End Set
    End Property
End Class

''' <summary>
''' Ten single TyDec values, each a direct child element of SAPara named after its property. Each is
''' read on its own, so any of them can be absent and left at its default while the rest load.
''' Readers should therefore test each value before using it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataStructuralAnalysisSAPara
    
    Private cureRateField As TyDec
    
    Private weightedAverageRecoveryLagField As TyDec
    
    Private totalRiskyAssetsField As TyDec
    
    Private defaultedAssetsPCMField As TyDec
    
    Private reserveFundField As TyDec
    
    Private sAWalField As TyDec
    
    Private wALMultiplierField As TyDec
    
    Private setOffLossField As TyDec
    
    Private comminglingLossField As TyDec
    
    Private totalBalanceField As TyDec
    
    Public Property CureRate() As TyDec
        Get
            Return Me.cureRateField
        End Get
        Set
            Me.cureRateField = value
        End Set
    End Property
    
    Public Property WeightedAverageRecoveryLag() As TyDec
        Get
            Return Me.weightedAverageRecoveryLagField
        End Get
        Set
            Me.weightedAverageRecoveryLagField = value
        End Set
    End Property
    
    Public Property TotalRiskyAssets() As TyDec
        Get
            Return Me.totalRiskyAssetsField
        End Get
        Set
            Me.totalRiskyAssetsField = value
        End Set
    End Property
    
    Public Property DefaultedAssetsPCM() As TyDec
        Get
            Return Me.defaultedAssetsPCMField
        End Get
        Set
            Me.defaultedAssetsPCMField = value
        End Set
    End Property
    
    Public Property ReserveFund() As TyDec
        Get
            Return Me.reserveFundField
        End Get
        Set
            Me.reserveFundField = value
        End Set
    End Property
    
    Public Property SAWal() As TyDec
        Get
            Return Me.sAWalField
        End Get
        Set
            Me.sAWalField = value
        End Set
    End Property
    
    Public Property WALMultiplier() As TyDec
        Get
            Return Me.wALMultiplierField
        End Get
        Set
            Me.wALMultiplierField = value
        End Set
    End Property
    
    Public Property SetOffLoss() As TyDec
        Get
            Return Me.setOffLossField
        End Get
        Set
            Me.setOffLossField = value
        End Set
    End Property
    
    Public Property ComminglingLoss() As TyDec
        Get
            Return Me.comminglingLossField
        End Get
        Set
            Me.comminglingLossField = value
        End Set
    End Property
    
    Public Property TotalBalance() As TyDec
        Get
            Return Me.totalBalanceField
        End Get
        Set
            Me.totalBalanceField = value
        End Set
    End Property
End Class
End Namespace
