Imports System.Windows.Forms
Imports Microsoft.Office.Core

Imports VBAdaptor.DataModel
Imports VBAdaptor.PcmTypes

Namespace Processes
    ''' <summary>
    ''' Toolbar actions and simulation events. Every implementation is also IDisposable.
    ''' </summary>
    Public Interface IActions
        Inherits IDisposable

#Region "EXCEL CODES TO MOVE TO A WRAPPER"
        'Save and open portfolios

        Sub ExamplePortfolios(_ctrl As CommandBarButton, ByRef _cancel As Boolean)
        ''' <summary>
        ''' Every toolbar member takes a CommandBarButton and a ByRef Boolean, the shape of the
        ''' Office CommandBarButton Click handler, so any implementation can be wired straight to a
        ''' button's Click event and may set _cancel.
        ''' </summary>
        Sub ClearPortfolios(_ctrl As CommandBarButton, ByRef _cancel As Boolean)
        Sub ClearAll(_ctrl As CommandBarButton, ByRef _cancel As Boolean)
        Sub ClearThis(_ctrl As CommandBarButton, ByRef _cancel As Boolean)

        ''' <summary>
        ''' Here the type is fully qualified, while the members above use the short name through
        ''' Imports; both spellings name the same CommandBarButton type.
        ''' </summary>
        Sub LoadPortfolio(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub SavePortfolio(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub SavePCMFile(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        'Validation
        Sub Validate(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        Sub TraceNextError(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub TraceLastError(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        'model related
        Sub PasteValues(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub RunSimulation(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        Sub GotoSheet(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        ''' <summary>
        ''' The reset and zero actions come in All and This variants, like ClearAll and ClearThis
        ''' above, and each variant is a separate member every implementation must supply.
        ''' </summary>
        Sub ResetDefaultsAll(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub ResetDefaultsThis(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        ''' <summary>
        ''' Visual Basic names are case-insensitive, so the lower-case s in setZeroAll and
        ''' setZeroThis does not stop callers from writing SetZeroAll.
        ''' </summary>
        Sub setZeroAll(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub setZeroThis(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
#End Region

        'help
        Sub HelpPCMUserguide(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        ''' <summary>
        ''' The five help members share one signature, so any of them can be bound to a toolbar
        ''' button in the same way.
        ''' </summary>
        Sub HelpCorporateCriteria(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub HelpStructuredFinanceCriteria(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub HelpSMECorporateCriteria(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub HelpPublicFinanceCriteria(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        Sub RunSMESurveillanceFramework(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        ''' <summary>
        ''' Adding a further GenerateCFModelInputs variant means adding a member here, and every
        ''' class that implements IActions then has to add it as well.
        ''' </summary>
        Sub GenerateCFModelInputsCLOEMEA(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub GenerateCFModelInputsCLOUS(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub GenerateCFModelInputsSME(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        Sub LoadAssumptionsSA(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)
        Sub LoadAssumptionsSME(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        Sub GenerateReport(_ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean)

        'Methods
        Sub InitialiseSimulation()

        'Events
        Event SimulationStart()
        ''' <summary>
        ''' SimulationStart and SimulationFinish carry no arguments, so listeners learn only that a
        ''' run began or ended.
        ''' </summary>
        Event SimulationFinish()
        ''' <summary>
        ''' Carries the text and the MessageBoxButtons to show, leaving the dialog itself to the
        ''' listener.
        ''' </summary>
        Event PassMessage(_message As String, _buttons As MessageBoxButtons)
        ''' <summary>
        ''' Sends the asset types and the hidable regions, each with its toggler.
        ''' </summary>
        Event UpdateToolBar(_assetTypes As List(Of AssetTypes),
                            _hidableRegions As Dictionary(Of Locations.HidableRegions, Toggler))

    End Interface
End Namespace
