''' <summary>
''' Bundles what is needed to add one Office command bar button: an internal name, a caption, an
''' icon from ExcelButtonIcons, optional tooltip text and the Click handler to attach. Every value
''' is set in a constructor and exposed read-only, so a descriptor cannot change after it is
''' created. The four-argument constructor leaves the tooltip as an empty string. FaceId converts
''' the icon enum to the Integer that a command bar face id expects.
''' </summary>
Public Class ToolBarButtonsHelper

    Private name_ As String
    Private caption_ As String
    Private id_ As ExcelButtonIcons
    Private toolTipText_ As String
    Private action_ As Microsoft.Office.Core._CommandBarButtonEvents_ClickEventHandler

    Public Sub New(_name As String, _caption As String, _id As ExcelButtonIcons, _action As Microsoft.Office.Core._CommandBarButtonEvents_ClickEventHandler)

        name_ = _name
        caption_ = _caption
        id_ = _id
        action_ = _action
        toolTipText_ = ""
    End Sub

    Public Sub New(_name As String, _caption As String, _tooltiptext As String, _id As ExcelButtonIcons, _action As Microsoft.Office.Core._CommandBarButtonEvents_ClickEventHandler)

        name_ = _name
        caption_ = _caption
        id_ = _id
        action_ = _action
        toolTipText_ = _tooltiptext

    End Sub

    Public ReadOnly Property Name As String
        Get
            Return name_
        End Get
    End Property

    Public ReadOnly Property Caption As String
        Get
            Return caption_
        End Get
    End Property

    Public ReadOnly Property FaceId() As Integer
        Get
            Return CInt(id_)
        End Get
    End Property

    Public ReadOnly Property ToolTipText As String
        Get
            Return toolTipText_
        End Get
    End Property

    Public ReadOnly Property Action As Microsoft.Office.Core._CommandBarButtonEvents_ClickEventHandler
        Get
            Return action_
        End Get
    End Property


End Class
