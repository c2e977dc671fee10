' Maps each workbook wrapper kind to a constructor function and builds wrappers on request from
' one shared factory. RegisterStandardWrappers empties that factory and fills it with the standard
' entries. GetWrapper later finds the entry for a kind, calls it with the workbook, and runs
' Initialise on the result before returning it. Registering a kind again replaces its earlier
' entry, and kinds without an entry yield Nothing.
Imports VBAdaptor.DataModel.Wrappers.WrapperFactory


Namespace DataModel.Wrappers

    Public Module WrapperFactory
        ''' <summary>
        ''' Every call returns the same instance, so registrations made through it are seen by all
        ''' later GetWrapper calls.
        ''' </summary>
        Public Function TheExcelWrapperFactory() As ExcelWrapperFactory 'synonym for ExcelWrapperFactory.Instance()
            Return ExcelWrapperFactory.Instance()
        End Function

        ''' <summary>
        ''' These values serve as the factory's dictionary keys. Kinds with no registered
        ''' constructor cannot be built.
        ''' </summary>
        Public Enum ExcelWrappers
            ParametersSimulation  'object model: SimulationParams
            ParametersABS  'object model : ABSParameters (model object)
            ParametersCorp  'object model : CorporateParameters
            MappingSME 'object model : SMEMapping
            PortfolioABS  'object model : ABSPortfolio
            PortfolioPF  'object model : PFPortfolio
            ParametersPF  'object model : PFParameters
            PortfolioCorp  'object model : CorporatePortfolio
            PortfolioSME  'object model : SMEPortfolio
            OutputConvergence 'object model : OutputConvergence
            OutputLossDistributions  'object model : OutputLossDistributions
            OutputPortfolioStats  'object model : OutputPortfolioStats
            OutputPtflStats 'object model : OutputPortfolioStats not yet defined
            OutputSMEPortStats  'object model : OutputSMEPortStats
            OutputCorpPortStats  'object model : OutputCorpPortStats
            OutputABSPortStats 'object model : OutputABSPortStats
            OutputPFPortStats  'object model : OutputPFPortStats
            OutputSimulationSummary 'object model : OutputSimulationSummary
            SMEStructureAnalysis 'object model : SA
        End Enum

        Public Interface IExcelWrapperFactory

            ''' <summary>
            ''' Register reports whether the kind is present after adding it. UnRegister reports
            ''' whether an entry was actually removed.
            ''' </summary>
            Function Register(ByVal wrpType As ExcelWrappers, ByVal construction As WrapperConstructor) As Boolean

            Function UnRegister(ByVal wrpType As ExcelWrappers) As Boolean

            Function GetWrapper(ByVal wrpType As ExcelWrappers, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByRef xmlInput As VBAdaptor.pvXML.IOData) As WrapperBase

            Function ClearAll() As Boolean

            ' This def is used for the constructors, each wrapper must have an implementation
            Delegate Function WrapperConstructor(ByRef wkbk As Microsoft.Office.Interop.Excel.Workbook) As WrapperBase

        End Interface

        Public Class ExcelWrapperFactory
            Implements IExcelWrapperFactory
            ''' <summary>
            ''' Creates the factory on the first call and returns that same object on every later
            ''' call.
            ''' </summary>
            Public Shared Function Instance() As ExcelWrapperFactory
                If Not created_ Then
                    fac_ = New ExcelWrapperFactory()
                    created_ = True
                End If

                Return fac_
            End Function
            Public Function GetWrapper(ByVal wrpType As ExcelWrappers, ByRef wkbk As Microsoft.Office.Interop.Excel.Workbook, ByRef xmlInput As pvXML.IOData) As WrapperBase Implements IExcelWrapperFactory.GetWrapper

                Dim _rval As WrapperBase = Nothing
                Dim myfunc As IExcelWrapperFactory.WrapperConstructor = Nothing

                ' An unregistered kind returns Nothing without calling Initialise, so callers must
                ' check the result. OutputPtflStats is one such kind after
                ' RegisterStandardWrappers.
                If constructions_.TryGetValue(wrpType, myfunc) Then
                    _rval = myfunc.Invoke(wkbk)
                    ' Initialise runs before the wrapper is returned, so the caller receives one
                    ' whose locations and initial block are already set up.
                    _rval.Initialise(xmlInput)
                End If

                Return _rval

            End Function
            Public Function Register(ByVal wrpType As ExcelWrappers, ByVal construction As IExcelWrapperFactory.WrapperConstructor) As Boolean Implements IExcelWrapperFactory.Register

                ' Removing any earlier entry first keeps Dictionary.Add from throwing on a kind
                ' that is already registered.
                UnRegister(wrpType)
                constructions_.Add(wrpType, construction)

                ' This is True whenever Add returns normally.
                Return constructions_.ContainsKey(wrpType)

            End Function
            Public Function UnRegister(ByVal wrpType As ExcelWrappers) As Boolean Implements IExcelWrapperFactory.UnRegister

                If constructions_.ContainsKey(wrpType) Then
                    constructions_.Remove(wrpType)
                    Return True
                Else
                    Return False
                End If

            End Function
            Public Function ClearAll() As Boolean Implements IExcelWrapperFactory.ClearAll
                constructions_.Clear()
                ' This is True after Clear.
                Return constructions_.Count = 0
            End Function

            ''' <summary>
            ''' The constructor is private, so instances come only from Instance.
            ''' </summary>
            Private Sub New()
                created_ = False
                constructions_ = New Dictionary(Of ExcelWrappers, IExcelWrapperFactory.WrapperConstructor)
            End Sub

            Private Shared fac_ As ExcelWrapperFactory
            Private Shared created_ As Boolean
            Private constructions_ As Dictionary(Of ExcelWrappers, IExcelWrapperFactory.WrapperConstructor)
        End Class

        '' Procedure registers all classes (that abide by the IWrapper contract)
        ''  with the factory - This is WHERE you may control the initial wrappers your aplication
        ''  supports.
        Public Sub RegisterStandardWrappers()

            ' Clearing first means only the 18 entries below exist afterwards. Of the 19 enum
            ' kinds, only OutputPtflStats is left out.
            TheExcelWrapperFactory.ClearAll()

            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.ParametersABS, AddressOf ABSParameters.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.PortfolioABS, AddressOf ABSPortfolio.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputConvergence, AddressOf OutputConvergence.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.ParametersCorp, AddressOf CorporateParameters.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.PortfolioCorp, AddressOf CorporatePortfolio.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.PortfolioPF, AddressOf PFPortfolio.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.ParametersPF, AddressOf PFParameters.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.MappingSME, AddressOf SMEMapping.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputLossDistributions, AddressOf OutputLossDistributions.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.ParametersSimulation, AddressOf SimulationParams.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputSimulationSummary, AddressOf OutputSimulationSummary.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.PortfolioSME, AddressOf SMEPortfolio.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputSMEPortStats, AddressOf OutputSMEPortStats.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputCorpPortStats, AddressOf OutputCorpPortStats.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputABSPortStats, AddressOf OutputABSPortStats.makeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputPFPortStats, AddressOf OutputPFPortStats.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.OutputPortfolioStats, AddressOf OutputPortfolioStats.MakeWrapper)
            TheExcelWrapperFactory().Register(WrapperFactory.ExcelWrappers.SMEStructureAnalysis, AddressOf SA.MakeWrapper)
        End Sub

    End Module

End Namespace
