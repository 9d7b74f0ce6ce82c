/*
 * Runs as a Windows service that, once a second, rereads a list of decoy files and their expected
 * MD5 hashes from the Crypto Honeypot folder under common application data, then rehashes each
 * file. A mismatch or a missing file is logged, stops the Server (file sharing) service, emails an
 * alert using Settings.txt, and then stops this service. OnStart must run first: it creates the
 * folder and the timer that OnStop disables, and whose monitor lock keeps scans from overlapping.
 * LogEvent writes timestamped lines to Event Log.txt in the same folder.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Security.Cryptography;
using System.ServiceProcess;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Crypto_Honeypot_Service
{
    [DesignerGenerated]
    public class Service1 : ServiceBase
    {
        private System.Timers.Timer tmrMain;
        private IContainer components;

        public Service1()
        {
            InitializeComponent();
        }

        protected override void OnStart(string[] args)
        {
            var appDataDir = new DirectoryInfo(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Crypto Honeypot");

            // The folder must exist before LogEvent runs on the next line, because LogEvent
            // creates Event Log.txt inside it.
            if (!appDataDir.Exists)
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                                          "\\Crypto Honeypot");

            LogEvent("Service running.");

            tmrMain = new System.Timers.Timer();
            tmrMain.Interval = 1000;
            tmrMain.Elapsed += (_, __) =>
            {
                // System.Timers.Timer raises Elapsed on thread-pool threads, so a scan that takes
                // longer than a second could overlap the next tick; TryEnter skips that tick
                // instead of queuing another scan.
                if (!System.Threading.Monitor.TryEnter(tmrMain)) return;
                try
                {
                    ScanFiles();
                }
                finally
                {
                    System.Threading.Monitor.Exit(tmrMain);
                }
            };
            tmrMain.Enabled = true;
        }

        protected override void OnStop()
        {
            LogEvent("Service no longer running.");
            tmrMain.Enabled = false;
        }

        public void ScanFiles()
        {
            HoneypotFile[] honeypots = { default };
            Stream fs;

            var md5 = MD5.Create();
            if (File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                            "\\Crypto Honeypot\\Honeypot List.txt"))
            {
                // The array is sized from the line count, so each line of the list, blank ones
                // included, becomes one entry.
                honeypots = new HoneypotFile[File
                    .ReadAllLines(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                                  "\\Crypto Honeypot\\Honeypot List.txt").Length];
                var sr = new StreamReader(
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                    "\\Crypto Honeypot\\Honeypot List.txt", true);

                try
                {
                    for (var i = 0; i < honeypots.Count(); i++)
                    {
                        var tempString = sr.ReadLine();
                        // Each line is the path, one separator character, and then 32 hex digits.
                        // For a 50-character line, the path is characters 0 to 16 and the hash is
                        // characters 18 to 49.
                        honeypots[i].HoneypotFilename = tempString.Substring(0, tempString.Length - 33);
                        honeypots[i].HoneypotHash = tempString.Substring(tempString.Length - 32, 32);
                    }
                }
                finally
                {
                    sr.Close();
                }

                for (var i = 0; i < honeypots.Count(); i++)
                {
                    var hashBytes = new byte[0];
                    // If the decoy was deleted, hashBytes stays empty, so the comparison below
                    // fails and deletion also raises the alarm.
                    if (File.Exists(honeypots[i].HoneypotFilename))
                    {
                        fs = File.OpenRead(honeypots[i].HoneypotFilename);
                        hashBytes = md5.ComputeHash(fs);
                        fs.Close();
                    }

                    // The comparison is case-sensitive against BytesToString's uppercase output,
                    // so hashes in the list must be written in uppercase hex to match.
                    if (honeypots[i].HoneypotHash == BytesToString(hashBytes)) continue;

                    LogEvent("HASH ALARM TRIGGERED. File: " + honeypots[i].HoneypotFilename +
                             " | Expected Hash: " + honeypots[i].HoneypotHash + " | Actual Hash: " +
                             BytesToString(hashBytes));
                    // Every mismatched entry in the same scan calls HashAlarm separately, so each
                    // sends its own mail and its own stop commands.
                    HashAlarm(honeypots[i]);
                }
            }
            else
            {
                LogEvent("\"Honeypot List.txt\" does not exist. Creating.");
                // Creating an empty list means later ticks read zero lines and check nothing until
                // decoys are added.
                File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                            "\\Crypto Honeypot\\Honeypot List.txt").Close();
            }
        }

        public string BytesToString(byte[] ByteArray)
        {
            var myString = "";
            try
            {
                // "X2" gives two uppercase hex digits per byte, so the 16-byte MD5 digest becomes
                // the 32 characters stored in the list; for example, byte 0x0A becomes "0A".
                for (var x = 0; x <= ByteArray.Length - 1; x++) myString += ByteArray[x].ToString("X2");
            }
            catch (Exception ex)
            {
                LogEvent("Error in BytesToString: " + ex.Message);
            }

            return myString;
        }

        public void HashAlarm(HoneypotFile AlarmFile)
        {
            var smtpServer = new SmtpClient();
            var outgoingMail = new MailMessage();
            StreamReader settingsReader = null;
            string tempString;

            try
            {
                LogEvent("Sending STOP command to LANManServer service.");
                // Shell returns without waiting for cmd to finish, so the next log line only
                // records that the command was launched; /y answers yes to stopping dependent
                // services.
                Interaction.Shell("cmd /c net stop lanmanserver /y");
                LogEvent("LANManServer service STOP sent.");
            }
            catch (Exception ex)
            {
                LogEvent("Error in stopping LANManServer service: " + ex.Message);
            }

            try
            {
                settingsReader = new StreamReader(
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                    "\\Crypto Honeypot\\Settings.txt", true);

                // Settings.txt is read by position: line one is the host, line two the port, line
                // three the sender, line four the recipient, each after a fixed-length label
                // prefix.
                tempString = settingsReader.ReadLine();
                smtpServer.Host = tempString.Substring(7, tempString.Length - 7);
                tempString = settingsReader.ReadLine();
                // This drops the first five characters; a value that is not a number makes
                // Conversions throw, which lands in the catch below and leaves the message unsent.
                smtpServer.Port = Conversions.ToInteger(tempString.Substring(5, tempString.Length - 5));
                tempString = settingsReader.ReadLine();
                // Trim(':') removes a colon left over from the label, so the address works whether
                // or not the label included one.
                outgoingMail.From = new MailAddress(tempString.Substring(5, tempString.Length - 5).Trim(':'));
                tempString = settingsReader.ReadLine();
                outgoingMail.To.Add(tempString.Substring(3, tempString.Length - 3).Trim(':'));

                smtpServer.EnableSsl = true;
                smtpServer.UseDefaultCredentials = false;
                smtpServer.DeliveryMethod = SmtpDeliveryMethod.Network;
                smtpServer.TargetName = "STARTTLS/" + smtpServer.Host;
                outgoingMail.Subject = "Crypto Honeypot Alarm!";
                outgoingMail.SubjectEncoding = Encoding.UTF8;
                outgoingMail.Body = "Alarm triggered! Honeypot file: " + AlarmFile.HoneypotFilename;
                outgoingMail.BodyEncoding = Encoding.UTF8;
                outgoingMail.IsBodyHtml = false;
            }
            catch (Exception ex)
            {
                LogEvent("Error in HashAlarm subroutine: " + ex.Message);
            }
            finally
            {
                settingsReader?.Close();
            }

            try
            {
                // This runs even if reading the settings failed; then the client or message is
                // incomplete, and the exception is logged here rather than stopping the shutdown
                // below.
                smtpServer.Send(outgoingMail);
                LogEvent("Mail sent.");
            }
            catch (Exception ex)
            {
                LogEvent("Mail sending failed with error: " + ex.Message);
            }

            try
            {
                LogEvent("Sending STOP command to service due to triggering of alarm.");
                // Stopping the service triggers OnStop, which disables the timer; otherwise the
                // changed decoy would mismatch again on every one-second tick.
                Interaction.Shell("cmd /c sc stop CryptoHoneypot");
            }
            catch (Exception ex)
            {
                LogEvent("Error in sending STOP command to service: " + ex.Message);
            }
        }

        public void LogEvent(string EventText)
        {
            // The log file is created on first use, but its folder must already exist, which is
            // why OnStart creates the folder before logging.
            if (!File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                             "\\Crypto Honeypot\\Event Log.txt"))
                File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                            "\\Crypto Honeypot\\Event Log.txt").Close();

            var eventFile = new StreamWriter(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                "\\Crypto Honeypot\\Event Log.txt", true);
            // Each entry looks like "2024-01-31 - 14:05:09 | Service running.", local time,
            // appended to the end of the file.
            eventFile.WriteLine(DateTime.Now.ToString("yyyy-MM-dd - HH:mm:ss") + " | " + EventText);
            eventFile.Close();
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [MTAThread]
        public static void Main()
        {
            // Run blocks and hands control to the service control manager, which later calls
            // OnStart and OnStop.
            var servicesToRun = new ServiceBase[] { new Service1() };
            Run(servicesToRun);
        }

        private void InitializeComponent()
        {
            components = new Container();
            tmrJunk = new Timer(components);
            tmrJunk.Interval = 1000;
            ServiceName = "Service1";
        }

        internal virtual Timer tmrJunk { get; set; }

        /// <summary>
        /// One parsed line of Honeypot List.txt: the decoy's full path and its expected MD5 hash as
        /// 32 uppercase hex characters.
        /// </summary>
        public struct HoneypotFile
        {
            public string HoneypotFilename;
            public string HoneypotHash;
        }
    }
}
