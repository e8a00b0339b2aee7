// Stand-in for the logon program that FenmeRex talks to; the real program can't be had here.
// It writes a fresh one-time tag into HKCU\Software\SAP\General\SAPHelperExTag and serves one
// line on the named pipe that FenmeRex builds from that tag, then exits.
// Start: saplogon.exe TOKEN REDIRECTURL SERVICEURL, or saplogon.exe LINE to serve LINE as it is.
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using Microsoft.Win32;

namespace SapLogonStandIn
{
    class Program
    {
        // FenmeRex reads the tag's last digit as the 1-based place of the process name in its
        // list, where "saplogon" comes first.
        const int PlaceOfSaplogon = 1;

        static void Main(string[] args)
        {
            string line = args.Length == 3
                ? "Token={" + args[0] + "}RedirectURL={" + args[1] + "}ServiceURL={" + args[2] + "}"
                : string.Join(" ", args);
            var random = new Random();
            int tag = random.Next(10, 100);
            int count = random.Next(1, 4);
            string pipeName = "SAPExtNamedPipeEx" + Process.GetCurrentProcess().Id;
            for (int i = 0; i < count; i++)
            {
                pipeName += tag;
            }
            using (var server = new NamedPipeServerStream(pipeName, PipeDirection.Out))
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\SAP\General"))
                {
                    key.SetValue("SAPHelperExTag", tag.ToString() + count + PlaceOfSaplogon);
                }
                Console.WriteLine("serving " + pipeName);
                server.WaitForConnection();
                using (var writer = new StreamWriter(server))
                {
                    writer.WriteLine(line);
                }
            }
        }
    }
}
