''' <summary>
''' 025: runs WelnolioUpdater.exe from its Main in a scratch install (WELNOLIO\updater\) against the
''' stand-in storage server (stubs/StorageServer). TestData/025-update.7z (made with p7zip) holds
''' readme.txt, plugins/Example.txt and updater/WelnolioUpdater.exe, the last to be skipped.
''' </summary>
Public Class F025WelnolioUpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own GUID-named root. Files
    ''' and directories are never shared between tests.
    ''' </summary>
    Private ReadOnly _bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "f025-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _welnolio As String = Path.Combine(_root, "WELNOLIO")
    Private ReadOnly _updater As String = Path.Combine(_welnolio, "updater")
    ''' <summary>
    ''' The server is given the parent of _bucket, so bucket name "releases" maps to this folder and
    ''' any other name has no folder.
    ''' </summary>
    Private ReadOnly _bucket As String = Path.Combine(_root, "store", "releases")
    Private ReadOnly _server As Process
    Private ReadOnly _url As String

    Public Sub New()
        Directory.CreateDirectory(_updater)
        Directory.CreateDirectory(_bucket)
        For Each f In Directory.GetFiles(_bin, "*.dll").Concat({Path.Combine(_bin, "WelnolioUpdater.exe")})
            File.Copy(f, Path.Combine(_updater, Path.GetFileName(f)))
        Next
        ' The installed WELNOLIO.exe: any assembly with a file version will do (mscorlib, 4.x).
        File.Copy(GetType(Object).Assembly.Location, Path.Combine(_welnolio, "WELNOLIO.exe"))
        ' Port 0 lets the system choose a free port. Reading the server's first output line waits
        ' until it reports its address, and the address is the last word of that line.
        _server = Process.Start(New ProcessStartInfo("python3",
            $"""{Path.Combine(_bin, "storage_server.py")}"" ""{Path.GetDirectoryName(_bucket)}"" --port 0 --key k1") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        _url = _server.StandardOutput.ReadLine().Split(" "c).Last()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is followed by WaitForExit, so the server is gone before its root folder is
        ' deleted.
        _server.Kill()
        _server.WaitForExit()
        Directory.Delete(_root, True)
    End Sub

    ''' <summary>
    ''' Writes appsettings.json beside the exe and starts it in a terminal (script, given a size)
    ''' whose input stays open and empty until the test types.
    ''' </summary>
    Private Function Start(url As String, bucket As String) As Process
        File.WriteAllText(Path.Combine(_updater, "appsettings.json"),
            $"{{""SupabaseUrl"":""{url}"",""SupabaseAnonKey"":""k1"",""BucketName"":""{bucket}"",""BucketIsPublic"":true," &
            """WelnolioExecutableName"":""WELNOLIO.exe"",""TempFolderName"":""_tmp"",""AutoUpdateCountdownSeconds"":2}")
        ' script -qec runs mono in a pseudo-terminal sized by stty, and its log goes to /dev/null.
        ' Standard input is redirected, so it stays open with no keys until a test writes to it.
        Return Process.Start(New ProcessStartInfo("script",
            $"-qec 'stty cols 100 rows 40; mono ""{Path.Combine(_updater, "WelnolioUpdater.exe")}""' /dev/null") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True})
    End Function

    Private Function Run(url As String, bucket As String) As (Code As Integer, Output As String)
        ' Output is read to the end before WaitForExit, so a full output pipe cannot block the
        ' child while the test waits.
        Using p = Start(url, bucket)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return (p.ExitCode, output)
        End Using
    End Function

    <Fact>
    Public Sub NoNewerVersionReportsUpToDate()
        ' Version 1.0 is not newer than the installed executable's 4.x file version, so nothing is
        ' extracted.
        File.Copy(Path.Combine(_bin, "TestData", "025-update.7z"), Path.Combine(_bucket, "WELNOLIO.1.0.7z"))
        Dim r = Run(_url, "releases")
        Assert.Equal(0, r.Code)
        Assert.Contains("already up to date", r.Output)
        Assert.False(File.Exists(Path.Combine(_welnolio, "readme.txt")))
    End Sub

    <Fact>
    Public Sub NewerVersionIsDownloadedAndExtractedSkippingOwnExe()
        ' Version 99.0 is newer than any installed version, so the update runs once the countdown
        ' ends.
        File.Copy(Path.Combine(_bin, "TestData", "025-update.7z"), Path.Combine(_bucket, "WELNOLIO.99.0.7z"))
        Dim r = Run(_url, "releases") ' no key pressed: the countdown runs out
        Assert.Equal(0, r.Code)
        Assert.Contains("Starting in  1s", r.Output)
        Assert.Contains("100%", r.Output)
        Assert.Contains("successfully updated to version 99.0", r.Output)
        Assert.Equal("plug-in placeholder", File.ReadAllText(Path.Combine(_welnolio, "plugins", "Example.txt")).Trim())
        Assert.True(File.Exists(Path.Combine(_welnolio, "readme.txt")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(_bin, "WelnolioUpdater.exe")),
                     File.ReadAllBytes(Path.Combine(_updater, "WelnolioUpdater.exe")))
        Assert.False(Directory.Exists(Path.Combine(_welnolio, "_tmp")))
    End Sub

    <Fact>
    Public Sub KeyCancelsCountdown()
        File.Copy(Path.Combine(_bin, "TestData", "025-update.7z"), Path.Combine(_bucket, "WELNOLIO.99.0.7z"))
        Using p = Start(_url, "releases")
            ' Lines are read until the countdown appears, and only then is 'n' typed, so the key
            ' arrives while the countdown is running.
            Do
            Loop Until p.StandardOutput.ReadLine().Contains("Starting in")
            p.StandardInput.Write("n")
            p.StandardInput.Flush()
            Assert.Contains("Update cancelled by the user", p.StandardOutput.ReadToEnd())
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.False(File.Exists(Path.Combine(_welnolio, "readme.txt")))
    End Sub

    <Fact>
    Public Sub ThreePartInstalledVersionIsNotOlderThanTheSamePackage()
        ' A product version "9.1.3" (or "9.1.3+sha") reads as 9.1.3; WELNOLIO.9.1.3.7z gives 9.1.3.0.
        Dim package = WelnolioUpdater.Services.VersionHelper.ParseVersionFromFileName("WELNOLIO.9.1.3.7z")
        Assert.False(WelnolioUpdater.Services.VersionHelper.IsNewer(package, New Version(9, 1, 3)))
    End Sub

    <Fact>
    Public Sub ServerErrorsGiveErrorAndNonZeroExit()
        Dim badStatus = Run(_url, "no-such-bucket")
        Assert.Equal(1, badStatus.Code)
        Assert.Contains("Supabase returned HTTP 404", badStatus.Output)
        ' A listener on port 0 takes a free port and then stops, leaving a port that refuses
        ' connections.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim closedPort = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim unreachable = Run($"http://127.0.0.1:{closedPort}/", "releases")
        Assert.Equal(1, unreachable.Code)
        Assert.Contains("Network error connecting to server", unreachable.Output)
    End Sub

End Class
