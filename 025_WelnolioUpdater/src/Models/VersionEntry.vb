Namespace Models

    ''' <summary>A remote update package and the version parsed from its file name.</summary>
    Public Class VersionEntry
        ''' <summary>
        ''' All three values are set once by the constructor and never change.
        ''' </summary>
        Public ReadOnly Property FileName As String
        Public ReadOnly Property Version As Version
        Public ReadOnly Property Size As Long

        Public Sub New(fileName As String, version As Version, size As Long)
            Me.FileName = fileName
            Me.Version = version
            Me.Size = size
        End Sub

        Public ReadOnly Property VersionDisplay As String
            Get
                ' The display text is derived from Version on each read via
                ' VersionHelper.FormatVersion.
                Return Services.VersionHelper.FormatVersion(Version)
            End Get
        End Property

        Public ReadOnly Property FileSizeDisplay As String
            Get
                ' FormatBytes turns the raw byte count into display text each time it is read.
                Return Services.UpdaterService.FormatBytes(Size)
            End Get
        End Property
    End Class

End Namespace
