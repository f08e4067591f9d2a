/*
 * Tests PlatformServices against real loopback servers: an HttpListener that answers with the
 * posted body behind a prefix, name resolution of localhost, and a TcpListener that writes bytes
 * to the connected socket. Each test checks the working path first, then a failing one that must
 * throw from the awaited task.
 */
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using generic.Interface.Kodi.Kodi;
using Xunit;

public class KodiAPI_NetworkTests
{
    readonly PlatformServices services = new PlatformServices();

    /// <summary>
    /// Binding to port 0 lets the system pick an unused port; stopping the listener releases it, so
    /// the port is very likely, though not certain, to still be free when used.
    /// </summary>
    static int FreePort()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    [Fact]
    public async Task SendsRequestOverHttpAndReadsAnswer()
    {
        // HttpListener prefixes must end in a slash, so this URL serves both as the prefix and as
        // the request target.
        var url = "http://127.0.0.1:" + FreePort() + "/jsonrpc/";
        var http = new HttpListener();
        http.Prefixes.Add(url);
        http.Start();
        var served = http.GetContextAsync().ContinueWith(t =>
        {
            var body = Encoding.UTF8.GetBytes("answer to " + new StreamReader(t.Result.Request.InputStream).ReadToEnd());
            t.Result.Response.OutputStream.Write(body, 0, body.Length);
            t.Result.Response.Close();
        });
        var request = WebRequest.Create(url);
        request.Method = "POST";
        using (var stream = await services.GetRequestStream(request))
            stream.Write(Encoding.UTF8.GetBytes("{\"id\":3}"), 0, 8);
        using (var response = await services.GetResponse(request))
            Assert.Equal("answer to {\"id\":3}", new StreamReader(response.GetResponseStream()).ReadToEnd());
        await served;
        http.Stop();

        // After http.Stop nothing listens on this port, so opening the request stream fails with a
        // WebException.
        request = WebRequest.Create(url);
        request.Method = "POST";
        await Assert.ThrowsAsync<WebException>(() => services.GetRequestStream(request));
    }

    [Fact]
    public async Task ResolvesHostNameToAddresses()
    {
        Assert.Contains("127.0.0.1", await services.SocketFactory.ResolveHostname("localhost"));
        await Assert.ThrowsAsync<SocketException>(() => services.SocketFactory.ResolveHostname("no-such-host.invalid"));
    }

    [Fact]
    public async Task ConnectsAndReadsWhatKodiSends()
    {
        var tcp = new TcpListener(IPAddress.Loopback, 0);
        tcp.Start();
        var accepted = tcp.AcceptTcpClientAsync();
        var socket = services.SocketFactory.GetSocket();
        await socket.ConnectAsync("127.0.0.1", ((IPEndPoint)tcp.LocalEndpoint).Port);
        var server = (await accepted).GetStream();
        server.Write(new byte[] { 1, 2, 3 }, 0, 3);
        var buffer = new byte[8];
        Assert.Equal(new byte[] { 1, 2, 3 }, buffer.Take(socket.GetInputStream().Read(buffer, 0, buffer.Length)));
        // Disposing the socket closes the connection, so the server's Read returns 0 for end of
        // stream; the timeout stops the test from hanging if that never happens.
        socket.Dispose();
        server.ReadTimeout = 5000;
        Assert.Equal(0, server.Read(buffer, 0, buffer.Length));
        tcp.Stop();

        await Assert.ThrowsAsync<SocketException>(() => services.SocketFactory.GetSocket().ConnectAsync("127.0.0.1", FreePort()));
    }
}
