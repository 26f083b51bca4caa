/*
 * Uploads a diagram file (.pdf, .png or .jpg) to a proxy, polls the proxy until the remote job
 * finishes, then downloads the result JSON and reports the outcome both as a returned
 * SLDScanResult and through two events. Scan drives the whole path: StartProcessAsync sends a
 * signed multipart upload, WaitForCompletionAsync polls GetStatusAsync, and DownloadResultAsync
 * fetches the result, all under one linked cancellation source. Every request carries HMAC headers
 * built by AddHmacHeaders from the method, path, timestamp and body. Only one scan may run per
 * instance at a time, guarded by _jobLock, and CancelJob or Dispose can cancel it. The models
 * namespace holds the symbol types the result JSON maps to, with a converter that keeps each
 * symbol's raw JSON.
 */
using Mapster;
using System.Net.Http.Headers;
using System.Net.Http.Json;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;
using SchemaScannerClient.Models;

namespace SchemaScannerClient
{

    public sealed class SLDDigitalizer : IDisposable
    {
        /// <summary>
        /// Web defaults give camelCase names and case-insensitive property matching; the proxy DTOs
        /// below override names with explicit snake_case attributes.
        /// </summary>
        private static readonly JsonSerializerOptions JsonOptions = new(JsonSerializerDefaults.Web);

        private readonly HttpClient _httpClient;
        /// <summary>
        /// True only when the constructor created the HttpClient itself, so Dispose never disposes
        /// a caller-supplied client.
        /// </summary>
        private readonly bool _disposeHttpClient;
        private readonly string _hmacSecretKey;
        private readonly SLDDigitalizerClientOptions _options;
        /// <summary>
        /// Captured at construction; when non-null, both events are posted to it instead of being
        /// raised on the thread that finished the work.
        /// </summary>
        private readonly SynchronizationContext? _synchronizationContext;
        /// <summary>
        /// Guards _activeScanCancellation and _scanInProgress, which Scan, CancelJob and Dispose
        /// read and write from possibly different threads.
        /// </summary>
        private readonly object _jobLock = new();

        private CancellationTokenSource? _activeScanCancellation;
        private bool _scanInProgress;

        /// <summary>
        /// Throws ArgumentException for a blank proxy URL or secret key; options is stored without
        /// a null check, and its ClientInstallGuid is only validated later, when a scan starts.
        /// </summary>
        public SLDDigitalizer(
            string proxyBaseUrl,
            string hmacSecretKey,
            SLDDigitalizerClientOptions options,
            HttpClient? httpClient = null)
        {
            if (string.IsNullOrWhiteSpace(proxyBaseUrl))
            {
                throw new ArgumentException("Proxy base URL is required.", nameof(proxyBaseUrl));
            }

            if (string.IsNullOrWhiteSpace(hmacSecretKey))
            {
                throw new ArgumentException("HMAC secret key is required.", nameof(hmacSecretKey));
            }

            _httpClient = httpClient ?? new HttpClient();
            _disposeHttpClient = httpClient is null;
            _hmacSecretKey = hmacSecretKey;
            _options = options;
            _synchronizationContext = SynchronizationContext.Current;

            // A supplied client that already has a BaseAddress keeps it, and proxyBaseUrl is then
            // not applied to it.
            if (_httpClient.BaseAddress is null)
            {
                _httpClient.BaseAddress = new Uri(proxyBaseUrl.TrimEnd('/') + "/", UriKind.Absolute);
            }
        }

        public event EventHandler<SLDUploadColmpletedEventArgs>? UploadColmpleted;
        public event EventHandler<SLDScanCompletedEventArgs>? ScanCompleted;

