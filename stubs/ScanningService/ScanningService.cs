// Stand-in for the scanning service that SLDDigitalizer (SchemaScannerClient) uploads to; the
// real one can't be had. It listens on 127.0.0.1, refuses a request whose X-HMAC-Signature,
// X-HMAC-Timestamp or X-Request-Nonce doesn't hold against the shared secret, takes the multipart
// upload, reports the run's status and serves its result. It recognises no symbols: the result is
// one symbol per page it finds in the uploaded file (PDF page objects; a PNG or JPEG is one page).
// Run it alone with: mono ScanningService.exe <port> <secret>
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.RegularExpressions;

namespace ScanningService;

/// <summary>
/// Serves a local imitation of the scanning endpoints: each request body is read whole and its HMAC
/// headers are checked before any routing, so a refused request gets 401 even on an unknown path.
/// An accepted upload creates a run that is stored twice, by instance id for status and by request
/// id for results. Its canned result is built at once but is released only after the clock passes
/// the run's completion time.
/// </summary>
public sealed class ScanningService : IDisposable
{
    private const string ApiPath = "/api/SLDDigitalizer/";

    private readonly HttpListener _listener = new();
    private readonly string _secret;
    private readonly ConcurrentDictionary<string, Run> _runsByInstance = new();
    private readonly ConcurrentDictionary<string, Run> _runsByRequest = new();
    private readonly ConcurrentDictionary<string, bool> _usedNonces = new();

    public ScanningService(string secret, int port = 0)
    {
        _secret = secret;
        // Port 0 is resolved to a free loopback port by briefly opening a TcpListener, so the
        // HttpListener prefix always names a concrete port.
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
        }

