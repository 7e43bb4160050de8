using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using BelleTo.Net;

// The tests that start the stand-in share its ports, so they run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace BelleTo.Tests
{
    /// <summary>
    /// The reader stand-in (stubs/reader.py), started on its own host in the namespaces of
    /// stubs/netns.sh, which the tests run under.
    /// </summary>
    public sealed class StandIn : IDisposable
    {
        public static readonly string Host = Environment.GetEnvironmentVariable("READER_IP");
        public const int Port = 49152;
        private readonly Process proc;

        public StandIn(string args = "")
        {
            string ns = Environment.GetEnvironmentVariable("READER_NS");
            if (ns == null) throw new InvalidOperationException("run the tests through stubs/netns.sh");
            string script = Path.Combine(Root(), "stubs", "reader.py");
            proc = Process.Start(new ProcessStartInfo("ip", string.Format("netns exec {0} python3 {1} --host {2} {3}", ns, script, Host, args))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            // The stand-in prints a line once it listens.
            proc.StandardOutput.ReadLine();
        }

        /// <summary>The stand-in's modules by TypeString, as NetBroadcast finds them.</summary>
        public static Dictionary<string, NetParam> FindModules()
        {
            NetBroadcast search = new NetBroadcast();
            search.Broadcast();
            Thread.Sleep(1000);
            Dictionary<string, NetParam> found = search.BctParamArray.ToDictionary(p => p.TypeString);
            search.Close();
            return found;
        }

        private static string Root()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "stubs", "reader.py")))
                dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar));
            return dir;
        }

        public void Dispose()
        {
            proc.Kill();
            proc.WaitForExit();
        }
    }
}