        /// <summary>
        /// Only a blank or missing file and a second concurrent call throw to the caller; every
        /// failure after the job is registered, including bad tokens or GUIDs, comes back as a
        /// Failed or Canceled result and also raises ScanCompleted.
        /// </summary>
        public async Task<SLDScanResult> Scan(
            string filePath,
            string userAccessToken,
            string projectGuid,
            CancellationToken cancellationToken = default)
        {
            ValidateFile(filePath);

            // Check and set happen under one lock so two concurrent callers cannot both pass the
            // in-progress test.
            lock (_jobLock)
            {
                if (_scanInProgress)
                {
                    throw new InvalidOperationException("A scan job is already in progress.");
                }

                _scanInProgress = true;
                // Linking lets either the caller's token or CancelJob stop the scan.
                _activeScanCancellation = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
            }

            // Captured once so the rest of the method uses this source even though the finally
            // block and Dispose may clear the field.
            var linkedCancellation = _activeScanCancellation!;

            try
            {
                ProxySLDDigitalizerStartProcessResponse startResponse;
                try
                {
                    startResponse = await StartProcessAsync(
                        filePath,
                        userAccessToken,
                        _options.ClientInstallGuid,
                        projectGuid,
                        linkedCancellation.Token);
                    // UploadColmpleted fires once per started scan: success here after the proxy
                    // accepted the file, or failure in the catch below.
                    RaiseUploadColmpleted(success: true, isCanceled: false, errorMessage: null, exception: null);
                }
                catch (Exception ex)
                {
                    RaiseUploadColmpleted(
                        success: false,
                        isCanceled: ex is OperationCanceledException,
                        errorMessage: ex.Message,
                        exception: ex);
                    // Rethrown so the outer handlers still turn the exception into a Canceled or
                    // Failed scan result.
                    throw;
                }

                // Polling uses InstanceId, while the download below uses RequestId; both come from
                // the start response, which StartProcessAsync checks for blank values.
                await WaitForCompletionAsync(startResponse.InstanceId, linkedCancellation.Token);

                var resultJson = await DownloadResultAsync(startResponse.RequestId, linkedCancellation.Token);
                var result = SLDScanResult.Success(startResponse.RequestId, startResponse.InstanceId, resultJson);

                RaiseScanCompleted(result);
                return result;
            }
            catch (OperationCanceledException canceledEx)
            {
                var result = SLDScanResult.Canceled(canceledEx);
                RaiseScanCompleted(result);
                return result;
            }
            catch (Exception ex)
            {
                var result = SLDScanResult.Failed(ex.Message, ex);
                RaiseScanCompleted(result);
                return result;
            }
            finally
            {
                // Runs on every path, so a new scan can start once this call returns, whether it
                // succeeded, failed or was canceled.
                lock (_jobLock)
                {
                    _activeScanCancellation?.Dispose();
                    _activeScanCancellation = null;
                    _scanInProgress = false;
                }
            }
        }

        /// <summary>
        /// Returns true if a cancel was requested on a running scan and false when none is active;
        /// the scan then ends with a Canceled result.
        /// </summary>
        public bool CancelJob()
        {
            lock (_jobLock)
            {
                if (!_scanInProgress || _activeScanCancellation is null)
                {
                    return false;
                }

                _activeScanCancellation.Cancel();
                return true;
            }
        }

