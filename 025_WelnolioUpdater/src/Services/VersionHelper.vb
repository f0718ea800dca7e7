Imports System.Text.RegularExpressions
Imports WelnolioUpdater.Models

Namespace Services

    ''' <summary>
    ''' Provides version detection, parsing, and comparison utilities.
    ''' </summary>
    Public Module VersionHelper

        ''' <summary>
        ''' Pattern that captures version groups from file names like "WELNOLIO.8.6.2.7z"
        ''' or "welnolio-ubuntu-8.10.1.0-x64.tgz".
        ''' Matches: major.minor or major.minor.build or major.minor.build.revision
        ''' </summary>
        Private ReadOnly VersionPattern As New Regex(
            "(\d+)\.(\d+)(?:\.(\d+))?(?:\.(\d+))?(?=\D|$)",
            RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ''' <summary>
        ''' Parse a <see cref="Version"/> from a remote file name.
        ''' Handles names such as "WELNOLIO.8.6.2.7z" and "WELNOLIO-8.6.2.exe".
        ''' </summary>
        Public Function ParseVersionFromFileName(fileName As String) As Version
            If String.IsNullOrWhiteSpace(fileName) Then Return Nothing

            ' Strip the .7z extension so we don't accidentally catch it
            Dim stripped = fileName.Replace(".7z", "")

            Dim m = VersionPattern.Match(stripped)
            If Not m.Success Then Return Nothing

            Try
                Dim major = Integer.Parse(m.Groups(1).Value)
                Dim minor = Integer.Parse(m.Groups(2).Value)
                Dim build = If(m.Groups(3).Success, Integer.Parse(m.Groups(3).Value), 0)
                Dim revision = If(m.Groups(4).Success, Integer.Parse(m.Groups(4).Value), 0)
                Return New Version(major, minor, build, revision)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Read the installed WELNOLIO version from the existing WELNOLIO.exe assembly metadata.
        ''' Returns Nothing if the file is not found.
        ''' </summary>
        Public Function GetInstalledVersion(welnolioFolder As String, exeName As String) As Version
            Dim exePath = IO.Path.Combine(welnolioFolder, exeName)
            If Not IO.File.Exists(exePath) Then
                Return Nothing
            End If

            Try
                Dim versionInfo = FileVersionInfo.GetVersionInfo(exePath)

                ' ProductVersion commonly includes a '+gitsha' suffix; strip suffix and parse.
                If Not String.IsNullOrWhiteSpace(versionInfo.ProductVersion) Then
                    Dim productVersion = TryParseVersionString(versionInfo.ProductVersion)
                    If productVersion IsNot Nothing Then Return productVersion
                End If

                ' Fallback to FileVersion from VersionInfo.
                If Not String.IsNullOrWhiteSpace(versionInfo.FileVersion) Then
                    Dim fileVersion = TryParseVersionString(versionInfo.FileVersion)
                    If fileVersion IsNot Nothing Then Return fileVersion
                End If

                ' Last fallback to numeric parts from FileVersionInfo.
                Return New Version(
                    Math.Max(0, versionInfo.FileMajorPart),
                    Math.Max(0, versionInfo.FileMinorPart),
                    Math.Max(0, versionInfo.FileBuildPart),
                    Math.Max(0, versionInfo.FilePrivatePart))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Parse all remote files, return a list sorted newest-first.
        ''' </summary>
        Public Function ParseVersionEntries(files As IEnumerable(Of Models.StorageFileInfo)) As List(Of VersionEntry)
            Dim entries As New List(Of VersionEntry)

            For Each file In files
                Dim v = ParseVersionFromFileName(file.Name)
                If v IsNot Nothing Then
                    entries.Add(New VersionEntry(file.Name, v, file.Metadata.Size))
                End If
            Next

            ' Sort descending so [0] is always the latest
            entries.Sort(Function(a, b) b.Version.CompareTo(a.Version))
            Return entries
        End Function

        ''' <summary>
        ''' Given an already sorted list, return the latest entry.
        ''' </summary>
        Public Function GetLatest(entries As List(Of VersionEntry)) As VersionEntry
            If entries Is Nothing OrElse entries.Count = 0 Then Return Nothing
            Return entries(0)
        End Function

        ''' <summary>
        ''' Returns True if <paramref name="candidate"/> is strictly newer than
        ''' <paramref name="current"/> (or if current is Nothing).
        ''' </summary>
        Public Function IsNewer(candidate As Version, current As Version) As Boolean
            If current Is Nothing Then Return True
            ' Parts missing from a parsed version (-1) count as 0, so 9.1.3 equals 9.1.3.0.
            Dim full = Function(v As Version) New Version(v.Major, v.Minor, Math.Max(0, v.Build), Math.Max(0, v.Revision))
            Return full(candidate).CompareTo(full(current)) > 0
        End Function

        ''' <summary>
        ''' Format a version for display, dropping trailing zero-only parts.
        ''' E.g. 8.6.2.0 -> "8.6.2", 8.6.0.0 -> "8.6"
        ''' </summary>
        Public Function FormatVersion(v As Version) As String
            If v Is Nothing Then Return "not detected"
            If v.Revision > 0 Then Return $"{v.Major}.{v.Minor}.{v.Build}.{v.Revision}"
            If v.Build > 0 Then Return $"{v.Major}.{v.Minor}.{v.Build}"
            Return $"{v.Major}.{v.Minor}"
        End Function

        Private Function TryParseVersionString(raw As String) As Version
            Dim sanitized = Regex.Replace(raw.Trim(), "[^0-9\.]", " ").Trim()
            Dim m = Regex.Match(sanitized, "\d+\.\d+(?:\.\d+)?(?:\.\d+)?")
            If Not m.Success Then Return Nothing

            Try
                Dim parsed = Version.Parse(m.Value)
                Return New Version(parsed.Major, parsed.Minor, Math.Max(0, parsed.Build), Math.Max(0, parsed.Revision))
            Catch
                Return Nothing
            End Try
        End Function

    End Module

End Namespace
