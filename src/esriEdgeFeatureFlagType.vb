''' <summary>
''' Kinds of edge flag that an imported point gives MakeFlag; the value picks the flag's marker
''' symbol (MakeMarkerSym: 0 yellow, location found).
''' </summary>
Public Enum esriEdgeFeatureFlagType
    esriEFTAmbiguous = 0
End Enum