        private async Task<ProxySLDDigitalizerStartProcessResponse> StartProcessAsync(
            string filePath,
            string userAccessToken,
            string clientInstallGuid,
            string projectGuid,
            CancellationToken cancellationToken)
        {
            // These checks run inside Scan's try block, so a blank value yields a failed
            // UploadColmpleted event and a Failed result, not a thrown exception.
            if (string.IsNullOrWhiteSpace(userAccessToken))
            {
                throw new ArgumentException("UserAccessToken is required.", nameof(userAccessToken));
            }

            if (string.IsNullOrWhiteSpace(clientInstallGuid))
            {
                throw new ArgumentException("ClientInstallGuid is required.", nameof(clientInstallGuid));
            }

            if (string.IsNullOrWhiteSpace(projectGuid))
            {
                throw new ArgumentException("ProjectGuid is required.", nameof(projectGuid));
            }

            const string endpointPath = "/api/SLDDigitalizer/start-process";
            var fileName = Path.GetFileName(filePath);
            // The token only stops the read from being scheduled; once the read starts it runs to
            // completion.
            var fileBytes = await Task.Run(() => File.ReadAllBytes(filePath), cancellationToken);
            // The extension check happens after the file has been read, so an unsupported file is
            // read in full before being rejected.
            var mimeType = GetMimeType(fileName)
                ?? throw new NotSupportedException("Unsupported file type. Supported extensions are .pdf, .png, and .jpg.");

            // An explicit GUID-based boundary keeps the multipart framing distinct from file bytes
            // and identical between the signed and the sent body.
            var boundary = "----SchemaScannerBoundary" + Guid.NewGuid().ToString("N");
            using var multipartContent = new MultipartFormDataContent(boundary);
            using var fileContent = new ByteArrayContent(fileBytes);
            fileContent.Headers.ContentType = new MediaTypeHeaderValue(mimeType);
            multipartContent.Add(fileContent, "file", fileName);
            multipartContent.Add(new StringContent(userAccessToken), "UserAccessToken");
            multipartContent.Add(new StringContent(clientInstallGuid), "ClientInstallGuid");
            multipartContent.Add(new StringContent(projectGuid), "ProjectGuid");
            // The multipart body is turned into bytes once, so the exact bytes that are signed are
            // also the bytes that are sent.
            var multipartBytes = await SerializeContentAsync(multipartContent, cancellationToken);

            // The signed body is these bytes decoded as UTF-8 text, which CreateSignature encodes
            // back to UTF-8 before hashing.
            var bodyForSignature = Encoding.UTF8.GetString(multipartBytes);
            using var request = new HttpRequestMessage(HttpMethod.Post, endpointPath);
            request.Content = new ByteArrayContent(multipartBytes);
            // Copies the multipart Content-Type, including its boundary parameter, onto the raw
            // byte content so the proxy can still parse the parts.
            CopyHeaders(multipartContent.Headers, request.Content.Headers);
            AddHmacHeaders(request, endpointPath, bodyForSignature);

            using var response = await _httpClient.SendAsync(request, cancellationToken);
            if (!response.IsSuccessStatusCode)
            {
                await ThrowProxyErrorAsync(response, cancellationToken);
            }

            var payload = await response.Content.ReadFromJsonAsync<ProxySLDDigitalizerStartProcessResponse>(
                JsonOptions,
                cancellationToken);

            // The proxy's own Status field is not checked; only non-blank RequestId and InstanceId
            // make the response usable.
            if (payload is null || string.IsNullOrWhiteSpace(payload.RequestId) || string.IsNullOrWhiteSpace(payload.InstanceId))
            {
                throw new InvalidOperationException("Invalid start-process response from proxy.");
            }

            return payload;
        }

        /// <summary>
        /// "Completed" ends the loop and "Running" keeps it going, both case-insensitive; any other
        /// value, including an empty one, throws at once.
        /// </summary>
        private async Task WaitForCompletionAsync(string instanceId, CancellationToken cancellationToken)
        {
            const string endpointPath = "/api/SLDDigitalizer/status";
            var startedAt = DateTimeOffset.UtcNow;

            while (true)
            {
                cancellationToken.ThrowIfCancellationRequested();

                var status = await GetStatusAsync(endpointPath, instanceId, cancellationToken);
                if (string.Equals(status.RuntimeStatus, "Completed", StringComparison.OrdinalIgnoreCase))
                {
                    return;
                }

                if (!string.Equals(status.RuntimeStatus, "Running", StringComparison.OrdinalIgnoreCase))
                {
                    throw new InvalidOperationException($"Unexpected runtime status: {status.RuntimeStatus}");
                }

                // The timeout is checked only after a Running reply, so with the defaults of a 1 s
                // poll and 10 min timeout there are about 600 polls, and the total can exceed the
                // timeout by one poll plus one request.
                if (DateTimeOffset.UtcNow - startedAt > _options.ScanTimeout)
                {
                    throw new TimeoutException($"Scan timed out after {_options.ScanTimeout}.");
                }

                // Passing the token makes cancellation end the wait immediately instead of after
                // the full interval.
                await Task.Delay(_options.PollInterval, cancellationToken);
            }
        }

        private async Task<ProxySLDDigitalizerStatusResponse> GetStatusAsync(
            string endpointPath,
            string instanceId,
            CancellationToken cancellationToken)
        {
            // The instance id is escaped for the query string, but the signature below covers only
            // the path without the query.
            var path = $"{endpointPath}?instanceId={Uri.EscapeDataString(instanceId)}";
            using var request = new HttpRequestMessage(HttpMethod.Get, path);
            // GET requests are signed over an empty body.
            AddHmacHeaders(request, endpointPath, body: string.Empty);

            using var response = await _httpClient.SendAsync(request, cancellationToken);
            if (!response.IsSuccessStatusCode)
            {
                await ThrowProxyErrorAsync(response, cancellationToken);
            }

            var payload = await response.Content.ReadFromJsonAsync<ProxySLDDigitalizerStatusResponse>(
                JsonOptions,
                cancellationToken);

            if (payload is null)
            {
                throw new InvalidOperationException("Invalid status response from proxy.");
            }

            return payload;
        }

