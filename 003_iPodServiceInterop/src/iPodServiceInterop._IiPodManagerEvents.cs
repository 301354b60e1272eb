/*
 * Dispatch-only event interface the native manager calls back through IDispatch, routing each call
 * by its DispId. Handles, app ids and enum codes arrive as plain ints, with ComAliasName recording
 * the type-library name, and PreserveSig keeps results as direct return values instead of HRESULTs
 * checked for exceptions.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("4D56B972-8259-4833-9AB2-543962F5CF5B")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _IiPodManagerEvents
	{
		/// <summary>
		/// The reserved argument is marshaled as a VARIANT passed by reference, so the handler
		/// receives it as a boxed object it may replace.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1)]
		[PreserveSig]
		int OnAddTrackStatus([In] [ComAliasName("iPodServiceInterop.HDB")] int HDB, [In] int queueID, [In] [ComAliasName("iPodServiceInterop.EFileCopyStatus")] int status, [In] int param, [MarshalAs(UnmanagedType.Struct)][In] ref object pReserveVar);

		[DispId(2)]
		[PreserveSig]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void OnDBChanged([In] [ComAliasName("iPodServiceInterop.HDB")] int HDB, [In] [ComAliasName("iPodServiceInterop.IPODAPPID")] int changingApp, [In] [ComAliasName("iPodServiceInterop.EDBNotification")] int notification, [In] int handleToModifiedData);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[PreserveSig]
		void OniPodStatusChanged([In] [ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD, [In] [ComAliasName("iPodServiceInterop.EDeviceStatus")] int status, [In] [ComAliasName("iPodServiceInterop.IPODAPPID")] int homeAppID);

		[PreserveSig]
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void OnLockStatusChanged([In] [ComAliasName("iPodServiceInterop.EUnlockNotification")] int status, [In] [ComAliasName("iPodServiceInterop.HIPOD")] int HIPOD);

		/// <summary>
		/// Takes no arguments and hands its int result straight back to the caller.
		/// </summary>
		[PreserveSig]
		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int Identify();
	}
}
