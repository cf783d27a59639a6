' Stand-in for ArcObjects (ESRI.ArcGIS.ADF.CATIDs): component categories; registering records the class for the hosts (StandIn.Hosts.ComponentCategories).

Namespace ESRI.ArcGIS.ADF.CATIDs

    Public Class EditorExtensions
        ''' <summary>
        ''' ESRI's Register writes the category under the class's key in the Windows registry; here
        ''' nothing reaches the registry.
        ''' </summary>
        Public Shared Sub Register(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Register("EditorExtensions", regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Unregister("EditorExtensions", regKey)
        End Sub
    End Class

    Public Class GxCommandBars
        Public Shared Sub Register(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Register("GxCommandBars", regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Unregister("GxCommandBars", regKey)
        End Sub
    End Class

    Public Class GxCommands
        Public Shared Sub Register(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Register("GxCommands", regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Unregister("GxCommands", regKey)
        End Sub
    End Class

    Public Class MxCommandBars
        Public Shared Sub Register(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Register("MxCommandBars", regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Unregister("MxCommandBars", regKey)
        End Sub
    End Class

    Public Class MxCommands
        Public Shared Sub Register(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Register("MxCommands", regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            StandIn.Hosts.ComponentCategories.Unregister("MxCommands", regKey)
        End Sub
    End Class

End Namespace
