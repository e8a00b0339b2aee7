/*
 * Acts as a browser native-messaging host that fetches one line from a named pipe opened by a
 * running SAP GUI process and relays it to the browser on standard output. Main calls
 * OpenStandardStreamIn, which reads a tag from the current user's registry, uses it to pick a
 * process in the same session and build the pipe name, reads one line, and then overwrites the tag
 * with "000". That line, or the literal "error", is kept in the shared static Message. SendMessage
 * reshapes Message into comma-separated fields and writes it as a length-prefixed JSON frame;
 * SendErrorMessage writes the same kind of frame with Message unchanged.
 */
using System;
using System.Linq;
using System.Text;
using System.Net.Sockets;
using System.Diagnostics;
using System.Security.Principal;
using System.IO.Pipes;
using System.IO;
using Microsoft.Win32;

namespace FenmeRex
{
    class NativeMessaging
    {
        /// <summary>
        /// Shared state: set from the pipe in Main, rewritten by SendMessage, and emitted as-is by
        /// SendErrorMessage.
        /// </summary>
        static String Message = "";
        /// <summary>
        /// Indexed by the tag's last digit minus one, so only digits 1 to 4 select a name.
        /// </summary>
        static String[] strArrayProcessNames = new string[] { "saplogon", "saplgpad", "SapGuiServer", "SAPgui" };
        static void Main(string[] args)
        {
            // The value comes from the SAP named pipe, not from standard input. A null result,
            // when the pipe closes before a line arrives, writes nothing at all.
            Message = OpenStandardStreamIn();
            if (Message == "error")
            {
                SendErrorMessage();
                Environment.Exit(0);
            }
            else if (Message != null)
            {
                // An empty string, returned when the registry key is missing, still lands here and
                // fails parsing, so an error frame is sent.
                SendMessage();
            }
        }
        #region opening pipe
        //Reading native message
        private static String OpenStandardStreamIn()
        {
            string stdin = "";
            string strRegTag = "";
            string strTag = "";
            int nTag = 0;
            int nCount = 0;
            // Opened writable because the tag is reset after the pipe read.
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\SAP\General", true))
            {
                if (key != null)
                {
                    object value = key.GetValue("SAPHelperExTag");
                    if (value != null)
                    {
                        strRegTag = value.ToString();
                    }
                    // "000" marks a tag that has already been used.
                    if (strRegTag.Length <= 3 || strRegTag == "000")
                    {
                        stdin = "error";
                        return stdin;
                    }
                    // The first two digits are repeated as many times as the third digit says to
                    // form the pipe suffix: "1221" gives nTag 12, nCount 2 and strTag "1212".
                    nTag = int.Parse(strRegTag.Substring(0, 2));
                    nCount = int.Parse(strRegTag.Substring(2, 1));
                    string nPid = strRegTag.Substring(3, strRegTag.Length - 3);
                    for (int i = 0; i < nCount; i++)
                    {
                        strTag += nTag.ToString();
                    }
                    string pipeName = "";
                    int currentSessionID = Process.GetCurrentProcess().SessionId;
                    try
                    {
                        int count = 0;
                        if (strRegTag.Length > 3 && strRegTag != "000")
                        {
                            // The process choice comes from the last character: for "1221" it is
                            // 1, so index 0, "saplogon".
                            count = System.Convert.ToInt32(new string(strRegTag[strRegTag.Length - 1], 1));
                        }
                        if (count < 1)
                        {
                            throw new Exception("SAP Process not found");
                        }
                        // No matching process in this session makes processList[0] throw, and the
                        // catch turns that into "error".
                        Process[] processList = Process.GetProcessesByName(strArrayProcessNames[count - 1]).Where(p => p.SessionId == currentSessionID).ToArray();

                        // For "1221" and a process id of 500 this gives
                        // "SAPExtNamedPipeEx5001212".
                        pipeName = "SAPExtNamedPipeEx" + processList[0].Id.ToString() + strTag;
                    }
                    catch (Exception)
                    {
                        stdin = "error";
                        return stdin;
                    }

                    using (NamedPipeClientStream pipeStream = new NamedPipeClientStream(".", pipeName, PipeDirection.In))
                    {
                        try
                        {
                            // Waits at most 2000 ms; a timeout is caught and becomes "error".
                            pipeStream.Connect(2000);
                            using (StreamReader sr = new StreamReader(pipeStream))
                            {
                                stdin = sr.ReadLine();
                                pipeStream.Dispose();

                            }

                        }
                        catch (Exception)
                        {
                            stdin = "error";
                        }
                    }
                    // Runs after every pipe attempt, successful or not, but is skipped by the
                    // early returns above. Later runs then fail the check at the top until the tag
                    // is written again.
                    key.SetValue("SAPHelperExTag", "000");
                }
            }
            return stdin;
        }
        #endregion
        #region Framing and sending an Error to the client
        private static void SendErrorMessage()
        {
            try
            {
                string message = "{ \"text\" : \"" + Message + "\"}";
                byte[] bytes = Encoding.UTF8.GetBytes(message);
                Stream stdout = Console.OpenStandardOutput();
                // A frame starts with the payload length as a 4-byte little-endian integer: 300
                // bytes gives 0x2C, 0x01, 0x00, 0x00.
                stdout.WriteByte((byte)((bytes.Length >> 0) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 8) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 16) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 24) & 0xFF));
                stdout.Write(bytes, 0, bytes.Length);
                stdout.Flush();
            }
            catch (Exception e)
            {
                Console.Error.Write("Error in SendErrorMessage, info:" + e.Message);
            }
        }
        #endregion
        #region Framing and sending a Message to the client
        //Framing and sending a Message to the client
        private static void SendMessage()
        {
            try {
                String Token;
                String RedirectURL;
                String ServiceURL;

                // The input is expected in the form Token={a}RedirectURL={b}ServiceURL={c}. A
                // missing marker causes an index exception, which is caught below, and the error
                // frame is sent.
                Token = Message.Split(new string[] { "Token={" }, StringSplitOptions.None)[1].Split(new string[] { "}RedirectURL={" }, StringSplitOptions.None)[0];
                RedirectURL = Message.Split(new string[] { "Token={" }, StringSplitOptions.None)[1].Split(new string[] { "}RedirectURL={" }, StringSplitOptions.None)[1].Split(new string[] { "}ServiceURL={" }, StringSplitOptions.None)[0];
                // The last piece still ends with the closing brace, so one character is cut: "s}"
                // becomes "s", and the message becomes "abc,r,s".
                ServiceURL = Message.Split(new string[] { "Token={" }, StringSplitOptions.None)[1].Split(new string[] { "}RedirectURL={" }, StringSplitOptions.None)[1].Split(new string[] { "}ServiceURL={" }, StringSplitOptions.None)[1].Substring(0, Message.Split(new string[] { "Token={" }, StringSplitOptions.None)[1].Split(new string[] { "}RedirectURL={" }, StringSplitOptions.None)[1].Split(new string[] { "}ServiceURL={" }, StringSplitOptions.None)[1].Length - 1);

                //Recompose the message
                Message = Token + "," + RedirectURL + "," + ServiceURL;

                // Backslashes are doubled before quotes are escaped, so the backslashes added for
                // quotes are not doubled again: a"b becomes a\"b.
                string message = "{ \"text\" : \"" + Message.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"}";
                byte[] bytes = Encoding.UTF8.GetBytes(message);
                Stream stdout = Console.OpenStandardOutput();
                // Same framing as SendErrorMessage; the length counts UTF-8 bytes, not characters.
                stdout.WriteByte((byte)((bytes.Length >> 0) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 8) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 16) & 0xFF));
                stdout.WriteByte((byte)((bytes.Length >> 24) & 0xFF));
                stdout.Write(bytes, 0, bytes.Length);
                stdout.Flush();
            }
            catch (Exception e)
            {
                Console.Error.Write("Error in SendMessage, info:" + e.Message);
                // The error frame then carries the text "error" instead of the partly parsed
                // input.
                Message = "error";
                SendErrorMessage();
            }
        }
            #endregion
    }
}
