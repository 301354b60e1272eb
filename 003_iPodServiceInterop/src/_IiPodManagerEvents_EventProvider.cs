/*
 * Bridges a COM event source to .NET delegates. The constructor keeps the COM object as a
 * connection point container. The first handler added for any of the five events looks up the
 * connection point and creates the sink list. Each add call advises a fresh sink helper that
 * carries one delegate and its cookie, and each remove call unadvises the first matching helper.
 * When the last helper goes, the connection point is released and both fields return to null, so a
 * later add starts over through Init. Every add and remove call locks on the instance.
 */
namespace iPodServiceInterop
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    internal sealed partial class _IiPodManagerEvents_EventProvider : _IiPodManagerEvents_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor, and the only object Init uses to look up the connection
        /// point.
        /// </summary>
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per added handler, in the order added. Init creates it together
        /// with m_ConnectionPoint, and it is set back to null when the last helper is removed.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not connected: every add method checks it to decide whether Init must run
        /// first.
        /// </summary>
        private UCOMIConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point for the interface id built below and starts an empty
        /// helper list; it is reached only from the add methods, under the instance lock, while
        /// m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            UCOMIConnectionPoint ppCP = null;
            // These bytes are read in Guid's byte-array layout and must name the event interface
            // that the container exposes.
            Guid riid = new Guid(new byte[] { 
                0x72, 0xb9, 0x56, 0x4d, 0x59, 0x82, 0x33, 0x48, 0x9a, 0xb2, 0x54, 0x39, 0x62, 0xf5, 0xcf, 0x5b
             });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Each call advises a new sink helper, even for a delegate already added, so adding the
        /// same handler twice yields two helpers with two cookies and needs two removes.
        /// </summary>
        public void add_Identify(_IiPodManagerEvents_IdentifyEventHandler value)
        {
            // Locking on the instance keeps Init, Advise and the list update from interleaving
            // with another add or remove on this provider.
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IiPodManagerEvents_SinkHelper helper = new _IiPodManagerEvents_SinkHelper();
                int pdwCookie = 0;
                // Advise runs before the helper joins the list, so if it throws, nothing is
                // recorded and the list is unchanged.
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                // The remove methods later pass this cookie to Unadvise to detach exactly this
                // helper.
                helper.m_dwCookie = pdwCookie;
                // The helper is tied to the Identify event through this field alone, which is what
                // remove_Identify matches on.
                helper.m_IdentifyDelegate = value;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Scans from the front and stops at the first helper whose Identify delegate equals value
        /// by delegate equality (same method and target); a value never added matches nothing, and
        /// the call does nothing.
        /// </summary>
        public void remove_Identify(_IiPodManagerEvents_IdentifyEventHandler value)
        {
            lock (this)
            {
                // The count is read before RemoveAt shrinks the list. It stays valid because the
                // loop breaks right after a removal. With no list (no subscribers) it is 0.
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    _IiPodManagerEvents_SinkHelper helper = (_IiPodManagerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_IdentifyDelegate != null) && helper.m_IdentifyDelegate.Equals(value))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // count was taken before the removal, so 1 means the list is now empty;
                        // with two helpers, the first removal sees 2 and keeps the connection, and
                        // the next sees 1 and tears it down.
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // Nulling both fields returns the provider to its starting state, so
                            // the next add of any event calls Init again.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_Identify, except that the new helper carries the lock status handler.
        /// </summary>
        public void add_OnLockStatusChanged(_IiPodManagerEvents_OnLockStatusChangedEventHandler value)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IiPodManagerEvents_SinkHelper helper = new _IiPodManagerEvents_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnLockStatusChangedDelegate = value;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Same scan as remove_Identify; helpers with no lock status delegate are skipped, so only
        /// a handler added through add_OnLockStatusChanged can match.
        /// </summary>
        public void remove_OnLockStatusChanged(_IiPodManagerEvents_OnLockStatusChangedEventHandler value)
        {
            lock (this)
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    _IiPodManagerEvents_SinkHelper helper = (_IiPodManagerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_OnLockStatusChangedDelegate != null) && helper.m_OnLockStatusChangedDelegate.Equals(value))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // The teardown is shared by all five events: the last helper removed,
                        // whatever its event, releases the connection point.
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_Identify, with the helper carrying the device status handler.
        /// </summary>
        public void add_OniPodStatusChanged(_IiPodManagerEvents_OniPodStatusChangedEventHandler value)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IiPodManagerEvents_SinkHelper helper = new _IiPodManagerEvents_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OniPodStatusChangedDelegate = value;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Matches only helpers that hold a device status delegate equal to value.
        /// </summary>
        public void remove_OniPodStatusChanged(_IiPodManagerEvents_OniPodStatusChangedEventHandler value)
        {
            lock (this)
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    _IiPodManagerEvents_SinkHelper helper = (_IiPodManagerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_OniPodStatusChangedDelegate != null) && helper.m_OniPodStatusChangedDelegate.Equals(value))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_Identify, with the helper carrying the database change handler.
        /// </summary>
        public void add_OnDBChanged(_IiPodManagerEvents_OnDBChangedEventHandler value)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IiPodManagerEvents_SinkHelper helper = new _IiPodManagerEvents_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnDBChangedDelegate = value;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Matches only helpers that hold a database change delegate equal to value.
        /// </summary>
        public void remove_OnDBChanged(_IiPodManagerEvents_OnDBChangedEventHandler value)
        {
            lock (this)
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    _IiPodManagerEvents_SinkHelper helper = (_IiPodManagerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_OnDBChangedDelegate != null) && helper.m_OnDBChangedDelegate.Equals(value))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_Identify, with the helper carrying the add-track status handler.
        /// </summary>
        public void add_OnAddTrackStatus(_IiPodManagerEvents_OnAddTrackStatusEventHandler value)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IiPodManagerEvents_SinkHelper helper = new _IiPodManagerEvents_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnAddTrackStatusDelegate = value;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Matches only helpers that hold an add-track status delegate equal to value, and tears
        /// down the connection if that was the last helper of any event.
        /// </summary>
        public void remove_OnAddTrackStatus(_IiPodManagerEvents_OnAddTrackStatusEventHandler value)
        {
            lock (this)
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    _IiPodManagerEvents_SinkHelper helper = (_IiPodManagerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_OnAddTrackStatusDelegate != null) && helper.m_OnAddTrackStatusDelegate.Equals(value))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException when container does not implement
        /// UCOMIConnectionPointContainer; nothing is connected until the first add.
        /// </summary>
        public _IiPodManagerEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (UCOMIConnectionPointContainer) container;
        }

        /// <summary>
        /// Calls UnadviseAll first, then GC.SuppressFinalize, so the runtime does not run
        /// finalization for this object.
        /// </summary>
        public void Dispose()
        {
            this.UnadviseAll();
            GC.SuppressFinalize(this);
        }
    }
}