        /// <summary>
        /// Returns the response body as text without parsing it; the caller receives it as
        /// ResultJson.
        /// </summary>
        private async Task<string> DownloadResultAsync(string requestId, CancellationToken cancellationToken)
        {
            var path = $"/api/SLDDigitalizer/result/{Uri.EscapeDataString(requestId)}";
            using var request = new HttpRequestMessage(HttpMethod.Get, path);
            // Unlike the status call, the signed path here includes the escaped request id.
            AddHmacHeaders(request, path, body: string.Empty);

            using var response = await _httpClient.SendAsync(request, cancellationToken);
            if (!response.IsSuccessStatusCode)
            {
                await ThrowProxyErrorAsync(response, cancellationToken);
            }

            return await response.Content.ReadAsStringAsync();
        }

        private static void ValidateFile(string filePath)
        {
            if (string.IsNullOrWhiteSpace(filePath))
            {
                throw new ArgumentException("File path is required.", nameof(filePath));
            }

            if (!File.Exists(filePath))
            {
                throw new FileNotFoundException("Scan file was not found.", filePath);
            }
        }

        /// <summary>
        /// Each request gets a fresh timestamp and nonce, so two calls with the same body still
        /// produce different header sets.
        /// </summary>
        private void AddHmacHeaders(HttpRequestMessage request, string path, string body)
        {
            var timestamp = DateTimeOffset.UtcNow.ToUnixTimeSeconds().ToString();
            var signature = CreateSignature(request.Method.Method, path, timestamp, body);

            // TryAddWithoutValidation sends the header names from the options unchanged, with no
            // format check.
            request.Headers.TryAddWithoutValidation(_options.SignatureHeaderName, signature);
            request.Headers.TryAddWithoutValidation(_options.TimestampHeaderName, timestamp);
            request.Headers.TryAddWithoutValidation(_options.NonceHeaderName, CreateNonce());
        }

        private string CreateSignature(string method, string path, string timestamp, string body)
        {
            // Fields are joined with "|", for example
            // "GET|/api/SLDDigitalizer/status|<timestamp>|" for a status poll, whose body is
            // empty.
            var payload = $"{method.ToUpperInvariant()}|{path}|{timestamp}|{body}";
            var payloadBytes = Encoding.UTF8.GetBytes(payload);

            using var hmac = new HMACSHA256(Encoding.UTF8.GetBytes(_hmacSecretKey));
            return Convert.ToBase64String(hmac.ComputeHash(payloadBytes));
        }

        private static string CreateNonce()
        {
            // Yields 32 hex characters, a hyphen, then the current Unix time in milliseconds.
            return $"{Guid.NewGuid():N}-{DateTimeOffset.UtcNow.ToUnixTimeMilliseconds()}";
        }

        private static string? GetMimeType(string fileName)
        {
            // Matching is case-insensitive, so "Plan.PDF" maps to application/pdf, while ".jpeg"
            // or a missing extension returns null and the upload is rejected.
            return Path.GetExtension(fileName).ToLowerInvariant() switch
            {
                ".pdf" => "application/pdf",
                ".png" => "image/png",
                ".jpg" => "image/jpeg",
                _ => null
            };
        }

        /// <summary>
        /// The whole body is buffered in memory so it can be both hashed and sent.
        /// </summary>
        private static async Task<byte[]> SerializeContentAsync(HttpContent content, CancellationToken cancellationToken)
        {
            using var memoryStream = new MemoryStream();
            await content.CopyToAsync(memoryStream);
            return memoryStream.ToArray();
        }

        /// <summary>
        /// TryAddWithoutValidation copies each header's values as they stand and quietly skips any
        /// the destination does not accept.
        /// </summary>
        private static void CopyHeaders(HttpHeaders source, HttpHeaders destination)
        {
            foreach (var header in source)
            {
                destination.TryAddWithoutValidation(header.Key, header.Value);
            }
        }

