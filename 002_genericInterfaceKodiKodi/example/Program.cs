/*
 * Sends a JSON-RPC NotifyAll request to a Kodi host over HTTP through PlatformServices, then
 * prints the HTTP reply and the notification that arrives on the TCP socket. The socket connects
 * before the request is posted, so it is already connected when Kodi broadcasts the notification.
 * Every asynchronous call is blocked on with Result or Wait.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;
using generic.Interface.Kodi.Kodi;

static class Program
{
    // Arguments: [host=localhost] [httpPort=8080] [tcpPort=9090] [message=Hello]
    static int Main(string[] args)
    {
        string host = args.Length > 0 ? args[0] : "localhost", message = args.Length > 3 ? args[3] : "Hello";
        try
        {
            var services = new PlatformServices();
            Console.WriteLine("Addresses: " + string.Join(", ", services.SocketFactory.ResolveHostname(host).Result));
            using (var socket = services.SocketFactory.GetSocket())
            {
                socket.ConnectAsync(host, args.Length > 2 ? int.Parse(args[2]) : 9090).Wait();
                var request = WebRequest.Create("http://" + host + ":" + (args.Length > 1 ? args[1] : "8080") + "/jsonrpc");
                request.Method = "POST";
                var body = Encoding.UTF8.GetBytes(new JavaScriptSerializer().Serialize(new { jsonrpc = "2.0", id = 1,
                    method = "JSONRPC.NotifyAll", @params = new { sender = "example", message, data = "from the example" } }));
                using (var stream = services.GetRequestStream(request).Result)
                    stream.Write(body, 0, body.Length);
                using (var response = services.GetResponse(request).Result)
                    Console.WriteLine("Reply: " + new StreamReader(response.GetResponseStream()).ReadToEnd());
                var buffer = new byte[4096];
                // Read returns the number of bytes received, and only those bytes are decoded; one
                // call reads at most 4096 bytes, so anything arriving later is not printed.
                Console.WriteLine("Notification: " + Encoding.UTF8.GetString(buffer, 0, socket.GetInputStream().Read(buffer, 0, buffer.Length)));
            }
            return 0;
        }
        catch (AggregateException ex)
        {
            // Result and Wait wrap a failed task's exception in AggregateException, so the inner
            // exception carries the real error; exceptions thrown outside a task, such as a
            // FormatException from int.Parse, are not caught here.
            Console.WriteLine(ex.InnerException.Message);
            return 1;
        }
    }
}
