/*
 * Opens a TCP connection to the reader for SioBase, with the connect attempt bounded in time.
 */
using System;
using System.IO;
using System.Net.Sockets;

namespace BelleTo.Sio
{
    /// <summary>
    /// TCP link: Connect(host, port) opens a client connection to the reader.
    /// </summary>
    public class SioNet : SioBase
    {
        protected override Stream Open(string host, int port)
        {
            TcpClient client = new TcpClient();
            try
            {
                IAsyncResult ar = client.BeginConnect(host, port, null, null);
                // A host that doesn't answer within 3000 ms fails the open with a timeout.
                if (!ar.AsyncWaitHandle.WaitOne(3000))
                    throw new TimeoutException("no answer from " + host + ":" + port);
                client.EndConnect(ar);
                client.NoDelay = true;
                return client.GetStream();
            }
            catch
            {
                // Releases the socket on any failure, and the rethrow lets SioBase.Connect report
                // ConnectFailed.
                client.Close();
                throw;
            }
        }
    }
}
