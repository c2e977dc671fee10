' Turns every workbook name listed for a sheet into a coordinate relative to the location the
' object was built from, and serves the data entry areas derived from those coordinates. The base
' constructor fills locs_ with one entry per resolvable name. Each derived constructor then runs,
' reads locs_ through GetShiftedCoord, and adds start/end pairs to shiftedLocs_, which Item and
' DataEntryAreas return. SheetName is called from inside the base constructor, before any derived
' fields are set, so the overrides return constants.
Imports System.Runtime.InteropServices
Imports VBAdaptor.PcmTypes
Namespace DataModel.Locations
    ''' <summary>
    ''' A sheet's data entry areas, looked up by start cell name.
    ''' </summary>
    Public Interface ILocations
        Default ReadOnly Property Item(name As String) As CoordinatePair
    End Interface

    Public MustInherit Class LocationsBase
        Implements ILocations
        Protected el_ As ExcelLocation
        Protected relativeTo_ As XlCoordinate
        ''' <summary>
        ''' Maps each name of this sheet that resolved without a COM error to its coordinate.
        ''' </summary>
        Protected locs_ As Dictionary(Of String, XlCoordinate)
        ''' <summary>
        ''' Only the derived constructors fill this, and each key is the name that heads an area.
        ''' </summary>
        Protected shiftedLocs_ As Dictionary(Of String, CoordinatePair)
        Protected hidableRegions_ As Dictionary(Of HidableRegions, CoordinatePair)

        Public MustOverride ReadOnly Property SheetName() As String

        Sub New(ByVal _el As ExcelLocation)
            Me.el_ = _el
            Me.relativeTo_ = pvUtilities.RangeToCoord(_el.Range)
            locs_ = New Dictionary(Of String, XlCoordinate)
            shiftedLocs_ = New Dictionary(Of String, CoordinatePair)
            hidableRegions_ = New Dictionary(Of HidableRegions, CoordinatePair)


            ' The result is keyed by sheet name. The lookup at the loop throws
            ' KeyNotFoundException when SheetName has no entry.
            Dim nargins As Dictionary(Of String, List(Of String)) = globalData.ValidationData.Instance.GetNamedRangesALL(InitialisedLocation.Workbook)

            With locs_
                For Each name As String In nargins(SheetName)
                    Try
                        Dim el As New ExcelLocation(InitialisedLocation.Workbook, name)
                        .Add(name, New XlCoordinate(pvUtilities.RangeToCoord(el.Range), RelativeTo))
                    Catch e As COMException
                        ' Only COM errors raised from get_Worksheet are reported, and any other
                        ' COM error leaves that name out of locs_ without notice. A repeated name
                        ' makes Add throw ArgumentException, which is not caught.
                        If e.TargetSite.Name = "get_Worksheet" Then
                            pvUtilities.ReportException(e)
                        End If
                    End Try
                Next
            End With
        End Sub

        Public ReadOnly Property InitialisedLocation() As ExcelLocation
            Get
                Return Me.el_
            End Get
        End Property

        Public Overridable Property RelativeTo() As XlCoordinate
            Get
                Return relativeTo_
            End Get
            Set(value As XlCoordinate)
                Me.relativeTo_ = value
            End Set
        End Property

        Public Function HidableRegion(_region As HidableRegions) As CoordinatePair
            Dim borders As CoordinatePair = Nothing
            hidableRegions_.TryGetValue(_region, borders)
            Return borders
        End Function


        Public ReadOnly Property DataEntryAreas() As Dictionary(Of String, CoordinatePair)
            Get
                Return shiftedLocs_
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As CoordinatePair Implements ILocations.Item
            Get
                Dim cp As CoordinatePair = Nothing

                ' An unknown name yields Nothing instead of an exception.
                shiftedLocs_.TryGetValue(name, cp)


                Return cp
            End Get
        End Property

        Public MustOverride ReadOnly Property FirstCell As XlCoordinate
        Public MustOverride ReadOnly Property LastCell As XlCoordinate
        Public MustOverride ReadOnly Property FirstCellName As String
        Public MustOverride ReadOnly Property RefCell() As XlCoordinate

    End Class
End Namespace
