/*
 * Presents a foot pedal to COM clients as one object that raises left, center and right button
 * events plus stop and error events, whether the pedal is on USB or on a serial port. Initialize
 * records the chosen device, creates either a USB pedal object or a serial PedalPort COM object,
 * and attaches private handlers to that source's events. Each handler first checks m_InputDevice,
 * so only the source that matches the current selection forwards anything. It then converts the
 * source's status to ButtonStatus and raises the matching event of this class. CleanUp stops and
 * releases whichever source exists, and debug output through ODS happens only when a flag file
 * existed at construction.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using USBFootPedalLibrary;

namespace MTFootPedalLibrary
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid(MTFootPedal.ClassId)]
    [ComSourceInterfaces("MTFootPedalLibrary.MTFootPedal+__MTFootPedal")]
    [ProgId("MTFootPedalLibrary.MTFootPedal.10")]
    [ComClass(MTFootPedal.ClassId, MTFootPedal.InterfaceId, MTFootPedal.EventsId)]
    public partial class MTFootPedal : MTFootPedal._MTFootPedal
    {
        /// <summary>
        /// The COM identity of the class, its interface and its events, which the attributes take
        /// from here; changing any of them breaks COM clients that are already registered.
        /// </summary>
        public const string ClassId = "94AE2984-F1F0-4050-A3CC-3885246E7070";

        public const string InterfaceId = "839E89C5-2A4C-4914-9CE3-38C0BDCE97A4";

        public const string EventsId = "A0AD307E-DFA7-4D27-BC23-6D07E8F6DCC0";

        /// <summary>
        /// ButtonDown is 0 and ButtonUp is 1, the same order as both source status enums. The
        /// handlers still map by name, not by number.
        /// </summary>
        public enum ButtonStatus
        {
            ButtonDown,
            ButtonUp
        }

        public delegate void OnCenterButtonEventHandler(ButtonStatus Status);

        public delegate void OnErrorEventHandler(int ErrorCode, string ErrorMessage);

        public delegate void OnLeftButtonEventHandler(ButtonStatus Status);

        public delegate void OnRightButtonEventHandler(ButtonStatus Status);

        public delegate void OnStopEventHandler();

        /// <summary>
        /// The numeric value doubles as an index into m_CommPortNames. USB is 0 and COM1 to COM6
        /// are 1 to 6, so adding a member needs a matching array entry, or the serial path throws
        /// IndexOutOfRangeException.
        /// </summary>
        public enum FootPedalInputDevice
        {
            USB,
            COM1,
            COM2,
            COM3,
            COM4,
            COM5,
            COM6
        }

        /// <summary>
        /// The default COM interface of the class. Its DispIds 1 and 2 match those on Initialize
        /// and CleanUp.
        /// </summary>
        [ComVisible(true)]
        [Guid(MTFootPedal.InterfaceId)]
        public interface _MTFootPedal
        {
            [DispId(1)]
            bool Initialize(FootPedalInputDevice InputDevice, bool FirstInitialization);

            [DispId(2)]
            void CleanUp();
        }

        /// <summary>
        /// The source interface named in ComSourceInterfaces. Because it is IDispatch-based,
        /// late-bound clients can sink it, and COM routes each call by name and DispId. The five
        /// events below must keep the same names and DispIds 3 to 7.
        /// </summary>
        [ComVisible(true)]
        [Guid(MTFootPedal.EventsId)]
        [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
        public interface __MTFootPedal
        {
            [DispId(3)]
            void OnLeftButton(ButtonStatus Status);

            [DispId(4)]
            void OnCenterButton(ButtonStatus Status);

            [DispId(5)]
            void OnRightButton(ButtonStatus Status);

            [DispId(6)]
            void OnStop();

            [DispId(7)]
            void OnError(int ErrorCode, string ErrorMessage);
        }

        /// <summary>
        /// Backing delegate for the event. It is null until a handler is added, which is why every
        /// raise site checks for null first.
        /// </summary>
        private OnLeftButtonEventHandler OnLeftButtonEvent;
        [DispId(3)]
        public event OnLeftButtonEventHandler OnLeftButton
        {
            // Synchronized locks this instance during add and remove, so two threads subscribing
            // at once cannot lose a handler in the Combine and assign. All five events use this
            // same pattern.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OnLeftButtonEvent = (OnLeftButtonEventHandler)Delegate.Combine(OnLeftButtonEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OnLeftButtonEvent = (OnLeftButtonEventHandler)Delegate.Remove(OnLeftButtonEvent, value); }
        }

        private OnCenterButtonEventHandler OnCenterButtonEvent;
        [DispId(4)]
        public event OnCenterButtonEventHandler OnCenterButton
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OnCenterButtonEvent = (OnCenterButtonEventHandler)Delegate.Combine(OnCenterButtonEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OnCenterButtonEvent = (OnCenterButtonEventHandler)Delegate.Remove(OnCenterButtonEvent, value); }
        }

        private OnRightButtonEventHandler OnRightButtonEvent;
        [DispId(5)]
        public event OnRightButtonEventHandler OnRightButton
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OnRightButtonEvent = (OnRightButtonEventHandler)Delegate.Combine(OnRightButtonEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OnRightButtonEvent = (OnRightButtonEventHandler)Delegate.Remove(OnRightButtonEvent, value); }
        }

        private OnStopEventHandler OnStopEvent;
        [DispId(6)]
        public event OnStopEventHandler OnStop
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OnStopEvent = (OnStopEventHandler)Delegate.Combine(OnStopEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OnStopEvent = (OnStopEventHandler)Delegate.Remove(OnStopEvent, value); }
        }

        private OnErrorEventHandler OnErrorEvent;
        [DispId(7)]
        public event OnErrorEventHandler OnError
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OnErrorEvent = (OnErrorEventHandler)Delegate.Combine(OnErrorEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OnErrorEvent = (OnErrorEventHandler)Delegate.Remove(OnErrorEvent, value); }
        }

        /// <summary>
        /// Sends text to an attached debugger or debug viewer. The ANSI entry point is used, and
        /// the string is marshaled as a VB-style by-reference ANSI buffer.
        /// </summary>
        [DllImport("kernel32", EntryPoint = "OutputDebugStringA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
        private static extern void OutputDebugString([MarshalAs(UnmanagedType.VBByRefStr)] ref string lpOutputString);

        /// <summary>
        /// Stays USB until Initialize stores the caller's choice. Every handler compares against it
        /// before forwarding.
        /// </summary>
        private FootPedalInputDevice m_InputDevice = FootPedalInputDevice.USB;

        /// <summary>
        /// Read once in the constructor, so creating or deleting the flag file later has no effect
        /// on an existing instance.
        /// </summary>
        private bool m_DoLogging;
        private USBFootPedal m_USBFootPedal;
        private FOOTPEDALMTASERVERLib.PedalPort m_SerialFootPedal;
        /// <summary>
        /// Index 0 is a placeholder for USB, which never reaches the serial path. Indexes 1 to 6
        /// line up with COM1 to COM6.
        /// </summary>
        private string[] m_CommPortNames = new string[] { "", "COM1", "COM2", "COM3", "COM4", "COM5", "COM6" };

        /// <summary>
        /// Keeps the chosen device, makes its pedal source and attaches the source's events to the
        /// handlers below. The USB pedal starts monitoring once it is found; a serial pedal is
        /// connected to the port that the device names. Returns whether the pedal is ready.
        /// </summary>
        [DispId(1)]
        public bool Initialize(FootPedalInputDevice InputDevice, bool FirstInitialization)
        {
            ODS("MTFootPedalLibrary.MTFootPedal.Initialize", "InputDevice: " + InputDevice.ToString());
            // Stored before any source exists, so the device checks in the handlers already see
            // the new selection when the first event arrives.
            m_InputDevice = InputDevice;

            if (InputDevice == FootPedalInputDevice.USB) {
                m_USBFootPedal = new USBFootPedal();
                // All five handlers are attached before the pedal is initialized and monitoring
                // starts, so the first presses after StartMonitoring already have a handler.
                m_USBFootPedal.OnLeftButton += m_USBFootPedal_OnLeftButton;
                m_USBFootPedal.OnCenterButton += m_USBFootPedal_OnCenterButton;
                m_USBFootPedal.OnRightButton += m_USBFootPedal_OnRightButton;
                m_USBFootPedal.OnStop += m_USBFootPedal_OnStop;
                m_USBFootPedal.OnError += m_USBFootPedal_OnError;
                // On failure the method returns false without monitoring. The object stays in
                // m_USBFootPedal with its handlers attached, so a later CleanUp still calls
                // StopMonitoring on it.
                if (!m_USBFootPedal.Initialize(FirstInitialization)) {
                    return false;
                }
                m_USBFootPedal.StartMonitoring();
                return true;
            }

            // Any value other than USB, COM1 to COM6, takes the serial path.
            m_SerialFootPedal = new FOOTPEDALMTASERVERLib.PedalPort();
            m_SerialFootPedal.OnLeftPedal += m_SerialFootPedal_OnLeftPedal;
            m_SerialFootPedal.OnCenterPedal += m_SerialFootPedal_OnCenterPedal;
            m_SerialFootPedal.OnRightPedal += m_SerialFootPedal_OnRightPedal;
            m_SerialFootPedal.OnStop += m_SerialFootPedal_OnStop;
            m_SerialFootPedal.OnError += m_SerialFootPedal_OnError;
            m_SerialFootPedal.OnOtherCommEvent += m_SerialFootPedal_OnOtherCommEvent;
            // The result depends entirely on Connect. For example, COM3 has value 3, so
            // m_CommPortNames[3] is "COM3" and that name is passed.
            return m_SerialFootPedal.Connect(m_CommPortNames[(int)InputDevice]);
        }

        /// <summary>
        /// Each source is null-checked and then set to null, so a second call, or a call before
        /// Initialize, skips sources that are already gone. The event handlers stay attached to the
        /// released objects.
        /// </summary>
        [DispId(2)]
        public void CleanUp()
        {
            // Give up pedal controls
            if (m_USBFootPedal != null) {
                m_USBFootPedal.StopMonitoring();
                m_USBFootPedal = null;
            }
            if (m_SerialFootPedal != null) {
                m_SerialFootPedal.Disconnect();
                m_SerialFootPedal = null;
            }
        }

        /// <summary>
        /// Forwards only while USB is the selected device. Any status other than ButtonDown becomes
        /// ButtonUp.
        /// </summary>
        private void m_USBFootPedal_OnLeftButton(USBFootPedal.ButtonStatus Status)
        {
            if (m_InputDevice != FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnLeftButton", "Status: " + Status.ToString());

            // Exceptions thrown by this class's subscribers are caught and only logged, so they do
            // not travel back into the USB pedal object.
            try
            {
                if (Status == USBFootPedal.ButtonStatus.ButtonDown)
                {
                    if (OnLeftButtonEvent != null) OnLeftButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnLeftButtonEvent != null) OnLeftButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnLeftButton", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Same mapping as the left handler, raising OnCenterButton instead.
        /// </summary>
        private void m_USBFootPedal_OnCenterButton(USBFootPedal.ButtonStatus Status)
        {
            if (m_InputDevice != FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnCenterButton", "Status: " + Status.ToString());

            try
            {
                if (Status == USBFootPedal.ButtonStatus.ButtonDown)
                {
                    if (OnCenterButtonEvent != null) OnCenterButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnCenterButtonEvent != null) OnCenterButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnCenterButton", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Same mapping as the left handler, raising OnRightButton instead.
        /// </summary>
        private void m_USBFootPedal_OnRightButton(USBFootPedal.ButtonStatus Status)
        {
            if (m_InputDevice != FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnRightButton", "Status: " + Status.ToString());

            try
            {
                if (Status == USBFootPedal.ButtonStatus.ButtonDown)
                {
                    if (OnRightButtonEvent != null) OnRightButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnRightButtonEvent != null) OnRightButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_USBFootPedal_OnRightButton", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Subscriber exceptions are swallowed here without any log entry, unlike in the button
        /// handlers.
        /// </summary>
        private void m_USBFootPedal_OnStop()
        {
            if (m_InputDevice != FootPedalInputDevice.USB) {
                return;
            }

            try
            {
                if (OnStopEvent != null) OnStopEvent();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Passes the code and message through unchanged. Subscriber exceptions are swallowed
        /// without logging.
        /// </summary>
        private void m_USBFootPedal_OnError(int ErrorCode, string ErrorMessage)
        {
            if (m_InputDevice != FootPedalInputDevice.USB) {
                return;
            }

            try
            {
                if (OnErrorEvent != null) OnErrorEvent(ErrorCode, ErrorMessage);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The guard is the reverse of the USB handlers: it forwards for any COM selection.
        /// PedalDown becomes ButtonDown and any other status becomes ButtonUp.
        /// </summary>
        private void m_SerialFootPedal_OnCenterPedal(FOOTPEDALMTASERVERLib.PedalStatus Status)
        {
            if (m_InputDevice == FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnCenterPedal", "Status: " + Status.ToString());

            try
            {
                if (Status == FOOTPEDALMTASERVERLib.PedalStatus.PedalDown)
                {
                    if (OnCenterButtonEvent != null) OnCenterButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnCenterButtonEvent != null) OnCenterButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnCenterPedal", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Same mapping as the center pedal handler, raising OnLeftButton instead.
        /// </summary>
        private void m_SerialFootPedal_OnLeftPedal(FOOTPEDALMTASERVERLib.PedalStatus Status)
        {
            if (m_InputDevice == FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnLeftPedal", "Status: " + Status.ToString());

            try
            {
                if (Status == FOOTPEDALMTASERVERLib.PedalStatus.PedalDown)
                {
                    if (OnLeftButtonEvent != null) OnLeftButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnLeftButtonEvent != null) OnLeftButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnLeftPedal", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Same mapping as the center pedal handler, raising OnRightButton instead.
        /// </summary>
        private void m_SerialFootPedal_OnRightPedal(FOOTPEDALMTASERVERLib.PedalStatus Status)
        {
            if (m_InputDevice == FootPedalInputDevice.USB) {
                return;
            }

            ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnRightPedal", "Status: " + Status.ToString());

            try
            {
                if (Status == FOOTPEDALMTASERVERLib.PedalStatus.PedalDown)
                {
                    if (OnRightButtonEvent != null) OnRightButtonEvent(ButtonStatus.ButtonDown);
                }
                else if (OnRightButtonEvent != null) OnRightButtonEvent(ButtonStatus.ButtonUp);
            }
            catch (Exception ex)
            {
                ODS("MTFootPedalLibrary.MTFootPedal.m_SerialFootPedal_OnRightPedal", "Exception: " + ex.Message);
            }
        }

        /// <summary>
        /// Attached in Initialize but does nothing, so other serial port events are dropped.
        /// </summary>
        private void m_SerialFootPedal_OnOtherCommEvent(short sStatus, int lCommPortEvent)
        {
        }

        /// <summary>
        /// There is no try/catch here, so an exception from a subscriber propagates to the serial
        /// source that raised the stop event.
        /// </summary>
        private void m_SerialFootPedal_OnStop()
        {
            if (m_InputDevice == FootPedalInputDevice.USB) {
                return;
            }

            if (OnStopEvent != null) OnStopEvent();
        }

        /// <summary>
        /// Passes the code and message through unchanged. As with the stop handler, subscriber
        /// exceptions are not caught.
        /// </summary>
        private void m_SerialFootPedal_OnError(int ErrorCode, string ErrorMessage)
        {
            if (m_InputDevice == FootPedalInputDevice.USB) {
                return;
            }

            if (OnErrorEvent != null) OnErrorEvent(ErrorCode, ErrorMessage);
        }

        /// <summary>
        /// Joins the procedure name and the message with a tab and writes one line. Callers still
        /// build their message strings when logging is off.
        /// </summary>
        private void ODS(string proc, string msg)
        {
            if (m_DoLogging) {
                string ss = proc + "\t" + msg;
                OutputDebugString(ref ss);
            }
        }

        /// <summary>
        /// File.Exists returns false rather than throwing when the path is invalid or cannot be
        /// accessed, so logging simply stays off.
        /// </summary>
        private bool DoLogging()
        {
            // Logging is meant to be turned on by a flag file in the application data folder, e.g.
            // ...\bradaTro\EditScriptMTV10\FootpedalLog.flg.
            return System.IO.File.Exists(AppPath() + "\\FootpedalLog.flg");
        }

        /// <summary>
        /// Returns the roaming application data folder plus a fixed subfolder, with no trailing
        /// backslash. DoLogging therefore adds one before the file name.
        /// </summary>
        private string AppPath()
        {
            return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\bradaTro\\EditScriptMTV10";
        }

        public MTFootPedal()
        {
            // Logging is on only while the flag file exists (see DoLogging).
            m_DoLogging = DoLogging();

            // This line can only log because m_DoLogging is set on the line before it.
            ODS("MTFootPedalLibrary.MTFootPedal.New", "Constructing object");
        }
    }
}
