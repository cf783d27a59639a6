' Stand-in for ArcObjects (ESRI.ArcGIS.ADF): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.ADF

    ''' <summary>Releases COM objects; there is no COM here, so a managed object is left alone.</summary>
    Public Class ComReleaser
        Implements IDisposable

        Public Sub ManageLifetime(ByVal o As Object)
        End Sub

        Public Shared Sub ReleaseCOMObject(ByVal o As Object)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
