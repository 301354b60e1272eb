/*
 * Handler delegate matching OniPodStatusChanged: device handle, status code and home app id, each
 * passed as an int.
 */
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[ComVisible(false)]
	public delegate void _IiPodManagerEvents_OniPodStatusChangedEventHandler([In] [ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD, [In] [ComAliasName("iPodServiceInterop.EDeviceStatus")] int status, [In] [ComAliasName("iPodServiceInterop.IPODAPPID")] int homeAppID);
}
