' Holds a RatScenOut record as five attributes on one <RatScenOut> element: four Decimals and the
' String Rat.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
 <DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
 <XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class RatScenOut
        ''' <summary>
        ''' The Decimal fields carry no DefaultValue or Specified flag, so CI, RDR, RLR and RRR are
        ''' always written, and a missing attribute reads back as 0.
        ''' </summary>
        Private ciField As Decimal
        Private rDRField As Decimal
        Private rLRField As Decimal
        Private rRRField As Decimal
        Private ratField As String
        ''' <summary>
        ''' Attribute names are the property names exactly as cased here, such as CI, and readers
        ''' must match them exactly.
        ''' </summary>
        <XmlAttribute()> _
        Public Property CI() As Decimal
            Get
                Return ciField
            End Get
            Set(ByVal value As Decimal)
                ciField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property RDR() As Decimal
            Get
                Return rDRField
            End Get
            Set(ByVal value As Decimal)
                rDRField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property RLR() As Decimal
            Get
                Return rLRField
            End Get
            Set(ByVal value As Decimal)
                rLRField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property RRR() As Decimal
            Get
                Return rRRField
            End Get
            Set(ByVal value As Decimal)
                rRRField = value
            End Set
        End Property
        ''' <summary>
        ''' Rat is left out when Nothing and stays Nothing when absent on read.
        ''' </summary>
        <XmlAttribute()> _
        Public Property Rat() As String
            Get
                Return ratField
            End Get
            Set(ByVal value As String)
                ratField = value
            End Set
        End Property
    End Class

End Namespace
