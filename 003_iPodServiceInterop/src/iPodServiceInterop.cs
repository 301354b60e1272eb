/*
 * Declares COM interop types for a native device service: integer enums for device classes, device
 * states, drive formats and update modes; four dual interfaces for enumerating devices by integer
 * handle, registering a helper, logging in and receiving callbacks; and two sink classes that
 * relay event calls to delegates. Login hands out a uint cookie, and Logout and GetItunesDevices
 * each take a uint cookie. Device calls on IItunesDevices take the int handle produced by
 * FindFirstDevice or FindNextDevice. The sink classes hold no state beyond a cookie field and
 * their delegate fields.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

namespace iPodServiceInterop {

    /// <summary>
    /// V1, V2 and V3 use the separate bits 1, 2 and 4, so they can be combined with OR, for example
    /// V1 | V3 gives 5. ALL is 65535, which sets every one of the low 16 bits and so contains each
    /// class.
    /// </summary>
    public enum EIPodClass {

        kIPodClassNone = 0,

        kIPodClassV1 = 1,

        kIPodClassV2 = 2,

        kIPodClassV3 = 4,

        kIPodClassALL = 65535,
    }

    /// <summary>
    /// The values are not consecutive, because 2 and 3 have no member, so casting an arbitrary int
    /// here can yield an unnamed value.
    /// </summary>
    public enum EiPodState {

        kUnknowniPod = 0,

        kNewiPod = 1,

        kConfigured = 4,
    }

    /// <summary>
    /// Uses the same bit layout as EIPodClass with only two classes, and ALL at 65535 again covers
    /// both bits.
    /// </summary>
    public enum EItunesDeviceClass {

        kItunesClassNone = 0,

        kItunesClassV1 = 1,

        kItunesClassV2 = 2,

        kItunesClassALL = 65535,
    }

    /// <summary>
    /// Each format has a plain and a NoFirmware variant: 1 and 3 for Fat32, and 2 and 4 for Mac.
    /// </summary>
    public enum EFormatState {

        kFormatUnknown = 0,

        kFormatFat32 = 1,

        kFormatMac = 2,

        kFormatFat32NoFirmware = 3,

        kFormatMacNoFirmware = 4,
    }

    public enum EAutomaticUpdateMode {

        kUpdateUnknown = 0,

        kUpdateAll = 1,

        kUpdateSelectedPlaylists = 2,
    }

    /// <summary>
    /// With ComImport, the order of the method declarations fixes the vtable slots that early-bound
    /// calls use, so reordering or inserting members breaks those calls. The DispIds serve
    /// late-bound IDispatch calls, since the interface is marked dual.
    /// </summary>
    [ComImport()]
    [Guid("BE2617AA-4914-45C0-925B-1F3F1DF8007D")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IItunesDevices {
        /// <summary>
        /// A void method without PreserveSig returns an HRESULT natively, and the runtime throws a
        /// failing HRESULT as an exception rather than returning it.
        /// </summary>
        [DispId(1)]
        void FindFirstDevice([Out()] out int pDevHandle);

        [DispId(2)]
        void FindNextDevice([Out()] out int pDevHandle);

        [DispId(3)]
        void RetainDevice([In()] int hDevice);

        [DispId(4)]
        void ReleaseDevice([In()] int hDevice);

        [DispId(5)]
        void RetainDeviceAsync([In()] int hDevice);

        [DispId(6)]
        void ReleaseDeviceAsync([In()] int hDevice);

        [DispId(7)]
        void GetDeviceClass([In()] int hDevice, [Out()] out EItunesDeviceClass pDevClass);

        [DispId(8)]
        void GetSerialNumber([In()] int hDevice, [Out(), MarshalAs(UnmanagedType.BStr)] out string pBstrSerial);

        [DispId(9)]
        void GetFirmwareVersion([In()] int hDevice, [Out()] out ushort pwVersion);

        /// <summary>
        /// The managed return value is the native method's final out parameter, and ComAliasName
        /// only records the type-library name of that type.
        /// </summary>
        [DispId(10)]
        [return: ComAliasName("iPodServiceInterop.EFormatState")]
        EFormatState GetDriveFormat([In()] int hDevice);

        [DispId(11)]
        void GetDriveLetter([In()] int hDevice, [Out(), MarshalAs(UnmanagedType.BStr)] out string pBstrDrive);

        [DispId(12)]
        bool GetAutoPlayDisableForDriveLetter([In(), MarshalAs(UnmanagedType.BStr)] string bstrDrive);

        [DispId(13)]
        void GetPreferences([In()] int hDevice, [Out(), MarshalAs(UnmanagedType.Interface)] out ItunesDevicePrefs ppDevPrefs);

        [DispId(14)]
        void GetCheckpointData([In()] int hDevice, [Out()] out sbyte[] ppCheckpointData);

        [DispId(15)]
        void Mount([In()] int hDevice);

        [DispId(16)]
        void Unmount([In()] int hDevice);

        [DispId(17)]
        void MountAsync([In()] int hDevice);

        [DispId(18)]
        void UnmountAsync([In()] int hDevice);

        [DispId(19)]
        bool IsMounted([In()] int hDevice);

        [DispId(20)]
        int GetHWVersion([In()] int hDevice);

        [DispId(21)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSysVersion([In()] int hDevice);

        [DispId(22)]
        void LockAPI([In()] int hDevice);

        [DispId(23)]
        void UnlockAPI([In()] int hDevice);
    }

    [ComImport()]
    [Guid("0F6FFB0D-DDD3-407A-8349-7EC794720C60")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IItunesHelper {
        [DispId(1)]
        void InformDeviceNeedReformat([In()] int hDevice, [In()] EItunesDeviceClass devClass, [In(), MarshalAs(UnmanagedType.BStr)] string bstrUpdaterPath);

        [DispId(2)]
        void RequestExtendedFunction([In(), MarshalAs(UnmanagedType.BStr)] string bstrExtendedFunction);
    }

    [ComImport()]
    [Guid("06D8E935-BF1A-4BB8-99C7-11A2D0ABD238")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IItunesService {
        [DispId(1)]
        void Login([In()] int lAppID, [In(), MarshalAs(UnmanagedType.BStr)] string bstrAppName, [In(), MarshalAs(UnmanagedType.Interface)] IItunesServiceCallback pCallbackIntf, [Out()] out uint pdwCookie);

        [DispId(2)]
        void Logout([In()] uint dwClientCookie);

        [DispId(3)]
        void GetItunesDevices(uint dwClientCookie, [Out(), MarshalAs(UnmanagedType.Interface)] out ItunesDevices ppDevicesIntf);

        [DispId(4)]
        void RegisterHelper([In(), MarshalAs(UnmanagedType.Interface)] IItunesHelper pHelper);

        [DispId(5)]
        void UnregisterHelper();
    }

    [ComImport()]
    [Guid("C337768E-D57C-4FC3-BED8-08FA9E892C6B")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IItunesServiceCallback {
        /// <summary>
        /// These DispIds are large consecutive numbers rather than 1 and 2, and they must match the
        /// native type library for late-bound calls to reach these methods.
        /// </summary>
        [DispId(1610743808)]
        void OnDeviceStateChanged([In()] int hDevice, [In()] EItunesDeviceClass devClass, [In(), ComAliasName("iPodServiceInterop._EDeviceStatus")] _EDeviceStatus lNewState);

        [DispId(1610743809)]
        void OnRequestClientCookie([Out()] out uint pdwCookie);
    }

    /// <summary>
    /// ClassInterfaceType.None generates no class interface, so COM sees only the implemented event
    /// interface. The cookie field starts at 0.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IiPodUpdaterEvents_SinkHelper : _IiPodUpdaterEvents {
        public int m_dwCookie;

        internal _IiPodUpdaterEvents_SinkHelper() {
            this.m_dwCookie = 0;
        }
    }

    /// <summary>
    /// Each event method forwards to its public delegate field. The fields start null, so an event
    /// with no handler assigned is ignored, and the methods that return a value return 0.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IiPodManagerEvents_SinkHelper : _IiPodManagerEvents {
        public int m_dwCookie;

        public _IiPodManagerEvents_IdentifyEventHandler m_IdentifyDelegate;

        public _IiPodManagerEvents_OnLockStatusChangedEventHandler m_OnLockStatusChangedDelegate;

        public _IiPodManagerEvents_OniPodStatusChangedEventHandler m_OniPodStatusChangedDelegate;

        public _IiPodManagerEvents_OnDBChangedEventHandler m_OnDBChangedDelegate;

        public _IiPodManagerEvents_OnAddTrackStatusEventHandler m_OnAddTrackStatusDelegate;

        internal _IiPodManagerEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_IdentifyDelegate = null;
            this.m_OnLockStatusChangedDelegate = null;
            this.m_OniPodStatusChangedDelegate = null;
            this.m_OnDBChangedDelegate = null;
            this.m_OnAddTrackStatusDelegate = null;
        }

        /// <summary>
        /// Returns 0 when no handler is set, which is the same default that OnAddTrackStatus uses.
        /// </summary>
        public int Identify() {
            if ((this.m_IdentifyDelegate != null)) {
                return this.m_IdentifyDelegate();
            }
            return 0;
        }

        public void OnLockStatusChanged(int status, int HIPOD) {
            if ((this.m_OnLockStatusChangedDelegate != null)) {
                this.m_OnLockStatusChangedDelegate(status, HIPOD);
            }
        }

        /// <summary>
        /// The arguments are passed through in the same order the handler declares them, with no
        /// check or conversion.
        /// </summary>
        public void OniPodStatusChanged(int HIPOD, int status, int homeAppID) {
            if ((this.m_OniPodStatusChangedDelegate != null)) {
                this.m_OniPodStatusChangedDelegate(HIPOD, status, homeAppID);
            }
        }

        public void OnDBChanged(int HDB, int changingApp, int notification, int handleToModifiedData) {
            if ((this.m_OnDBChangedDelegate != null)) {
                this.m_OnDBChangedDelegate(HDB, changingApp, notification, handleToModifiedData);
            }
        }

        /// <summary>
        /// The handler may replace pReserveVar, and the ref passes that value back to the caller.
        /// </summary>
        public int OnAddTrackStatus(int HDB, int queueID, int status, int param, ref object pReserveVar) {
            if ((this.m_OnAddTrackStatusDelegate != null)) {
                return this.m_OnAddTrackStatusDelegate(HDB, queueID, status, param, ref pReserveVar);
            }
            return 0;
        }
    }
}
