/*
 * Two matching pairs of types connect COM event interfaces to .NET, one pair per event interface.
 * Each sink helper implements its event interface. Each event provider holds an object cast to
 * IConnectionPointContainer. The provider's constructor only stores that container. Init then asks
 * it for the connection point matching the event interface's GUID and starts an empty list of sink
 * helpers.
 */
namespace QTActiveXPlugin {
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class DQuickTimeBehaviorEvents_SinkHelper :
    DQuickTimeBehaviorEvents {
        public int m_dwCookie;
        internal DQuickTimeBehaviorEvents_SinkHelper() {
            // The cookie starts at zero; nothing here assigns another value.
            m_dwCookie = 0;
        }
    }

    internal sealed partial class DQuickTimeBehaviorEvents_EventProvider :
    DQuickTimeBehaviorEvents_Event, IDisposable {
        private IConnectionPointContainer
        m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint tmpConnectionPoint = null;
            Guid
            IID_DQuickTimeBehaviorEvents =
                typeof(DQuickTimeBehaviorEvents).GUID;
            // The lookup uses the GUID declared on the event interface type, so the container must
            // expose a connection point for exactly that interface ID.
            m_ConnectionPointContainer.FindConnectionPoint(ref
            IID_DQuickTimeBehaviorEvents, out tmpConnectionPoint);
            m_ConnectionPoint = tmpConnectionPoint;
            // Each Init call replaces the list, dropping any sink helpers held before.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public DQuickTimeBehaviorEvents_EventProvider(System.Object
                                                      container)
        {
            // The cast throws InvalidCastException if the argument lacks
            // IConnectionPointContainer, so a wrong object fails at construction, not in Init.
            m_ConnectionPointContainer =
                ((IConnectionPointContainer)(container));
        }

        public void Dispose() {
            // Finalize runs first, and SuppressFinalize then stops the garbage collector from
            // running it again.
            Finalize();
            GC.SuppressFinalize(this);
        }
    }

    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class DQTActiveXPluginEvents_SinkHelper :
    DQTActiveXPluginEvents {
        public int m_dwCookie;
        internal DQTActiveXPluginEvents_SinkHelper() {
            m_dwCookie = 0;
        }
    }

    internal sealed partial class DQTActiveXPluginEvents_EventProvider :
    DQTActiveXPluginEvents_Event, IDisposable {
        private IConnectionPointContainer
        m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint tmpConnectionPoint = null;
            Guid
            IID_DQTActiveXPluginEvents =
                typeof(DQTActiveXPluginEvents).GUID;
            // This works the same as the first provider's lookup, keyed on the plugin event
            // interface's GUID.
            m_ConnectionPointContainer.FindConnectionPoint(ref
            IID_DQTActiveXPluginEvents, out tmpConnectionPoint);
            m_ConnectionPoint = tmpConnectionPoint;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public DQTActiveXPluginEvents_EventProvider(System.Object
                                                    container) {
            m_ConnectionPointContainer =
                ((IConnectionPointContainer)(container));
        }

        public void Dispose() {
            // As in the first provider, suppression follows the explicit Finalize call.
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
