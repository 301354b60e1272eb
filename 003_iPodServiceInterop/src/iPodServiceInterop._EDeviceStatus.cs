/*
 * Integer enums for the type library's device-status and disk-format codes; both status enums list
 * the same names in the same order, so matching members share values, Unknown 0 through
 * MountFailed 5.
 */
namespace iPodServiceInterop
{
	public enum _EDeviceStatus
	{
		kDeviceStatusUnknown,
		kDeviceStatusConnected,
		kDeviceStatusMounted,
		kDeviceStatusUnmounted,
		kDeviceStatusDisconnected,
		kDeviceStatusMountFailed
	}

	public enum __MIDL___MIDL_itf_iPodService_0000_0001
	{
		kFormatUnknown,
		kFormatFat32,
		kFormatMac,
		kFormatFat32NoFirmware,
		kFormatMacNoFirmware
	}

	public enum __MIDL___MIDL_itf_iPodService_0000_0002
	{
		kDeviceStatusUnknown,
		kDeviceStatusConnected,
		kDeviceStatusMounted,
		kDeviceStatusUnmounted,
		kDeviceStatusDisconnected,
		kDeviceStatusMountFailed
	}
}
