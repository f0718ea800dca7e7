Namespace Models

    ''' <summary>One object of a storage bucket, as the list endpoint returns it.</summary>
    Public Class StorageFileInfo
        Public Property Name As String
        Public Property Id As String
        Public Property UpdatedAt As String
        Public Property CreatedAt As String
        Public Property Metadata As New StorageFileMetadata()
    End Class

    Public Class StorageFileMetadata
        Public Property Size As Long
        Public Property Mimetype As String
    End Class

End Namespace
