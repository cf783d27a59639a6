''' <summary>
''' Lets hashed collections treat two Feature2MetadataItem objects as equal when both PermID and
''' MetaProcessID match by case-sensitive string value, whatever the instances. Equals counts the
''' same reference or two Nothings as equal, and only one Nothing as unequal. GetHashCode maps
''' Nothing items and Nothing strings to 0 and XORs the two string hashes, so swapping the two
''' values gives the same hash but not equality.
''' </summary>
Public Class Feature2MetadataItemComparer
    Implements IEqualityComparer(Of Feature2MetadataItem)


    Public Overloads Function Equals(ByVal pFeature2MetadataItem1 As Feature2MetadataItem, ByVal pFeature2MetadataItem2 As Feature2MetadataItem) As Boolean Implements IEqualityComparer(Of Feature2MetadataItem).Equals
        If pFeature2MetadataItem1 Is pFeature2MetadataItem2 Then
            Return True
        ElseIf pFeature2MetadataItem1 Is Nothing OrElse pFeature2MetadataItem2 Is Nothing Then
            Return False
        Else : Return Object.Equals(pFeature2MetadataItem1.PermID, pFeature2MetadataItem2.PermID) AndAlso Object.Equals(pFeature2MetadataItem1.MetaProcessID, pFeature2MetadataItem2.MetaProcessID)
        End If
    End Function

    Public Overloads Function GetHashCode(ByVal pFeature2MetadataItem As Feature2MetadataItem) As Integer Implements IEqualityComparer(Of Feature2MetadataItem).GetHashCode
        If pFeature2MetadataItem Is Nothing Then
            Return 0
        Else : Dim hashPermID As Integer = If(pFeature2MetadataItem.PermID Is Nothing, 0, pFeature2MetadataItem.PermID.GetHashCode())
            Dim hashMetaProcessID As Integer = If(pFeature2MetadataItem.MetaProcessID Is Nothing, 0, pFeature2MetadataItem.MetaProcessID.GetHashCode())
            Return hashPermID Xor hashMetaProcessID
        End If
    End Function
End Class