        /// <summary>
        /// Always throws; the message is the proxy's "error" field when present and non-empty,
        /// otherwise for example "Proxy request failed with status code 502." for a bad-gateway
        /// reply.
        /// </summary>
        private static async Task ThrowProxyErrorAsync(HttpResponseMessage response, CancellationToken cancellationToken)
        {
            var content = await response.Content.ReadAsStringAsync();
            ProxyErrorResponse? error = null;

            if (!string.IsNullOrWhiteSpace(content))
            {
                try
                {
                    error = JsonSerializer.Deserialize<ProxyErrorResponse>(content, JsonOptions);
                }
                catch
                {
                    // Ignore malformed error payload and use generic exception below.
                }
            }

            // The status code is also stored in the exception's Data under "StatusCode" for
            // callers that need the number.
            throw new HttpRequestException(
                string.IsNullOrEmpty(error?.Error) ? $"Proxy request failed with status code {(int)response.StatusCode}." : error.Error,
                inner: null)
            { Data = { ["StatusCode"] = response.StatusCode } };
        }

        /// <summary>
        /// Builds no arguments when nobody subscribed; a failure without an exception still gets a
        /// synthetic InvalidOperationException carrying the message.
        /// </summary>
        private void RaiseUploadColmpleted(bool success, bool isCanceled, string? errorMessage, Exception? exception)
        {
            var handler = UploadColmpleted;
            if (handler is null)
            {
                return;
            }

            var args = success
                ? SLDUploadColmpletedEventArgs.Succes()
                : isCanceled
                    ? SLDUploadColmpletedEventArgs.Canceled(exception)
                    : SLDUploadColmpletedEventArgs.Failed(
                        errorMessage ?? "Upload failed.",
                        exception ?? new InvalidOperationException(errorMessage ?? "Upload failed."));

            if (_synchronizationContext is null)
            {
                handler(this, args);
                return;
            }

            // Post is asynchronous, so a handler on a captured context may run after Scan has
            // already returned.
            _synchronizationContext.Post(_ => handler(this, args), null);
        }

        /// <summary>
        /// Follows the same dispatch rule as the upload event: inline without a captured context,
        /// posted to it otherwise.
        /// </summary>
        private void RaiseScanCompleted(SLDScanResult result)
        {
            var handler = ScanCompleted;
            if (handler is null)
            {
                return;
            }

            var args = new SLDScanCompletedEventArgs(result);
            if (_synchronizationContext is null)
            {
                handler(this, args);
                return;
            }

            _synchronizationContext.Post(_ => handler(this, args), null);
        }

        /// <summary>
        /// Cancels a running scan and clears the job state, then disposes the HttpClient only if
        /// this instance created it.
        /// </summary>
        public void Dispose()
        {
            lock (_jobLock)
            {
                _activeScanCancellation?.Cancel();
                _activeScanCancellation?.Dispose();
                _activeScanCancellation = null;
                _scanInProgress = false;
            }

            if (_disposeHttpClient)
            {
                _httpClient.Dispose();
            }
        }
    }

    /// <summary>
    /// Success and IsSuccess always hold the same value, both set from the single success argument.
    /// </summary>
    public sealed class SLDUploadColmpletedEventArgs : EventArgs
    {
        public SLDUploadColmpletedEventArgs(
            bool success,
            bool isCanceled,
            string? errorMessage,
            Exception? exception)
        {
            Success = success;
            IsSuccess = success;
            IsCanceled = isCanceled;
            ErrorMessage = errorMessage;
            Exception = exception;
        }

        public bool Success { get; }
        public bool IsSuccess { get; }
        public bool IsCanceled { get; }
        public string? ErrorMessage { get; }
        public Exception? Exception { get; }

        public static SLDUploadColmpletedEventArgs Succes() =>
            new(success: true, isCanceled: false, errorMessage: null, exception: null);

        /// <summary>
        /// A canceled upload always carries the fixed message "Upload canceled." whatever the
        /// exception says.
        /// </summary>
        public static SLDUploadColmpletedEventArgs Canceled(Exception? exception = null) =>
            new(success: false, isCanceled: true, errorMessage: "Upload canceled.", exception);

