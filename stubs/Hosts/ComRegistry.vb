' Stand-in for the COM registry of the ArcGIS hosts (ProgIDs, CLSIDs, component categories); not ESRI's library.
'
' Shared hosting pieces, used by every host (ArcMap now, ArcCatalog later); nothing in here knows a host:
'   ComRegistry.Resolve(value)           a ProgID or "{GUID}" (a UID.Value) -> the managed Type, found by reflection over
'                                        the loaded assemblies: ProgId attribute or full type name; Guid attribute,
'                                        ComClass ClassID or a `ClassId` const. Interfaces resolve too (IMap.Layers filters).
'   ComRegistry.CreateInstance(value, subType)   a new object of that type; ICommandSubType.SetSubType(subType) when it has one.
'   ComponentCategories.Learn(assembly)  calls each type's <ComRegisterFunction> method (with the Type, or with the key
'                                        "HKEY_CLASSES_ROOT\CLSID\{guid}"); ADF.CATIDs.<Category>.Register records the
'                                        type under that category name ("EditorExtensions", "MxCommands", "MxCommandBars",
'                                        "GxCommands", "GxCommandBars"). ComponentCategories.TypesIn(category) lists them.

Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace StandIn.Hosts

    Public NotInheritable Class ComRegistry

        Private Shared ReadOnly _byProgId As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly _byGuid As New Dictionary(Of Guid, Type)
        Private Shared ReadOnly _indexed As New HashSet(Of Assembly)

        ''' <summary>The type a ProgID, a full type name or a CLSID/IID ("{...}" or bare) names; Nothing when none is loaded.</summary>
        Public Shared Function Resolve(ByVal value As Object) As Type
            If value Is Nothing Then Return Nothing
            Dim s As String = value.ToString().Trim()
            If s = "" Then Return Nothing
            SyncLock _byProgId
                IndexLoadedAssemblies()
                Dim t As Type = Nothing
                Dim g As Guid
                If Guid.TryParse(s, g) Then
                    _byGuid.TryGetValue(g, t)
                Else
                    _byProgId.TryGetValue(s, t)
                End If
                Return t
            End SyncLock
        End Function

        ''' <summary>The ProgID the host shows for a type: its ProgId attribute, else its full name.</summary>
        Public Shared Function ProgIdOf(ByVal t As Type) As String
            Dim p = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute), False), ProgIdAttribute)
            Return If(p IsNot Nothing AndAlso p.Value <> "", p.Value, t.FullName)
        End Function

        ''' <summary>The CLSID of a type: Guid attribute, ComClass ClassID or a ClassId const.</summary>
        Public Shared Function ClassIdOf(ByVal t As Type) As Guid
            Dim g = CType(Attribute.GetCustomAttribute(t, GetType(GuidAttribute), False), GuidAttribute)
            Dim s As String = If(g IsNot Nothing, g.Value, Nothing)
            If s Is Nothing Then
                Dim cc = CType(Attribute.GetCustomAttribute(t, GetType(Microsoft.VisualBasic.ComClassAttribute), False), Microsoft.VisualBasic.ComClassAttribute)
                If cc IsNot Nothing Then s = cc.ClassID
            End If
            If s Is Nothing Then
                Dim f = t.GetField("ClassId", BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                If f IsNot Nothing AndAlso f.IsLiteral AndAlso f.FieldType Is GetType(String) Then s = CStr(f.GetRawConstantValue())
            End If
            Dim result As Guid
            If s IsNot Nothing AndAlso Guid.TryParse(s, result) Then Return result
            Return Guid.Empty
        End Function

        ''' <summary>Creates the object a ProgID/CLSID names (a public class with a parameterless constructor); Nothing when
        ''' the name resolves to no class. A constructor's exception is passed on (unwrapped).</summary>
        Public Shared Function CreateInstance(ByVal value As Object, Optional ByVal subType As Integer = 0) As Object
            Dim t As Type = Resolve(value)
            If t Is Nothing OrElse Not t.IsClass OrElse t.IsAbstract Then Return Nothing
            Dim o As Object
            Try
                o = Activator.CreateInstance(t)
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                Throw ex.InnerException
            End Try
            If TypeOf o Is ESRI.ArcGIS.SystemUI.ICommandSubType Then DirectCast(o, ESRI.ArcGIS.SystemUI.ICommandSubType).SetSubType(subType)
            Return o
        End Function

        Private Shared Sub IndexLoadedAssemblies()
            For Each a In AppDomain.CurrentDomain.GetAssemblies()
                If _indexed.Contains(a) Then Continue For
                _indexed.Add(a)
                If a.IsDynamic OrElse a.GlobalAssemblyCache Then Continue For
                Dim types As Type()
                Try
                    types = a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
                Catch
                    Continue For
                End Try
                For Each t In types
                    If Not t.IsPublic AndAlso Not t.IsNestedPublic Then Continue For
                    If Not (t.IsClass OrElse t.IsInterface) Then Continue For
                    Dim progId As String = ProgIdOf(t)
                    ' The first type wins; an explicit ProgId attribute wins over a full name.
                    If Not _byProgId.ContainsKey(progId) Then _byProgId(progId) = t
                    If Not _byProgId.ContainsKey(t.FullName) Then _byProgId(t.FullName) = t
                    Dim g As Guid = ClassIdOf(t)
                    If g <> Guid.Empty AndAlso Not _byGuid.ContainsKey(g) Then _byGuid(g) = t
                Next
            Next
        End Sub
    End Class

    Public NotInheritable Class ComponentCategories

        Private Shared ReadOnly _members As New Dictionary(Of String, List(Of Type))(StringComparer.OrdinalIgnoreCase)
        Private Shared _registering As Type
        Private Shared ReadOnly _assemblies As New List(Of Assembly)

        ''' <summary>The assemblies Learn has read (the loaded add-ins).</summary>
        Public Shared ReadOnly Property Assemblies As List(Of Assembly)
            Get
                Return New List(Of Assembly)(_assemblies)
            End Get
        End Property

        ''' <summary>Runs the <ComRegisterFunction> of every public class of the assembly, as regasm would.
        ''' Returns the messages of registration functions that failed.</summary>
        Public Shared Function Learn(ByVal assembly As Assembly) As List(Of String)
            Dim failures As New List(Of String)
            If Not _assemblies.Contains(assembly) Then _assemblies.Add(assembly)
            For Each t In assembly.GetTypes()
                If Not t.IsClass OrElse Not (t.IsPublic OrElse t.IsNestedPublic) Then Continue For
                For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                    If m.GetCustomAttributes(GetType(ComRegisterFunctionAttribute), False).Length = 0 Then Continue For
                    Dim ps = m.GetParameters()
                    If ps.Length <> 1 Then Continue For
                    Dim arg As Object = If(ps(0).ParameterType Is GetType(String), CObj(KeyOf(t)), CObj(t))
                    _registering = t
                    Try
                        m.Invoke(Nothing, {arg})
                    Catch ex As TargetInvocationException
                        failures.Add(t.FullName & ": " & If(ex.InnerException, ex).Message)
                    Finally
                        _registering = Nothing
                    End Try
                Next
            Next
            Return failures
        End Function

        ''' <summary>The registry key a registration function receives for a type.</summary>
        Private Shared Function KeyOf(ByVal t As Type) As String
            Return String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", ComRegistry.ClassIdOf(t))
        End Function

        ''' <summary>Called by ADF.CATIDs.*.Register: records the class the key names under the category.</summary>
        Public Shared Sub Register(ByVal category As String, ByVal regKey As String)
            Dim t As Type = TypeOfKey(regKey)
            If t Is Nothing Then Return
            SyncLock _members
                If Not _members.ContainsKey(category) Then _members(category) = New List(Of Type)
                If Not _members(category).Contains(t) Then _members(category).Add(t)
            End SyncLock
        End Sub

        Public Shared Sub Unregister(ByVal category As String, ByVal regKey As String)
            Dim t As Type = TypeOfKey(regKey)
            SyncLock _members
                If t IsNot Nothing AndAlso _members.ContainsKey(category) Then _members(category).Remove(t)
            End SyncLock
        End Sub

        ''' <summary>The types registered under a category, in registration order.</summary>
        Public Shared Function TypesIn(ByVal category As String) As List(Of Type)
            SyncLock _members
                Return If(_members.ContainsKey(category), New List(Of Type)(_members(category)), New List(Of Type))
            End SyncLock
        End Function

        ''' <summary>The categories a type is registered under.</summary>
        Public Shared Function CategoriesOf(ByVal t As Type) As List(Of String)
            SyncLock _members
                Return _members.Where(Function(kv) kv.Value.Contains(t)).Select(Function(kv) kv.Key).ToList()
            End SyncLock
        End Function

        ' The key's {guid} names the class; while Learn runs a type's function, that type is the one meant.
        Private Shared Function TypeOfKey(ByVal regKey As String) As Type
            If regKey Is Nothing Then Return Nothing
            Dim i As Integer = regKey.LastIndexOf("{"c)
            Dim g As Guid
            If i >= 0 AndAlso Guid.TryParse(regKey.Substring(i), g) Then
                If _registering IsNot Nothing AndAlso ComRegistry.ClassIdOf(_registering) = g Then Return _registering
                Dim t As Type = ComRegistry.Resolve(g.ToString("B"))
                If t IsNot Nothing Then Return t
            End If
            Return _registering
        End Function
    End Class

End Namespace
