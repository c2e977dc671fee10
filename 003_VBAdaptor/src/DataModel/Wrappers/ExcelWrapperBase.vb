' Wraps a named rectangular region of an Excel worksheet as an in-memory 2-D array that subclasses
' read, edit and write back. Block holds the array, its zero-based sheet position and named inner
' areas whose corners are indexes into the array. ExcelWrapperBase finds the region's first cell
' by a workbook name when it is built; Refresh then reads the cells, or copies a supplied array,
' into a new Block and registers the data-entry areas from coords_. Typed getters pull single
' cells out by area name, Publish writes the whole array back while sheet protection is lifted,
' and ConvertAssetToAin maps a portfolio asset record to an Ain. coords_ is never assigned here,
' so a subclass has to set it before Refresh, and Refresh must run before the getters, Publish or
' NumberAssets, since they all read block_.
Imports Microsoft.Office.Interop

Namespace DataModel.Wrappers

Public Class Block
    '************************************************************************************
    '* This class represents a datablock
    '************************************************************************************
    Protected description_ As String
    Protected sheetname_ As String
    ''' <summary>
    ''' Named sub-areas of data_, keyed by name; each pair's corners are inclusive row and column
    ''' indexes into data_, not sheet positions.
    ''' </summary>
    Protected innerCoords_ As Dictionary(Of String, PcmTypes.CoordinatePair)
    ''' <summary>
    ''' Zero-based sheet row and column of data_(0,0); the ExcelLocation constructors subtract 1
    ''' from Excel's one-based Range.Row and Range.Column.
    ''' </summary>
    Protected start_ As PcmTypes.XlCoordinate
    Protected data_(,) As Object

    Public Sub New(_start As PcmTypes.XlCoordinate, _data(,) As Object)
        start_ = _start
        data_ = _data
        innerCoords_ = New Dictionary(Of String, PcmTypes.CoordinatePair)
        Description = ""
    End Sub

    Public Sub New(_start As PcmTypes.XlCoordinate, _data(,) As Object, _descrip As String)
        start_ = _start
        data_ = _data
        innerCoords_ = New Dictionary(Of String, PcmTypes.CoordinatePair)
        Description = _descrip
    End Sub

    Public Sub New(_start As DataModel.Locations.ExcelLocation, _data(,) As Object)
        ' Converts the location's one-based cell to zero-based, so cell C5 (row 5, column 3)
        ' becomes (4, 2).
        Me.New(New PcmTypes.XlCoordinate(_start.Range.Row - 1, _start.Range.Column - 1), _data)
    End Sub

    Public Sub New(_start As DataModel.Locations.ExcelLocation, _data(,) As Object, _descrip As String)
        Me.New(New PcmTypes.XlCoordinate(_start.Range.Row - 1, _start.Range.Column - 1), _data, _descrip)
    End Sub

    Public Property StartPt() As PcmTypes.XlCoordinate
        Get
            Return start_
        End Get
        Set(newVal As PcmTypes.XlCoordinate)
            start_ = newVal
        End Set
    End Property

    Public ReadOnly Property EndPt() As PcmTypes.XlCoordinate
        Get
            ' Exclusive end, one past the last row and column: a 10x4 array starting at (4,2) ends
            ' at (14,6).
            Return New PcmTypes.XlCoordinate(StartPt.Row + data_.GetLength(0), StartPt.Col + data_.GetLength(1))
        End Get
    End Property

    Public ReadOnly Property Size() As PcmTypes.XlCoordinate
        Get
            ' Always equals data_'s dimensions, since EndPt adds them to StartPt.
            Return New PcmTypes.XlCoordinate(EndPt.Row - StartPt.Row, EndPt.Col - StartPt.Col)
        End Get
    End Property

    Public ReadOnly Property NumberInnerBlocks() As Integer
        Get
            Return innerCoords_.Count
        End Get
    End Property

    Public Property Description() As String
        Get
            Return description_
        End Get
        Set(value As String)
            description_ = value
        End Set
    End Property

    Public ReadOnly Property AllData() As Object(,)
        Get
            Return data_
        End Get
    End Property

    ''' <summary>
    ''' Default property, so block(coord) = value writes a cell; a coordinate that fails
    ''' CheckCoordinate is ignored without error.
    ''' </summary>
    Default Public WriteOnly Property WriteTo(coord As PcmTypes.XlCoordinate) As Object
        Set(newVal As Object)
            If CheckCoordinate(coord) Then
                data_(coord.Row, coord.Col) = newVal
            End If
        End Set
    End Property

    Public Function CheckCoordinate(coord As PcmTypes.XlCoordinate) As Boolean
        ' Tests array indexes against Size: with Size (10,4) the cell (9,3) passes and (10,0)
        ' fails.
        Return coord.Row < Size.Row AndAlso coord.Col < Size.Col
    End Function

    Public Function CheckSizes(ByVal coords As PcmTypes.CoordinatePair) As Boolean
        ' The area's bottom-right, as an index into data_, must fit within Size.
        Return coords.BottomRight.Row < Size.Row AndAlso coords.BottomRight.Col < Size.Col
    End Function

    ''' <summary>
    ''' Registers the area under _key, replacing any area already there; an empty key or an area
    ''' that does not fit is dropped silently, so InnerCoordinates later returns Nothing for it.
    ''' </summary>
    Public Sub Add(ByVal _coords As PcmTypes.CoordinatePair, ByVal _key As String)
        If _key <> "" AndAlso CheckSizes(_coords) Then
            innerCoords_(_key) = _coords
        End If
    End Sub

    Public Sub Remove(ByVal _key As String)
        If _key <> "" AndAlso innerCoords_.ContainsKey(_key) Then
            innerCoords_.Remove(_key)
        End If
    End Sub

    ''' <summary>
    ''' Sets every cell of the named area to Nothing, corners inclusive; the registration stays, so
    ''' the area can be refilled. An unknown or empty key does nothing.
    ''' </summary>
    Public Sub ClearInnerData(ByVal _key As String)
        If _key <> "" AndAlso innerCoords_.ContainsKey(_key) Then
            Dim coord As PcmTypes.CoordinatePair = innerCoords_(_key)
            For i As Integer = coord.TopLeft.Row To coord.BottomRight.Row
                For j As Integer = coord.TopLeft.Col To coord.BottomRight.Col
                    data_(i, j) = Nothing
                Next
            Next
        End If
    End Sub

    Public Sub ClearAllData()
        ' ClearInnerData changes only array cells and never adds or removes keys, so this
        ' enumeration of Keys is not invalidated.
        For Each key As String In innerCoords_.Keys
            ClearInnerData(key)
        Next
    End Sub

    ''' <summary>
    ''' Keeps rows 0 to lastRow (lastRow + 1 rows) and all columns. Array.Copy treats both 2-D
    ''' arrays as flat row-major sequences, which works because the column count is unchanged: with
    ''' 4 columns and lastRow 2, the first 12 elements are the first 3 rows. lastRow must be below
    ''' the current row count, or the copy throws.
    ''' </summary>
    Public Sub TrimData(ByVal lastRow As Integer)
        Dim data(lastRow, data_.GetLength(1) - 1) As Object
        Array.Copy(data_, data, data.Length)
        data_ = data
    End Sub

    Public ReadOnly Property InnerCoordinates(key As String) As PcmTypes.CoordinatePair
        Get
            ' An unknown key yields Nothing, which callers such as CopyInnerTo test for.
            Dim rv As PcmTypes.CoordinatePair = Nothing
            innerCoords_.TryGetValue(key, rv)
            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Copies this block's named area into the destination block's area of the same name, starting
    ''' at that area's top-left. The destination must have that name registered, because its TopLeft
    ''' is read unchecked. For example, source rows 2..3 and cols 1..2 with destination top-left
    ''' (5,0) write cells (5,0), (5,1), (6,0) and (6,1); cells outside the destination's size are
    ''' skipped by WriteTo.
    ''' </summary>
    Public Sub CopyInnerTo(innerName As String, ByRef block As Block)
        Dim coords As PcmTypes.CoordinatePair = InnerCoordinates(innerName)
        ' CheckSizes compares the source area's bottom-right corner with the destination's whole
        ' size, not with the destination area.
        If coords IsNot Nothing AndAlso block.CheckSizes(coords) Then
            Dim destPt As PcmTypes.XlCoordinate = block.InnerCoordinates(innerName).TopLeft
            Dim startCol As Integer = destPt.Col
            Dim row As Integer = destPt.Row
            For r As Integer = coords.TopLeft.Row To coords.BottomRight.Row
                Dim col As Integer = startCol
                For c As Integer = coords.TopLeft.Col To coords.BottomRight.Col
                    block.WriteTo(New PcmTypes.XlCoordinate(row, col)) = Me.AllData(r, c)
                    col += 1
                Next
                row += 1
            Next
        End If
    End Sub

End Class

Partial Public MustInherit Class ExcelWrapperBase
    Inherits WrapperBase

    Protected coords_ As DataModel.Locations.LocationsBase
    Protected topLeft_ As DataModel.Locations.ExcelLocation

    ''' <summary>
    ''' Valid only when the workbook defines firstCellName; otherwise topLeft_ stays Nothing and
    ''' every method gated on IsValidWrapper does nothing.
    ''' </summary>
    Protected Sub New(ByRef wkbk As Excel.Workbook, ByVal firstCellName As String)
        If pvUtilities.WorkbookContainsName(wkbk, firstCellName) Then
            isValidWrapper_ = True
            topLeft_ = New DataModel.Locations.ExcelLocation(wkbk, firstCellName)
        Else
            isValidWrapper_ = False
        End If
    End Sub

    Public Overrides Sub Publish()
        If IsValidWrapper Then
            ' Alerts are switched off while the sheet is unprotected and filled, and the user's
            ' setting is restored afterwards.
            Dim alerts As Boolean = topLeft_.Worksheet.Application.DisplayAlerts
            topLeft_.Worksheet.Application.DisplayAlerts = False
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "narses_sheets", False)
            ' Writes the whole cached array starting at the region's first cell; protection is put
            ' back on straight after.
            pvUtilities.ArrayToRange(topLeft_.Range, block_.AllData)
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)
            topLeft_.Worksheet.Application.DisplayAlerts = alerts
        End If
    End Sub

#Region "Base Functions"

    ''' <summary>
    ''' WriteToXML through ToCache, Clear, Reset, Zero, ClearColours and HideRegion have empty
    ''' bodies here and both Validate methods return an empty report, so subclasses supply any real
    ''' behaviour.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
    End Sub

    Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
    End Sub

    Public Overrides Sub WriteToSingleton()
    End Sub

    Public Overrides Sub ReadFromSingleton()
    End Sub

    Public Overrides Sub FromCache()
    End Sub

    Public Overrides Sub ToCache()
    End Sub

    Public Overrides Function Validate() As pvUtilities.ValidationErrorReport
        Return New pvUtilities.ValidationErrorReport
    End Function

    Public Overrides Function ValidateOutput() As pvUtilities.ValidationErrorReport
        Return New pvUtilities.ValidationErrorReport
    End Function

    Public Overrides Sub Clear()
    End Sub

    Public Overrides Sub Reset()
    End Sub

    Public Overrides Sub Zero()
    End Sub

    Public Overrides Sub ClearColours()
    End Sub

    Public Overrides Sub Refresh()
        If IsValidWrapper Then
            ' Reads the sheet and hands the array to the other overload, which copies it again and
            ' rebuilds block_.
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)
            Refresh(data)
        End If
    End Sub

    Public Overrides Sub Refresh(_data(,) As Object)
        If IsValidWrapper Then
            ' Copies _data when given, otherwise reads the sheet, so Refresh(Nothing) behaves like
            ' Refresh().
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_, _data)
            ' A new Block replaces the old one, so inner areas registered earlier are lost and are
            ' re-added from coords_ below.
            block_ = New Block(topLeft_, data, blockName_)
            For Each pair As KeyValuePair(Of String, PcmTypes.CoordinatePair) In InnerBlocksPresentHelper(coords_)
                block_.Add(pair.Value, pair.Key)
            Next
        End If
    End Sub

    Public Overrides Sub HideRegion(ByVal _region As DataModel.Locations.HidableRegions, _hide As Boolean, _bycols As Boolean)
    End Sub

#End Region

    ''' <summary>
    ''' Reads the cell at the named area's top-left plus rowIdx and colIdx from block_ and trims it
    ''' to text. Any failure, such as an unknown name, an index outside the array or a null block_,
    ''' returns False with valueOut set to "".
    ''' </summary>
    Protected Function GetObjectStr(name As String, ByRef valueOut As String, Optional ByVal rowIdx As Integer = 0, Optional ByVal colIdx As Integer = 0) As Boolean
        Dim coord As PcmTypes.CoordinatePair = Nothing
        Try
            coord = coords_.Item(name)
            If coord IsNot Nothing Then
                Dim objVal As Object = block_.AllData(coord.TopLeft.Row + rowIdx, coord.TopLeft.Col + colIdx)
                If objVal IsNot Nothing Then
                    valueOut = Trim(objVal)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' pass
        End Try
        valueOut = ""
        Return False
    End Function

    ''' <summary>
    ''' Same lookup as GetObjectStr with a CDate conversion; on failure it returns False and leaves
    ''' valueOut as the caller passed it.
    ''' </summary>
    Protected Function GetObjectDate(name As String, ByRef valueOut As Date, Optional ByVal rowIdx As Integer = 0, Optional ByVal colIdx As Integer = 0) As Boolean
        Dim coord As PcmTypes.CoordinatePair = Nothing
        Try
            coord = coords_.Item(name)
            If coord IsNot Nothing Then
                Dim objVal As Object = block_.AllData(coord.TopLeft.Row + rowIdx, coord.TopLeft.Col + colIdx)
                If objVal IsNot Nothing Then
                    valueOut = CDate(objVal)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' pass
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Same lookup with CDec; on failure valueOut becomes -1 and the result is False.
    ''' </summary>
    Protected Function GetObjectDec(name As String, ByRef valueOut As Decimal, Optional ByVal rowIdx As Integer = 0, Optional ByVal colIdx As Integer = 0) As Boolean
        Dim coord As PcmTypes.CoordinatePair = Nothing
        Try
            coord = coords_.Item(name)
            If coord IsNot Nothing Then
                Dim objVal As Object = block_.AllData(coord.TopLeft.Row + rowIdx, coord.TopLeft.Col + colIdx)
                If objVal IsNot Nothing Then
                    valueOut = CDec(objVal)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' pass
        End Try
        valueOut = -1
        Return False
    End Function


    ''' <summary>
    ''' Returns an Integer: -1 (the numeric value of True) on success, and False converted to 0 on
    ''' failure, so callers should test for non-zero. valueOut is -1 on failure.
    ''' </summary>
    Protected Function GetObjectInt(name As String, ByRef valueOut As Integer, Optional ByVal rowIdx As Integer = 0, Optional ByVal colIdx As Integer = 0) As Integer
        Dim coord As PcmTypes.CoordinatePair = Nothing
        Try
            coord = coords_.Item(name)
            If coord IsNot Nothing Then
                Dim objVal As Object = block_.AllData(coord.TopLeft.Row + rowIdx, coord.TopLeft.Col + colIdx)
                If objVal IsNot Nothing Then
                    valueOut = CInt(objVal)
                    Return -1
                End If
            End If
        Catch ex As Exception
            ' pass
        End Try
        valueOut = -1
        Return False
    End Function

    Protected Function RefreshCacheHelper(ByVal _coords As DataModel.Locations.LocationsBase, _topLeft As DataModel.Locations.ExcelLocation) As Object(,)
        With _coords
            ' Area extents are inclusive, hence the + 1: FirstCell row 0 and LastCell row 9 give
            ' 10 rows.
            Dim numberRows As Integer = .LastCell.Row - .FirstCell.Row + 1
            Dim numberCols As Integer = .LastCell.Col - .FirstCell.Col + 1
            Dim data(,) As Object = pvUtilities.GetData(Of Object)(_topLeft.Worksheet, _topLeft.Range, numberRows, numberCols)
            Return data
        End With
    End Function

    ''' <summary>
    ''' With an array supplied, returns a copy so later writes into the Block's cells leave the
    ''' caller's array untouched; without one, reads the sheet.
    ''' </summary>
    Protected Function RefreshCacheHelper(ByVal _coords As DataModel.Locations.LocationsBase, ByVal _topLeftInput As DataModel.Locations.ExcelLocation, _data(,) As Object) As Object(,)
        If _data IsNot Nothing Then
            ' VB array bounds are upper indexes, so this array has the same shape as _data;
            ' Array.Copy then copies every element flat.
            Dim data(_data.GetLength(0) - 1, _data.GetLength(1) - 1) As Object
            Array.Copy(_data, data, _data.Length)
            Return data
        Else
            Return RefreshCacheHelper(_coords, _topLeftInput)
        End If
    End Function


    ''' <summary>
    ''' The parameter named coords_ hides the field, so the argument passed in is used. Builds a
    ''' fresh CoordinatePair for each non-null data-entry area and skips null entries.
    ''' </summary>
    Protected Function InnerBlocksPresentHelper(ByVal coords_ As DataModel.Locations.LocationsBase) As Dictionary(Of String, PcmTypes.CoordinatePair)
        Dim _innerCoords As New Dictionary(Of String, PcmTypes.CoordinatePair)
        For Each pair As KeyValuePair(Of String, PcmTypes.CoordinatePair) In coords_.DataEntryAreas
            If pair.Value IsNot Nothing Then
                _innerCoords(pair.Key) = New PcmTypes.CoordinatePair(pair.Value.TopLeft, pair.Value.BottomRight)
            End If
        Next
        Return _innerCoords
    End Function

    ''' <summary>
    ''' Like the overload above, but each area is stretched to NumRows rows below its top-left and
    ''' keeps its columns: top-left (3,1), bottom-right (3,5) and NumRows 10 give (3,1)-(13,5).
    ''' Areas with a missing corner are skipped.
    ''' </summary>
    Protected Overridable Function InnerBlocksPresentHelper(ByVal coords_ As DataModel.Locations.LocationsBase, ByVal NumRows As Integer) As Dictionary(Of String, PcmTypes.CoordinatePair)
        Dim _innerCoords As New Dictionary(Of String, PcmTypes.CoordinatePair)
        For Each pair As KeyValuePair(Of String, PcmTypes.CoordinatePair) In coords_.DataEntryAreas
            If pair.Value IsNot Nothing AndAlso pair.Value.TopLeft IsNot Nothing AndAlso pair.Value.BottomRight IsNot Nothing Then
                With pair.Value
                    _innerCoords(pair.Key) = New PcmTypes.CoordinatePair(.TopLeft, New PcmTypes.XlCoordinate(.TopLeft.Row + NumRows, .BottomRight.Col))
                End With
            End If
        Next
        Return _innerCoords
    End Function

    ''' <summary>
    ''' Counts through pvUtilities.NumberItems, using coords_.RefCell against the cached block, so
    ''' block_ must already exist.
    ''' </summary>
    Public Overrides Function NumberAssets() As Integer
        Return pvUtilities.NumberItems(coords_.RefCell, block_.AllData)
    End Function

    ''' <summary>
    ''' Same count for an array that has not been loaded into block_.
    ''' </summary>
    Protected Overloads Function NumberAssets(ByVal _data(,) As Object) As Integer
        Return pvUtilities.NumberItems(coords_.RefCell, _data)
    End Function

#Region "Override Routines"

    ''' <summary>
    ''' Hides or shows the named region's rows or columns relative to the first cell, with
    ''' protection lifted around the change; a region the locations do not define does nothing.
    ''' </summary>
    Protected Sub HideRegionHelper(ByVal _region As DataModel.Locations.HidableRegions, _hide As Boolean, _bycols As Boolean, ByVal _coords As DataModel.Locations.LocationsBase)
        If IsValidWrapper AndAlso _coords.HidableRegion(_region) IsNot Nothing Then
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "narses_sheets", False)
            With _coords.HidableRegion(_region)
                If _bycols Then
                    ' By columns, the range starts TopLeft.Col columns right of the first cell and
                    ' spans BottomRight.Col - TopLeft.Col columns, at least 1: region columns 4..7
                    ' affect the 3 columns at offsets 4, 5 and 6.
                    topLeft_.Range.Offset(0, .TopLeft.Col).Resize(1, Math.Max(1, .BottomRight.Col - .TopLeft.Col)).Columns.Hidden = _hide
                Else
                    ' By rows, the range starts TopLeft.Row rows down, in the column one right of
                    ' the first cell, and spans BottomRight.Row - TopLeft.Row rows, at least 1.
                    topLeft_.Range.Offset(.TopLeft.Row, 1).Resize(Math.Max(1, .BottomRight.Row - .TopLeft.Row), 1).Rows.Hidden = _hide
                End If
            End With
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)
        End If
    End Sub

    ''' <summary>
    ''' Sets r to a one-column range covering the area's rows, in the area's first column shifted by
    ''' colOffset. For example, TopLeft (2,3), BottomRight (6,5) and colOffset 1 give offset (2,4)
    ''' and 5 rows. A null pair leaves r unchanged.
    ''' </summary>
    Protected Sub ResizeRange(ByVal cpair As PcmTypes.CoordinatePair, ByVal colOffset As Integer, ByRef r As Excel.Range)
        If cpair IsNot Nothing Then
            Dim topLeft As PcmTypes.XlCoordinate = cpair.TopLeft
            Dim bottomRight As PcmTypes.XlCoordinate = cpair.BottomRight
            r = topLeft_.Range.Offset(topLeft.Row, topLeft.Col + colOffset)
            r = r.Resize(bottomRight.Row - topLeft.Row + 1, 1)
        End If
    End Sub