        public static SLDUploadColmpletedEventArgs Failed(string errorMessage, Exception exception) =>
            new(success: false, isCanceled: false, errorMessage: errorMessage, exception: exception);
    }

    public sealed class SLDScanCompletedEventArgs : EventArgs
    {
        public SLDScanCompletedEventArgs(SLDScanResult result)
        {
            Result = result;
        }

        public SLDScanResult Result { get; }
    }

    /// <summary>
    /// ClientInstallGuid is required at construction but only checked for blank when a scan starts;
    /// the other settings are optional with the defaults shown.
    /// </summary>
    public sealed class SLDDigitalizerClientOptions
    {
        public SLDDigitalizerClientOptions(string clientInstallGuid)
        {
            ClientInstallGuid = clientInstallGuid;
        }

        public string ClientInstallGuid { get; }

        public string SignatureHeaderName { get; init; } = "X-HMAC-Signature";
        public string TimestampHeaderName { get; init; } = "X-HMAC-Timestamp";
        public string NonceHeaderName { get; init; } = "X-Request-Nonce";
        public TimeSpan PollInterval { get; init; } = TimeSpan.FromSeconds(1);
        public TimeSpan ScanTimeout { get; init; } = TimeSpan.FromMinutes(10);
    }

    /// <summary>
    /// Maps the proxy's snake_case start-process reply; missing fields stay empty strings, which
    /// StartProcessAsync rejects for the two ids.
    /// </summary>
    internal sealed class ProxySLDDigitalizerStartProcessResponse
    {
        [JsonPropertyName("status")]
        public string Status { get; init; } = string.Empty;

        [JsonPropertyName("request_id")]
        public string RequestId { get; init; } = string.Empty;

        [JsonPropertyName("instance_id")]
        public string InstanceId { get; init; } = string.Empty;
    }

    /// <summary>
    /// Only the runtime status is read from the poll reply; other fields are ignored.
    /// </summary>
    internal sealed class ProxySLDDigitalizerStatusResponse
    {
        [JsonPropertyName("_runtime_status")]
        public string RuntimeStatus { get; init; } = string.Empty;
    }

    internal sealed class ProxyErrorResponse
    {
        [JsonPropertyName("error")]
        public string Error { get; init; } = string.Empty;
    }

    /// <summary>
    /// Exactly one of three shapes is produced by the factories: success with ids and JSON, failure
    /// with a message and exception, or canceled with a fixed message.
    /// </summary>
    public sealed class SLDScanResult
    {
        public bool IsSuccess { get; init; }
        public bool IsCanceled { get; init; }
        public string? RequestId { get; init; }
        public string? InstanceId { get; init; }
        public string? ResultJson { get; init; }
        public string? ErrorMessage { get; init; }
        public Exception? Exception { get; init; }

        public static SLDScanResult Success(string requestId, string instanceId, string resultJson) =>
            new()
            {
                IsSuccess = true,
                RequestId = requestId,
                InstanceId = instanceId,
                ResultJson = resultJson
            };

        public static SLDScanResult Failed(string errorMessage, Exception exception) =>
            new()
            {
                IsSuccess = false,
                IsCanceled = false,
                ErrorMessage = errorMessage,
                Exception = exception
            };

        public static SLDScanResult Canceled(Exception? exception = null) =>
            new()
            {
                IsSuccess = false,
                IsCanceled = true,
                ErrorMessage = "Scan canceled.",
                Exception = exception
            };
    }
}

namespace SchemaScannerClient.Models
{
    /// <summary>
    /// Both arrays default to empty so callers can iterate without null checks when the JSON omits
    /// them.
    /// </summary>
    public class SLDConnection
    {
        public string[] Source { get; set; } = Array.Empty<string>();
        public string[] Target { get; set; } = Array.Empty<string>();
    }

    public class SLDResult
    {
        /// <summary>
        /// Returns new SLDResult containing only symbols found on the specified page.
        /// Returns empty result if no symbols found for that page.
        /// </summary>
        public SLDResult OfPage(int page)
        {
            // Page zero is accepted, so page numbers may start at either zero or one.
            if (page < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(page), "Page number must be non-negative.");
            }

