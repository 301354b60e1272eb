/*
 * Connects to a second COM event source in the same way: the constructor keeps the container, Init
 * looks up the connection point for its own interface id and starts an empty sink list, and
 * Dispose hands off to UnadviseAll.
 */
namespace iPodServiceInterop
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    internal sealed partial class _IiPodUpdaterEvents_EventProvider : _IiPodUpdaterEvents_Event, IDisposable
    {
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private UCOMIConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Creates the connection point and the helper list together, so both are set or both are
        /// null.
        /// </summary>
        private void Init()
        {
            UCOMIConnectionPoint ppCP = null;
            Guid riid = new Guid(new byte[] { 
                0x4c, 0xad, 0x1a, 0x7a, 0x17, 0xa4, 0x9c, 0x43, 0x93, 0x18, 0xd6, 0xbd, 0xc6, 0x3f, 0xa4, 0x6a
             });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        public _IiPodUpdaterEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (UCOMIConnectionPointContainer) container;
        }

        public void Dispose()
        {
            this.UnadviseAll();
            GC.SuppressFinalize(this);
        }
    }
}
