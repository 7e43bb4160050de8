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

        public static string[] GetPortNames()
        {
            return SerialPort.GetPortNames();
        }

        protected override Stream Open(string host, int port)
        {
            SerialPort sp = new SerialPort(host, port, Parity.None, 8, StopBits.One) { ReadTimeout = 200 };
            sp.Open();
            this.port = sp;
            return sp.BaseStream;
        }

        protected override int Read(Stream s, byte[] buffer)
        {
            try
            {
                return s.Read(buffer, 0, buffer.Length);
            }
            catch (TimeoutException)
            {
                // The timeout lets the loop notice a closed port; an open port stays open.
                return port.IsOpen ? -1 : 0;
            }
        }

        protected override void Close(Stream s)
        {
            port.Close();
        }
    }
}
