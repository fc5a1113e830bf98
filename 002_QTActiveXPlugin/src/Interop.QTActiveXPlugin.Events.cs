// The providers' Finalize is a plain method that Dispose calls by name (CS0245 forbids calling a destructor).
#pragma warning disable 0465
namespace QTActiveXPlugin {
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM dispatch source interface whose GUID is the interface ID that the provider passes to
    /// FindConnectionPoint when it looks up its connection point.
    /// </summary>
    [ComImport]
    [Guid("4DC87542-65F2-4D8C-BC50-1765CFB619CB")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface DQuickTimeBehaviorEvents {
    }

    /// <summary>
    /// ComEventInterface links the source interface to the provider class that the runtime creates
    /// when a .NET handler subscribes.
    /// </summary>
    [ComVisible(false)]
    [ComEventInterface(typeof(DQuickTimeBehaviorEvents), typeof(DQuickTimeBehaviorEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface DQuickTimeBehaviorEvents_Event {
    }

    internal sealed partial class DQuickTimeBehaviorEvents_EventProvider {
        // Before Init the list is null and there is nothing to unadvise.
        private void Finalize() {
            if (m_aEventSinkHelpers == null) return;
            // Each sink helper holds the cookie from its Advise call, and Unadvise with that
            // cookie detaches that sink. The cookies are released in list order.
            foreach (DQuickTimeBehaviorEvents_SinkHelper helper in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
        }
    }

    /// <summary>
    /// Second source interface. Its GUID is the interface ID that the second provider looks up.
    /// </summary>
    [ComImport]
    [Guid("02BF25D4-8C17-4B23-BC80-D3488ABDDC6B")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface DQTActiveXPluginEvents {
    }

    [ComVisible(false)]
    [ComEventInterface(typeof(DQTActiveXPluginEvents), typeof(DQTActiveXPluginEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface DQTActiveXPluginEvents_Event {
    }

    internal sealed partial class DQTActiveXPluginEvents_EventProvider {
        /// <summary>
        /// Works the same way as the first provider's Finalize, but over this interface's sink
        /// helpers.
        /// </summary>
        private void Finalize() {
            // Before Init there is no list and no connection point, so there is nothing to
            // release.
            if (m_aEventSinkHelpers == null) return;
            foreach (DQTActiveXPluginEvents_SinkHelper helper in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
        }
    }
}
