' Pairs a folder path with a message category foreign key.
Namespace Database.Model
    Public Class import_folder

        Public Property Id As Guid
        Public Property FolderPath As String
        Public Property fk_message_categories_id As Guid

    End Class
End Namespace
