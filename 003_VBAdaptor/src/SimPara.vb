' Holds one process-wide set of simulation settings: model choice, which asset classes to include,
' deal name and mode, evaluation date, thread and simulation counts, and three yes/no switches
' kept as text. Instance builds the object on first use and hands the same object to every later
' caller, so a change made through one reference is seen by all. Destruct only clears the created
' flag, and the next Instance call then builds a fresh object with the constructor defaults. The
' yes/no switches are written as strings and read back as Booleans through their get functions.
Imports VBAdaptor.PcmTypes

Public Class SimPara

    ''' <summary>
    ''' The one shared object. It stays referenced after Destruct until Instance replaces it.
    ''' </summary>
    Private Shared instance_ As SimPara
    ''' <summary>
    ''' Tells Instance whether instance_ is current. Destruct clears it so that the next Instance
    ''' call rebuilds the object.
    ''' </summary>
    Private Shared created_ As Boolean
    Private Shared initializeParas_ As Boolean '20140611
    Private mdlChoice As pvModels
    Private selectABS_ As Boolean
    Private selectLCorp_ As Boolean
    Private selectSMECorp_ As Boolean
    Private selectPF_ As Boolean
    Private strDealName As String
    Private strDealMode As String
    Private strPDTS As String
    Private strEvaluationDate As String
    Private dateEvaluationDate As Date
    Private intNumThreads As Integer
    Private intNumSimulations As Integer
    ''' <summary>
    ''' These three switches are stored as free text such as "yes" or "no". Only the get functions
    ''' turn them into Booleans.
    ''' </summary>
    Private ynLoadCorrelations As String
    Private ynLoadSimParameters As String
    Private ynShowPortfolioDefaultTiming As String

    ''' <summary>
    ''' Private, so objects come only from Instance. Instance sets created_ to True after this
    ''' constructor returns, so the False written here does not survive the first call.
    ''' </summary>
    Private Sub New()
        created_ = False
        initializeParas_ = True
        mdlChoice = pvModels.STANDARD
        ' The four asset-class switches are set through their properties, which only store the
        ' value.
        SelectABS = True
        SelectLCorp = True
        SelectSMECorp = True
        SelectPF = True
        strDealName = "TestDeal"
        strDealMode = ""
        strPDTS = ""
        ' The text and Date forms of the evaluation date start from the same day but are separate
        ' fields, so setting one later does not update the other. Today.ToString formats with the
        ' current culture and includes the midnight time.
        strEvaluationDate = Today.ToString
        dateEvaluationDate = Today
        intNumThreads = 1
        intNumSimulations = 1000
        ynLoadCorrelations = "yes"
        ynLoadSimParameters = "yes"
        ynShowPortfolioDefaultTiming = "yes"
    End Sub

    ''' <summary>
    ''' Returns the existing object while created_ is True. Otherwise a new object replaces it and
    ''' every value set on the old one is dropped.
    ''' </summary>
    Public Shared Function Instance() As SimPara

        If Not created_ Then
            instance_ = New SimPara()
            created_ = True
        End If

        Return instance_

    End Function

    ''' <summary>
    ''' Does not reset the current object, so anyone still holding it keeps its values. Only callers
    ''' of Instance get a new object.
    ''' </summary>
    Public Sub Destruct()
        created_ = False
    End Sub

    Public Property InitializeParas() As Boolean
        'Purpose:1-temporary param
        'initialize param's data, do not initialize param's data (on a new sheet, a save as etc)
        Get
            Return initializeParas_
        End Get
        Set(_initializeParas As Boolean)
            initializeParas_ = _initializeParas
        End Set
    End Property
    Public Property ModelChoice() As pvModels
        Get
            Return mdlChoice
        End Get
        Set(_mdlChoice As pvModels)
            mdlChoice = _mdlChoice
        End Set
    End Property
    Public Property SelectABS() As Boolean
        Get
            Return selectABS_
        End Get
        Set(_selectABS As Boolean)
            selectABS_ = _selectABS
        End Set
    End Property
    Public Property SelectLCorp() As Boolean
        Get
            Return selectLCorp_
        End Get
        Set(_selectLCorp As Boolean)
            selectLCorp_ = _selectLCorp
        End Set
    End Property
    Public Property SelectSMECorp() As Boolean
        Get
            Return selectSMECorp_
        End Get
        Set(_selectSMECorp As Boolean)
            selectSMECorp_ = _selectSMECorp
        End Set
    End Property
    Public Property SelectPF() As Boolean
        Get
            Return selectPF_
        End Get
        Set(_selectPF As Boolean)
            selectPF_ = _selectPF
        End Set
    End Property
    Public Property DealName() As String
        Get
            Return strDealName
        End Get
        Set(_strDealName As String)
            strDealName = _strDealName
        End Set
    End Property
    Public Property PDTS() As String
        Get
            Return strPDTS
        End Get
        Set(_strPDTS As String)
            strPDTS = _strPDTS
        End Set
    End Property
    Public Property DealMode() As String
        Get
            Return strDealMode
        End Get
        Set(_strDealMode As String)
            strDealMode = _strDealMode
        End Set
    End Property
    Public Property EvaluationDateStr() As String
        Get
            Return strEvaluationDate
        End Get
        Set(_strEvaluationDate As String)
            strEvaluationDate = _strEvaluationDate
        End Set
    End Property
    Public Property EvaluationDateDate() As Date
        Get
            Return dateEvaluationDate
        End Get
        Set(_dateEvaluationDate As Date)
            dateEvaluationDate = _dateEvaluationDate
        End Set
    End Property
    Public Property NumThreads() As Integer
        Get
            Return intNumThreads
        End Get
        Set(_intNumThreads As Integer)
            intNumThreads = _intNumThreads
        End Set
    End Property
    Public Property NumSimulations() As Integer
        Get
            Return intNumSimulations
        End Get
        Set(_intNumSimulations As Integer)
            intNumSimulations = _intNumSimulations
        End Set
    End Property
    Public WriteOnly Property setLoadCorrelations() As String
        'Purpose:1-temporary param
        'reads correlations from parameter sheet or uses file based  if true reads parameter sheet
        Set(_ynLoadCorrelations As String)
            ynLoadCorrelations = _ynLoadCorrelations
        End Set
    End Property
    ''' <summary>
    ''' Trims and lower-cases the stored text before comparing it. So " Yes " gives True, while "y",
    ''' "true" or an empty string give False.
    ''' </summary>
    Public Function getLoadCorrelations() As Boolean
        Dim bLoadCorrelations As Boolean = False
        If LCase(Trim(ynLoadCorrelations)) = "yes" Then bLoadCorrelations = True
        Return bLoadCorrelations
    End Function
    Public WriteOnly Property setLoadSimParameters() As String
        'Purpose:1-temporary param
        'reads simulation controls from parameter sheet or uses file based  if true reads parameter sheet
        Set(_ynLoadSimParameters As String)
            ynLoadSimParameters = _ynLoadSimParameters
        End Set
    End Property
    ''' <summary>
    ''' Same rule as getLoadCorrelations: only text equal to "yes" after trimming and lower-casing
    ''' counts as True.
    ''' </summary>
    Public Function getLoadSimParameters() As Boolean
        Dim bLoadSimParameters As Boolean = False
        If LCase(Trim(ynLoadSimParameters)) = "yes" Then bLoadSimParameters = True
        Return bLoadSimParameters
    End Function
    ''' <summary>
    ''' Stored as text, like the other two switches.
    ''' </summary>
    Public WriteOnly Property ShowPortfolioDefaultTiming() As String
        'Purpose:1-temporary param
        'shows portfolio period default timing 
        Set(_ynShowPortfolioDefaultTiming As String)
            ynShowPortfolioDefaultTiming = _ynShowPortfolioDefaultTiming
        End Set
    End Property

End Class
