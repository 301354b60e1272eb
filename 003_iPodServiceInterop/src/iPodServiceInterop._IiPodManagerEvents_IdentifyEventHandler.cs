/*
 * Delegate type for handlers of the argumentless Identify event, returning int.
 */
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
	[ComVisible(false)]
	public delegate int _IiPodManagerEvents_IdentifyEventHandler();
}
