Namespace Processes
    ''' <summary>
    ''' Data status for importing portfolios etc
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DataStatus
        ''' <summary>
        ''' valid is 0, so an unassigned DataStatus reads as valid.
        ''' </summary>
        valid = 0
        invalid = 1
    End Enum
End Namespace
