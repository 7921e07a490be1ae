// Stand-in for the serial foot pedal's COM server (FOOTPEDALMTASERVERLib.PedalPort), which cannot
// be had here. It plays a pedal on the named port: the environment variable PEDALPORT_<PORT>
// (PEDALPORT_COM3, ...) names a file or FIFO, read as it grows, whose lines are pedal changes:
// "left down", "center up", "right down", ..., "stop", or "error <code> <message>". A port with
// no such setting fails to connect and raises OnError.
using System;
using System.IO;
using System.Threading;

namespace FOOTPEDALMTASERVERLib
{
    public class PedalPort
    {
        public event _IPedalPortEvents_OnLeftPedalEventHandler OnLeftPedal;
        public event _IPedalPortEvents_OnCenterPedalEventHandler OnCenterPedal;
        public event _IPedalPortEvents_OnRightPedalEventHandler OnRightPedal;
        public event _IPedalPortEvents_OnStopEventHandler OnStop;
        public event _IPedalPortEvents_OnErrorEventHandler OnError;
        public event _IPedalPortEvents_OnOtherCommEventEventHandler OnOtherCommEvent;

        private volatile bool m_Connected;
        private Thread m_Reader;

        /// <summary>
        /// Opens the port and starts raising its pedal changes; false, after OnError, when no
        /// pedal is set for the port.
        /// </summary>
        public bool Connect(string PortName)
        {
            string input = Environment.GetEnvironmentVariable("PEDALPORT_" + PortName);
            if (string.IsNullOrEmpty(input))
            {
                if (OnError != null) OnError(1, "No pedal is connected to " + PortName);
                return false;
            }
            m_Connected = true;
            m_Reader = new Thread(() => Play(input)) { IsBackground = true };
            m_Reader.Start();
            if (OnOtherCommEvent != null) OnOtherCommEvent(0, 0);
            return true;
        }

        public void Disconnect()
        {
            m_Connected = false;
            if (m_Reader != null && m_Reader != Thread.CurrentThread) m_Reader.Join();
            m_Reader = null;
        }

        private void Play(string input)
        {
            using (var reader = new StreamReader(new FileStream(input, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
            {
                while (m_Connected)
                {
                    string line = reader.ReadLine();
                    if (line == null) { Thread.Sleep(10); continue; }
                    Raise(line.Trim().Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries));
                }
            }
        }

        private void Raise(string[] words)
        {
            if (words.Length == 0) return;
            PedalStatus status = words.Length > 1 && words[1] == "up" ? PedalStatus.PedalUp : PedalStatus.PedalDown;
            switch (words[0])
            {
                case "left": if (OnLeftPedal != null) OnLeftPedal(status); break;
                case "center": if (OnCenterPedal != null) OnCenterPedal(status); break;
                case "right": if (OnRightPedal != null) OnRightPedal(status); break;
                case "stop": if (OnStop != null) OnStop(); break;
                case "error":
                    if (OnError != null) OnError(words.Length > 1 ? int.Parse(words[1]) : 0, words.Length > 2 ? words[2] : "");
                    break;
            }
        }
    }
}
