/*
 * Declares COM interop definitions for an unmanaged component: a coclass wrapper whose extern
 * methods forward calls on int device handles, and three dual interfaces for user registration,
 * per-device preferences and low-level updater operations. No member has a managed body. The CLR
 * builds every call from the signatures, GUIDs, DispIds and marshaling attributes, so those
 * attributes are the contract, and changing any of them changes what the unmanaged side receives.
 * Handles and application IDs are plain ints that managed code only passes through. No member uses
 * PreserveSig, so a failing HRESULT is raised as an exception instead of being returned, and out
 * values from that call should not be read.
 */
namespace iPodServiceInterop
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the CLSID, so creating this class with new makes the runtime instantiate the
    /// registered COM object instead of a managed one. ClassInterfaceType.None means no class
    /// interface is generated, and calls reach the object through the interfaces the class
    /// implements.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("368F81BC-9439-41A8-B532-39C8D7E7D147")]
    public class ItunesDevicesClass : IItunesDevices, ItunesDevices
    {
        /// <summary>
        /// InternalCall with the Runtime code type means the CLR supplies the body, which forwards
        /// to the matching member of the wrapped COM object. The int written to the out parameter
        /// is opaque here; managed code only hands such values back as hDevice arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        public virtual extern void FindFirstDevice(out int pDevHandle);
        /// <summary>
        /// The out array is marshaled by default as a SAFEARRAY of signed bytes and copied into a
        /// new managed sbyte[], so its length is set by the unmanaged side, not by the caller.
        /// </summary>
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetCheckpointData([In] int hDevice, out sbyte[] ppCheckpointData);
        /// <summary>
        /// The enum travels as its underlying integer, and ComAliasName only records the type
        /// library's name for it without changing marshaling. A number outside the declared enum
        /// members still arrives unchanged as that value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        [return: ComAliasName("iPodServiceInterop.EFormatState")]
        public virtual extern EFormatState GetDriveFormat([In] int hDevice);
        /// <summary>
        /// The marshaler converts the BSTR written to the out parameter into a managed string and
        /// then frees the unmanaged BSTR, so the caller owns only the managed copy.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetDriveLetter([In] int hDevice, [MarshalAs(UnmanagedType.BStr)] out string pBstrDrive);
        /// <summary>
        /// Although declared with a return value, this still maps to an HRESULT-returning method
        /// whose last parameter is the [out, retval]. The CLR hides the HRESULT and hands back that
        /// parameter, unlike GetFirmwareVersion, which keeps an explicit out ushort.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int GetHWVersion([In] int hDevice);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        public virtual extern void GetDeviceClass([In] int hDevice, out EItunesDeviceClass pDevClass);
        /// <summary>
        /// The interface pointer comes back wrapped in a runtime callable wrapper. The COM
        /// reference it holds lasts until the wrapper is released or collected.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetPreferences([In] int hDevice, [MarshalAs(UnmanagedType.Interface)] out ItunesDevicePrefs ppDevPrefs);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetFirmwareVersion([In] int hDevice, out ushort pwVersion);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetSerialNumber([In] int hDevice, [MarshalAs(UnmanagedType.BStr)] out string pBstrSerial);
        [DispId(21), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetSysVersion([In] int hDevice);
        /// <summary>
        /// This is the one member keyed by a drive string rather than a device handle. The bool
        /// result is marshaled by default as a two-byte VARIANT_BOOL, not as a four-byte Win32
        /// BOOL.
        /// </summary>
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetAutoPlayDisableForDriveLetter([In, MarshalAs(UnmanagedType.BStr)] string bstrDrive);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(19)]
        public virtual extern bool IsMounted([In] int hDevice);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void FindNextDevice(out int pDevHandle);
        [DispId(22), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void LockAPI([In] int hDevice);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(15)]
        public virtual extern void Mount([In] int hDevice);
        [DispId(17), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void MountAsync([In] int hDevice);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        public virtual extern void ReleaseDevice([In] int hDevice);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void ReleaseDeviceAsync([In] int hDevice);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RetainDevice([In] int hDevice);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RetainDeviceAsync([In] int hDevice);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(16)]
        public virtual extern void Unmount([In] int hDevice);
        [DispId(18), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void UnmountAsync([In] int hDevice);
        [DispId(23), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void UnlockAPI([In] int hDevice);
    }

    /// <summary>
    /// A dual interface: FDual and FDispatchable let it be called either through its vtable or
    /// through IDispatch by DispId. For a ComImport interface, the order of declared methods fixes
    /// the vtable slots. Reordering, inserting or removing members therefore makes vtable calls
    /// land on the wrong unmanaged function, even though DispIds stay correct.
    /// </summary>
    [ComImport, Guid("65E1D175-369D-412F-BBBF-A5E042C220E7"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IiPodUser
    {
        /// <summary>
        /// Whatever object is passed as pUnk is handed over as an IUnknown pointer, through a COM
        /// callable wrapper if it is a managed object. The uint result has the same type as the
        /// userCookie parameter of UnregisterUser.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        uint RegisterUser([In, MarshalAs(UnmanagedType.IUnknown)] object pUnk, [In] int procID);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void UnregisterUser([In] uint userCookie);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void OnDisplayiPodManagerUIEvent([In] int UIHandle, [In] int SessionHomeApp, [In] int sessionState, [In] int UIStatus);
    }

    /// <summary>
    /// Each preference is a getter and setter pair that takes an application ID and a device
    /// handle. Each pair shares a DispId and carries SpecialName, so through IDispatch it forms one
    /// parameterized property, read or written by invoke kind. C# has no named properties with
    /// parameters, so the pairs appear here as plain methods. The vtable-order rule applies, so a
    /// getter and its setter must stay where they are.
    /// </summary>
    [ComImport, Guid("3BE5A207-40F6-4F25-BF37-27B898660B67"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IiPodPreferences
    {
        /// <summary>
        /// The returned BSTR is copied into a managed string and freed by the marshaler. A null
        /// BSTR from the unmanaged side arrives as null.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_OwnerName([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        /// <summary>
        /// The string is passed as a newly allocated BSTR that the marshaler frees after the call.
        /// Passing null sends a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2), SpecialName]
        void set_OwnerName([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.BStr), In] string pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_HomeMachineName([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_HomeMachineName([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [MarshalAs(UnmanagedType.BStr), In] string pVal);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        int get_FireWireDiskUse([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4), SpecialName]
        void set_FireWireDiskUse([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5), SpecialName]
        int get_LaunchApplication([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5), SpecialName]
        void set_LaunchApplication([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);
        /// <summary>
        /// The ComAliasName on the return marks it as the same IPODAPPID alias as the appID
        /// argument. It is still an int, so the compiler does not stop it being passed where a
        /// HIPOD is expected.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6), SpecialName]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        int get_HomeApplicationID([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6), SpecialName]
        void set_HomeApplicationID([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In, ComAliasName("iPodServiceInterop.IPODAPPID")] int pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7), SpecialName]
        int get_AutomaticUpdate([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7), SpecialName]
        void set_AutomaticUpdate([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);
        /// <summary>
        /// The enum is marshaled as its underlying integer in both the getter and the setter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8), SpecialName]
        EAutomaticUpdateMode get_AutomaticUpdateMode([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_AutomaticUpdateMode([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] EAutomaticUpdateMode pVal);
        /// <summary>
        /// CURRENCY is a 64-bit integer scaled by 10,000, so a stored 125000 comes back as the
        /// decimal 12.5. Returned values therefore never have more than four decimal places.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9), SpecialName]
        [return: MarshalAs(UnmanagedType.Currency)]
        decimal get_HomeUserID([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        /// <summary>
        /// The decimal is converted to CURRENCY before the call. For example, 12.5 travels as
        /// 125000. A value with more than four decimal places cannot be carried exactly, and one
        /// outside roughly ±922 trillion cannot be converted at all.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_HomeUserID([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In, MarshalAs(UnmanagedType.Currency)] decimal pVal);
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        int get_Configured([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_Configured([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int pVal);
        /// <summary>
        /// Both appID and sessionHomeAppID are plain ints of the IPODAPPID alias, and iPodHandle is
        /// an int too. Swapping any of them compiles without error, so keep the argument order
        /// exactly as declared.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        void SetSessionState([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] EiPodState sessionState, [In, ComAliasName("iPodServiceInterop.IPODAPPID")] int sessionHomeAppID);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetHomeMachine([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        /// <summary>
        /// The result is a raw int rather than a bool, so callers compare it themselves and see any
        /// value the unmanaged side returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        int IsItHomeMachine([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In, ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
    }

    /// <summary>
    /// The same dual-interface and vtable-order rules apply here. Most U_ members take no device
    /// argument and return nothing, so which device they act on is chosen by the unmanaged object.
    /// They report results only through the HRESULT, which surfaces as an exception, or through ref
    /// parameters.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("42A63984-1154-4995-A75E-2E92F75ED902")]
    public interface IiPodUpdater
    {
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int LockAPI([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int updaterID);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void UnlockAPI([In, ComAliasName("iPodServiceInterop.IPODAPPID")] int updaterID);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_InitUpdater();
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_CloseUpdater();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_IsConnected();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void U_Mount();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void U_Open();
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_LockIPOD();
        /// <summary>
        /// U_EraseSector takes nSec as an unsigned 32-bit value. A negative int must be cast
        /// explicitly to reach it, and it then arrives as a large number.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        void U_EraseSector([In] uint nSec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        void U_formatFAT32([In] uint dwType, [In] uint dwStart);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        void U_WriteMBR([In] uint dwType, [In] uint dwStart);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_UnlockIPOD([In] int fDismount);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        void U_Close();
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_Unmount();
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_Disconnect();
        /// <summary>
        /// A ref uint is marshaled in both directions, so the caller must initialize the variable.
        /// The unmanaged side may read the incoming value as well as overwrite it, and the same
        /// holds for every other ref uint member below.
        /// </summary>
        [DispId(16), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_GetPowerState(ref uint pdwState);
        /// <summary>
        /// The ref object is marshaled as a VARIANT both ways. A byte[] on the way in becomes a
        /// VARIANT holding a SAFEARRAY, and whatever the unmanaged side leaves there is converted
        /// back into a new managed object that replaces the caller's reference.
        /// </summary>
        [DispId(17), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_Write([In] uint start, [In] uint cnt, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object pVar);
        [DispId(18), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_GetiPodCount(ref uint pdwCount);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(19)]
        void U_GetProgressStatus(ref uint pdwDone, ref uint pdwTotal);
        /// <summary>
        /// The value arrives as a uint, not as a string like the class's GetDriveLetter, so any
        /// conversion to a character is left to the caller.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_GetDriveLetter(ref uint pchar);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(21)]
        void U_NotifyUpdateComplete([In, ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(22)]
        void U_iPodGetHWVersion(ref uint pVersion);
        /// <summary>
        /// These six ref VARIANTs carry no explicit In/Out attributes, but ref alone marshals them
        /// both ways, so each may be replaced on return. All six must be supplied. A variable
        /// holding null travels as an empty VARIANT.
        /// </summary>
        [DispId(23), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_Execute([In] uint param, [MarshalAs(UnmanagedType.Struct)] ref object pvar1, [MarshalAs(UnmanagedType.Struct)] ref object pvar2, [MarshalAs(UnmanagedType.Struct)] ref object pvar3, [MarshalAs(UnmanagedType.Struct)] ref object pvar4, [MarshalAs(UnmanagedType.Struct)] ref object pvar5, [MarshalAs(UnmanagedType.Struct)] ref object pvar6);
        /// <summary>
        /// This takes the same dwType and dwStart as U_formatFAT32, with a leading dwFlags and a
        /// trailing dwFirmwareSectors. All four are uints, so the compiler cannot catch arguments
        /// passed in the wrong order; the same applies to U_WriteMBREx below.
        /// </summary>
        [DispId(24), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void U_formatFAT32Ex([In] uint dwFlags, [In] uint dwType, [In] uint dwStart, [In] uint dwFirmwareSectors);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(25)]
        void U_WriteMBREx([In] uint dwFlags, [In] uint dwType, [In] uint dwStart, [In] uint dwFirmwareSectors);
        /// <summary>
        /// A failing U_ call throws instead of returning a status, and this separate call is the
        /// only updater member that returns text. Its BSTR is copied into a managed string and
        /// freed by the marshaler.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(26), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string U_GetLastErrorMsg();
    }
}
