/*
 * Implements the XBMCRPC platform interfaces: web requests use the awaited .NET request methods,
 * and a factory resolves host names through DNS and hands out TCP sockets. PlatformServices builds
 * one SocketFactory and returns it from both factory properties. Each socket must be connected
 * before its stream is read.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using XBMCRPC;

namespace generic.Interface.Kodi.Kodi
{
    class PlatformServices : IPlatformServices
    {
        private ISocketFactory _socketfactory;

        public PlatformServices()
        {
            // Both factory properties read _socketfactory, so they return this one instance.
            SocketFactoryCreate = new SocketFactory();
        }

        public async Task<Stream> GetRequestStream(WebRequest request)
        {
            try
            {
                return await request.GetRequestStreamAsync().ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public async Task<WebResponse> GetResponse(WebRequest request)
        {
            try
            {
                return await request.GetResponseAsync().ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public ISocketFactory SocketFactory
        {
            get { return _socketfactory; }
        }

        public ISocketFactory SocketFactoryCreate
        {
            get { return _socketfactory; }
            private set { _socketfactory = value; }
        }
    }
    class SocketFactory : ISocketFactory
    {

        /// <summary>
        /// Each call returns a new, unconnected socket; the TCP socket is created only in
        /// ConnectAsync.
        /// </summary>
        public ISocket GetSocket()
        {
            return new DummySocket();
        }

        public async Task<string[]> ResolveHostname(string hostname)
        {
            IPAddress[] addresses = await Dns.GetHostAddressesAsync(hostname).ConfigureAwait(false);
            // Each address becomes text, such as dotted decimal for IPv4, in the order DNS
            // returned them.
            return addresses.Select(address => address.ToString()).ToArray();
        }
    }
    class DummySocket : ISocket
    {
        private System.Net.Sockets.Socket _socket;

        public void Dispose()
        {
            // Disposing before ConnectAsync does nothing.
            _socket?.Close();
        }

        public async Task ConnectAsync(string hostName, int port)
        {
            _socket = new System.Net.Sockets.Socket( System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp);
            // Connect blocks; nothing is awaited, so the returned task is already complete.
            _socket.Connect(hostName, port);
        }

        public Stream GetInputStream()
        {
            // Needs ConnectAsync first, since the stream wraps the current socket.
            return new System.Net.Sockets.NetworkStream(_socket);
        }
    }
}
