/*
 * Handler delegate matching OnDBChanged: database handle, changing app id, notification code and
 * modified-data handle, all as ints.
 */
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[ComVisible(false)]
	public delegate void _IiPodManagerEvents_OnDBChangedEventHandler([In] [ComAliasName("iPodServiceInterop.HDB")] int HDB, [In] [ComAliasName("iPodServiceInterop.IPODAPPID")] int changingApp, [In] [ComAliasName("iPodServiceInterop.EDBNotification")] int notification, [In] int handleToModifiedData);
}
