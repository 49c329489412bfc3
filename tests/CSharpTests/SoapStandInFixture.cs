// Test helper for the parts that call SOAP services: starts the SOAP stand-in (stubs/SoapStandIn) on 127.0.0.1:18041
// (or, for a subclass, on the port its part's settings name) for the tests of one collection, and runs a program's Main in this process (in an AppDomain of its own) with the stand-in registry.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Xunit;

namespace CSharpTests
{
    public class SoapStandInFixture : IDisposable
    {
        public const int Port = 18041;
        readonly Process standIn;

        public SoapStandInFixture() : this(Port)
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(root, "stubs", "registry")))
                root = Path.GetDirectoryName(root);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(root, "stubs", "registry"));
        }

        /// <summary>Starts the stand-in on the given port for 300 s and waits until it listens.</summary>
        protected SoapStandInFixture(int port)
        {
            standIn = Process.Start(new ProcessStartInfo("mono", "SoapStandIn.exe " + port + " 300")
            {
                WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            if (standIn.StandardOutput.ReadLine() == null)
                throw new InvalidOperationException("The SOAP stand-in did not start (port " + port + " in use?)");
        }

        /// <summary>
        /// Runs the named program (beside the tests) as it runs alone: in its own AppDomain with its own .exe.config,
        /// on an STA thread, for a minute at most.
        /// </summary>
        public static void RunMain(string program, params string[] args)
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            AppDomain domain = AppDomain.CreateDomain(program, null, new AppDomainSetup
            {
                ApplicationBase = dir,
                ConfigurationFile = Path.Combine(dir, program + ".exe.config"),
            });
            Exception error = null;
            var thread = new Thread(() =>
            {
                try { domain.ExecuteAssembly(Path.Combine(dir, program + ".exe"), args); }
                catch (Exception ex) { error = ex; }
            }) { IsBackground = true };
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Assert.True(thread.Join(60000), program + " did not end (a message box?)");
            Assert.Null(error);
            AppDomain.Unload(domain);
        }

        public void Dispose()
        {
            standIn.Kill();
            standIn.Dispose();
        }
    }

    [CollectionDefinition("SoapStandIn")]
    public class SoapStandInCollection : ICollectionFixture<SoapStandInFixture>
    {
    }
}
