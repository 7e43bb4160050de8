using System;
using System.IO;
using System.IO.Ports;

namespace BelleTo.Sio
{
    /// <summary>
    /// Serial link: Connect(port name, baud rate) opens the port with 8 data bits, no parity and
    /// one stop bit. Reading runs on the receive thread, since Mono raises no DataReceived.
    /// </summary>
    public class SioCom : SioBase
    {
        private SerialPort port;
        private readonly object gate = new object();
        private volatile bool closing;

        public static string[] GetPortNames()
        {
            return SerialPort.GetPortNames();
        }

        protected override Stream Open(string host, int port)
        {
            SerialPort sp = new SerialPort(host, port, Parity.None, 8, StopBits.One) { ReadTimeout = 200 };
            sp.Open();
            this.port = sp;
            closing = false;
            return sp.BaseStream;
        }

        /// <summary>
        /// The port's stream waits and reads on the descriptor's number, and once the port is closed
        /// that number may already be another file's, such as a pipe opened just after. So Close
        /// waits for the read in progress, and no read starts after it.
        /// </summary>
        protected override int Read(Stream s, byte[] buffer)
        {
            lock (gate)
            {
                if (closing) return 0;
                try
                {
                    return s.Read(buffer, 0, buffer.Length);
                }
                catch (TimeoutException)
                {
                    // The timeout lets the loop notice a close.
                    return -1;
                }
            }
        }

        protected override void Close(Stream s)
        {
            closing = true;
            lock (gate) port.Close();
        }
    }
}
