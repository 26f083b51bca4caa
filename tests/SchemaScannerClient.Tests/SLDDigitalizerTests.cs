/*
 * Exercises SLDDigitalizer, the client that uploads a PDF or PNG to a scanning service, polls
 * until the scan ends and returns the result. It runs against an in-process ScanningService
 * started with a shared secret. Each test builds a client with a 50 ms poll interval, writes its
 * input into a per-test temporary folder, and sets the service's RunTime to control how long a
 * scan lasts. Event turns the UploadColmpleted and ScanCompleted events into tasks that the
 * asserts await. Dispose stops the service and deletes the folder.
 */
using System.Net;
using System.Text;
using System.Text.Json;
using SchemaScannerClient;
using SchemaScannerClient.Models;

namespace SchemaScannerClient.Tests;

/// <summary>Scans through the scanning service stand-in (stubs/ScanningService) on a free loopback port.</summary>
public sealed class SLDDigitalizerTests : IDisposable
{
    /// <summary>
    /// A client built with any other secret gets "Invalid signature." with status 401.
    /// </summary>
    private const string Secret = "shared-secret";
    /// <summary>
    /// The asserts expect symbols on pages 0 and 1, one for each page object declared here.
    /// </summary>
    private const string TwoPagePdf = "%PDF-1.4\n1 0 obj<</Type/Catalog/Pages 2 0 R>>endobj\n"
        + "2 0 obj<</Type/Pages/Kids[3 0 R 4 0 R]/Count 2>>endobj\n"
        + "3 0 obj<</Type/Page/Parent 2 0 R>>endobj\n4 0 obj<</Type /Page/Parent 2 0 R>>endobj\n%%EOF\n";

    /// <summary>
    /// xUnit builds a new instance for each test, so every test gets its own service and folder.
    /// </summary>
    private readonly ScanningService.ScanningService _service = new(Secret);
    private readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;

    public void Dispose()
    {
        _service.Dispose();
        Directory.Delete(_folder, true);
    }

    [Fact]
    public async Task Scan_UploadsPollsAndReturnsTheResult()
    {
        using var client = Client();
        var uploaded = Event<SLDUploadColmpletedEventArgs>(h => client.UploadColmpleted += h);
        var completed = Event<SLDScanCompletedEventArgs>(h => client.ScanCompleted += h);
        // A 300 ms run lets several 50 ms polls come back unfinished before the result arrives.
        _service.RunTime = TimeSpan.FromMilliseconds(300);

        var result = await client.Scan(File("plan.pdf", TwoPagePdf), "token", "project");

        Assert.True(result.IsSuccess, result.ErrorMessage);
        Assert.True((await uploaded).IsSuccess);
        // ScanCompleted carries the very result object that Scan returns.
        Assert.Same(result, (await completed).Result);
        var symbols = JsonSerializer.Deserialize<SLDResult>(result.ResultJson!)!.ExtractedSymbols;
        Assert.Equal(new[] { 0, 1 }, symbols.Select(s => s.Page));
        // The second symbol, on page 1, has a UID made of the request id followed by "-1".
        Assert.Equal(result.RequestId + "-1", symbols[1].UID);
    }

    [Fact]
    public async Task CancelJob_StopsARunningScan()
    {
        using var client = Client();
        _service.RunTime = TimeSpan.FromMinutes(5);
        var canceled = new TaskCompletionSource<bool>();
        // Cancels as soon as the upload finishes, while the 5-minute run is still going. CancelJob
        // returns true for a running job.
        client.UploadColmpleted += (_, _) => canceled.TrySetResult(client.CancelJob());

        var result = await client.Scan(File("plan.png", "\x89PNG"), "token", "project");

        Assert.True(await canceled.Task);
        Assert.True(result.IsCanceled);
        Assert.Equal("Scan canceled.", result.ErrorMessage);
        // Once the scan has ended there is no job left to cancel.
        Assert.False(client.CancelJob());
    }

    [Fact]
    public void OfPage_KeepsEachSymbolsRawJson()
    {
        const string json = "{\"ExtractedSymbols\":[{\"Page\":0,\"IndexInPage\":\"1\",\"Device\":{\"Value\":\"QF1\"}},"
            + "{\"Page\":2,\"IndexInPage\":\"1\",\"Device\":{\"Value\":\"KM1\"},\"Extra\":7}]}";
        var result = JsonSerializer.Deserialize<SLDResult>(json)!;

        // OfPage(2) keeps only the page-2 symbols, and each keeps its source JSON, including the
        // unknown Extra field. Page 1 yields an empty list and a negative page throws.
        var page = Assert.Single(result.OfPage(2).ExtractedSymbols);
        Assert.Equal("KM1", page.Device.Value);
        Assert.Equal("{\"Page\":2,\"IndexInPage\":\"1\",\"Device\":{\"Value\":\"KM1\"},\"Extra\":7}", page.RawJson);
        Assert.Empty(result.OfPage(1).ExtractedSymbols);
        Assert.Throws<ArgumentOutOfRangeException>(() => result.OfPage(-1));
        // Serializing drops both RawJson and Extra, and deserializing that text sets RawJson to
        // exactly the text that was read.
        var written = JsonSerializer.Serialize(page);
        Assert.DoesNotContain("RawJson", written);
        Assert.DoesNotContain("Extra", written);
        Assert.Equal(written, JsonSerializer.Deserialize<SLDSymbolWithRawJson>(written)!.RawJson);
    }

