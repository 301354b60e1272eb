/*
 * Handler delegate matching OnLockStatusChanged; the unlock status comes before the device handle.
 */
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[ComVisible(false)]
	public delegate void _IiPodManagerEvents_OnLockStatusChangedEventHandler([In] [ComAliasName("iPodServiceInterop.EUnlockNotification")] int status, [In] [ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD);
}
