using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;

namespace Security.Tests
{
    /// <summary>Where the checkout, the shared output folder and a fresh scratch folder lie, and how a built program is run.</summary>
    public static class TestEnv
    {
        public static readonly string Root = FindRoot();
        public static string Bin => Path.Combine(Root, "bin");

        static string FindRoot()
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (dir != null && !File.Exists(Path.Combine(dir, "Security.sln")))
                dir = Path.GetDirectoryName(dir.TrimEnd('/'));
            return dir ?? throw new InvalidOperationException("Security.sln not found above the test assembly");
        }

        public static string NewTempDir()
        {
            var dir = Path.Combine(Path.GetTempPath(), "security-tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>Runs a program of bin/ (an .exe under Mono, anything else as it is) and returns its exit code and output.</summary>
        public static (int ExitCode, string Output) Run(string program, string arguments, int timeoutMs = 120000, string workDir = null)
        {
            var exe = program.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) ? Path.Combine(Bin, program) : program;
            var psi = new ProcessStartInfo(exe.EndsWith(".exe") ? "mono" : exe, exe.EndsWith(".exe") ? "\"" + exe + "\" " + arguments : arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                WorkingDirectory = workDir ?? Bin,
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            for (int attempt = 1; ; attempt++)
                using (var p = Process.Start(psi))
                {
                    var err = p.StandardError.ReadToEndAsync();
                    var output = p.StandardOutput.ReadToEndAsync();
                    if (!p.WaitForExit(timeoutMs)) { p.Kill(); throw new TimeoutException(program + " " + arguments); }
                    if (!Task.WaitAll(new[] { output, err }, timeoutMs))
                        throw new TimeoutException(program + " " + arguments + ": a program it started still holds its output open");
                    // On a busy machine Mono's WinForms now and then can't open the X display, and the
                    // program (or one it started) ends at once; it is then run again.
                    if (attempt < 3 && p.ExitCode != 0 && (output.Result + err.Result).Contains("Could not open display")) continue;
                    return (p.ExitCode, output.Result + err.Result);
                }
        }

        private static readonly Random ports = new Random();

        /// <summary>
        /// A free port below the system's ephemeral range (32768 and up), which the system hands to
        /// outgoing connections and to other programs' port-0 listeners, so none of them takes the
        /// port before the stand-in server binds it.
        /// </summary>
        public static int FreePort()
        {
            while (true)
            {
                int port;
                lock (ports) port = ports.Next(20000, 32768);
                try
                {
                    var listener = new TcpListener(IPAddress.Loopback, port);
                    listener.Start();
                    listener.Stop();
                    return port;
                }
                catch (SocketException)
                {
                }
            }
        }

        /// <summary>Starts a stand-in server of stubs/servers and returns it once it listens on the port.</summary>
        public static Process StartServer(string script, string arguments, int port)
        {
            var server = Process.Start(new ProcessStartInfo("python3", $"\"{Path.Combine(Root, "stubs", "servers", script)}\" {arguments}") { UseShellExecute = false });
            for (int i = 0; ; i++)
            {
                try
                {
                    using (new TcpClient("127.0.0.1", port))
                        return server;
                }
                catch (SocketException) when (i < 100)
                {
                    Thread.Sleep(100);
                }
            }
        }
    }
}
