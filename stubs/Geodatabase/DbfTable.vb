' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): dBASE tables (*.dbf) in a workspace folder, read as tables the way
' a shapefile workspace shows them; read by NetTopologySuite.IO.Esri.Shapefile; not ESRI's library.
Imports System.Data
Imports NetTopologySuite.IO.Esri.Dbf

Namespace ESRI.ArcGIS.Geodatabase

    Partial Friend Class Table

        ''' <summary>A dBASE table as a table: Character fields are strings, Numeric without decimals integers, other
        ''' numbers doubles, Date dates, Logical strings; OBJECTID numbers the records 1..n. Nothing when it cannot be
        ''' read.</summary>
        Friend Shared Function LoadDbf(ByVal ws As Workspace, ByVal name As String, ByVal file As String) As Table
            Dim dt As New DataTable(name)
            Try
                Using reader As New DbfReader(file, Nothing)
                    For Each f In reader.Fields
                        Dim type As esriFieldType = esriFieldType.esriFieldTypeString
                        Select Case f.FieldType
                            Case DbfType.Numeric
                                type = If(f.NumericScale = 0 AndAlso f.Length < 10, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)
                            Case DbfType.Float
                                type = esriFieldType.esriFieldTypeDouble
                            Case DbfType.Date
                                type = esriFieldType.esriFieldTypeDate
                        End Select
                        Dim c As DataColumn = dt.Columns.Add(f.Name, ClrType(type))
                        c.ExtendedProperties("FieldType") = type.ToString()
                        If type = esriFieldType.esriFieldTypeString Then c.ExtendedProperties("Length") = f.Length.ToString()
                    Next
                    Do While reader.Read()
                        Dim values As New List(Of Object)
                        For Each f In reader.Fields
                            values.Add(If(f.IsNull OrElse f.Value Is Nothing, DBNull.Value, Convert.ChangeType(f.Value, dt.Columns(values.Count).DataType, Globalization.CultureInfo.InvariantCulture)))
                        Next
                        dt.Rows.Add(values.ToArray())
                    Loop
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
            Return New Table(ws, name, dt)
        End Function
    End Class

End Namespace
