Imports System.IO
Imports SharpCompress.Archives.SevenZip
Imports SharpCompress.Common
Imports SharpCompress.Readers

Namespace Services

    ''' <summary>
    ''' Unpacks .7z update packages with SharpCompress.
    ''' </summary>
    Public Module ExtractorService

        ''' <summary>Number of files (folders not counted) in the archive.</summary>
        Public Function CountEntries(archivePath As String) As Integer
            Using archive = SevenZipArchive.Open(archivePath)
                Return archive.Entries.Where(Function(e) Not e.IsDirectory).Count()
            End Using
        End Function

        ''' <summary>
        ''' Extracts every file into destFolder with its folders, overwriting what is there, except
        ''' files named skipFileName (the running updater). Reports (done, total, entry) per file.
        ''' </summary>
        Public Function ExtractAsync(archivePath As String, destFolder As String, skipFileName As String,
                                     progress As Action(Of Integer, Integer, String)) As Task
            Return Task.Run(
                Sub()
                    Dim total = CountEntries(archivePath)
                    Dim done = 0
                    Dim options As New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True}
                    Using archive = SevenZipArchive.Open(archivePath), reader = archive.ExtractAllEntries()
                        While reader.MoveToNextEntry()
                            If reader.Entry.IsDirectory Then Continue While
                            If Not String.Equals(Path.GetFileName(reader.Entry.Key), skipFileName,
                                                 StringComparison.OrdinalIgnoreCase) Then
                                reader.WriteEntryToDirectory(destFolder, options)
                            End If
                            done += 1
                            progress(done, total, reader.Entry.Key)
                        End While
                    End Using
                End Sub)
        End Function

    End Module

End Namespace
