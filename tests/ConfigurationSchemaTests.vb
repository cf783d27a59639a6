Imports VELVATEC.EVVALIN.DORDEZO
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' The embedded ConfigurationSchema.xml drives the application tables of every import and
''' conversion, and the schema versions that the NHD conversions accept.
''' </summary>
Public Class ConfigurationSchemaTests

    <Fact>
    Public Sub ApplicationTableTakesItsFieldsAndFlagsFromTheEmbeddedSchema()
        Dim pTable As New ApplicationTable()
        Dim pPermID As ApplicationField = pTable.Field(ehem_FieldName.PERMANENT_IDENTIFIER)
        Assert.NotNull(pPermID)
        Assert.Equal(ehem_FieldName.PERMANENT_IDENTIFIER, pPermID.FieldName)
        Assert.True(pPermID.Required)
        Assert.True(pPermID.Base)
        ' An unbound table knows no index for any field.
        Assert.Equal(-1, pPermID.Index)
        Assert.False(pTable.Field(ehem_FieldName.HEMIMPSUCC).Base)
    End Sub

    <Fact>
    Public Sub SupportedSchemaVersionsAreReadFromTheEmbeddedSchema()
        mdlSharedNew.GetSupportVersions()
        Assert.Equal({"2.2"}, mdlSharedNew.List_SupportVersion.ToArray())
    End Sub

End Class
