/*
 * Wraps a COM component as a managed class, so the component can be used like a .NET object.
 * Creating it with new activates the COM class named by the Guid attribute. Every method below is
 * an extern stub: the runtime forwards each call to the matching member of one of the implemented
 * COM interfaces, so no managed logic runs here. Arguments and results are converted by the
 * interop marshaler as each MarshalAs attribute directs, and a failing HRESULT reaches the caller
 * as an exception rather than a return code. Most calls carry an IPODAPPID and many also an HIPOD
 * handle, both plain 32-bit ints at this level.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
    /// <summary>
    /// FCanCreate marks the class as creatable, and ComImport with the Guid makes the runtime put a
    /// runtime callable wrapper around the COM object instead of building a managed object.
    /// ClassInterfaceType.None means no class interface is generated, so late-bound callers reach
    /// the object only through the listed interfaces. The source-interface string is a
    /// null-separated list of interface names ending in a double null, and each name must resolve
    /// to a type for managed handlers to subscribe through the two _Event interfaces.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("7A7FB085-6068-4898-8CCA-480A9187277C")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("iPodServiceInterop._IiPodManagerEvents\0iPodServiceInterop._IiPodUpdaterEvents\0\0")]
    [ComImport]
    public class iPodManagerClass :
      IiPodManager,
      iPodManager,
      _IiPodManagerEvents_Event,
      IiPodUpdater,
      IiPodPreferences,
      IiPodUser,
      _IiPodUpdaterEvents_Event
    {
        /// <summary>
        /// DispId values give IDispatch callers a fixed member numbering, running 1 to 34 in order
        /// through GetSupportedIPodClasses. Each string goes across as a BSTR that the marshaler
        /// allocates for the call. ComAliasName only records the type-library alias and does not
        /// change how the int is passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void RegisterApp([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [MarshalAs(UnmanagedType.BStr)][In] string appName, [MarshalAs(UnmanagedType.BStr)][In] string appPath, [MarshalAs(UnmanagedType.BStr)][In] string cmdLine);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void UnregisterApp([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        /// <summary>
        /// The native array result is converted by the marshaler into a managed int array, one
        /// IPODAPPID per element.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern int[] GetRegisteredApps();

        /// <summary>
        /// The marshaler turns the returned BSTR into a managed string and frees the native copy,
        /// so the caller has nothing to release.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(4)]
        public virtual extern string GetAppNameFromID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        public virtual extern int GetAPILockingApp();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void Login([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void Logout([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        /// <summary>
        /// From here on most calls take the caller's IPODAPPID first and a device HIPOD second. No
        /// managed code checks either value, so any validation of the pair happens on the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void EnableSync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void DisableSync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void BeginTransfer([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void EndTransfer([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void LockiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void UnlockiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        public virtual extern int GetiPodLockingApp([In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// Device enumeration starts here: FindFirstiPod gives a first HIPOD, and FindNextiPod
        /// takes the current handle in pCuriPodHandle and returns another. A caller therefore walks
        /// the devices by feeding each result back in; how the end is signalled is decided by the
        /// COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        [return: ComAliasName("iPodServiceInterop.HIPOD")]
        public virtual extern int FindFirstiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        [return: ComAliasName("iPodServiceInterop.HIPOD")]
        public virtual extern int FindNextiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int pCuriPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern void Mount([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern void Unmount([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// The result is an int, not bool, and this stub does no conversion, so the caller decides
        /// how to read it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern int IsMounted([ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// UnmanagedType.Currency carries the value as a COM CURRENCY, a 64-bit integer scaled by
        /// 10,000, which the marshaler turns into a decimal. For example, a raw value of 20000
        /// arrives as 2. That allows four decimal places and a range of about plus or minus 922
        /// trillion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Currency)]
        [DispId(20)]
        public virtual extern decimal GetiPodFreeSpace([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// Uses the same CURRENCY conversion as GetiPodFreeSpace, so the two decimals share one
        /// scale and can be compared directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Currency)]
        [DispId(21)]
        public virtual extern decimal GetDiskSize([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetiPodDriveLetter([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int format);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        public virtual extern void LaunchUpdater([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int callerAppID);

        /// <summary>
        /// Yields two strings: one as the return value and one through firmwareVersion, both BSTRs
        /// converted by the marshaler. The caller must supply a variable for the out argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVersionInfo([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.BStr)] out string firmwareVersion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern int GetAPIVersion();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(26)]
        [return: ComAliasName("iPodServiceInterop.EFormatState")]
        public virtual extern EFormatState IsFormatted([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(27)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVoiceNotesFolderName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(28)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDeviceUniqueID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(29)]
        public virtual extern void BeginTransferAsync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(30)]
        public virtual extern void EndTransferAsync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(31)]
        public virtual extern ushort GetFirmwareVersion([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// The bytes come back signed, so raw values above 127 read as negative: 0xFF arrives as
        /// -1. Code that treats the result as binary data should cast each element to byte.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(32)]
        public virtual extern sbyte[] GetCheckpointData([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// The EIPodClass value crosses as its underlying integer. GetSupportedIPodClasses returns
        /// the same enum type for a given appID.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(33)]
        public virtual extern void SetSupportedIPodClasses([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In] EIPodClass supportedIPodClasses);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(34)]
        public virtual extern EIPodClass GetSupportedIPodClasses([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);

        /// <summary>
        /// This member and those after it carry no DispId attribute here. LockAPI returns an
        /// IPODAPPID, and UnlockAPI takes an updaterID of the same alias.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        public virtual extern int LockAPI([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int updaterID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void UnlockAPI([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int updaterID);

        /// <summary>
        /// The U_ members take only plain values and take no IPODAPPID. Results come back through
        /// ref parameters rather than return values. Because failures become exceptions, a void
        /// return gives no status code to check.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_InitUpdater();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_CloseUpdater();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_IsConnected();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Mount();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Open();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_LockIPOD();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_EraseSector(uint nSec);

        /// <summary>
        /// dwType and dwStart are unsigned 32-bit values. U_formatFAT32Ex and U_WriteMBREx take the
        /// same pair plus dwFlags and dwFirmwareSectors.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_formatFAT32(uint dwType, uint dwStart);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_WriteMBR(uint dwType, uint dwStart);

        /// <summary>
        /// fDismount is an int rather than a bool, and no bool conversion happens in this stub.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_UnlockIPOD(int fDismount);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Close();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Unmount();

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Disconnect();

        /// <summary>
        /// The ref argument passes a pointer to the caller's variable. Its starting value is sent
        /// in, and whatever the COM side writes there is visible after the call, so the caller must
        /// pass an assignable variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_GetPowerState(ref uint pdwState);

        /// <summary>
        /// pVar is marshaled as a VARIANT in both directions. The runtime type of the object picks
        /// the VARIANT type; for example, a byte array becomes a SAFEARRAY of bytes. Whatever the
        /// COM side stores back replaces the caller's reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Write(uint start, uint cnt, [MarshalAs(UnmanagedType.Struct)] ref object pVar);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_GetiPodCount(ref uint pdwCount);

        /// <summary>
        /// Both counters are written back through ref in a single call. If they are used as a
        /// fraction, check pdwTotal for zero before dividing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_GetProgressStatus(ref uint pdwDone, ref uint pdwTotal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_GetDriveLetter(ref uint pchar);

        /// <summary>
        /// This is the only U_ member that names a device, and it takes the HIPOD handle directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_NotifyUpdateComplete([ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_iPodGetHWVersion(ref uint pVersion);

        /// <summary>
        /// Takes param plus six VARIANTs, each passed by reference in both directions. All six
        /// arguments must be supplied, and a null reference goes across as an empty VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_Execute(uint param, [MarshalAs(UnmanagedType.Struct)] ref object pvar1, [MarshalAs(UnmanagedType.Struct)] ref object pvar2, [MarshalAs(UnmanagedType.Struct)] ref object pvar3, [MarshalAs(UnmanagedType.Struct)] ref object pvar4, [MarshalAs(UnmanagedType.Struct)] ref object pvar5, [MarshalAs(UnmanagedType.Struct)] ref object pvar6);

        /// <summary>
        /// The Ex forms take the same dwType and dwStart as U_formatFAT32 and U_WriteMBR, with
        /// dwFlags placed first and dwFirmwareSectors last.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_formatFAT32Ex(uint dwFlags, uint dwType, uint dwStart, uint dwFirmwareSectors);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void U_WriteMBREx(uint dwFlags, uint dwType, uint dwStart, uint dwFirmwareSectors);

        /// <summary>
        /// This is the only U_ member that returns a value directly: a BSTR that the marshaler
        /// converts to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string U_GetLastErrorMsg();

        /// <summary>
        /// The get_/set_ pairs from here to set_Configured are marked SpecialName as property
        /// accessors. Each value is keyed by appID and iPodHandle, and each setter takes the new
        /// value last as pVal. The class declares no property, so C# calls these accessors as
        /// ordinary methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_OwnerName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_OwnerName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.BStr)][In] string pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_HomeMachineName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_HomeMachineName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.BStr)][In] string pVal);

        /// <summary>
        /// This value is an int on both get and set, with no bool conversion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern int get_FireWireDiskUse([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_FireWireDiskUse([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern int get_LaunchApplication([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_LaunchApplication([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);

        /// <summary>
        /// The stored value is itself an IPODAPPID. appID and pVal are therefore the same kind of
        /// int but sit in different positions.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        public virtual extern int get_HomeApplicationID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_HomeApplicationID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In][ComAliasName("iPodServiceInterop.IPODAPPID")] int pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern int get_AutomaticUpdate([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_AutomaticUpdate([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);

        /// <summary>
        /// The enum crosses as its underlying integer. A number the enum does not name still comes
        /// back unchanged, cast to EAutomaticUpdateMode.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern EAutomaticUpdateMode get_AutomaticUpdateMode([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_AutomaticUpdateMode([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] EAutomaticUpdateMode pVal);

        /// <summary>
        /// HomeUserID travels as CURRENCY both ways. set_HomeUserID therefore accepts only decimals
        /// within that range, and digits beyond the fourth decimal place cannot be represented.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Currency)]
        public virtual extern decimal get_HomeUserID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_HomeUserID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.Currency)][In] decimal pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern int get_Configured([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_Configured([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);

        /// <summary>
        /// Takes two IPODAPPIDs in different positions, the caller first and sessionHomeAppID last,
        /// plus an EiPodState that crosses as its integer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetSessionState([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] EiPodState sessionState, [In][ComAliasName("iPodServiceInterop.IPODAPPID")] int sessionHomeAppID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetHomeMachine([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// Returns an int rather than a bool, like IsMounted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int IsItHomeMachine([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);

        /// <summary>
        /// pUnk is marshaled as an IUnknown pointer, so any COM-visible object can be passed. The
        /// uint returned has the type UnregisterUser takes as userCookie.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern uint RegisterUser([MarshalAs(UnmanagedType.IUnknown)][In] object pUnk, [In] int procID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void UnregisterUser([In] uint userCookie);

        /// <summary>
        /// All four arguments are plain ints. SessionHomeApp and sessionState are not typed as
        /// IPODAPPID or EiPodState here, so callers holding an EiPodState value convert it
        /// explicitly, for example with (int)state.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void OnDisplayiPodManagerUIEvent([In] int UIHandle, [In] int SessionHomeApp, [In] int sessionState, [In] int UIStatus);

    }
}
