/*
 * Finds the reader's network modules by broadcast and prints each one. If a UsrNet module
 * answered, it then prints that module's base settings block. Finally it links to the first
 * module's IP, reads the reader's information and gathers the EPCs of one inventory through an
 * event handler.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using BelleTo.Demo.Quick;
using BelleTo.Net;
using BelleTo.Net.UsrNet;
using BelleTo.Rcp;

namespace BelleTo.Example
{
    /// <summary>
    /// The two libraries as a caller uses them: find the reader's network modules, read the UsrNet
    /// module's settings, connect to the reader through ADComm, read its info and one inventory.
    /// </summary>
    public static class Program
    {
        public static void Main()
        {
            NetBroadcast search = new NetBroadcast();
            search.Broadcast();
            // Replies arrive while Main sleeps, so these two seconds bound how long the modules
            // have to answer.
            Thread.Sleep(2000);
            List<NetParam> modules = search.BctParamArray.ToList();
            search.Close();
            foreach (NetParam m in modules)
                Console.WriteLine("module {0} {1} {2} {3} {4}", m.TypeString, m.IP, m.MAC, m.DEV.TrimEnd('\0'), m.VER);
            // With no module there is no IP to link to.
            if (modules.Count == 0) return;

            NetParam usrNet = modules.FirstOrDefault(m => m.Type == BctType.UD_NET);
            if (usrNet != null)
            {
                NetTranU tran = new NetTranU();
                tran.Listen(usrNet.LocalIPE.Address.ToString(), 0);
                int result = tran.GetParam(usrNet, "admin", "admin");
                Console.WriteLine("UsrNet settings ({0}): {1}", result, NetConvert.ByteArrayToHexString(NetConvert.StructToBytes(tran.ParamUBase)));
                tran.Close();
            }

            List<string> epcs = new List<string>();
            // Keeps only tag reports, which have code 0x20 and type 5 once the top bit is masked
            // off. The lock is needed because the handler may run on another thread than Main.
            ADComm.RxRspParsed += (s, e) =>
            {
                if (e.Protocol.Code == 0x20 && (e.Protocol.Type & 0x7F) == 0x05)
                    lock (epcs) epcs.Add(ADComm.RcpBase.ParsePacket(e.Protocol).EPC);
            };
            ADComm.InitSio(1);
            if (!ADComm.ConnectSio(modules[0].IP, 49152)) return;
            ADComm.GetBaseInformation();
            RcpBase info = ADComm.RcpBase;
            Console.WriteLine("reader: address {0}, type {1}{2}{3}, version {4}", info.Address, info.Mode, info.Type, info.Class, info.Version);
            ADComm.InventoryTags();
            // Gives the reports half a second to arrive before the list is printed.
            Thread.Sleep(500);
            lock (epcs) Console.WriteLine("inventory: " + string.Join(" ", epcs));
            ADComm.DisConnectSio();
        }
    }
}
