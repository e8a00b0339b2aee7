/*
 * Drives the built host the way a browser's native messaging does, reading what it prints to
 * standard output, with a stub logon program that serves a named pipe and writes a registry tag.
 * Each test sets the tag, either by starting the stub, which writes its own, or by writing one
 * directly. It then runs the host and compares its raw output bytes to a length-prefixed JSON
 * frame. Several tests read the tag back afterwards to check whether the host used it up. TearDown
 * kills any stub still waiting so the next test starts clean.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Win32;
using NUnit.Framework;

namespace FenmeRex.Tests
{
    // Runs the built FenmeRex.exe as a browser does, against the logon-program stand-in in stubs/.
    [TestFixture]
    public class NativeMessagingTest
    {
        static readonly string Root = FindRoot();
        static readonly string Exe = Path.Combine(Root, "001_SAP/src/FenmeRex/bin/Release/net48/FenmeRex.exe");
        Process logon;

        static string FindRoot()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "001_SAP"))) dir = dir.Parent;
            return dir.FullName;
        }

        static string Tag
        {
            get { using (var key = Registry.CurrentUser.OpenSubKey(@"Software\SAP\General")) return (string)key.GetValue("SAPHelperExTag"); }
            set { using (var key = Registry.CurrentUser.CreateSubKey(@"Software\SAP\General")) key.SetValue("SAPHelperExTag", value); }
        }

        void StartLogon(params string[] args)
        {
            // Each argument is wrapped in single quotes so bash keeps spaces, '?' and similar
            // characters inside one argument.
            var info = new ProcessStartInfo("bash", Path.Combine(Root, "stubs/saplogon/start.sh") + " " + string.Join(" ", args.Select(a => "'" + a + "'")));
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            logon = Process.Start(info);
            // The stub writes the tag before it prints "serving", so reading this line first
            // guarantees the tag and pipe exist before the host runs.
            StringAssert.StartsWith("serving", logon.StandardOutput.ReadLine());
        }

        static byte[] RunFenmeRex()
        {
            var info = new ProcessStartInfo("mono", "\"" + Exe + "\"");
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            using (var process = Process.Start(info))
            using (var output = new MemoryStream())
            {
                // Stdout is drained to its end before WaitForExit, so a full pipe buffer cannot
                // leave both processes waiting on each other.
                process.StandardOutput.BaseStream.CopyTo(output);
                process.WaitForExit();
                Assert.AreEqual(0, process.ExitCode);
                return output.ToArray();
            }
        }

        static byte[] Frame(string json)
        {
            byte[] body = Encoding.UTF8.GetBytes(json);
            // The length is a 4-byte prefix in BitConverter's machine byte order; on
            // little-endian, "{}" gives 02 00 00 00 7B 7D.
            return BitConverter.GetBytes(body.Length).Concat(body).ToArray();
        }

        [TearDown]
        public void StopLogon()
        {
            // Tests whose host never connects leave the stub blocked in WaitForConnection, so it
            // must be killed here.
            if (logon != null && !logon.HasExited) logon.Kill();
            logon = null;
        }

        [Test]
        public void RelaysTheLineAsOneFrameAndUsesUpTheTag()
        {
            StartLogon("tök", "https://r.test/a?b=1", "https://s.test/c");
            // The non-ASCII "ö" checks that the prefix counts UTF-8 bytes, not characters.
            Assert.AreEqual(Frame("{ \"text\" : \"tök,https://r.test/a?b=1,https://s.test/c\"}"), RunFenmeRex());
            Assert.AreEqual("000", Tag);
        }

        [Test]
        public void RefusesAUsedTag()
        {
            Tag = "000";
            Assert.AreEqual(Frame("{ \"text\" : \"error\"}"), RunFenmeRex());
        }

        [Test]
        public void RefusesATagWhoseProcessIsNotRunning()
        {
            Tag = "1224";
            Assert.AreEqual(Frame("{ \"text\" : \"error\"}"), RunFenmeRex());
            Assert.AreEqual("1224", Tag);
        }

        [Test]
        public void RefusesAPipeThatNobodyServesAndUsesUpTheTag()
        {
            StartLogon("t", "r", "s");
            // In the stub's layout (two-digit tag, repeat count, place), "1151" asks for suffix
            // "11" five times; the stub repeats at most three times, so nothing serves it.
            Tag = "1151";
            Assert.AreEqual(Frame("{ \"text\" : \"error\"}"), RunFenmeRex());
            Assert.AreEqual("000", Tag);
        }

        [Test]
        public void ALineWithoutMarkersGivesTheErrorFrame()
        {
            StartLogon("no markers here");
            Assert.AreEqual(Frame("{ \"text\" : \"error\"}"), RunFenmeRex());
        }

        [Test]
        public void APipeClosedBeforeALineGivesNothingAndUsesUpTheTag()
        {
            StartLogon("t", "r", "s");
            Tag = "1151";
            // This serves the exact pipe "1151" points to, then closes it on connect, so the host
            // finds the pipe but gets no line.
            using (var server = new NamedPipeServerStream("SAPExtNamedPipeEx" + logon.Id + "1111111111", PipeDirection.Out))
            {
                Task serve = Task.Run(() => { server.WaitForConnection(); server.Dispose(); });
                CollectionAssert.IsEmpty(RunFenmeRex());
                serve.Wait();
            }
            Assert.AreEqual("000", Tag);
        }

        [Test]
        public void CarriesTheVersionOfVersionInfo()
        {
            var version = FileVersionInfo.GetVersionInfo(Exe);
            // AssemblyInfo feeds these from VersionInfo, with both title and description taken
            // from FileDescription.
            Assert.AreEqual("8000.1.10", version.FileVersion);
            Assert.AreEqual("800 Final Release - 32bit", version.ProductVersion);
            Assert.AreEqual("SAP Native Host", version.FileDescription);
        }
    }
}
