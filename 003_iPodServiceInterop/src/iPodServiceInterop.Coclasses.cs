/*
 * Declares the COM coclass interfaces that tie ItunesDevices, ItunesService and iPodManager to
 * their class types, plus four memberless interfaces, and gives the two event providers
 * finalizers. Each finalizer calls UnadviseAll, which locks the provider and unadvises the cookie
 * of each sink helper from the connection point. It then releases the connection point and nulls
 * it together with the helper list, so any later call stops at the null check.
 */
using System;
using System.Runtime.InteropServices;

namespace iPodServiceInterop
{
    /// <summary>
    /// With CoClass on a ComImport interface, C# turns new ItunesDevices() into creation of
    /// ItunesDevicesClass.
    /// </summary>
    [ComImport, Guid("BE2617AA-4914-45C0-925B-1F3F1DF8007D"), CoClass(typeof(ItunesDevicesClass))]
    public interface ItunesDevices : IItunesDevices { }

    [ComImport, Guid("06D8E935-BF1A-4BB8-99C7-11A2D0ABD238"), CoClass(typeof(ItunesServiceClass))]
    public interface ItunesService : IItunesService { }

    [ComImport, Guid("31E3FBAF-C200-4776-9DBF-45226765CF4D"), CoClass(typeof(iPodManagerClass))]
    public interface iPodManager : IiPodManager { }

    public interface ItunesDevicePrefs { }

    public interface _IiPodManagerEvents_Event { }

    public interface _IiPodUpdaterEvents_Event { }

    public interface _IiPodUpdaterEvents { }

    internal sealed partial class _IiPodManagerEvents_EventProvider
    {
        ~_IiPodManagerEvents_EventProvider()
        {
            // A finalizer must not throw: a service that has gone away fails the Unadvise.
            try { this.UnadviseAll(); } catch (Exception) { }
        }

        private void UnadviseAll()
        {
            lock (this)
            {
                // A second call, after an earlier one has cleared the connection point, returns
                // here.
                if (this.m_ConnectionPoint == null)
                    return;
                foreach (_IiPodManagerEvents_SinkHelper helper in this.m_aEventSinkHelpers)
                    this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // After the release, the wrapper must not be used again, so the field is nulled
                // right away.
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
            }
        }
    }

    internal sealed partial class _IiPodUpdaterEvents_EventProvider
    {
        ~_IiPodUpdaterEvents_EventProvider()
        {
            // A finalizer must not throw: a service that has gone away fails the Unadvise.
            try { this.UnadviseAll(); } catch (Exception) { }
        }

        /// <summary>
        /// Same steps as the manager events provider, over the updater sink helpers.
        /// </summary>
        private void UnadviseAll()
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    return;
                foreach (_IiPodUpdaterEvents_SinkHelper helper in this.m_aEventSinkHelpers)
                    this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
            }
        }
    }
}
