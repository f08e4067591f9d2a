// Stand-in for the XBMCRPC Kodi JSON-RPC client library, which no registry here serves:
// only the three interfaces, with the members that KodiAPI_Network.cs implements.
using System;
using System.IO;
using System.Net;
using System.Threading.Tasks;

namespace XBMCRPC
{
    public interface IPlatformServices
    {
        Task<Stream> GetRequestStream(WebRequest request);
        Task<WebResponse> GetResponse(WebRequest request);
        ISocketFactory SocketFactory { get; }
    }

    public interface ISocketFactory
    {
        ISocket GetSocket();
        Task<string[]> ResolveHostname(string hostname);
    }

    public interface ISocket : IDisposable
    {
        Task ConnectAsync(string hostName, int port);
        Stream GetInputStream();
    }
}
