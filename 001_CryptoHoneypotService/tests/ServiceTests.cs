/*
 * RUNS THE BUILT SERVICE AS A SEPARATE PROCESS AND CHECKS IT ONLY THROUGH FILES: ITS EVENT LOG,
 * THE LIST OF DECOYS WITH THEIR MD5 HASHES, A STUB MAIL SERVER'S MAILBOX AND A LOG OF COMMANDS
 * RUN. EACH TEST WRITES SETTINGS AND A LIST, STARTS THE SERVICE, WAITS FOR ITS STARTUP LINE,
 * TAMPERS WITH A DECOY AND POLLS THE LOG FOR THE OUTCOME. THE CONSTRUCTOR WIPES THIS SHARED STATE
 * BEFORE EACH TEST AND DISPOSE KILLS ANY PROCESS STILL ALIVE.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Crypto_Honeypot_Service.Tests
{
    // RUNS THE BUILT SERVICE IN MONO'S SERVICE HOST, AS THE README STARTS IT, WITH STUBS/ FIRST ON PATH
    public class ServiceTests : IDisposable
    {
        /// <summary>
        /// THESE PATHS ARE FIXED AND SHARED BY EVERY TEST, WHICH IS WHY THE ASSEMBLY TURNS OFF
        /// PARALLEL TEST RUNS.
        /// </summary>
        private static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Crypto Honeypot");
        private static readonly string LogFile = Path.Combine(Folder, "Event Log.txt");
        private static readonly string ListFile = Path.Combine(Folder, "Honeypot List.txt");
        private static readonly string Root = FindRoot(AppDomain.CurrentDomain.BaseDirectory);
        private const string LockFile = "/tmp/CryptoHoneypot.lock";
        private const string CmdLog = "/tmp/CryptoHoneypot.cmd.log";
        /// <summary>
        /// DECOY FILES AND THE STUB MAILBOX LIVE HERE, SO THEY ARE REMOVED WITH THE FOLDER BEFORE
        /// EACH TEST.
        /// </summary>
        private readonly string work = Path.Combine(Path.GetTempPath(), "CryptoHoneypot.tests");
        private Process service, smtp;

        public ServiceTests()
        {
            // RECREATING BOTH FOLDERS EMPTY MEANS NO LOG TEXT FROM AN EARLIER TEST CAN SATISFY
            // WAITFORLOG.
            foreach (var dir in new[] { Folder, work })
            {
                if (Directory.Exists(dir)) Directory.Delete(dir, true);
                Directory.CreateDirectory(dir);
            }
            File.Delete(CmdLog);
            // THE TERM TEST READS A PROCESS ID FROM THIS FILE, SO A LEFTOVER ONE MUST NOT SURVIVE.
            File.Delete(LockFile);
        }

        public void Dispose()
        {
            foreach (var process in new[] { service, smtp })
                if (process != null && !process.HasExited) process.Kill();
        }

        /// <summary>
        /// WALKS UP FROM THE TEST BINARY FOLDER ONE PARENT AT A TIME UNTIL IT FINDS THE FOLDER
        /// HOLDING STUBS.
        /// </summary>
        private static string FindRoot(string dir) =>
            Directory.Exists(Path.Combine(dir, "stubs")) ? dir : FindRoot(Path.GetDirectoryName(dir.TrimEnd('/')));

        private static Process Run(string file, string arguments)
        {
            var start = new ProcessStartInfo(file, arguments) { UseShellExecute = false, RedirectStandardOutput = true };
            // PUTTING STUBS FIRST MAKES COMMANDS THE SERVICE RUNS RESOLVE TO THE STUBS, WHICH THE
            // TESTS EXPECT TO RECORD INTO THE COMMAND LOG.
            start.EnvironmentVariables["PATH"] = Path.Combine(Root, "stubs") + ":" + start.EnvironmentVariables["PATH"];
            return Process.Start(start);
        }

        private void StartService()
        {
            // THE LOCK FILE GIVEN WITH -L IS WHERE THE TERM TEST LATER READS THE PROCESS ID TO
            // SIGNAL.
            service = Run("mono", "/usr/lib/mono/4.5/mono-service.exe -l:" + LockFile + " \"" + Path.Combine(Root, "bin", "Crypto Honeypot Service.exe") + "\"");
            WaitForLog("Service running.");
        }

        private static string WaitForLog(string text)
        {
            var log = "";
            // CHECKS BEFORE EACH SLEEP OF 100 MS FOR AT MOST 200 TRIES, ABOUT 20 SECONDS, THEN
            // FAILS THE TEST IF THE TEXT NEVER APPEARED.
            for (var i = 0; i < 200 && !log.Contains(text); i++, Thread.Sleep(100))
                log = File.Exists(LogFile) ? File.ReadAllText(LogFile) : "";
            Assert.Contains(text, log);
            return log;
        }

        /// <summary>
        /// UPPERCASE HEX, SO "first" HASHES TO 32 CHARACTERS IN THE SAME FORM THE SERVICE PRINTS IN
        /// ITS ALARM LINE.
        /// </summary>
        private static string Md5(string text) =>
            string.Concat(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(text)).Select(b => b.ToString("X2")));

        // WRITES A DECOY FILE AND RETURNS ITS LINE FOR THE LIST FILE
        private string Decoy(string name, string text)
        {
            File.WriteAllText(Path.Combine(work, name), text);
            // ONE LIST LINE IS THE FULL PATH, A GREATER-THAN SIGN, THEN THE HASH OF THE CONTENT.
            return Path.Combine(work, name) + ">" + Md5(text);
        }

        private static int FreePort()
        {
            // BINDING PORT 0 LETS THE SYSTEM PICK AN UNUSED PORT; AFTER STOP NOTHING LISTENS THERE
            // UNTIL A STUB BINDS IT.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        private void WriteSettings(int port) =>
            File.WriteAllLines(Path.Combine(Folder, "Settings.txt"), new[] { "Server=localhost", "Port=" + port, "From=honeypot@mail.test", "To=admin@mail.test" });

        [Fact]
        public void StartLogsRunningAndTermStops()
        {
            StartService();
            // SENDS SIGTERM TO THE PROCESS ID STORED IN THE LOCK FILE.
            Run("kill", "-TERM " + File.ReadAllText(LockFile).Trim()).WaitForExit();
            WaitForLog("Service no longer running.");
            Assert.True(service.WaitForExit(10000));
        }

        [Fact]
        public void ScanPassesUnchangedDecoysAndCreatesAMissingList()
        {
            File.WriteAllLines(ListFile, new[] { Decoy("a.txt", "first"), Decoy("b.txt", "second") });
            StartService();
            // GIVES THE SERVICE SEVERAL SECONDS OF SCANS OVER UNCHANGED DECOYS BEFORE CHECKING NO
            // ALARM WAS LOGGED.
            Thread.Sleep(3000);
            Assert.DoesNotContain("ALARM", File.ReadAllText(LogFile));

            // A MISSING LIST WHILE RUNNING MUST MAKE THE SERVICE CREATE IT AGAIN.
            File.Delete(ListFile);
            WaitForLog("\"Honeypot List.txt\" does not exist. Creating.");
            Assert.True(File.Exists(ListFile));
        }

        [Fact]
        public void ChangedDecoyStopsSharingMailsAndStopsTheService()
        {
            var port = FreePort();
            var mailbox = Path.Combine(work, "mail");
            smtp = Run("/usr/bin/python3", Path.Combine(Root, "stubs", "smtpd.py") + " " + port + " " + mailbox + " user@mail.test secret");
            // BLOCKS UNTIL THE STUB PRINTS ITS FIRST LINE, SO THE PORT IS LISTENING BEFORE THE
            // SERVICE CAN MAIL.
            smtp.StandardOutput.ReadLine();
            WriteSettings(port);
            File.WriteAllLines(ListFile, new[] { Decoy("a.txt", "first"), Decoy("b.txt", "second") });
            StartService();

            File.WriteAllText(Path.Combine(work, "b.txt"), "encrypted");
            var log = WaitForLog("Service no longer running.");

            Assert.Contains("HASH ALARM TRIGGERED. File: " + Path.Combine(work, "b.txt") + " | Expected Hash: " + Md5("second") + " | Actual Hash: " + Md5("encrypted"), log);
            // ONLY THE CHANGED DECOY MAY APPEAR IN AN ALARM LINE.
            Assert.DoesNotContain("a.txt |", log);
            Assert.Contains("Mail sent.", log);
            Assert.Contains("net stop lanmanserver /y", File.ReadAllText(CmdLog));
            var mail = File.ReadAllText(Directory.GetFiles(Path.Combine(mailbox, "new")).First());
            Assert.Contains("Crypto Honeypot Alarm!", mail);
            Assert.Contains("From: honeypot@mail.test", mail);
            Assert.Contains("To: admin@mail.test", mail);
            // THE BODY STARTS AFTER THE BLANK LINE ENDING THE HEADERS; THE LEADING NEWLINES ARE
            // WHITESPACE THAT BASE64 DECODING SKIPS.
            var body = Encoding.UTF8.GetString(Convert.FromBase64String(mail.Substring(mail.IndexOf("\n\n"))));
            Assert.Equal("Alarm triggered! Honeypot file: " + Path.Combine(work, "b.txt"), body);
            Assert.True(service.WaitForExit(10000));
        }

        [Fact]
        public void AlarmWithNoMailServerIsLoggedAndStillStops()
        {
            // NO SMTP STUB IS STARTED, SO THE FREE PORT REFUSES THE CONNECTION AND SENDING MUST
            // FAIL WITHOUT BLOCKING THE SHUTDOWN.
            WriteSettings(FreePort());
            File.WriteAllLines(ListFile, new[] { Decoy("a.txt", "first") });
            StartService();

            File.WriteAllText(Path.Combine(work, "a.txt"), "encrypted");
            var log = WaitForLog("Service no longer running.");

            Assert.Contains("Mail sending failed with error: ", log);
            Assert.True(service.WaitForExit(10000));
        }

        [Fact]
        public void DeletedDecoyRaisesTheAlarm()
        {
            WriteSettings(FreePort());
            File.WriteAllLines(ListFile, new[] { Decoy("a.txt", "first") });
            StartService();

            // A DECOY THAT NO LONGER EXISTS MUST BE TREATED AS A HASH MISMATCH, SO THE ALARM LINE
            // STILL SHOWS THE EXPECTED HASH.
            File.Delete(Path.Combine(work, "a.txt"));
            var log = WaitForLog("Service no longer running.");

            Assert.Contains("HASH ALARM TRIGGERED. File: " + Path.Combine(work, "a.txt") + " | Expected Hash: " + Md5("first"), log);
            Assert.Contains("net stop lanmanserver /y", File.ReadAllText(CmdLog));
            Assert.True(service.WaitForExit(10000));
        }
    }
}
