' Holds one SMECltItem record as twelve child elements of TyStr, TyDec and TyDate values. Ain
' carries any number of these as repeated <SMECltItem> siblings with no wrapper element.
Imports System.ComponentModel
Imports System.Xml.Serialization

Imports VBAdaptor.pvXML

Namespace pvXML
 ''' <summary>
 ''' XmlRoot only matters when an SMECltItem is itself the document root; inside Ain, the element
 ''' name comes from Ain's XmlElement setting.
 ''' </summary>
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
 <DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
    Public Class SMECltItem
        ''' <summary>
        ''' The twelve fields back the twelve properties one for one, and the order of the
        ''' properties fixes the order of the child elements.
        ''' </summary>
        Private iDField As TyStr
        ''' <summary>
        ''' aID is stored per item, and nothing here compares it with the AID of the Ain that
        ''' contains the item.
        ''' </summary>
        Private aIDField As TyStr
        Private typeField As TyStr
        Private priorChrgField As TyDec
        Private locField As TyStr
        Private cntryField As TyStr
        Private valField As TyDec
        Private valDateField As TyDate
        Private mVDHCField As TyDec
        Private cltMultField As TyDec
        Private mrgtInscripField As TyDec
        Private mrgtMandateField As TyDec
        Public Property ID() As TyStr
            Get
                Return iDField
            End Get
            Set(ByVal value As TyStr)
                iDField = value
            End Set
        End Property
        ''' <summary>
        ''' This property is spelled aID, so its element is &lt;aID&gt;, while Ain and Aout use AID.
        ''' XML names are case-sensitive, so code reading one spelling will not pick up the other.
        ''' </summary>
        Public Property aID() As TyStr
            Get
                Return aIDField
            End Get
            Set(ByVal value As TyStr)
                aIDField = value
            End Set
        End Property
        ''' <summary>
        ''' A property named Type is allowed in Visual Basic, and its element is &lt;Type&gt;.
        ''' </summary>
        Public Property Type() As TyStr
            Get
                Return typeField
            End Get
            Set(ByVal value As TyStr)
                typeField = value
            End Set
        End Property
        Public Property PriorChrg() As TyDec
            Get
                Return priorChrgField
            End Get
            Set(ByVal value As TyDec)
                priorChrgField = value
            End Set
        End Property
        Public Property Loc() As TyStr
            Get
                Return locField
            End Get
            Set(ByVal value As TyStr)
                locField = value
            End Set
        End Property
        ''' <summary>
        ''' Cntry uses its own name instead of the Country used by Ain and Issuer, so its element is
        ''' &lt;Cntry&gt;.
        ''' </summary>
        Public Property Cntry() As TyStr
            Get
                Return cntryField
            End Get
            Set(ByVal value As TyStr)
                cntryField = value
            End Set
        End Property
        Public Property Val() As TyDec
            Get
                Return valField
            End Get
            Set(ByVal value As TyDec)
                valField = value
            End Set
        End Property
        Public Property ValDate() As TyDate
            Get
                Return valDateField
            End Get
            Set(ByVal value As TyDate)
                valDateField = value
            End Set
        End Property
        Public Property MVDHC() As TyDec
            Get
                Return mVDHCField
            End Get
            Set(ByVal value As TyDec)
                mVDHCField = value
            End Set
        End Property
        ''' <summary>
        ''' CltMult, MrgtInscrip, MrgtMandate and MVDHC are TyDec values stored as given, and this
        ''' class applies no bounds to them.
        ''' </summary>
        Public Property CltMult() As TyDec
            Get
                Return cltMultField
            End Get
            Set(ByVal value As TyDec)
                cltMultField = value
            End Set
        End Property
        Public Property MrgtInscrip() As TyDec
            Get
                Return mrgtInscripField
            End Get
            Set(ByVal value As TyDec)
                mrgtInscripField = value
            End Set
        End Property
        Public Property MrgtMandate() As TyDec
            Get
                Return mrgtMandateField
            End Get
            Set(ByVal value As TyDec)
                mrgtMandateField = value
            End Set
        End Property
    End Class

End Namespace
