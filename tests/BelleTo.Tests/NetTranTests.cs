using System.Collections.Generic;
using System.Linq;
using System.Threading;
using BelleTo.Net;
using BelleTo.Net.CH9121;
using BelleTo.Net.UsrNet;
using BelleTo.Net.UsrWifi;
using Xunit;

namespace BelleTo.Tests
{
    public class NetTranTests
    {
        private static byte[] Pattern(int size, int seed)
        {
            return Enumerable.Range(0, size).Select(i => (byte)(i * 3 + seed)).ToArray();
        }

        /// <summary>
        /// Gives the module's local address as text for the Listen overload that also takes an
        /// address.
        /// </summary>
        private static string Local(NetParam module)
        {
            return module.LocalIPE.Address.ToString();
        }

        [Fact]
        public void UsrNetSettingsReadWriteBackAndReset()
        {
            using (new StandIn())
            {
                NetParam module = StandIn.FindModules()["U"];
                NetTranU tran = new NetTranU();
                tran.Listen(0);
                Assert.Equal(1, tran.GetParam(module, "admin", "admin"));
                byte[] first = NetConvert.StructToBytes(tran.ParamUBase);
                Assert.StartsWith("base", System.Text.Encoding.ASCII.GetString(first));
                Assert.Equal(1, tran.GetParamOther(module, "admin", "admin"));
                Assert.StartsWith("httphead", System.Text.Encoding.ASCII.GetString(NetConvert.StructToBytes(tran.ParamUHttphead)));
                Assert.Equal(1, tran.GetParamMqtt(module, "admin", "admin"));
                Assert.StartsWith("mqtt", System.Text.Encoding.ASCII.GetString(NetConvert.StructToBytes(tran.ParamUMQTT)));

                byte[] set = Pattern(64, 1);
                tran.ParamUBase = NetConvert.BytesToStruct<NetDevParamUBase>(set);
                Assert.Equal(1, tran.SetParam(module, 0));
                Assert.Equal(1, tran.SaveParam(module));
                Assert.Equal(1, tran.RestartParam(module));
                // Clearing the field first makes the next equality prove that the bytes came back
                // from the module, not from the value just assigned.
                tran.ParamUBase = new NetDevParamUBase();
                Assert.Equal(1, tran.GetParam(module, "admin", "admin"));
                Assert.Equal(set, NetConvert.StructToBytes(tran.ParamUBase));

                // After ResetParam the module is expected to report the block it gave on the first
                // read, undoing the written pattern.
                Assert.Equal(1, tran.ResetParam(module));
                Assert.Equal(1, tran.GetParam(module, "admin", "admin"));
                Assert.Equal(first, NetConvert.StructToBytes(tran.ParamUBase));
                tran.Close();
            }
        }

        [Fact]
        public void UsrNetRefusesAWrongPasswordAMissingMacAndABadIndex()
        {
            using (new StandIn())
            {
                NetParam module = StandIn.FindModules()["U"];
                NetTranU tran = new NetTranU();
                tran.Listen(Local(module), 0);
                // Expected codes are 2 for a wrong password and for index 5, 3 for an empty
                // NetParam, and 4 for index 6.
                Assert.Equal(2, tran.GetParam(module, "admin", "wrong"));
                Assert.Equal(2, tran.SetParam(module, 5));
                Assert.Equal(3, tran.GetParam(new NetParam(), "admin", "admin"));
                Assert.Equal(4, tran.SetParam(module, 6));
                tran.Close();
            }
        }

        [Fact]
        public void Ch9121SaveIsReadBack()
        {
            using (new StandIn())
            {
                NetParam module = StandIn.FindModules()["H"];
                NetTranCH tran = new NetTranCH();
                tran.Listen(0);
                Assert.Equal(1, tran.GetParam(module));
                // The round trip below only matches if the 74-byte hardware pattern and the
                // 65-byte port patterns fill their structs exactly.
                byte[] hw = Pattern(74, 5), port1 = Pattern(65, 6), port2 = Pattern(65, 7);
                tran.ParamPub = NetConvert.BytesToStruct<NetDevParamCH_HW>(hw);
                tran.ParamPort1 = NetConvert.BytesToStruct<NetDevParamCH_PORT>(port1);
                tran.ParamPort = NetConvert.BytesToStruct<NetDevParamCH_PORT>(port2);
                // Only a positive result is required here, not exactly 1.
                Assert.True(tran.SaveParam(module) > 0);
                // The save's acknowledgement is no settings reply: what was set stays.
                Thread.Sleep(300);
                Assert.Equal(hw, NetConvert.StructToBytes(tran.ParamPub));
                tran.ParamPub = new NetDevParamCH_HW();
                Assert.Equal(1, tran.GetParam(module));
                Assert.Equal(hw, NetConvert.StructToBytes(tran.ParamPub));
                Assert.Equal(port1, NetConvert.StructToBytes(tran.ParamPort1));
                Assert.Equal(port2, NetConvert.StructToBytes(tran.ParamPort));
                tran.Close();
            }
        }

        [Fact]
        public void Ch9121WithoutMacOrAnswer()
        {
            using (new StandIn())
            {
                NetParam module = StandIn.FindModules()["H"];
                NetTranCH tran = new NetTranCH();
                tran.Listen(Local(module), 0);
                // An empty NetParam yields 3, while a well-formed NetParam whose MAC matches no
                // module yields 10.
                Assert.Equal(3, tran.GetParam(new NetParam()));
                // No module has this MAC, so nothing answers.
                NetParam other = new NetParam(BctType.CH_NET9121, module.LocalIPE, module.RemoteIPE) { MAC = "5E45A2FFFFFF" };
                Assert.Equal(10, tran.GetParam(other));
                tran.Close();
            }
        }

        [Fact]
        public void WifiHandshakeQueryAndSet()
        {
            using (new StandIn())
            {
                NetParam module = StandIn.FindModules()["W"];
                NetTranW tran = new NetTranW();
                tran.Listen(0);
                // ReConfig runs before any AT command, and each SendAndWaitRecv overwrites reply.
                // The queries before and after AT+WMODE=STA show the mode changing from AP to STA,
                // and an unknown command comes back as +ERR.
                Assert.True(tran.ReConfig(module));
                string reply = null;
                Assert.True(tran.SendAndWaitRecv(module, ref reply, "AT+WMODE", 2000));
                Assert.Equal("+ok=AP", reply);
                Assert.True(tran.SendAndWaitRecv(module, ref reply, "AT+WMODE=STA", 2000));
                Assert.Equal("+ok", reply);
                Assert.True(tran.SendAndWaitRecv(module, ref reply, "AT+WMODE", 2000));
                Assert.Equal("+ok=STA", reply);
                Assert.True(tran.SendAndWaitRecv(module, ref reply, "AT+NOSUCH", 2000));
                Assert.StartsWith("+ERR", reply);
                tran.Close();
            }
        }
    }
}
