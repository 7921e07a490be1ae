/*
 * Declares the pedal status enum and the delegate signatures for the events that the serial pedal
 * port COM component raises. The TypeIdentifier attributes let these local copies be treated as
 * equivalent to the same-named types of that type library. MTFootPedal attaches its handlers to
 * events of these types.
 */
using System;
using System.Runtime.InteropServices;

namespace FOOTPEDALMTASERVERLib
{
    [Guid("6BF3203C-0195-11D4-BAE4-00104B6B4EE7")]
    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib.PedalStatus")]
    public enum PedalStatus
    {
        /// <summary>
        /// Implicit values: PedalDown is 0 and PedalUp is 1. MTFootPedal maps PedalDown to
        /// ButtonDown and every other value to ButtonUp.
        /// </summary>
        PedalDown,
        PedalUp
    }

    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnCenterPedalEventHandler")]
    public delegate void _IPedalPortEvents_OnCenterPedalEventHandler([In] PedalStatus Status);

    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnErrorEventHandler")]
    public delegate void _IPedalPortEvents_OnErrorEventHandler([In] int ErrorCode, [In, MarshalAs(UnmanagedType.BStr)] string ErrorMessage);

    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnLeftPedalEventHandler")]
    public delegate void _IPedalPortEvents_OnLeftPedalEventHandler([In] PedalStatus Status);

    /// <summary>
    /// MTFootPedal attaches a handler for this event, but the handler is empty, so these
    /// notifications go nowhere.
    /// </summary>
    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnOtherCommEventEventHandler")]
    public delegate void _IPedalPortEvents_OnOtherCommEventEventHandler([In] short sStatus, [In] int lCommPortEvent);

    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnRightPedalEventHandler")]
    public delegate void _IPedalPortEvents_OnRightPedalEventHandler([In] PedalStatus Status);

    [TypeIdentifier("6b81c4f2-501d-48d0-a729-0d7a4fc2fd67", "FOOTPEDALMTASERVERLib._IPedalPortEvents_OnStopEventHandler")]
    public delegate void _IPedalPortEvents_OnStopEventHandler();
}
