' Abstract base giving each importer two connection strings and a required Import method.
Namespace Database.Import
Public MustInherit Class DBImporter

    Public Property ImportConnectionString As String

    Public Property CurrentConnectionString As String

    Public MustOverride Sub Import()

End Class
End Namespace
