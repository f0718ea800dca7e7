Imports System.IO
Imports System.Text
Imports System.Threading
Imports WelnolioUpdater.Models

Namespace Services

    ''' <summary>
    ''' Orchestrates the full update flow:
    '''   1. Detect installed version
    '''   2. List remote storage files
    '''   3. Compare versions
    '''   4. Download latest if newer
    '''   5. Extract to WELNOLIO folder
    '''   6. Cleanup temporary files
    ''' </summary>
    Public Class UpdaterService

        ''' <summary>
        ''' Settings supply the executable name, temp folder name and countdown length used
        ''' throughout the update run.
        ''' </summary>
        Private ReadOnly _settings As AppSettings
        Private ReadOnly _welnolioFolder As String
        Private ReadOnly _updaterFileName As String
        ''' <summary>
        ''' Set to True only on the paths where there is nothing to install: no files listed, no
        ''' parseable versions, or the latest is not newer. It keeps its previous value when the
        ''' user cancels or an error occurs.
        ''' </summary>
        Public Shared skip As Boolean = False

        ''' <summary>
        ''' Resolves the WELNOLIO root as the parent of the updater's base directory.
        ''' </summary>
        Public Sub New(settings As AppSettings)
            _settings = settings

            ' Resolve the WELNOLIO root folder (parent of wherever the updater runs from).
            _welnolioFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
            ' If the updater lives in a sub-folder, go up one level.
            _welnolioFolder = Directory.GetParent(_welnolioFolder).FullName

            ' Track our own executable name so the extractor can skip it safely
            _updaterFileName = Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location)
        End Sub

        ''' <summary>
        ''' If a previous update staged a newer updater executable, replace the currently running
        ''' file after this process exits.
        ''' </summary>
        Private Sub ApplySelfUpdate()
            ' The staged copy is looked up in the WELNOLIO folder, not next to the running
            ' executable, and its absence means there is nothing to do.
            Dim stagedPath = Path.Combine(_welnolioFolder, _updaterFileName & ".new")
            If Not File.Exists(stagedPath) Then Exit Sub

            ConsoleUI.PrintStep("Applying updater self-update...")

            Dim batchPath = Path.Combine(_welnolioFolder, "_apply_self_update.cmd")
            Dim targetPath = Path.Combine(_welnolioFolder, _updaterFileName)
            Dim currentProcessId = Process.GetCurrentProcess().Id
            ' The script polls tasklist once a second while this process's PID is still listed;
            ' find sets errorlevel 0 on a match, which loops back. Once the process has exited and
            ' the file is unlocked, it moves the staged file over the target and deletes itself.
            Dim batchContent =
                "@echo off" & Environment.NewLine &
                ":waitloop" & Environment.NewLine &
                $"tasklist /fi ""PID eq {currentProcessId}"" | find ""{currentProcessId}"" >nul 2>&1" & Environment.NewLine &
                "if not errorlevel 1 (" & Environment.NewLine &
                "  timeout /t 1 /nobreak >nul" & Environment.NewLine &
                "  goto waitloop" & Environment.NewLine &
                ")" & Environment.NewLine &
                $"move /y ""{stagedPath}"" ""{targetPath}""" & Environment.NewLine &
                $"del ""{batchPath}""" & Environment.NewLine

            ' Code page 850 is used rather than UTF-8 so cmd.exe reads the script as single-byte
            ' text, without a byte-order mark at the start.
            File.WriteAllText(batchPath, batchContent, Encoding.GetEncoding(850))
            ' Shell execution lets Windows run the .cmd through its associated interpreter. The
            ' process is not awaited, so it outlives this one.
            Process.Start(New ProcessStartInfo With {
                .FileName = batchPath,
                .WindowStyle = ProcessWindowStyle.Hidden,
                .CreateNoWindow = True,
                .UseShellExecute = True
            })

            ConsoleUI.PrintInfo("The updater executable will be replaced after this window closes.")
        End Sub

        ''' <summary>
        ''' Removes the temporary folder used during download.
        ''' </summary>
        Private Sub CleanupTemp(tempFolder As String)
            ' Failure to delete is only reported, never rethrown, so cleanup never changes the
            ' outcome RunAsync returns.
            Try
                If Directory.Exists(tempFolder) Then
                    Directory.Delete(tempFolder, recursive:=True)
                End If
            Catch ex As Exception
                ConsoleUI.PrintWarning($"Could not remove temporary folder: {ex.Message}")
                ConsoleUI.PrintWarning($"Please remove it manually: {tempFolder}")
            End Try
        End Sub

        ''' <summary>Format byte count as a human-readable string.</summary>
        Friend Shared Function FormatBytes(bytes As Long) As String
            ' Thresholds are powers of 1024 checked from largest down. For example, 1536 yields
            ' "1.5 KB", 1023 yields "1023 bytes", and 1048576 yields "1.0 MB". Decimals follow the
            ' current culture.
            If bytes >= 1073741824 Then Return $"{bytes / 1073741824.0:F1} GB"
            If bytes >= 1048576 Then Return $"{bytes / 1048576.0:F1} MB"
            If bytes >= 1024 Then Return $"{bytes / 1024.0:F1} KB"
            Return $"{bytes} bytes"
        End Function

        ''' <summary>
        ''' Runs the complete update process.
        ''' Returns True on success (including "already up to date").
        ''' </summary>
        Public Async Function RunAsync() As Task(Of Boolean)

            ' ── Step 1: Detect installed version ────────────────────────────
            ConsoleUI.PrintStep("Detecting installed WELNOLIO version...")
            ' A missing executable is not fatal: Nothing flows on into IsNewer and FormatVersion
            ' below.
            Dim installedVersion = VersionHelper.GetInstalledVersion(_welnolioFolder, _settings.WelnolioExecutableName)

            If installedVersion IsNot Nothing Then
                ConsoleUI.PrintInfo($"Installed version:  {VersionHelper.FormatVersion(installedVersion)}")
            Else
                ConsoleUI.PrintWarning($"'{_settings.WelnolioExecutableName}' not found in '{_welnolioFolder}'.")
                ConsoleUI.PrintWarning("Version check will rely on file name only.")
            End If

            Console.WriteLine()

            ' ── Step 2: Connect to Remote Storage ───────────────────────────
            ConsoleUI.PrintStep("Connecting to Remote Storage...")
            Dim versions As List(Of VersionEntry)
            ' Every Return inside this Using disposes the client before leaving. The block ends
            ' after the download, so extraction runs without an open connection.
            Using client As New SupabaseStorageClient(_settings)

                Dim allFiles As List(Of StorageFileInfo)
                ' Exceptions from listing or from parsing entries both end the run with False; the
                ' empty cases instead return True as "nothing to do".
                Try
                    allFiles = Await client.ListFilesAsync()

                    If allFiles.Count = 0 Then
                        skip = True
                        ConsoleUI.PrintWarning("No update packages found.")
                        Return True
                    End If

                    ' ── Step 3: Parse versions ───────────────────────────────────
                    versions = VersionHelper.ParseVersionEntries(allFiles)
                    If versions.Count = 0 Then
                        skip = True
                        Return True
                    End If

                    ConsoleUI.PrintInfo($"Available versions: {versions.Count} file(s) found.")
                Catch ex As Exception
                    ConsoleUI.PrintError($"Failed to list files from server: {ex.Message}")
                    Return False
                End Try

                Console.WriteLine()

                ' The chosen entry supplies the version compared against the installed one and the
                ' file name downloaded below.
                Dim latest = VersionHelper.GetLatest(versions)
                ConsoleUI.PrintInfo($"Latest version:     {latest.VersionDisplay}  ({latest.FileSizeDisplay})")
                ConsoleUI.PrintInfo($"File:               {latest.FileName}")
                Console.WriteLine()
                ConsoleUI.PrintSeparator()

                If Not VersionHelper.IsNewer(latest.Version, installedVersion) Then
                    skip = True
                    ConsoleUI.PrintSuccess("WELNOLIO is already up to date. No update needed.")
                    Return True
                End If

                Console.WriteLine()
                ConsoleUI.PrintWarning($"Update available: {VersionHelper.FormatVersion(installedVersion)} -> {latest.VersionDisplay}")
                Console.WriteLine()

                ' A user cancel returns True with nothing to clean up, since no temp folder has
                ' been written yet.
                Dim confirmed = Await WaitForUserConfirmationAsync()
                If Not confirmed Then
                    ConsoleUI.PrintWarning("Update cancelled by the user.")
                    Return True
                End If

                Console.WriteLine()

                ' ── Step 4: Download ─────────────────────────────────────────
                Dim tempFolder = Path.Combine(_welnolioFolder, _settings.TempFolderName)
                ' The archive keeps its remote file name inside the temp folder under the WELNOLIO
                ' root.
                Dim destPath = Path.Combine(tempFolder, latest.FileName)

                ConsoleUI.PrintStep($"Downloading '{latest.FileName}'...")
                Console.WriteLine()

                Try
                    ' The callback receives received bytes, total bytes and percent, and redraws
                    ' the console bar. A failed download removes any partial temp content before
                    ' returning False.
                    Await client.DownloadFileAsync(
                        latest.FileName,
                        destPath,
                        Sub(received, total, pct) ConsoleUI.UpdateProgressBar(pct, received, total)
                    )
                    Console.WriteLine()
                    ConsoleUI.PrintSuccess("Download complete.")
                Catch ex As Exception
                    Console.WriteLine()
                    ConsoleUI.PrintError($"Download failed: {ex.Message}")
                    CleanupTemp(tempFolder)
                    Return False
                End Try
            End Using

            ' ── Step 5: Extract ──────────────────────────────────────────────
            Console.WriteLine()
            ConsoleUI.PrintStep("Verifying downloaded file...")

            ' The archive path is rebuilt here from the temp folder name and versions(0). It must
            ' resolve to the same file as destPath above, or the existence check fails.
            Dim tempFolder2 = Path.Combine(_welnolioFolder, _settings.TempFolderName)
            Dim latestEntry = versions(0) ' ordered latest-first
            Dim archivePath = Path.Combine(tempFolder2, latestEntry.FileName)

            If Not File.Exists(archivePath) Then
                ConsoleUI.PrintError("Downloaded file not found. The download may have failed.")
                CleanupTemp(tempFolder2)
                Return False
            End If

            ' The size shown comes from the file on disk.
            Dim archiveSize = (New FileInfo(archivePath)).Length
            ConsoleUI.PrintInfo($"File size: {FormatBytes(archiveSize)}")
            Console.WriteLine()

            ConsoleUI.PrintStep($"Extracting to '{_welnolioFolder}'...")
            Console.WriteLine()

            Try
                ' Attempt to get entry count for accurate progress bar
                Dim totalEntries = 0
                ' A failure to count entries is swallowed so it cannot block extraction.
                Try
                    totalEntries = ExtractorService.CountEntries(archivePath)
                Catch
                End Try

                ' The updater's own file name is handed over so the extractor can avoid
                ' overwriting the running executable. Progress reports entries done, total and the
                ' current name.
                Await ExtractorService.ExtractAsync(
                    archivePath,
                    _welnolioFolder,
                    _updaterFileName,
                    Sub(done, total, name) ConsoleUI.UpdateExtractionProgress(done, total, name)
                )

                Console.WriteLine()
                ConsoleUI.PrintSuccess("Extraction completed successfully.")

            Catch ex As OperationCanceledException
                Console.WriteLine()
                ConsoleUI.PrintWarning("Extraction cancelled.")
                CleanupTemp(tempFolder2)
                Return False
            Catch ex As Exception
                Console.WriteLine()
                ConsoleUI.PrintError($"Extraction failed: {ex.Message}")
                ' Files already written before the failure are not rolled back; only the temp
                ' folder is removed.
                ConsoleUI.PrintWarning("The WELNOLIO folder may be in an inconsistent state.")
                CleanupTemp(tempFolder2)
                Return False
            End Try

            ' ── Step 6: Cleanup ──────────────────────────────────────────────
            Console.WriteLine()
            ConsoleUI.PrintStep("Removing temporary files...")
            ' Cleanup runs before the self-update so the temp folder is gone whether or not a
            ' staged updater exists.
            CleanupTemp(tempFolder2)
            ConsoleUI.PrintSuccess("Cleanup complete.")

            ' This must run last, because the batch it launches waits for this process to exit
            ' before swapping the executable.
            ApplySelfUpdate()

            Console.WriteLine()
            ConsoleUI.PrintSeparator()
            ConsoleUI.PrintSuccess($"WELNOLIO successfully updated to version {latestEntry.VersionDisplay}!")

            Return True
        End Function

        ''' <summary>
        ''' Prompts the user for confirmation, with a countdown timer.
        ''' ESC or N cancels the update, any other key starts it at once.
        ''' Returns True if the update should proceed.
        ''' </summary>
        Private Async Function WaitForUserConfirmationAsync() As Task(Of Boolean)
            ' The countdown length comes from settings. With zero or a negative value the loop
            ' below never runs and the update proceeds at once.
            Dim seconds = _settings.AutoUpdateCountdownSeconds
            Dim cts As New CancellationTokenSource()
            Dim cancelledByUser = False
            Dim shouldProceed = True

            ' The key read runs on a background task so the countdown can tick meanwhile. Both
            ' flags and the token are shared with this lambda.
            Dim inputTask = Task.Run(
                Sub()
                    Try
                        Dim key = Console.ReadKey(intercept:=True)
                        If key.Key = ConsoleKey.Escape OrElse key.KeyChar = "n"c OrElse key.KeyChar = "N"c Then
                            cancelledByUser = True
                            shouldProceed = False
                        End If

                        ' The flags are set before Cancel, so when the cancelled delay wakes the
                        ' main loop, the user's choice is already recorded.
                        cts.Cancel()
                    Catch
                        ' ReadKey can throw when console is redirected or unavailable.
                    End Try
                End Sub
            )

            ConsoleUI.PrintInfo($"The update will start automatically in {seconds} seconds.")
            Console.WriteLine("  Press [ESC] or [N] to cancel, any other key to start now.")
            Console.WriteLine()

            Dim secondsRemaining = seconds
            While secondsRemaining >= 1
                ' This catches a key pressed between delays; a key pressed during a delay surfaces
                ' as the exception below.
                If cts.Token.IsCancellationRequested Then
                    Exit While
                End If

                ' The count is right-aligned to width 2 so single digits line up under two-digit
                ' values.
                Console.Write($"  Starting in {secondsRemaining,2}s..." & vbCrLf)

                Try
                    Await Task.Delay(1000, cts.Token)
                Catch ex As TaskCanceledException
                    Exit While
                End Try

                secondsRemaining -= 1
            End While

            Console.WriteLine("                        ")
            ' This also cancels on the timeout path. Calling Cancel on an already-cancelled source
            ' has no effect.
            cts.Cancel()

            ' Both flags change together, so the result is False only when Escape, n or N was
            ' read.
            Return shouldProceed AndAlso Not cancelledByUser
        End Function
    End Class

End Namespace
