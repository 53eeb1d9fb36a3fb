/*
 * Holds what ServiceFactory needs about one accepted connection: the stream and TcpClient, the
 * request path, the ConnectionType, the raw header text and a no-delay flag. Every value is set
 * once in the constructor, and noDelay defaults to true when a caller omits it.
 */
using System;
using System.IO;
using System.Net.Sockets;

namespace WebSockets.Server
{
#pragma warning disable CS1591

    public class ConnectionDetails
    {
        public Stream Stream { get; private set; }

        public TcpClient TcpClient { get; private set; }

        public ConnectionType ConnectionType { get; private set; }

        public string Header { get; private set; }

        public String Path { get; private set; }

        public bool NoDelay { get; private set; }

        public ConnectionDetails(Stream stream, TcpClient tcpClient, String path, ConnectionType connectionType, String header, Boolean noDelay = true)
        {
            Stream = stream;
            TcpClient = tcpClient;
            Path = path;
            ConnectionType = connectionType;
            Header = header;
            NoDelay = noDelay;
        }
    }
}
