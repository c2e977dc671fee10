''' <summary>
''' What the main form's progress bar and its label show: the form copies these onto its controls.
''' </summary>
Public Class ProgressBarWrapper
    Private percentComplete_ As Integer
    Private label_ As String
    Private visible_ As Boolean

    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Back to 0%, no label, hidden.
    ''' </summary>
    Public Sub Reset()
        percentComplete_ = 0
        label_ = ""
        visible_ = False
    End Sub

    Public Sub SetLabel(_label As String)
        label_ = _label
    End Sub

    Public Sub Unhide()
        visible_ = True
    End Sub

    ''' <summary>
    ''' Kept within 0 to 100, the range ProgressBar.Value takes.
    ''' </summary>
    Public Sub UpdateProgress(_pct As Integer)
        percentComplete_ = Math.Max(0, Math.Min(100, _pct))
    End Sub

    Public ReadOnly Property PercentComplete As Integer
        Get
            Return percentComplete_
        End Get
    End Property

    Public ReadOnly Property Label As String
        Get
            Return label_
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return visible_
        End Get
    End Property
End Class