            // The result holds the same symbol objects as this one, not copies, so changing a
            // symbol in the page view changes it here too.
            var filteredSymbols = ExtractedSymbols
                .Where(s => s.Page == page)
                .ToArray();

            return new SLDResult
            {
                ExtractedSymbols = filteredSymbols
            };
        }

        public SLDSymbolWithRawJson[] ExtractedSymbols { get; set; } = Array.Empty<SLDSymbolWithRawJson>();
    }

    public class SLDSymbol
    {
        public string? UID { get; set; }
        public int Page { get; set; }
        public string IndexInPage { get; set; }
        public double Confidence { get; set; }
        public SLDSymbolScanProp Device { get; set; }
        public SLDConnection? Connections { get; set; }
        public SLDSymbolScanPropNullable CablePoleCount { get; set; }
        public SLDSymbolScanPropNullable NumberOfPoles { get; set; }
        public SLDSymbolScanPropNullable BreakingCapacity { get; set; }
        public SLDSymbolScanPropNullable Curve { get; set; }
        public SLDSymbolScanPropNullable ElectronicTripUnitType { get; set; }
        public SLDSymbolScanPropNullable ProtectionRelayType { get; set; }
        public SLDSymbolScanPropNullable RatedCurrent { get; set; }
        public SLDSymbolScanPropNullable MagneticCurrent { get; set; }
    }

    /// <summary>
    /// The attribute makes every serializer call for this type go through SLDSymbolJsonConverter,
    /// which fills and drops RawJson.
    /// </summary>
    [JsonConverter(typeof(SLDSymbolJsonConverter))]
    public class SLDSymbolWithRawJson : SLDSymbol
    {
        /// <summary>
        /// Returns the complete original JSON object that was used to deserialize 
        /// this SLDSymbolWithRawJson object into C# class object.
        /// Empty if not initialized from raw JSON.
        /// </summary>
        [JsonIgnore]
        public string RawJson { get; set; } = String.Empty;
    }
    /// <summary>
    /// Reads and writes through the base SLDSymbol type, which has no converter attribute, so the
    /// converter is not re-entered for the same object.
    /// </summary>
    internal sealed class SLDSymbolJsonConverter : JsonConverter<SLDSymbolWithRawJson>
    {
        public override SLDSymbolWithRawJson? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            // Parse as a JsonDocument to preserve the original JSON
            using var doc = JsonDocument.ParseValue(ref reader);

            // Get the raw JSON text
            string rawJson = doc.RootElement.GetRawText();

            // Deserialize into the CLR type
            var obj = JsonSerializer.Deserialize<SLDSymbol>(doc.RootElement, options)
                ?? throw new JsonException("Unable to deserialize SLDSymbolWithRawJson.");


            // Mapster copies the matching properties from the base object into a new derived
            // instance by name.
            var ret = obj.Adapt<SLDSymbolWithRawJson>();
            ret.RawJson = rawJson;
            return ret;


        }

        public override void Write(Utf8JsonWriter writer, SLDSymbolWithRawJson value, JsonSerializerOptions options)
        {
            // Mapping to the base type leaves RawJson out of the written JSON, so only the
            // symbol's own properties are serialized.
            SLDSymbol valueWithoutRawJsonProperty = value.Adapt<SLDSymbol>();

            JsonSerializer.Serialize(writer, valueWithoutRawJsonProperty, options);

            
        }

    }
    /// <summary>
    /// The four coordinates are non-nullable and fall back to 0 when absent from the JSON.
    /// </summary>
    public class SLDSymbolScanProp
    {
        public string? Value { get; set; }
        public double XMin { get; set; }
        public double YMin { get; set; }
        public double XMax { get; set; }
        public double YMax { get; set; }
        public string Origin { get; set; }
    }

    public class SLDSymbolScanPropNullable
    {
        public string? Value { get; set; }
        public double? XMin { get; set; }
        public double? YMin { get; set; }
        public double? XMax { get; set; }
        public double? YMax { get; set; }
        public string? Origin { get; set; }
        /// <summary>
        /// True only when all four coordinates are present; a box missing any one of them counts as
        /// having no coordinates.
        /// </summary>
        public bool HasCoords() => XMin.HasValue && YMin.HasValue && XMax.HasValue && YMax.HasValue;
    }
}
