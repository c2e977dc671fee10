' Moves loss-distribution output between an IOData object and a block of worksheet ranges anchored
' at "out_number". Initialise must run first, because it builds the coords_ map that ReadFromXML
' and WriteToXML use to find each named range. ReadFromXML copies six Pair lists (default counts
' plus five distribution series) into a cached cell array and pushes that array back with
' Refresh(data). WriteToXML goes the other way: it reads each range's rows into new Pair arrays
' and replaces the matching IOData fields.
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.pvXML

Namespace DataModel.Wrappers
Public Module OutputLossDistributions

    ''' <summary>
    ''' Factory that builds this wrapper for a given workbook, returned as the base wrapper type.
    ''' </summary>
    Function MakeWrapper(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As WrapperBase
        Return New pvWrapperOutputLossDistributions(_wkbk)
    End Function

    Public Class pvWrapperOutputLossDistributions
        Inherits ExcelWrapperBase

        ''' <summary>
        ''' "out_number" is the anchor range handed to the base class; blockName_ is assigned after
        ''' the base constructor has run.
        ''' </summary>
        Public Sub New(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook)
            MyBase.New(_wkbk, "out_number")
            blockName_ = "LossDistributionsTop"
        End Sub

        ''' <summary>
        ''' xmlInput is not used here; coords_ must exist before Refresh and before either XML
        ''' method, since they all look ranges up in it.
        ''' </summary>
        Overrides Sub Initialise(ByRef xmlInput As IOData)
            coords_ = New LocationsOutputLossDistributions(topLeft_)
            Refresh()
        End Sub

        ''' <summary>
        ''' Order matters: data is emptied first, the empty block is published, then cell colours
        ''' are removed.
        ''' </summary>
        Overrides Sub Clear()
            block_.ClearAllData()
            Publish()
            ClearColours()
        End Sub

        Overrides Sub ReadFromXML(ByRef xmlInput As IOData)
            Dim rngAddress As CoordinatePair
            Dim data As Object(,)
            Dim count As Integer

            ' data is the cell array for the whole block, indexed with coordinates taken from
            ' coords_; the writes below change only this array until Refresh(data) at the end.
            data = RefreshCacheHelper(coords_, topLeft_)


            ' count is the row offset inside the current range and advances only for non-null
            ' items, so a Nothing entry leaves no gap: items [p0, Nothing, p2] put p0 at offset 0
            ' and p2 at offset 1.
            count = 0

            rngAddress = coords_.Item("out_number")
            ' The list is written only when it fits the range's rows (bounds inclusive). A longer
            ' list leaves the default-count cells unchanged.
            If xmlInput.OutDistributionDefaultNum IsNot Nothing AndAlso
                xmlInput.OutDistributionDefaultNum.Count <= rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1 Then
                ' Worked bound: a range spanning rows 3 to 12 holds 10 rows, so a 10-item list is
                ' written and an 11-item list is skipped entirely. Each Pair's i goes in the
                ' range's first column and v in the next.
                For Each item As Pair In xmlInput.OutDistributionDefaultNum
                    If item IsNot Nothing Then
                        data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                        data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                        count += 1
                    End If
                Next
            End If

            ' The five series are touched only when OutDistribution exists. Each series resets
            ' count and looks up its own range, so a missing series leaves its cells as they were
            ' in the cache.
            If xmlInput.OutDistribution IsNot Nothing Then

                count = 0
                rngAddress = coords_.Item("out_DefaultAmount")
                If xmlInput.OutDistribution.DefaultNotional IsNot Nothing Then
                    For Each item As Pair In xmlInput.OutDistribution.DefaultNotional
                        If item IsNot Nothing Then
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                            count += 1
                        End If
                    Next
                End If

                count = 0
                rngAddress = coords_.Item("out_AAALoss")
                If xmlInput.OutDistribution.LossAAA IsNot Nothing Then

                    For Each item As Pair In xmlInput.OutDistribution.LossAAA
                        If item IsNot Nothing Then
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                            count += 1
                        End If
                    Next
                End If

                count = 0
                rngAddress = coords_.Item("out_AALoss")
                If xmlInput.OutDistribution.LossAA IsNot Nothing Then

                    For Each item As Pair In xmlInput.OutDistribution.LossAA
                        If item IsNot Nothing Then
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                            count += 1
                        End If
                    Next
                End If

                count = 0
                rngAddress = coords_.Item("out_ALoss")
                If xmlInput.OutDistribution.LossA IsNot Nothing Then

                    For Each item As Pair In xmlInput.OutDistribution.LossA
                        If item IsNot Nothing Then
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                            count += 1
                        End If
                    Next
                End If

                count = 0
                rngAddress = coords_.Item("out_BaseLoss")
                If xmlInput.OutDistribution.LossBBB IsNot Nothing Then

                    For Each item As Pair In xmlInput.OutDistribution.LossBBB
                        If item IsNot Nothing Then
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 0) = item.i
                            data(rngAddress.TopLeft.Row + count, rngAddress.TopLeft.Col + 1) = item.v
                            count += 1
                        End If
                    Next
                End If
            End If

            ' Sends the edited array back through the base class; cells not assigned above keep
            ' their cached values.
            Refresh(data)

        End Sub

        Overrides Sub WriteToXML(ByRef xmlInput As IOData)
            Dim cloneValue As String
            Dim rngAddress As CoordinatePair
            Dim outData As Pair()
            Dim numRows As Integer

            cloneValue = 0.0

            ' numRows is the inclusive row span: TopLeft.Row 4 and BottomRight.Row 13 give 10
            ' rows, so outData gets indices 0 to 9.
            rngAddress = coords_.Item("out_number")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1

            ReDim outData(numRows - 1)

            For i As Integer = 0 To numRows - 1
                ' Each row is read with column argument 1, and the Pair's i is the loop position
                ' rather than a cell value. When GetObjectDec returns False, that slot stays
                ' Nothing, so the array length equals the row count even with gaps.
                If GetObjectDec("out_number", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            ' The whole default-count list is replaced, not merged.
            xmlInput.OutDistributionDefaultNum = outData


            ' A new IODataOutDistribution replaces any existing one, so fields of the old object
            ' that are not set below are dropped.
            xmlInput.OutDistribution = New IODataOutDistribution

            ' The five remaining blocks repeat the same pattern against their own ranges, so
            ' ranges of different heights yield arrays of different lengths.
            rngAddress = coords_.Item("out_DefaultAmount")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1
            ReDim outData(numRows - 1)
            For i As Integer = 0 To numRows - 1
                If GetObjectDec("out_DefaultAmount", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            xmlInput.OutDistribution.DefaultNotional = outData


            rngAddress = coords_.Item("out_AAALoss")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1
            ReDim outData(numRows - 1)
            For i As Integer = 0 To numRows - 1
                If GetObjectDec("out_AAALoss", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            xmlInput.OutDistribution.LossAAA = outData


            rngAddress = coords_.Item("out_AALoss")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1
            ReDim outData(numRows - 1)
            For i As Integer = 0 To numRows - 1
                If GetObjectDec("out_AALoss", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            xmlInput.OutDistribution.LossAA = outData


            rngAddress = coords_.Item("out_ALoss")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1
            ReDim outData(numRows - 1)
            For i As Integer = 0 To numRows - 1
                If GetObjectDec("out_ALoss", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            xmlInput.OutDistribution.LossA = outData


            rngAddress = coords_.Item("out_BaseLoss")
            numRows = rngAddress.BottomRight.Row - rngAddress.TopLeft.Row + 1
            ReDim outData(numRows - 1)
            For i As Integer = 0 To numRows - 1
                If GetObjectDec("out_BaseLoss", cloneValue, i, 1) Then
                    outData(i) = New Pair
                    outData(i).i = i
                    outData(i).v = CDec(cloneValue)
                End If
            Next

            xmlInput.OutDistribution.LossBBB = outData

        End Sub
    End Class
End Module
End Namespace
