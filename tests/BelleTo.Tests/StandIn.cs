using System;
using System.Diagnostics;
using System.IO;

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
