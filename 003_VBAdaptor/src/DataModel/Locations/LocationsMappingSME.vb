' Registers twelve mapping-table columns of the SME Ptfl Mapping sheet, each keyed in shiftedLocs_
' by the name of its header cell. Every area starts at its header name shifted by 1 in the first
' offset and ends at the same name shifted by 50000. Each area therefore has a fixed extent of
' 50000 positions, however much of it holds data. LastCell is the only member here that goes back
' to the workbook after construction: it re-resolves MapFirstCell and MapLastColumn to find the
' far corner of the whole table.
Imports VBAdaptor.PcmTypes
Imports System.Runtime.InteropServices

Namespace DataModel.Locations
    Public Class LocationsMappingSME
        Inherits LocationsBase

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "SME Ptfl Mapping"
            End Get
        End Property


#Region "Mapping tables"
        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapFirstCell", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "MapFirstCell"
            End Get
        End Property


        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                ' Stays Nothing if any COM call below fails, and in that case the property returns
                ' Nothing.
                Dim cp As XlCoordinate = Nothing

                Try
                    ' Both names are resolved afresh from the workbook here rather than read from
                    ' locs_.
                    Dim el As New ExcelLocation(InitialisedLocation.Workbook, "MapFirstCell")
                    Dim lastColumn As New ExcelLocation(InitialisedLocation.Workbook, "MapLastColumn")

                    With el.Range
                        ' Range.Row and Range.Column are absolute 1-based sheet positions, so the
                        ' position of MapFirstCell is subtracted to get offsets from it. For example,
                        ' MapFirstCell at B3 and MapLastColumn at M1 give Offset(49998, 11), which
                        ' is row 50001, column M. An offset past the sheet edge raises a COM error.
                        cp = New XlCoordinate(pvUtilities.RangeToCoord(.Offset(50000 + lastColumn.Range.Row - .Row, lastColumn.Range.Column - .Column)), RelativeTo)
                    End With
                Catch e As COMException
                    ' Only failures raised from get_Range are reported, and any other COM error
                    ' returns Nothing without notice.
                    If e.TargetSite.Name = "get_Range" Then
                        pvUtilities.ReportException(e)
                    End If
                End Try

                Return cp
            End Get
        End Property

        ''' <summary>
        ''' Unlike FirstCell, this is shifted by 1 in the first offset, which matches the start of
        ''' each mapping area.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapFirstCell", 1, 0)
            End Get
        End Property
        ''' <summary>
        ''' Every mapping start reads its header name shifted by (1, 0), so the header cell itself
        ''' is left out of the area.
        ''' </summary>
        Protected Overridable ReadOnly Property IndustryIn() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapIndustryIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property IndustryFitch() As PcmTypes.XlCoordinate
            Get
                ' Each Fitch-named property reads the matching Gallemex name, and the constructor
                ' keys its area under that Gallemex name.
                Return pvUtilities.GetShiftedCoord(locs_, "MapIndustryGallemex", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property CltTypeIN() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapCltTypeIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property CltTypeFitch() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapCltTypeGallemex", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property BankIRIN() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapBankIRIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property BankIRPD() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapBankIRPD", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property AmoMethodIN() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapAmoMethodIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property AmoMethodFitch() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapAmoMethodGallemex", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property PayFrequIN() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapPayFrequIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property PayFrequFitch() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapPayFrequGallemex", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property SMEIRBasisIN() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapSMEIRBasisIN", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property SMEIRBasisFitch() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "MapSMEIRBasisGallemex", 1, 0)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Must run after MyBase.New has filled locs_. The start of each pair comes from the
        ''' properties above, but the end is computed inline from the same name with a shift of
        ''' 50000.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            With Me.shiftedLocs_
                ' Example: a header name resolved at first offset 2 gives an area from 3 to 50002
                ' in that offset, which is 50000 positions, with the second offset unchanged.
                .Add("MapIndustryIN", New CoordinatePair(Me.IndustryIn, pvUtilities.GetShiftedCoord(locs_, "MapIndustryIN", 50000, 0)))
                .Add("MapIndustryGallemex", New CoordinatePair(Me.IndustryFitch, pvUtilities.GetShiftedCoord(locs_, "MapIndustryGallemex", 50000, 0)))
                .Add("MapCltTypeIN", New CoordinatePair(Me.CltTypeIN, pvUtilities.GetShiftedCoord(locs_, "MapCltTypeIN", 50000, 0)))
                .Add("MapCltTypeGallemex", New CoordinatePair(Me.CltTypeFitch, pvUtilities.GetShiftedCoord(locs_, "MapCltTypeGallemex", 50000, 0)))
                .Add("MapBankIRIN", New CoordinatePair(Me.BankIRIN, pvUtilities.GetShiftedCoord(locs_, "MapBankIRIN", 50000, 0)))
                .Add("MapBankIRPD", New CoordinatePair(Me.BankIRPD, pvUtilities.GetShiftedCoord(locs_, "MapBankIRPD", 50000, 0)))
                .Add("MapAmoMethodIN", New CoordinatePair(Me.AmoMethodIN, pvUtilities.GetShiftedCoord(locs_, "MapAmoMethodIN", 50000, 0)))
                .Add("MapAmoMethodGallemex", New CoordinatePair(Me.AmoMethodFitch, pvUtilities.GetShiftedCoord(locs_, "MapAmoMethodGallemex", 50000, 0)))
                .Add("MapPayFrequIN", New CoordinatePair(Me.PayFrequIN, pvUtilities.GetShiftedCoord(locs_, "MapPayFrequIN", 50000, 0)))
                .Add("MapPayFrequGallemex", New CoordinatePair(Me.PayFrequFitch, pvUtilities.GetShiftedCoord(locs_, "MapPayFrequGallemex", 50000, 0)))
                .Add("MapSMEIRBasisIN", New CoordinatePair(Me.SMEIRBasisIN, pvUtilities.GetShiftedCoord(locs_, "MapSMEIRBasisIN", 50000, 0)))
                ' Twelve keys in all, and Add throws ArgumentException on a repeat.
                .Add("MapSMEIRBasisGallemex", New CoordinatePair(Me.SMEIRBasisFitch, pvUtilities.GetShiftedCoord(locs_, "MapSMEIRBasisGallemex", 50000, 0)))
            End With
        End Sub
    End Class
End Namespace
