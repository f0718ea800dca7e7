' Talks to a Supabase Storage bucket over HTTP. It lists objects with a POST to the list endpoint
' and streams a single object to disk. The constructor builds one HttpClient whose key headers and
' timeout are reused by every later request, until Dispose releases it. Listing parses the
' returned JSON array into StorageFileInfo items and keeps only names ending in .7z. Downloading
' picks a public or authenticated object URL from the settings and reports progress after each
' chunk is written.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Web.Script.Serialization
Imports WelnolioUpdater.Models

Namespace Services
    ''' <summary>
    ''' Wraps the Supabase Storage REST API.
    ''' Authenticated requests use the anon/service key as both the apikey header
    ''' and the Bearer token, which works for both public and private-with-RLS buckets.
    ''' </summary>
    Public Class SupabaseStorageClient
        Implements IDisposable

        ''' <summary>
        ''' Supplies the base URL, bucket name, key and public flag; SupabaseUrl is concatenated
        ''' directly before "storage/v1/...", so it must end with a slash.
        ''' </summary>
        Private ReadOnly _settings As AppSettings
        Private ReadOnly _http As HttpClient
        ''' <summary>
        ''' Guards Dispose so a second call does not dispose the HttpClient again.
        ''' </summary>
        Private _disposed As Boolean = False

        ' ── 128 KB download buffer ─────────────────────────────────────────────
        Private Const DownloadBufferSize As Integer = 131072

        ''' <summary>
        ''' Setting ServicePointManager.SecurityProtocol is process-wide, so it affects every
        ''' connection in the application, not only this client.
        ''' </summary>
        Public Sub New(settings As AppSettings)
            _settings = settings
            ' Enforce TLS 1.2 — required by modern Supabase endpoints.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            _http = New HttpClient()
            ' Replaces HttpClient's 100-second default and applies to every request sent through
            ' this instance.
            _http.Timeout = TimeSpan.FromMinutes(30)
            ' Add apikey and Authorization headers to all requests.
            ' The anon key satisfies both roles as the Bearer token.
            _http.DefaultRequestHeaders.Add("apikey", settings.SupabaseAnonKey)
            ' The same key goes into both the apikey header and the Bearer token, so list and
            ' private-object requests carry identical credentials.
            _http.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(
                "Bearer", settings.SupabaseAnonKey)
            ' Identify the updater in server logs / Supabase audit trail.
            _http.DefaultRequestHeaders.Add("User-Agent", "WelnolioUpdater/1.0")
        End Sub

        ' ── List files ────────────────────────────────────────────────────────

        ''' <summary>Calls the Supabase Storage list endpoint and returns all .7z objects.</summary>
        Public Async Function ListFilesAsync(
                Optional cancellationToken As CancellationToken = Nothing) _
                As Task(Of List(Of StorageFileInfo))

            ' The list endpoint is always called on the bucket path, even when the bucket is
            ' public.
            Dim url = $"{_settings.SupabaseUrl}storage/v1/object/list/{_settings.BucketName}"
            ' An empty prefix lists only the bucket root, and at most 500 entries come back sorted
            ' by name; the .7z filter runs afterwards, so other files can take up part of those
            ' 500 slots.
            Dim body = "{""prefix"":"""",""limit"":500,""sortBy"":{""column"":""name"",""order"":""asc""}}"
            Dim content = New StringContent(body, System.Text.Encoding.UTF8, "application/json")

            Dim response As HttpResponseMessage
            Try
                response = Await _http.PostAsync(url, content, cancellationToken)
            Catch ex As TaskCanceledException When Not cancellationToken.IsCancellationRequested
                Throw New Exception("Timeout reached while listing files.")
            Catch ex As HttpRequestException
                Throw New Exception($"Network error connecting to server: {ex.Message}")
            End Try

            ' The server's error body is embedded in the message so the cause of a 4xx or 5xx
            ' reply is visible to the caller.
            If Not response.IsSuccessStatusCode Then
                Dim errBody = Await response.Content.ReadAsStringAsync()
                Throw New Exception($"Supabase returned HTTP {CInt(response.StatusCode)}: {errBody}")
            End If

            Dim json = Await response.Content.ReadAsStringAsync()
            Return ParseFileList(json)
        End Function

        Private Function ParseFileList(json As String) As List(Of StorageFileInfo)
            Dim result As New List(Of StorageFileInfo)()
            Dim serializer As New JavaScriptSerializer() With {
                .MaxJsonLength = Integer.MaxValue
            }

            Dim rawList As Object()
            Try
                ' TryCast yields Nothing when the JSON is valid but is not an array (for example
                ' an error object), and the method then returns an empty list; malformed JSON
                ' throws instead.
                rawList = TryCast(serializer.DeserializeObject(json), Object())
            Catch ex As Exception
                Throw New Exception($"Failed to parse JSON response: {ex.Message}")
            End Try

            If rawList Is Nothing Then Return result

            For Each item As Object In rawList
                ' Entries that are not JSON objects are skipped silently.
                Dim dict = TryCast(item, Dictionary(Of String, Object))
                If dict Is Nothing Then Continue For

                ' GetString returns an empty string for missing or null keys, so Name is never
                ' Nothing and the later EndsWith check cannot throw.
                Dim fi As New StorageFileInfo() With {
                    .Name = GetString(dict, "name"),
                    .Id = GetString(dict, "id"),
                    .UpdatedAt = GetString(dict, "updated_at"),
                    .CreatedAt = GetString(dict, "created_at")
                }

                Dim metaObj As Object = Nothing
                If dict.TryGetValue("metadata", metaObj) Then
                    Dim meta = TryCast(metaObj, Dictionary(Of String, Object))
                    If meta IsNot Nothing Then
                        Dim szObj As Object = Nothing
                        If meta.TryGetValue("size", szObj) AndAlso szObj IsNot Nothing Then
                            ' Conversion failures are swallowed and Size keeps its prior value;
                            ' for example, "size":1048576 becomes 1048576L, while a non-numeric
                            ' string is ignored.
                            Try : fi.Metadata.Size = Convert.ToInt64(szObj) : Catch : End Try
                        End If
                        fi.Metadata.Mimetype = GetString(meta, "mimetype")
                    End If
                End If

                ' Only include .7z files
                If fi.Name.EndsWith(".7z", StringComparison.OrdinalIgnoreCase) Then
                    result.Add(fi)
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Non-string values are returned through ToString, so numeric JSON values arrive as their
        ''' text form.
        ''' </summary>
        Private Shared Function GetString(dict As Dictionary(Of String, Object), key As String) As String
            Dim v As Object = Nothing
            If dict.TryGetValue(key, v) AndAlso v IsNot Nothing Then Return v.ToString()
            Return String.Empty
        End Function

        ' ── Download file ─────────────────────────────────────────────────────

        ''' <summary>Downloads a single file, streaming to disk in 128 KB chunks.</summary>
        Public Async Function DownloadFileAsync(
                fileName As String,
                destinationPath As String,
                onProgress As Action(Of Long, Long, Integer),
                Optional cancellationToken As CancellationToken = Nothing) As Task

            Dim url As String
            If _settings.BucketIsPublic Then
                ' EscapeDataString also escapes "/", so a name such as "a/b.7z" is sent as
                ' "a%2Fb.7z".
                url = $"{_settings.SupabaseUrl}storage/v1/object/public/{_settings.BucketName}/{Uri.EscapeDataString(fileName)}"
            Else
                url = $"{_settings.SupabaseUrl}storage/v1/object/{_settings.BucketName}/{Uri.EscapeDataString(fileName)}"
            End If

            Dim response As HttpResponseMessage
            Try
                ' ResponseHeadersRead returns as soon as the headers arrive, so the body is
                ' streamed below instead of being buffered in memory first.
                response = Await _http.GetAsync(url, HttpCompletionOption.ResponseHeadersRead, cancellationToken)
            Catch ex As TaskCanceledException
                Throw New Exception("Download cancelled or timeout reached.")
            Catch ex As HttpRequestException
                Throw New Exception($"Network error during download: {ex.Message}")
            End Try

            If Not response.IsSuccessStatusCode Then
                response.Dispose()
                Throw New Exception($"Download of '{fileName}' failed: HTTP {CInt(response.StatusCode)}")
            End If

            ' A value of -1 marks an unknown length, which makes every progress percentage 0.
            Dim totalBytes As Long = If(response.Content.Headers.ContentLength.HasValue,
                                        response.Content.Headers.ContentLength.Value, -1L)

            ' Ensure target directory exists
            Directory.CreateDirectory(Path.GetDirectoryName(destinationPath))

            ' FileMode.Create truncates any existing file, and FileShare.None blocks other readers
            ' and writers while the download runs.
            Using fileStream As New FileStream(destinationPath, FileMode.Create,
                                               FileAccess.Write, FileShare.None,
                                               DownloadBufferSize, useAsync:=True),
                  stream As Stream = Await response.Content.ReadAsStreamAsync()
                Dim buffer(DownloadBufferSize - 1) As Byte
                Dim totalRead As Long = 0
                Dim bytesRead As Integer

                Do
                    bytesRead = Await stream.ReadAsync(buffer, 0, buffer.Length, cancellationToken)
                    If bytesRead = 0 Then Exit Do
                    Await fileStream.WriteAsync(buffer, 0, bytesRead, cancellationToken)
                    totalRead += bytesRead
                    ' The percentage is computed in Long before CInt, which avoids overflow on
                    ' large files. For example, 131072 bytes read of 1,000,000 gives 13107200 \
                    ' 1000000 = 13. Math.Min caps the result at 100 if more bytes arrive than were
                    ' announced.
                    Dim pct = If(totalBytes > 0, CInt(Math.Min(100, totalRead * 100 \ totalBytes)), 0)
                    ' Invoked once per chunk with the bytes read so far, the total (or -1) and the
                    ' percentage; passing Nothing would throw on the first chunk.
                    onProgress(totalRead, totalBytes, pct)
                Loop
            End Using
        End Function

        ''' <summary>
        ''' Releases only the shared HttpClient; the instance cannot make requests afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _disposed Then
                _http.Dispose()
                _disposed = True
            End If
        End Sub

    End Class
End Namespace
