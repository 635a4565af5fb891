' Wraps a COM object passed in by the caller and hands it to PubWeb.ReleaseComObject when
' disposed, so a Using block can scope the object's lifetime.
Imports ESWeb10.ESWeb10
Imports System.Runtime.Serialization.Formatters.Binary
Namespace Global.ESWeb10
Public Class EsComWrapper

    Implements IDisposable

    Private m_comObj As Object
    Private m_disposedValue As Boolean = False

    Public Sub New(ByRef comObj As Object)
        m_comObj = comObj
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_disposedValue AndAlso m_comObj IsNot Nothing Then
            Call Global.ESWeb10.ESWeb10.PubWeb.ReleaseComObject(m_comObj)
        End If

        ' The flag is set even when the wrapped object was Nothing, so any later Dispose call
        ' skips the release.
        m_disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
