/*
 * Starts a server process once for a test collection and gives the tests its address and
 * credentials. The constructor finds the solution root and picks a free loopback port. It launches
 * the server DLL under dotnet with the port, login, password and seed script, then blocks until
 * the process prints a line starting with "listening", giving up after 60 seconds. Stderr is kept
 * for the failure message, and Dispose ends the process.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

namespace SQLDumper.Tests
{
    /// <summary>
    /// Runs the SQL Server stand-in (stubs/SqlServer, built with the solution) on a free
    /// 127.0.0.1 port with the sample seed as database Sample, for the tests of the "SqlServer"
    /// collection, and stops it after them.
    /// </summary>
    public sealed class SqlServerFixture : IDisposable
    {
        private readonly Process process;
        private readonly StringBuilder errors = new StringBuilder();

        public SqlServerFixture()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            // Walks up from the test output folder, one parent at a time, to the folder holding
            // SQLDumper.slnx.
            while (!File.Exists(Path.Combine(root, "SQLDumper.slnx")))
            {
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            }

            string dll = Path.Combine(root, "stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll");
            if (!File.Exists(dll))
            {
                throw new FileNotFoundException("Build the solution first: the SQL Server stand-in is missing.", dll);
            }

            // Binding to port 0 lets the OS choose a free port; the listener is stopped at once so
            // the server can bind that port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            Server = "127.0.0.1," + port;

            ManualResetEvent listening = new ManualResetEvent(false);
            process = new Process
            {
                StartInfo = new ProcessStartInfo("dotnet", string.Format("\"{0}\" {1} {2} \"{3}\" Sample=\"{4}\"", dll, port, Login, Password, Path.Combine(root, "stubs/SqlServer/sample.sql")))
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true,
                },
            };
            // Output arrives on a reader thread; setting the event releases the wait below.
            process.OutputDataReceived += (s, e) => { if (e.Data != null && e.Data.StartsWith("listening")) listening.Set(); };
            // Locked because error lines arrive on a separate reader thread.
            process.ErrorDataReceived += (s, e) => { lock (errors) errors.AppendLine(e.Data); };
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            if (!listening.WaitOne(TimeSpan.FromSeconds(60)))
            {
                // The process is stopped here because a throwing constructor leaves the caller no
                // object to dispose.
                Dispose();
                throw new InvalidOperationException("The SQL Server stand-in did not start: " + errors);
            }
        }

        /// <summary>The server name as a connection string takes it: "127.0.0.1,port".</summary>
        public string Server { get; private set; }

        public string Login { get { return "sa"; } }

        public string Password { get { return "Sample_1"; } }

        public void Dispose()
        {
            if (!process.HasExited)
            {
                process.Kill();
            }

            // Waits so the process has fully exited before the fixture is gone.
            process.WaitForExit();
        }
    }

    /// <summary>
    /// xUnit builds one SqlServerFixture for every test class in the "SqlServer" collection and
    /// disposes it after them.
    /// </summary>
    [CollectionDefinition("SqlServer")]
    public class SqlServerCollection : ICollectionFixture<SqlServerFixture>
    {
    }
}
