// Plain stand-in for a Kodi media center (a host program, not rebuilt), on 127.0.0.1 only:
// JSON-RPC over HTTP at /jsonrpc and a TCP port for notifications.
// Usage: mono KodiStandIn.exe [httpPort=8080] [tcpPort=9090]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Web.Script.Serialization;

/// <summary>
/// Answers only JSONRPC.NotifyAll, pushing it as an Other.&lt;message&gt; notification to TCP
/// clients; any other method gets Method not found, unlike Kodi, which serves many methods and also
/// takes requests over TCP, where this stub never reads.
/// </summary>
static class Program
{
    static void Main(string[] args)
    {
        var tcp = new TcpListener(IPAddress.Loopback, args.Length > 1 ? int.Parse(args[1]) : 9090);
        tcp.Start();
        var http = new HttpListener();
        foreach (var host in new[] { "127.0.0.1", "localhost" })
            http.Prefixes.Add("http://" + host + ":" + (args.Length > 0 ? args[0] : "8080") + "/jsonrpc/");
        http.Start();
        var json = new JavaScriptSerializer();
        var clients = new List<TcpClient>();
        while (true)
        {
            var context = http.GetContext();
            var request = json.Deserialize<Dictionary<string, object>>(new StreamReader(context.Request.InputStream).ReadToEnd());
            object id, data;
            request.TryGetValue("id", out id);
            var answer = new Dictionary<string, object> { { "id", id }, { "jsonrpc", "2.0" } };
            if ("JSONRPC.NotifyAll".Equals(request["method"]))
            {
                var parameters = (Dictionary<string, object>)request["params"];
                parameters.TryGetValue("data", out data);
                var notification = Encoding.UTF8.GetBytes(json.Serialize(new Dictionary<string, object> {
                    { "jsonrpc", "2.0" }, { "method", "Other." + parameters["message"] },
                    { "params", new Dictionary<string, object> { { "sender", parameters["sender"] }, { "data", data } } } }));
                while (tcp.Pending()) clients.Add(tcp.AcceptTcpClient());
                clients.RemoveAll(client =>
                {
                    try { client.GetStream().Write(notification, 0, notification.Length); return false; }
                    catch (IOException) { client.Close(); return true; }
                });
                answer["result"] = "OK";
            }
            else answer["error"] = new Dictionary<string, object> { { "code", -32601 }, { "message", "Method not found." } };
            var body = Encoding.UTF8.GetBytes(json.Serialize(answer));
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
