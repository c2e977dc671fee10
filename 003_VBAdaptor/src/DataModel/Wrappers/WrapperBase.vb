' Defines the contract every workbook wrapper follows: the lifecycle, cache, XML and validation
' operations are left to derived classes. The base keeps the validity flag, the block, the block
' name and the original-data snapshot as protected fields that derived classes set, and exposes
' the flag and block read-only.
Imports VBAdaptor.DataModel.Locations
Namespace DataModel.Wrappers

    Public MustInherit Class WrapperBase

        ''' <summary>
        ''' Returns isValidWrapper_, which only derived classes assign. The criteria wrappers check
        ''' it before copying or clearing data.
        ''' </summary>
        Public ReadOnly Property IsValidWrapper() As Boolean
            Get
                Return Me.isValidWrapper_
            End Get
        End Property

        Public ReadOnly Property DataBlock() As Block
            Get
                Return Me.block_
            End Get
        End Property

        Public MustOverride Sub Initialise(ByRef xmlInput As pvXML.IOData)
        Public MustOverride Sub Refresh()
        ''' <summary>
        ''' This overload receives a block-shaped array, such as the one the criteria wrappers fill
        ''' in LoadData.
        ''' </summary>
        Public MustOverride Sub Refresh(ByVal _data As Object(,))
        Public MustOverride Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
        Public MustOverride Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
        Public MustOverride Sub WriteToSingleton()
        Public MustOverride Sub ReadFromSingleton()
        Public MustOverride Sub Clear()
        Public MustOverride Sub Reset()  ' Intended use: reset to original wkbk state
        Public MustOverride Sub Zero()  ' Zeros out the existing block
        Public MustOverride Sub Publish()
        Public MustOverride Sub FromCache()
        Public MustOverride Sub ToCache()
        Public MustOverride Function Validate() As pvUtilities.ValidationErrorReport
        Public MustOverride Function ValidateOutput() As pvUtilities.ValidationErrorReport

        Public MustOverride Function NumberAssets() As Integer
        Public MustOverride Sub ClearColours()
        Public MustOverride Sub HideRegion(ByVal _region As VBAdaptor.DataModel.Locations.HidableRegions, ByVal _hide As Boolean, ByVal _bycols As Boolean)

        Public Sub New()

        End Sub

        Protected block_ As Block

        Protected blockName_ As String
        ''' <summary>
        ''' The criteria wrappers fill this with a copy of the block in Initialise, and only when
        ''' the wrapper is valid.
        ''' </summary>
        Protected originalData_(,) As Object
        Protected isValidWrapper_ As Boolean

    End Class

End Namespace
