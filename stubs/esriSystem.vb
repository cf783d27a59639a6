' Stand-in for ArcObjects (ESRI.ArcGIS.esriSystem): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.esriSystem

    Public Class Array
        Implements IArray

        Private ReadOnly _items As New System.Collections.Generic.List(Of Object)

        Public ReadOnly Property Count As Integer Implements IArray.Count
            Get
                Return _items.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal index As Integer) As Object Implements IArray.Element
            Get
                Return _items(index)
            End Get
        End Property

        Public Sub Add(ByVal unk As Object) Implements IArray.Add
            _items.Add(unk)
        End Sub

        Public Sub RemoveAll() Implements IArray.RemoveAll
            _items.Clear()
        End Sub
    End Class

    Public Class ArrayClass
        Inherits Array
    End Class

    ''' <summary>
    ''' esriDPGeography is 0 here, while ArcObjects' draw phases are bit flags and esriDPGeography
    ''' is 1, so a phase cast to or from an integer does not match.
    ''' </summary>
    Public Enum esriDrawPhase
        esriDPGeography = 0
    End Enum

    ''' <summary>
    ''' The numbers differ from ArcObjects' esriUnits, where esriFeet is 3; code that stores or
    ''' compares the integer value gets other units.
    ''' </summary>
    Public Enum esriUnits
        esriUnknownUnits = 0
        esriFeet = 1
        esriDecimalDegrees = 2
    End Enum

    Public Interface IArray
        ReadOnly Property Count As Integer
        ReadOnly Property Element(ByVal index As Integer) As Object
        Sub Add(ByVal unk As Object)
        Sub RemoveAll()
    End Interface

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    Public Interface IExtension
        ReadOnly Property Name As String
        Sub Startup(ByRef initializationData As Object)
        Sub Shutdown()
    End Interface

    Public Interface IName
        Function Open() As Object
    End Interface

    Public Interface IProgressor
        Property Message As String
        Sub Show()
        Sub Hide()
    End Interface

    Public Interface IPropertySet
        Function GetProperty(ByVal name As String) As Object
        Sub SetProperty(ByVal name As String, ByVal value As Object)
    End Interface

    Public Interface ISet
        ReadOnly Property Count As Integer
        Sub Add(ByVal unk As Object)
        Function [Next]() As Object
        Sub Reset()
    End Interface

    Public Interface IStepProgressor
        Inherits IProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Position As Integer
        Sub [Step]()
    End Interface

    Public Interface IStringArray
        ReadOnly Property Count As Integer
        ReadOnly Property Element(ByVal index As Integer) As String
        Sub Add(ByVal value As String)
    End Interface

    Public Interface ITrackCancel
        Property CancelOnClick As Boolean
        Property CancelOnKeyPress As Boolean
        Function [Continue]() As Boolean
        Sub Reset()
    End Interface

    Public Interface IUID
        Property Value As Object
        Property SubType As Integer
    End Interface

    ''' <summary>
    ''' Declares no members, unlike ArcObjects' IUnitConverter, which offers ConvertUnits; here the
    ''' converter can be created and passed on but cannot convert.
    ''' </summary>
    Public Interface IUnitConverter
    End Interface

    Public Class PropertySet
        Implements IPropertySet

        Private ReadOnly _values As New System.Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Function GetProperty(ByVal name As String) As Object Implements IPropertySet.GetProperty
            Dim value As Object = Nothing
            If name IsNot Nothing AndAlso _values.TryGetValue(name, value) Then Return value
            Return Nothing
        End Function

        Public Sub SetProperty(ByVal name As String, ByVal value As Object) Implements IPropertySet.SetProperty
            _values(name) = value
        End Sub
    End Class

    Public Class PropertySetClass
        Inherits PropertySet
    End Class

    Public Class [Set]
        Implements ISet

        Private ReadOnly _items As New System.Collections.Generic.List(Of Object)
        Private _position As Integer

        Public ReadOnly Property Count As Integer Implements ISet.Count
            Get
                Return _items.Count
            End Get
        End Property

        Public Sub Add(ByVal unk As Object) Implements ISet.Add
            If Not _items.Contains(unk) Then _items.Add(unk)
        End Sub

        Public Function [Next]() As Object Implements ISet.Next
            If _position >= _items.Count Then Return Nothing
            _position += 1
            Return _items(_position - 1)
        End Function

        Public Sub Reset() Implements ISet.Reset
            _position = 0
        End Sub
    End Class

    Public Class SetClass
        Inherits [Set]
    End Class

    Public Class StrArray
        Implements IStringArray

        Private ReadOnly _items As New System.Collections.Generic.List(Of String)

        Public ReadOnly Property Count As Integer Implements IStringArray.Count
            Get
                Return _items.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal index As Integer) As String Implements IStringArray.Element
            Get
                Return _items(index)
            End Get
        End Property

        Public Sub Add(ByVal value As String) Implements IStringArray.Add
            _items.Add(value)
        End Sub
    End Class

    Public Class StrArrayClass
        Inherits StrArray
    End Class

    Public Class UID
        Implements IUID

        Public Property Value As Object Implements IUID.Value
        Public Property SubType As Integer Implements IUID.SubType
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    Public Class UnitConverter
        Implements IUnitConverter
    End Class

    Public Class UnitConverterClass
        Inherits UnitConverter
    End Class

End Namespace
