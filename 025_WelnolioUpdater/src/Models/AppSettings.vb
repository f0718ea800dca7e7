Namespace Models

    ''' <summary>
    ''' The updater's settings, read from appsettings.json beside the executable.
    ''' </summary>
    Public Class AppSettings
        ''' <summary>Base address of the storage server; it must end with a slash.</summary>
        Public Property SupabaseUrl As String
        Public Property SupabaseAnonKey As String
        Public Property BucketName As String
        Public Property BucketIsPublic As Boolean
        Public Property WelnolioExecutableName As String
        Public Property TempFolderName As String
        Public Property AutoUpdateCountdownSeconds As Integer
    End Class

End Namespace
