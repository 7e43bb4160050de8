using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using HidSharp;

namespace BelleTo.Sio
{
    /// <summary>
    /// USB HID link through HidSharp: Connect(device path, 0) opens the device. Frames travel in
    /// reports whose first byte is the report ID (0): a frame longer than one report spans several,
    /// and the zero padding of the last is dropped by the frame parser.
    /// </summary>
    public class SioUsb : SioBase
    {
        private byte[] inputReport;
        private int outputLength;

        /// <summary>Fills list with one entry per HID device: a readable name and its device path.</summary>
        public static void GetHidDeviceList(Dictionary<string, string> list)
        {
            try
            {
                foreach (HidDevice device in DeviceList.Local.GetHidDevices())
                {
                    string name;
                    try
                    {
                        name = device.GetFriendlyName();
                    }
                    catch (Exception)
                    {
                        name = string.Format("HID {0:X4}:{1:X4}", device.VendorID, device.ProductID);
                    }
                    string key = name;
                    for (int i = 2; list.ContainsKey(key); i++) key = name + " (" + i + ")";
                    list[key] = device.DevicePath;
                }
            }
            catch (Exception ex)
            {
                // No HID support on this machine: the list stays empty.
                Console.WriteLine(ex.Message);
            }
        }

        protected override Stream Open(string host, int port)
        {
            HidDevice device = DeviceList.Local.GetHidDevices().FirstOrDefault(d => d.DevicePath == host);
            if (device == null) throw new IOException("no HID device at '" + host + "'");
            HidStream s = device.Open();
            s.ReadTimeout = System.Threading.Timeout.Infinite;
            inputReport = new byte[device.GetMaxInputReportLength()];
            outputLength = device.GetMaxOutputReportLength();
            return s;
        }

        protected override int Read(Stream s, byte[] buffer)
        {
            int n = s.Read(inputReport, 0, inputReport.Length);
            if (n <= 1) return n == 0 ? 0 : -1;
            Array.Copy(inputReport, 1, buffer, 0, n - 1);
            return n - 1;
        }

        protected override void Write(Stream s, byte[] bytes)
        {
            for (int start = 0; start < bytes.Length; start += outputLength - 1)
            {
                byte[] report = new byte[outputLength];
                Array.Copy(bytes, start, report, 1, Math.Min(outputLength - 1, bytes.Length - start));
                s.Write(report, 0, report.Length);
            }
        }
    }
}
