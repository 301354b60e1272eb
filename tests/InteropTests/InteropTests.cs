/*
 * Checks that a manager events provider built with a null argument accepts removal of a handler
 * for each of its five events when none was added, and can then be disposed.
 */
using iPodServiceInterop;
using Xunit;

public class InteropTests
{
    [Fact]
    public void RemovingAHandlerWithNoSubscriberDoesNothing()
    {
        // No container is asked until a handler is added.
        var events = new _IiPodManagerEvents_EventProvider(null);
        events.remove_Identify(() => 0);
        events.remove_OnLockStatusChanged((status, ipod) => { });
        events.remove_OniPodStatusChanged((ipod, status, app) => { });
        events.remove_OnDBChanged((db, app, notification, data) => { });
        // The ref parameter needs explicitly typed parameters, given here through an anonymous
        // method.
        events.remove_OnAddTrackStatus(delegate (int db, int queue, int status, int param, ref object reserved) { return 0; });
        events.Dispose();
    }
}
