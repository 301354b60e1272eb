#pragma warning disable 1591

using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
    /// <summary>
    /// Declared members must stay in this exact order with these exact signatures. The flags mark
    /// the interface as dual and dispatchable, so calls go through the vtable in declaration order.
    /// Inserting, removing or reordering a method sends calls to the wrong native slot.
    /// </summary>
    [ComImport]
    [Guid("31E3FBAF-C200-4776-9DBF-45226765CF4D")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IiPodManager
    {
        /// <summary>
        /// Dispatch IDs run 1 to 34 in declaration order; late-bound IDispatch callers use these
        /// numbers rather than vtable slots, so renumbering breaks them even if the order is kept.
        /// The three strings go out as BSTRs that the marshaler allocates for the call and frees
        /// afterwards.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void RegisterApp([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][MarshalAs(UnmanagedType.BStr)] string appName, [In][MarshalAs(UnmanagedType.BStr)] string appPath, [In][MarshalAs(UnmanagedType.BStr)] string cmdLine);
        
        /// <summary>
        /// ComAliasName only records the type-library alias; it does not change marshaling, so
        /// appID is sent as a plain int.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void UnregisterApp([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
        
        /// <summary>
        /// An array return with no MarshalAs uses the COM-interface default, a SAFEARRAY, which the
        /// marshaler copies into a new managed int array.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int[] GetRegisteredApps();
        
        /// <summary>
        /// The returned BSTR is copied into a managed string and the native BSTR is released by the
        /// marshaler.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetAppNameFromID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
        
        /// <summary>
        /// Returns an integer tagged with the same IPODAPPID alias used for the appID parameters.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        int GetAPILockingApp();
        
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Login([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
        
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Logout([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
        
        /// <summary>
        /// The handle parameters here and below carry the HIPOD alias, the same alias FindFirstiPod
        /// and FindNextiPod put on their return values.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void EnableSync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void DisableSync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void BeginTransfer([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void EndTransfer([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void LockiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void UnlockiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: ComAliasName("iPodServiceInterop.IPODAPPID")]
        int GetiPodLockingApp([In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: ComAliasName("iPodServiceInterop.HIPOD")]
        int FindFirstiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
        
        /// <summary>
        /// Takes a HIPOD handle of the kind FindFirstiPod returns, alongside the caller's
        /// application ID.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: ComAliasName("iPodServiceInterop.HIPOD")]
        int FindNextiPod([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int pCuriPodHandle);
        
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Mount([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Unmount([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// Unlike its neighbours appID has no [In] attribute, but a by-value int is passed in only
        /// either way. The result is a raw int, not a bool.
        /// </summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int IsMounted([ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// Currency marshals a 64-bit integer scaled by 10,000, so a native value of 12345678
        /// arrives as 1234.5678m.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Currency)]
        decimal GetiPodFreeSpace([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// Uses the same Currency scaling as GetiPodFreeSpace.
        /// </summary>
        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Currency)]
        decimal GetDiskSize([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// The format integer is passed through unchanged; the managed side attaches no meaning to
        /// it.
        /// </summary>
        [DispId(22)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetiPodDriveLetter([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [In] int format);
        
        /// <summary>
        /// Takes only an application ID under the IPODAPPID alias, with no device handle.
        /// </summary>
        [DispId(23)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void LaunchUpdater([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int callerAppID);
        
        /// <summary>
        /// Yields two strings. One is the BSTR return value. The other is written by the native
        /// side into firmwareVersion, which the marshaler converts on return.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVersionInfo([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle, [Out][MarshalAs(UnmanagedType.BStr)] out string firmwareVersion);
        
        /// <summary>
        /// One of two methods with no parameters; the result is returned as a plain int.
        /// </summary>
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetAPIVersion();
        
        /// <summary>
        /// The native result is read as the EFormatState enum, so its integer value maps straight
        /// onto that enum's underlying values.
        /// </summary>
        [DispId(26)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: ComAliasName("iPodServiceInterop.EFormatState")]
        EFormatState IsFormatted([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(27)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVoiceNotesFolderName([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDeviceUniqueID([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// Keeps its own dispatch ID and vtable slot, apart from BeginTransfer at 10.
        /// </summary>
        [DispId(29)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void BeginTransferAsync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// Keeps its own dispatch ID and vtable slot, apart from EndTransfer at 11.
        /// </summary>
        [DispId(30)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void EndTransferAsync([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// The value arrives as an unsigned 16-bit integer, unlike the string form given through
        /// GetVersionInfo's out parameter.
        /// </summary>
        [DispId(31)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        ushort GetFirmwareVersion([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// The bytes arrive as signed values, so a native 0xFF reads as -1; cast each element to
        /// byte to recover the unsigned value.
        /// </summary>
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        sbyte[] GetCheckpointData([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In][ComAliasName("iPodServiceInterop.HIPOD")] int iPodHandle);
        
        /// <summary>
        /// EIPodClass passes by value as its underlying integer.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SetSupportedIPodClasses([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID, [In] EIPodClass supportedIPodClasses);
        
        /// <summary>
        /// Returns EIPodClass under appID, the same enum type that SetSupportedIPodClasses takes.
        /// </summary>
        [DispId(34)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        EIPodClass GetSupportedIPodClasses([In][ComAliasName("iPodServiceInterop.IPODAPPID")] int appID);
    }
}
