/*
 * Declares a COM class whose extern methods the runtime forwards to the native service object.
 * Login takes an app id, name and callback, and returns a cookie through pdwCookie.
 * GetItunesDevices and Logout then take that cookie as dwClientCookie, and RegisterHelper and
 * UnregisterHelper attach and detach a helper object.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	/// <summary>
	/// ComImport with this Guid makes new ItunesServiceClass() create the registered COM object
	/// instead of running a managed constructor.
	/// </summary>
	[Guid("063D34A4-BF84-4B8D-B699-E8CA06504DDE")]
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class ItunesServiceClass : IItunesService, ItunesService
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Login([In] int lAppID, [MarshalAs(UnmanagedType.BStr)][In] string bstrAppName, [MarshalAs(UnmanagedType.Interface)][In] IItunesServiceCallback pCallbackIntf, out uint pdwCookie);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Logout([In] uint dwClientCookie);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(3)]
		public virtual extern void GetItunesDevices(uint dwClientCookie, [MarshalAs(UnmanagedType.Interface)][Out] out ItunesDevices ppDevicesIntf);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(4)]
		public virtual extern void RegisterHelper([MarshalAs(UnmanagedType.Interface)][In] IItunesHelper pHelper);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(5)]
		public virtual extern void UnregisterHelper();
	}
}