        BaseUrl = $"http://127.0.0.1:{port}/";
        _listener.Prefixes.Add(BaseUrl);
        _listener.Start();
        Task.Run(ListenAsync);
    }

    public string BaseUrl { get; }

    /// <summary>How long a run reports "Running" before it is "Completed".</summary>
    public TimeSpan RunTime { get; set; } = TimeSpan.Zero;

    public static void Main(string[] args)
    {
        using var service = new ScanningService(args[1], int.Parse(args[0]));
        Console.WriteLine($"Scanning service stand-in on {service.BaseUrl}; Enter stops it.");
        Console.ReadLine();
    }

    public void Dispose() => _listener.Close();

    private async Task ListenAsync()
    {
        while (_listener.IsListening)
        {
            HttpListenerContext context;
            try
            {
                context = await _listener.GetContextAsync();
            }
            catch (Exception) when (!_listener.IsListening)
            {
                return;
            }

            _ = Task.Run(() => HandleAsync(context));
        }
    }

    private async Task HandleAsync(HttpListenerContext context)
    {
        var request = context.Request;
        using var body = new MemoryStream();
        await request.InputStream.CopyToAsync(body);
        var path = request.RawUrl.Split('?')[0];

        var (status, answer) = Refusal(request, path, body.ToArray()) is { } refusal
            ? (401, (object)new { error = refusal })
            : request.HttpMethod == "POST" && path == ApiPath + "start-process"
                ? await StartAsync(request.ContentType, body.ToArray())
                : request.HttpMethod == "GET" && path == ApiPath + "status"
                    ? Status(request.QueryString["instanceId"])
                    : request.HttpMethod == "GET" && path.StartsWith(ApiPath + "result/")
                        ? Result(Uri.UnescapeDataString(path.Substring(ApiPath.Length + "result/".Length)))
                        : (404, new { error = "Not found." });

        var bytes = answer as byte[] ?? JsonSerializer.SerializeToUtf8Bytes(answer);
        context.Response.StatusCode = status;
        context.Response.ContentType = "application/json";
        await context.Response.OutputStream.WriteAsync(bytes, 0, bytes.Length);
        context.Response.Close();
    }

    /// <summary>The signed text is METHOD|path|unix-seconds|body, HMAC-SHA256 over the shared secret, in Base64.</summary>
    private string? Refusal(HttpListenerRequest request, string path, byte[] body)
    {
        var signature = request.Headers["X-HMAC-Signature"];
        var timestamp = request.Headers["X-HMAC-Timestamp"];
        var nonce = request.Headers["X-Request-Nonce"];
        if (signature is null || timestamp is null || nonce is null)
        {
            return "Missing HMAC headers.";
        }

        if (!long.TryParse(timestamp, out var seconds) || Math.Abs(DateTimeOffset.UtcNow.ToUnixTimeSeconds() - seconds) > 300)
        {
            return "Request timestamp is out of range.";
        }

        using var hmac = new HMACSHA256(Encoding.UTF8.GetBytes(_secret));
        var payload = $"{request.HttpMethod}|{path}|{timestamp}|{Encoding.UTF8.GetString(body)}";
        if (Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(payload))) != signature)
        {
            return "Invalid signature.";
        }

        // The nonce is recorded only after the timestamp and signature hold, so a refused request
        // does not use it up; recorded nonces are never removed while the service runs.
        return _usedNonces.TryAdd(nonce, true) ? null : "Nonce already used.";
    }

    private async Task<(int, object)> StartAsync(string contentType, byte[] body)
    {
        var content = new ByteArrayContent(body);
        content.Headers.TryAddWithoutValidation("Content-Type", contentType);
        var parts = (await content.ReadAsMultipartAsync()).Contents;
        HttpContent? Part(string name) => parts.FirstOrDefault(p => p.Headers.ContentDisposition?.Name?.Trim('"') == name);

        foreach (var field in new[] { "file", "UserAccessToken", "ClientInstallGuid", "ProjectGuid" })
        {
            if (Part(field) is null)
            {
                return (400, new { error = $"Missing field {field}." });
            }
        }

        var file = Part("file")!;
        var fileName = file.Headers.ContentDisposition.FileName?.Trim('"');
        var pages = CountPages(await file.ReadAsByteArrayAsync(), file.Headers.ContentType?.MediaType);
        if (pages == 0)
        {
            return (422, new { error = "No pages found in the drawing." });
        }

        var run = new Run(Guid.NewGuid().ToString("N"), Guid.NewGuid().ToString("N"), DateTime.UtcNow + RunTime);
        run.ResultJson = JsonSerializer.SerializeToUtf8Bytes(new
        {
            ExtractedSymbols = Enumerable.Range(0, pages).Select(page => new
            {
                UID = $"{run.RequestId}-{page}",
                Page = page,
                IndexInPage = "0",
                Confidence = 1.0,
                Device = new { Value = "Page", XMin = 0.0, YMin = 0.0, XMax = 1.0, YMax = 1.0, Origin = "stand-in" },
                File = fileName
            })
        });
        _runsByInstance[run.InstanceId] = run;
        _runsByRequest[run.RequestId] = run;
        return (200, new { status = "Accepted", request_id = run.RequestId, instance_id = run.InstanceId });
    }

    private (int, object) Status(string? instanceId) =>
        instanceId is not null && _runsByInstance.TryGetValue(instanceId, out var run)
            ? (200, new { _runtime_status = run.IsCompleted ? "Completed" : "Running" })
            : (404, new { error = "Unknown instance id." });

    private (int, object) Result(string requestId) =>
        !_runsByRequest.TryGetValue(requestId, out var run) ? (404, new { error = "Unknown request id." })
            : run.IsCompleted ? (200, run.ResultJson!)
            : (409, new { error = "The run has not completed." });

    private static int CountPages(byte[] data, string? mediaType) => mediaType switch
    {
        "application/pdf" => Regex.Matches(Encoding.ASCII.GetString(data), @"/Type\s*/Page(?![A-Za-z])").Count,
        "image/png" => data.Take(4).SequenceEqual(new byte[] { 0x89, 0x50, 0x4E, 0x47 }) ? 1 : 0,
        "image/jpeg" => data.Take(3).SequenceEqual(new byte[] { 0xFF, 0xD8, 0xFF }) ? 1 : 0,
        _ => 0
    };

    private sealed class Run(string requestId, string instanceId, DateTime completesAt)
    {
        public string RequestId { get; } = requestId;
        public string InstanceId { get; } = instanceId;
        public byte[]? ResultJson { get; set; }
        public bool IsCompleted => DateTime.UtcNow >= completesAt;
    }
}
