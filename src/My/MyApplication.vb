Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' The add-in's own assembly: its title, version and folder (where HEMConfig.xml and the help
        ''' files lie). The base property describes the host program when the host is managed.
        ''' </summary>
        Public Shadows ReadOnly Property Info As ApplicationServices.AssemblyInfo
            Get
                Return New ApplicationServices.AssemblyInfo(GetType(MyApplication).Assembly)
            End Get
        End Property
    End Class
End Namespace