#End Region

#Region "Ain converters"

    ''' <summary>
    ''' Builds an Ain from the asset field by field; fields that are Nothing on the asset stay unset
    ''' on the Ain.
    ''' </summary>
    Protected Function ConvertAssetToAin(ByVal asset As pvXML.IODataPtflAsset) As pvXML.Ain
        Dim ain As New pvXML.Ain
        With asset
            If .AName IsNot Nothing Then
                ' The new TyStr is replaced at once by the asset's value on the next line; only
                ' AID and IID below keep their fresh object and copy just .v into it.
                ain.AName = New pvXML.TyStr
                ain.AName = .AName
            End If
            If .AID IsNot Nothing Then
                ain.AID = New pvXML.TyStr
                ain.AID.v = .AID.v
            End If
            If .ParVal IsNot Nothing Then
                ain.ParVal = New pvXML.TyDec
                ain.ParVal = .ParVal
            End If
            If .MatDate IsNot Nothing Then
                ain.MatDate = New pvXML.TyDate
                ain.MatDate = .MatDate
            End If
            If .FRat IsNot Nothing Then
                ain.FRat = New pvXML.TyStr
                ain.FRat = .FRat
            End If
            If .FStatus IsNot Nothing Then
                ain.FStatus = New pvXML.TyStr
                ain.FStatus = .FStatus
            End If
            If .SPRat IsNot Nothing Then
                ain.SPRat = New pvXML.TyStr
                ain.SPRat = .SPRat
            End If
            If .SPStatus IsNot Nothing Then
                ain.SPStatus = New pvXML.TyStr
                ain.SPStatus = .SPStatus
            End If
            If .MRat IsNot Nothing Then
                ain.MRat = New pvXML.TyStr
                ain.MRat = .MRat
            End If
            If .MStatus IsNot Nothing Then
                ain.MStatus = New pvXML.TyStr
                ain.MStatus = .MStatus
            End If
            If .Country IsNot Nothing Then
                ain.Country = New pvXML.TyStr
                ain.Country = .Country
            End If
            If .Seniority IsNot Nothing Then
                ain.Seniority = New pvXML.TyStr
                ain.Seniority = .Seniority
            End If
            If .CoIndustry IsNot Nothing Then
                ain.CoIndustry = New pvXML.TyStr
                ain.CoIndustry = .CoIndustry
            End If
            If .CoMIRRat IsNot Nothing Then
                ain.CoMIRRat = New pvXML.TyStr
                ain.CoMIRRat = .CoMIRRat
            End If
            If .CoCER IsNot Nothing Then
                ain.CoCER = New pvXML.TyStr
                ain.CoCER = .CoCER
            End If
            If .CoCEOA IsNot Nothing Then
                ain.CoCEOA = New pvXML.TyStr
                ain.CoCEOA = .CoCEOA
            End If
            If .ABSSubsector IsNot Nothing Then
                ain.ABSSubsector = New pvXML.TyStr
                ain.ABSSubsector = .ABSSubsector
            End If
            If .ABSTrancheSize IsNot Nothing Then
                ain.ABSTrancheSize = New pvXML.TyDec
                ain.ABSTrancheSize = .ABSTrancheSize
            End If
            If .ABSStatic IsNot Nothing Then
                ain.ABSStatic = New pvXML.TyStr
                ain.ABSStatic = .ABSStatic
            End If
            If .ABSZeroRat IsNot Nothing Then
                ain.ABSZeroRat = New pvXML.TyStr
                ain.ABSZeroRat = .ABSZeroRat
            End If
            If .ABSOrigY IsNot Nothing Then
                ain.ABSOrigY = New pvXML.TyInt
                ain.ABSOrigY = .ABSOrigY
            End If
            If .IName IsNot Nothing Then
                ain.IName = New pvXML.TyStr
                ain.IName = .IName
            End If
            If .OCUS IsNot Nothing Then
                ain.OCUS = New pvXML.TyStr
                ain.OCUS = .OCUS
            End If
            If .SMENace IsNot Nothing Then
                ain.SMENace = New pvXML.TyStr
                ain.SMENace = .SMENace
            End If
            If .AType IsNot Nothing Then
                ain.AType = New pvXML.TyStr
                ain.AType = .AType
            End If
            If .IID IsNot Nothing Then
                ain.IID = New pvXML.TyStr
                ain.IID.v = .IID.v
            End If
            If .SMERatType IsNot Nothing Then
                ain.SMERatType = New pvXML.TyStr
                ain.SMERatType = .SMERatType
            End If
            If .PDMlt IsNot Nothing Then
                ain.PDMlt = New pvXML.TyDec
                ain.PDMlt = .PDMlt
            End If
            If .SMEAmM IsNot Nothing Then
                ain.SMEAmM = New pvXML.TyStr
                ain.SMEAmM = .SMEAmM
            End If
            If .SMEIR IsNot Nothing Then
                ain.SMEIR = New pvXML.TyDec
                ain.SMEIR = .SMEIR
            End If
            If .SMEAmF IsNot Nothing Then
                ain.SMEAmF = New pvXML.TyStr
                ain.SMEAmF = .SMEAmF
            End If
            If .CBalDate IsNot Nothing Then
                ain.CBalDate = New pvXML.TyDate
                ain.CBalDate = .CBalDate
            End If
            If .RRMlt IsNot Nothing Then
                ain.RRMlt = New pvXML.TyDec
                ain.RRMlt = .RRMlt
            End If
            If .RRFixed IsNot Nothing Then
                ain.RRFixed = New pvXML.TyDec
                ain.RRFixed = .RRFixed
            End If
            If .SMEPDOneY IsNot Nothing Then
                ain.SMEPDOneY = New pvXML.TyDec
                ain.SMEPDOneY = .SMEPDOneY
            End If
            If .SMEDel IsNot Nothing Then
                ain.SMEDel = New pvXML.TyInt
                ain.SMEDel = .SMEDel
            End If
            If .RRASp IsNot Nothing Then
                ' These last five fields are assigned directly, without creating a new object
                ' first.
                ain.RRASp = .RRASp
            End If
            If .AoSch IsNot Nothing Then
                ain.AoSch = .AoSch
            End If
            If .CoCDO IsNot Nothing Then
                ain.CoCDO = .CoCDO
            End If
            If .Issuer IsNot Nothing Then
                ain.Issuer = .Issuer
            End If
            If .SMECltItem IsNot Nothing Then
                ain.SMECltItem = .SMECltItem
            End If
        End With
        Return ain
    End Function
#End Region

End Class

End Namespace
