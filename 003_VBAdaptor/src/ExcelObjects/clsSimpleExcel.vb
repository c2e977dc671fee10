Option Explicit On 

Imports System.Runtime.InteropServices.Marshal
Namespace ExcelObjects
''' <summary>
''' Owns the Range reference it is given. Dispose releases it, and no finalizer is declared, so the
''' reference is only released if Dispose is called.
''' </summary>
Public Class SimpleRange
    Implements IDisposable

    Private obj_ As Microsoft.Office.Interop.Excel.Range

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The release runs once. A second Dispose only sets the flag again. The disposing argument
        ' does not change what is released.
        If Not Me.disposedValue Then
            pvUtilities.ReleaseAnyComObject(obj_)

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Constructors/Properties"
    ''' <summary>
    ''' We call the method with any parameters we need as well as any localized data 
    ''' we submit for processing or where additional functionality is desired.
    ''' This means that the __New() Sub is really a process constructor method 
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(ByVal _in As Microsoft.Office.Interop.Excel.Range)
        obj_ = _in

    End Sub

    ''' <summary>
    ''' This returns the wrapped reference itself. It must not be used after Dispose has released
    ''' it.
    ''' </summary>
    Public ReadOnly Property Obj() As Microsoft.Office.Interop.Excel.Range
        Get
            Return obj_


        End Get

    End Property

#End Region

End Class

''' <summary>
''' Owns the Worksheet reference it is given. It is released only through Dispose.
''' </summary>
Public Class SimpleSheet
    Implements IDisposable


    Private obj_ As Microsoft.Office.Interop.Excel.Worksheet

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            pvUtilities.ReleaseAnyComObject(obj_)

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#Region "Constructors/Properties"
    Sub New(ByVal _in As Microsoft.Office.Interop.Excel.Worksheet)
        obj_ = _in

    End Sub

    Public ReadOnly Property Obj() As Microsoft.Office.Interop.Excel.Worksheet
        Get
            Return obj_


        End Get

    End Property

#End Region


End Class

''' <summary>
''' Owns the Workbook reference it is given. Dispose releases the reference but does not close the
''' workbook.
''' </summary>
Public Class SimpleBook
    Implements IDisposable

    Private obj_ As Microsoft.Office.Interop.Excel.Workbook

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            pvUtilities.ReleaseAnyComObject(obj_)

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Constructors/Properties"
    ''' <summary>
    ''' We call the method with any parameters we need as well as any localized data 
    ''' we submit for processing or where additional functionality is desired.
    ''' This means that the __New() Sub is really a process constructor method 
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(ByVal _in As Microsoft.Office.Interop.Excel.Workbook)
        obj_ = _in

    End Sub


    Public ReadOnly Property Obj() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return obj_


        End Get

    End Property

#End Region

End Class
End Namespace
