using System;
using System.IO;
using System.Threading;

namespace BelleTo.Sio
{
    /// <summary>
    /// Status codes of a link, as StatusEventArgs.Status carries them.
    /// </summary>
    public enum StatusType
    {
        Connected = 2,
        ConnectFailed = 3,
        Disconnected = 4,
        DisconnectFailed = 5,
    }

    public delegate void StatusEventHandler(object sender, StatusEventArgs e);

    public class StatusEventArgs : EventArgs
    {
        public int Status { get; set; }
        public string Msg { get; set; }
        public int Id { get; set; }

        public StatusEventArgs(int status, string msg)
        {
            Status = status;
            Msg = msg;
        }
    }

    public delegate void ReceivedEventHandler(object sender, ReceivedEventArgs e);

    public class ReceivedEventArgs : EventArgs
    {
        public byte[] Data { get; set; }
        public int Id { get; set; }

        public ReceivedEventArgs(byte[] data)
        {
            Data = data;
        }
    }

    /// <summary>
    /// A byte link to the reader (USB, network or serial). Connect opens the link and starts a
    /// background receive thread that hands every chunk read to OnReceived; the link's state
    /// changes reach OnStatus with the codes of StatusType.
    /// </summary>
    public abstract class SioBase
    {
        private Stream stream;
        private readonly object sync = new object();

        public bool bConnected { get; private set; }

        public event StatusEventHandler OnStatus;
        public event ReceivedEventHandler OnReceived;

        /// <summary>Opens the device; throws when it can't be opened.</summary>
        protected abstract Stream Open(string host, int port);

        /// <summary>Reads one chunk; 0 means the link is closed, a negative count that nothing came yet.</summary>
        protected virtual int Read(Stream s, byte[] buffer)
        {
            return s.Read(buffer, 0, buffer.Length);
        }

        protected virtual void Write(Stream s, byte[] bytes)
        {
            s.Write(bytes, 0, bytes.Length);
            s.Flush();
        }

        protected virtual void Close(Stream s)
        {
            s.Close();
        }

        /// <summary>
        /// Opens the link. Connected is raised once bConnected is set and the receive thread runs,
        /// so a handler may send at once; a failure raises ConnectFailed and returns false.
        /// </summary>
        public bool Connect(string host, int port)
        {
            if (bConnected) return true;
            Stream s;
            try
            {
                s = Open(host, port);
            }
            catch (Exception ex)
            {
                RaiseStatus(StatusType.ConnectFailed, ex.Message);
                return false;
            }
            lock (sync)
            {
                stream = s;
                bConnected = true;
            }
            // A background thread does not keep the program alive once its window is closed.
            new Thread(() => ReceiveLoop(s)) { IsBackground = true, Name = GetType().Name + " receive" }.Start();
            RaiseStatus(StatusType.Connected, host + ":" + port);
            return true;
        }

        public void DisConnect()
        {
            Drop(stream, "closed");
        }

        public bool Send(byte[] bytes)
        {
            Stream s = stream;
            if (!bConnected || s == null) return false;
            try
            {
                lock (s) Write(s, bytes);
                return true;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                return false;
            }
        }

        private void ReceiveLoop(Stream s)
        {
            byte[] buffer = new byte[4096];
            try
            {
                while (true)
                {
                    int n = Read(s, buffer);
                    if (n == 0) break;
                    if (n < 0) continue;
                    byte[] data = new byte[n];
                    Array.Copy(buffer, data, n);
                    try
                    {
                        OnReceived?.Invoke(this, new ReceivedEventArgs(data));
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine(ex.ToString());
                    }
                }
            }
            catch (Exception)
            {
                // Closing the stream ends a blocked read with an exception.
            }
            Drop(s, "closed by the device");
        }

        /// <summary>Closes s if it is still the open link, and raises Disconnected, or DisconnectFailed when closing fails.</summary>
        private void Drop(Stream s, string msg)
        {
            lock (sync)
            {
                if (s == null || s != stream) return;
                stream = null;
                bConnected = false;
            }
            try
            {
                Close(s);
            }
            catch (Exception ex)
            {
                RaiseStatus(StatusType.DisconnectFailed, ex.Message);
                return;
            }
            RaiseStatus(StatusType.Disconnected, msg);
        }

        private void RaiseStatus(StatusType status, string msg)
        {
            OnStatus?.Invoke(this, new StatusEventArgs((int)status, msg));
        }
    }
}
