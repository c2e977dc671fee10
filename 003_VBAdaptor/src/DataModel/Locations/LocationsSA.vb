' Describes the Structural Analysis sheet's layout through named cells held in the base class's
' locs_ collection. Each protected property turns one name plus two numeric offsets into an
' XlCoordinate via pvUtilities.GetShiftedCoord. The constructor evaluates these properties in
' start/end pairs and stores each pair under a fixed key in the inherited shiftedLocs_ dictionary.
' FirstCell, LastCell, RefCell, FirstCellName and SheetName override base members to give the
' sheet's outer cells and title. Because the pairs are built during construction, locs_ has to be
' populated by the time the constructor body runs.
Namespace DataModel.Locations

    Public Class LocationsSA

        Inherits LocationsBase

        ''' <summary>
        ''' Passes _el straight to LocationsBase; the rest of the body only fills shiftedLocs_, with
        ''' one entry per table or single cell.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            ' The local refers to the inherited dictionary itself, so every Add below lands in
            ' shiftedLocs_. Dictionary.Add throws ArgumentException on a key already present, so
            ' none of these keys may also be added by the base constructor.
            Dim shiftedLocs As System.Collections.Generic.Dictionary(Of String, VBAdaptor.PcmTypes.CoordinatePair) = shiftedLocs_
            ' Each pair is built from the property getters at this moment, so GetShiftedCoord runs
            ' twice per entry during construction. Every key equals the locs_ name that its start
            ' coordinate is read from.
            shiftedLocs.Add("SA_Notes_RatingStart", New PcmTypes.CoordinatePair(SMESA_SimSumTableStart, SMESA_SimSumTableEnd))
            shiftedLocs.Add("SA_AssumptionsStart", New PcmTypes.CoordinatePair(AssumptionsTableStart, AssumptionsTableEnd))
            shiftedLocs.Add("SA_Rates_PC_Start", New PcmTypes.CoordinatePair(PostCureTableStart, PostCureTableEnd))
            shiftedLocs.Add("SA_TSAR_Start", New PcmTypes.CoordinatePair(TSARStart, TSAREnd))
            shiftedLocs.Add("SA_PerformingBalance", New PcmTypes.CoordinatePair(PerformingBalanceStart, PerformingBalanceEnd))
            shiftedLocs.Add("SA_CDRRSDD_Start", New PcmTypes.CoordinatePair(CDRRSDDStart, CDRRSDDEnd))
            shiftedLocs.Add("SA_Recoveries", New PcmTypes.CoordinatePair(RecoveriesStart, RecoveriesEnd))
            shiftedLocs.Add("SA_ONPSRDR_Start", New PcmTypes.CoordinatePair(ONPSRDRStart, ONPSRDREnd))
            shiftedLocs.Add("SA_CRNSNERPB_Start", New PcmTypes.CoordinatePair(CRNSNERPBStart, CRNSNERPBEnd))
            ' Single-cell entries pass the same property as both ends, so start and end are equal
            ' coordinates, each produced by its own call.
            shiftedLocs.Add("SA_CureRate", New PcmTypes.CoordinatePair(CureRate, CureRate))
            shiftedLocs.Add("SA_WeightedAverageRecoveryLag", New PcmTypes.CoordinatePair(WARL, WARL))
            shiftedLocs.Add("SA_WAL", New PcmTypes.CoordinatePair(WAL, WAL))
            shiftedLocs.Add("SA_TotalRiskyAssets", New PcmTypes.CoordinatePair(TotalRiskyAssets, TotalRiskyAssets))
            shiftedLocs.Add("SA_DefaultedAssetsPCM", New PcmTypes.CoordinatePair(DefaultedAssetsPCM, DefaultedAssetsPCM))
            shiftedLocs.Add("SA_ReserveFund", New PcmTypes.CoordinatePair(ReserveFund, ReserveFund))
            shiftedLocs.Add("SA_WAL_Multiplier", New PcmTypes.CoordinatePair(WALMultiplier, WALMultiplier))
            shiftedLocs.Add("SA_SetOffLoss", New PcmTypes.CoordinatePair(SetOfLoss, SetOfLoss))
            shiftedLocs.Add("SA_Commingling_Loss", New PcmTypes.CoordinatePair(ComminglingLoss, ComminglingLoss))
            shiftedLocs.Add("SA_NotesStructureStart", New PcmTypes.CoordinatePair(NotesStructureTableStart, NotesStructureTableEnd))
            shiftedLocs.Add("SA_PaymentOrder", New PcmTypes.CoordinatePair(PaymentOrderStart, PaymentOrderEnd))
            shiftedLocs.Add("SA_Identifier", New PcmTypes.CoordinatePair(IdentifierStart, IdentifierEnd))
            shiftedLocs.Add("SA_CurrentBalance", New PcmTypes.CoordinatePair(CurrentBalanceStart, CurrentBalanceEnd))
            shiftedLocs.Add("SA_BasisRate", New PcmTypes.CoordinatePair(BasisRateStart, BasisRateEnd))
            shiftedLocs.Add("SA_AssetCE", New PcmTypes.CoordinatePair(AssetCEStart, AssetCEEnd))
            shiftedLocs.Add("SA_Coupon", New PcmTypes.CoordinatePair(CouponStart, CouponEnd))
            shiftedLocs.Add("SA_Defers", New PcmTypes.CoordinatePair(DefersStart, DefersEnd))
            shiftedLocs.Add("SA_Total_Balance", New PcmTypes.CoordinatePair(TotalBalance, TotalBalance))
            shiftedLocs.Add("SA_AssumptionsCRTiering", New PcmTypes.CoordinatePair(CRTieringStart, CRTieringEnd))
            shiftedLocs.Add("SA_AssumptionsIR", New PcmTypes.CoordinatePair(AssumptionsIRStart, AssumptionsIREnd))
            shiftedLocs.Add("SA_Servicer_Default", New PcmTypes.CoordinatePair(ServicerDefaultStart, ServicerDefaultEnd))
        End Sub

        ''' <summary>
        ''' Passes zero for both offsets, unlike every table property below.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCell As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_StructAnalysisFirstCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Matches the locs_ name that FirstCell and RefCell read.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCellName As String
            Get
                Return "SA_StructAnalysisFirstCell"
            End Get
        End Property

        ''' <summary>
        ''' Reads its own name, SA_StructAnalysisLastCell, which never appears as a shiftedLocs_
        ''' key.
        ''' </summary>
        Public Overrides ReadOnly Property LastCell As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_StructAnalysisLastCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Makes exactly the same call as FirstCell, so the two give the same coordinate.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_StructAnalysisFirstCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Literal title of the sheet whose named cells this class reads.
        ''' </summary>
        Public Overrides ReadOnly Property SheetName As String
            Get
                Return "Structural Analysis"
            End Get
        End Property

        ''' <summary>
        ''' Tables bounded by separate ...Start and ...End names pass offsets (0, 1) for the start
        ''' and (0, -1) for the end, so only the second offset differs, and with opposite signs. For
        ''' example, SA_Notes_RatingStart is read with (0, 1) and SA_Notes_RatingEnd with (0, -1).
        ''' </summary>
        Protected ReadOnly Property SMESA_SimSumTableStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Notes_RatingStart", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' The end comes from its own name, SA_Notes_RatingEnd, which is read here but never used
        ''' as a shiftedLocs_ key.
        ''' </summary>
        Protected ReadOnly Property SMESA_SimSumTableEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Notes_RatingEnd", 0, -1)
            End Get
        End Property


        ''' <summary>
        ''' Same (0, 1) and (0, -1) pattern as the ratings table; the pair is stored under
        ''' SA_AssumptionsStart.
        ''' </summary>
        Protected ReadOnly Property AssumptionsTableStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsStart", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property AssumptionsTableEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' SA_Rates_PC_Start becomes the shiftedLocs_ key, while SA_Rates_PC_End is only read here.
        ''' </summary>
        Protected ReadOnly Property PostCureTableStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Rates_PC_Start", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property PostCureTableEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Rates_PC_End", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' TSAR follows the separate-name pattern, with SA_TSAR_End read only by TSAREnd.
        ''' </summary>
        Protected ReadOnly Property TSARStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_TSAR_Start", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property TSAREnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_TSAR_End", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' CDRRSDD keeps the same +1 and -1 on the second offset.
        ''' </summary>
        Protected ReadOnly Property CDRRSDDStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CDRRSDD_Start", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property CDRRSDDEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CDRRSDD_End", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' ONPSRDR uses the same pattern; its pair is the eighth entry added by the constructor.
        ''' </summary>
        Protected ReadOnly Property ONPSRDRStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_ONPSRDR_Start", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property ONPSRDREnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_ONPSRDR_End", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' CRNSNERPB is the last separate-name table before the single-cell entries in the
        ''' constructor.
        ''' </summary>
        Protected ReadOnly Property CRNSNERPBStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CRNSNERPB_Start", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property CRNSNERPBEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CRNSNERPB_End", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' Same separate-name pattern, but the constructor adds this pair after the single-cell
        ''' entries, under SA_NotesStructureStart.
        ''' </summary>
        Protected ReadOnly Property NotesStructureTableStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_NotesStructureStart", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property NotesStructureTableEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_NotesStructureEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' Single-cell values use only the (0, 1) form, and the constructor passes the property as
        ''' both ends of its pair.
        ''' </summary>
        Protected ReadOnly Property CureRate As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CureRate", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Reads SA_WeightedAverageRecoveryLag, and the constructor stores the result under that
        ''' same key.
        ''' </summary>
        Protected ReadOnly Property WARL As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_WeightedAverageRecoveryLag", 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' WAL is a single cell read with (0, 1), stored under SA_WAL.
        ''' </summary>
        Protected ReadOnly Property WAL As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_WAL", 0, 1)
            End Get
        End Property

        Protected ReadOnly Property TotalRiskyAssets As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_TotalRiskyAssets", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' DefaultedAssetsPCM is another single cell with offsets (0, 1).
        ''' </summary>
        Protected ReadOnly Property DefaultedAssetsPCM As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_DefaultedAssetsPCM", 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' ReserveFund follows the same single-cell (0, 1) form.
        ''' </summary>
        Protected ReadOnly Property ReserveFund As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_ReserveFund", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Blocks named by one cell take both ends from that name and vary the first offset
        ''' instead: start uses (1, 0) and end (8, 0), so the pair spans first offsets 1 through 8
        ''' with the second offset fixed at 0.
        ''' </summary>
        Protected ReadOnly Property PaymentOrderStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_PaymentOrder", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' Reads SA_PaymentOrder again; only the 8 differs from the start, so this number alone
        ''' sets where the block ends.
        ''' </summary>
        Protected ReadOnly Property PaymentOrderEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_PaymentOrder", 8, 0)
            End Get
        End Property


        ''' <summary>
        ''' Identifier repeats the one-name, 1-to-8 pattern on SA_Identifier.
        ''' </summary>
        Protected ReadOnly Property IdentifierStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Identifier", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property IdentifierEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Identifier", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' CurrentBalance uses the same 1-to-8 first-offset range.
        ''' </summary>
        Protected ReadOnly Property CurrentBalanceStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CurrentBalance", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property CurrentBalanceEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_CurrentBalance", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' BasisRate also spans first offsets 1 to 8 from a single name.
        ''' </summary>
        Protected ReadOnly Property BasisRateStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_BasisRate", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property BasisRateEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_BasisRate", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' AssetCE repeats the 1-to-8 pattern on SA_AssetCE.
        ''' </summary>
        Protected ReadOnly Property AssetCEStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssetCE", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property AssetCEEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssetCE", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' Coupon is the last of the 1-to-8 blocks in the constructor's order before Defers.
        ''' </summary>
        Protected ReadOnly Property CouponStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Coupon", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property CouponEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Coupon", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' CRTiering uses the longer 1-to-18 range on the first offset, as do AssumptionsIR,
        ''' PerformingBalance, Recoveries and ServicerDefault.
        ''' </summary>
        Protected ReadOnly Property CRTieringStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsCRTiering", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property CRTieringEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsCRTiering", 18, 0)
            End Get
        End Property


        ''' <summary>
        ''' AssumptionsIR starts at first offset 1 and ends at 18, matching CRTiering.
        ''' </summary>
        Protected ReadOnly Property AssumptionsIRStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsIR", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property AssumptionsIREnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_AssumptionsIR", 18, 0)
            End Get
        End Property


        ''' <summary>
        ''' Ends at first offset 8, the shorter of the two block lengths used here.
        ''' </summary>
        Protected ReadOnly Property DefersStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Defers", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property DefersEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Defers", 8, 0)
            End Get
        End Property

        ''' <summary>
        ''' A 1-to-18 block, added by the constructor as its fifth entry.
        ''' </summary>
        Protected ReadOnly Property PerformingBalanceStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_PerformingBalance", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property PerformingBalanceEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_PerformingBalance", 18, 0)
            End Get
        End Property

        Protected ReadOnly Property RecoveriesStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Recoveries", 1, 0)
            End Get
        End Property


        ''' <summary>
        ''' Same end offset of 18 as PerformingBalance.
        ''' </summary>
        Protected ReadOnly Property RecoveriesEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Recoveries", 18, 0)
            End Get
        End Property

        ''' <summary>
        ''' A single cell read with (0, 1), stored under SA_WAL_Multiplier.
        ''' </summary>
        Protected ReadOnly Property WALMultiplier As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_WAL_Multiplier", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Property SetOfLoss reads the locs_ name SA_SetOffLoss, which is also its shiftedLocs_
        ''' key.
        ''' </summary>
        Protected ReadOnly Property SetOfLoss As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_SetOffLoss", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' A single cell read with (0, 1), stored under SA_Commingling_Loss.
        ''' </summary>
        Protected ReadOnly Property ComminglingLoss As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Commingling_Loss", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' This is the last pair the constructor adds, again spanning first offsets 1 to 18.
        ''' </summary>
        Protected ReadOnly Property ServicerDefaultStart As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Servicer_Default", 1, 0)
            End Get
        End Property

        Protected ReadOnly Property ServicerDefaultEnd As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Servicer_Default", 18, 0)
            End Get
        End Property

        ''' <summary>
        ''' A single cell read with (0, 1); the constructor pairs it with itself under
        ''' SA_Total_Balance.
        ''' </summary>
        Protected ReadOnly Property TotalBalance As VBAdaptor.PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SA_Total_Balance", 0, 1)
            End Get
        End Property
    End Class
End Namespace
