/*
 * Tests MTFootPedal through its public events by setting pedal input in environment variables and
 * appending lines to temporary files that the pedal sources read as those files grow. Each test
 * gets a fresh pedal, fresh input files and an empty event log. The constructor wires every pedal
 * event into that log as text such as "left ButtonDown" or "error 301". Tests call Initialize,
 * append input, then check the log with WaitFor, which polls for a count of entries, or with
 * Settle, which waits a fixed time to show that nothing arrives. Dispose calls CleanUp so
 * background readers end between tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;
using static MTFootPedalLibrary.MTFootPedal;

namespace MTFootPedalLibrary.Tests
{
    /// <summary>
    /// MTFootPedal as the editor host uses it, over the stand-in USB pedal of stubs/win32 and the
    /// stand-in serial pedal server; each test plugs in pedals of its own (see README).
    /// </summary>
    public class MTFootPedalTests : IDisposable
    {
        private readonly MTFootPedal m_Pedal = new MTFootPedal();
        private readonly List<string> m_Events = new List<string>();
        private readonly string m_UsbInput = NewInput();
        private readonly string m_Com3Input = NewInput();

        public MTFootPedalTests()
        {
            // Environment variables are process-wide, so each constructor sets them again to its
            // own files before any pedal is initialized.
            Environment.SetEnvironmentVariable("USBPEDAL_VENDOR", "1523");
            Environment.SetEnvironmentVariable("USBPEDAL_PRODUCT", "255");
            Environment.SetEnvironmentVariable("USBPEDAL_INPUT", m_UsbInput);
            Environment.SetEnvironmentVariable("PEDALPORT_COM3", m_Com3Input);
            // Only the error code is logged, so the assertions do not depend on the message text.
            m_Pedal.OnLeftButton += s => Record("left " + s);
            m_Pedal.OnCenterButton += s => Record("center " + s);
            m_Pedal.OnRightButton += s => Record("right " + s);
            m_Pedal.OnStop += () => Record("stop");
            m_Pedal.OnError += (code, message) => Record("error " + code);
        }

        public void Dispose() => m_Pedal.CleanUp();

        private static string NewInput()
        {
            // The GUID keeps each test's files apart, and the file starts empty so a reader
            // opening it finds no earlier lines.
            string file = Path.Combine(Path.GetTempPath(), "mtpedal-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(file, "");
            return file;
        }

        private void Record(string text)
        {
            // Events come from the pedal sources' reader threads, so the list is locked both here
            // and in WaitFor.
            lock (m_Events) m_Events.Add(text);
        }

        /// <summary>
        /// Returns a snapshot once at least count events are logged or the time runs out. On a
        /// timeout it returns whatever arrived, so Assert.Equal shows the mismatch.
        /// </summary>
        private string[] WaitFor(int count, int milliseconds = 5000)
        {
            DateTime until = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < until)
            {
                lock (m_Events) if (m_Events.Count >= count) break;
                Thread.Sleep(10);
            }
            lock (m_Events) return m_Events.ToArray();
        }

        /// <summary>
        /// No log reaches int.MaxValue entries, so this always waits the full 400 ms; it is used to
        /// assert that no more events come.
        /// </summary>
        private string[] Settle() => WaitFor(int.MaxValue, 400);

        [Fact]
        public void TheUsbPedalsButtonsReachTheHost()
        {
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.USB, true));
            // The expected list shows the middle byte choosing the button (01 left, 02 center, 04
            // right), with 00 releasing it.
            File.AppendAllLines(m_UsbInput, new[] { "00 01 00", "00 00 00", "00 02 00", "00 00 00", "00 04 00", "00 00 00" });
            Assert.Equal(new[] { "left ButtonDown", "left ButtonUp", "center ButtonDown", "center ButtonUp", "right ButtonDown", "right ButtonUp" }, WaitFor(6));
        }

        [Fact]
        public void WithoutAUsbPedalInitializeFailsWithAnError()
        {
            Environment.SetEnvironmentVariable("USBPEDAL_VENDOR", null);
            Assert.False(m_Pedal.Initialize(FootPedalInputDevice.USB, true));
            // A failed Initialize both returns false and raises OnError.
            Assert.Equal(new[] { "error 301" }, WaitFor(1));
        }

        [Fact]
        public void TheSerialPedalsChangesReachTheHost()
        {
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.COM3, true));
            File.AppendAllLines(m_Com3Input, new[] { "left down", "left up", "center down", "right down", "stop" });
            Assert.Equal(new[] { "left ButtonDown", "left ButtonUp", "center ButtonDown", "right ButtonDown", "stop" }, WaitFor(5));
        }

        [Fact]
        public void APortWithoutAPedalFailsWithAnError()
        {
            Assert.False(m_Pedal.Initialize(FootPedalInputDevice.COM5, true));
            // No PEDALPORT_COM5 is set, so PedalPort.Connect raises OnError with code 1 and
            // returns false.
            Assert.Equal(new[] { "error 1" }, WaitFor(1));
        }

        [Fact]
        public void OnlyTheChosenDevicesEventsReachTheHost()
        {
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.USB, true));
            // The second Initialize switches devices, so the USB press is not passed on and only
            // the serial event arrives.
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.COM3, true));
            File.AppendAllLines(m_UsbInput, new[] { "00 01 00" });
            File.AppendAllLines(m_Com3Input, new[] { "right down" });
            Assert.Equal(new[] { "right ButtonDown" }, Settle());
        }

        [Fact]
        public void AHandlerThatThrowsDoesNotStopLaterEvents()
        {
            // This handler is added after the recording one, so each event is logged before it
            // throws.
            m_Pedal.OnLeftButton += s => throw new InvalidOperationException("host failed");
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.USB, true));
            File.AppendAllLines(m_UsbInput, new[] { "00 01 00", "00 00 00" });
            Assert.Equal(new[] { "left ButtonDown", "left ButtonUp" }, WaitFor(2));
        }

        [Fact]
        public void CleanUpStopsBothSourcesAndInitializeWorksAgain()
        {
            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.COM3, true));
            m_Pedal.CleanUp();
            // A second CleanUp on an already cleaned-up pedal must not fail.
            m_Pedal.CleanUp();
            File.AppendAllLines(m_Com3Input, new[] { "left down" });
            Assert.Empty(Settle());

            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.USB, true));
            m_Pedal.CleanUp();
            // Settle is used here only for its delay.
            Settle(); // the pedal's worker ends
            File.AppendAllLines(m_UsbInput, new[] { "00 04 00" });
            Assert.Empty(Settle());

            Assert.True(m_Pedal.Initialize(FootPedalInputDevice.USB, false));
            File.AppendAllLines(m_UsbInput, new[] { "00 04 00" });
            Assert.Equal(new[] { "right ButtonDown" }, WaitFor(1));
        }
    }
}
