/*
 * Handler delegate matching OnAddTrackStatus: database handle, queue id, copy status, param and a
 * by-ref reserved object; returns int.
 */
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[ComVisible(false)]
	public delegate int _IiPodManagerEvents_OnAddTrackStatusEventHandler([In] [ComAliasName("iPodServiceInterop.HDB")] int HDB, [In] int queueID, [In] [ComAliasName("iPodServiceInterop.EFileCopyStatus")] int status, [In] int param, [MarshalAs(UnmanagedType.Struct)] [In] ref object pReserveVar);
}