    [Theory]
    [InlineData("wrong-secret", TwoPagePdf, "Invalid signature.", HttpStatusCode.Unauthorized)]
    public async Task Scan_ReportsAServiceErrorThroughBothEvents(string secret, string pdf, string error, HttpStatusCode status)
    {
        using var client = new SLDDigitalizer(_service.BaseUrl, secret, new SLDDigitalizerClientOptions("install"));
        var uploaded = Event<SLDUploadColmpletedEventArgs>(h => client.UploadColmpleted += h);
        var completed = Event<SLDScanCompletedEventArgs>(h => client.ScanCompleted += h);

        var result = await client.Scan(File("plan.pdf", pdf), "token", "project");

        Assert.False(result.IsSuccess || result.IsCanceled);
        Assert.Equal(error, result.ErrorMessage);
        // The HTTP status is stored in the exception's Data under "StatusCode".
        Assert.Equal(status, Assert.IsType<HttpRequestException>(result.Exception).Data["StatusCode"]);
        Assert.Equal(error, (await uploaded).ErrorMessage);
        Assert.Same(result, (await completed).Result);
    }

    /// <summary>
    /// A .jpeg name fails with NotSupportedException, and a .jpg name with a blank token fails with
    /// ArgumentException. In both cases the failure is returned in the result and reported through
    /// UploadColmpleted.
    /// </summary>
    [Theory]
    [InlineData("plan.jpeg", "token", typeof(NotSupportedException))]
    [InlineData("plan.jpg", " ", typeof(ArgumentException))]
    public async Task Scan_FailsTheUploadOfAnUnsupportedFileOrABlankToken(string name, string token, Type exception)
    {
        using var client = Client();
        var uploaded = Event<SLDUploadColmpletedEventArgs>(h => client.UploadColmpleted += h);

        var result = await client.Scan(File(name, "\xFF\xD8\xFF"), token, "project");

        Assert.IsType(exception, result.Exception);
        Assert.False((await uploaded).IsSuccess);
    }

    [Fact]
    public async Task Scan_FailsWhenTheRunOutlastsScanTimeout()
    {
        // A 200 ms ScanTimeout against a 5-minute run yields a TimeoutException, and the result is
        // not marked canceled.
        using var client = Client(TimeSpan.FromMilliseconds(200));
        _service.RunTime = TimeSpan.FromMinutes(5);

        var result = await client.Scan(File("plan.pdf", TwoPagePdf), "token", "project");

        Assert.IsType<TimeoutException>(result.Exception);
        Assert.False(result.IsCanceled);
    }

    [Fact]
    public async Task Scan_ThrowsForAMissingFileAndASecondScan()
    {
        using var client = Client();
        _service.RunTime = TimeSpan.FromMinutes(5);

        // A missing file throws out of Scan instead of returning a failed result, and leaves no
        // job to cancel.
        await Assert.ThrowsAsync<FileNotFoundException>(() => client.Scan(Path.Combine(_folder, "none.pdf"), "token", "project"));
        Assert.False(client.CancelJob());
        // The first scan is left running and not awaited, so a second call throws
        // InvalidOperationException while it is under way. Cancelling then ends the first scan as
        // canceled.
        var first = client.Scan(File("plan.pdf", TwoPagePdf), "token", "project");
        await Assert.ThrowsAsync<InvalidOperationException>(() => client.Scan(File("plan.pdf", TwoPagePdf), "token", "project"));
        Assert.True(client.CancelJob());
        Assert.True((await first).IsCanceled);
    }

    private SLDDigitalizer Client(TimeSpan? timeout = null) =>
        new(_service.BaseUrl, Secret, new SLDDigitalizerClientOptions("install")
        {
            PollInterval = TimeSpan.FromMilliseconds(50),
            ScanTimeout = timeout ?? TimeSpan.FromMinutes(1)
        });

    private string File(string name, string content)
    {
        var path = Path.Combine(_folder, name);
        // Writes the content as bytes under the test folder and returns the path for Scan.
        System.IO.File.WriteAllBytes(path, Encoding.GetEncoding(28591).GetBytes(content));
        return path;
    }

    private static Task<T> Event<T>(Action<EventHandler<T>> subscribe)
    {
        var raised = new TaskCompletionSource<T>();
        // TrySetResult keeps the first raising of the event and ignores any later ones.
        subscribe((_, e) => raised.TrySetResult(e));
        return raised.Task;
    }
}
