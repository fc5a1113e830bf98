/*
 * These tests drive both event providers through reflection against a fake connection point
 * container and a fake point. The container records which interface ID was requested, and it
 * throws a COMException when it holds no point. The point records every cookie passed to Unadvise,
 * and its other members throw. Each theory runs once per provider row, and it covers construction,
 * the lookup in Init, and the release of cookies on Dispose.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using QTActiveXPlugin;
using Xunit;

public class EventProviderTests {
    // The connection point and its container that the providers are handed; the container holds one point or none.
    class Point : IConnectionPoint {
        /// <summary>
        /// This list keeps cookies in call order, so the tests can check both the order and any
        /// duplicates.
        /// </summary>
        public readonly ArrayList Unadvised = new ArrayList();
        public void Unadvise(int dwCookie) { Unadvised.Add(dwCookie); }
        /// <summary>
        /// These members throw, so any unexpected call from a provider makes the test fail.
        /// </summary>
        public void Advise(object pUnkSink, out int pdwCookie) { throw new NotSupportedException(); }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotSupportedException(); }
        public void GetConnectionInterface(out Guid pIID) { throw new NotSupportedException(); }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { throw new NotSupportedException(); }
    }

    class Container : IConnectionPointContainer {
        public Point Point;
        public Guid Asked;
        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) {
            Asked = riid;
            // When the container holds no point, it throws, which simulates a container that lacks
            // the requested interface.
            if (Point == null) throw new COMException("no such connection point", unchecked((int)0x80040200));
            ppCP = Point;
        }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// Each row pairs a provider with its sink helper type and the GUID string of its source
    /// interface.
    /// </summary>
    public static TheoryData<Type, Type, string> Providers = new TheoryData<Type, Type, string> {
        { typeof(DQuickTimeBehaviorEvents_EventProvider), typeof(DQuickTimeBehaviorEvents_SinkHelper), "4DC87542-65F2-4D8C-BC50-1765CFB619CB" },
        { typeof(DQTActiveXPluginEvents_EventProvider), typeof(DQTActiveXPluginEvents_SinkHelper), "02BF25D4-8C17-4B23-BC80-D3488ABDDC6B" },
    };

    static void Init(object provider) {
        // Init is non-public, so the test calls it by reflection, and any exception it throws
        // arrives wrapped in TargetInvocationException.
        provider.GetType().GetMethod("Init", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(provider, null);
    }

    [Theory, MemberData(nameof(Providers))]
    public void ObjectThatIsNoContainerIsRefused(Type provider, Type helper, string iid) {
        // The constructor rejects an object that is not a connection point container. Activator
        // wraps that InvalidCastException.
        var refused = Assert.Throws<TargetInvocationException>(() => Activator.CreateInstance(provider, new object()));
        Assert.IsType<InvalidCastException>(refused.InnerException);
    }

    [Theory, MemberData(nameof(Providers))]
    public void DisposesCleanlyBeforeInit(Type provider, Type helper, string iid) {
        ((IDisposable)Activator.CreateInstance(provider, new Container())).Dispose();
    }

    [Theory, MemberData(nameof(Providers))]
    public void InitAsksForItsInterfaceAndFailsWithoutThatPoint(Type provider, Type helper, string iid) {
        var container = new Container();
        var failed = Assert.Throws<TargetInvocationException>(() => Init(Activator.CreateInstance(provider, container)));
        Assert.IsType<COMException>(failed.InnerException);
        Assert.Equal(new Guid(iid), container.Asked);
    }

    [Theory, MemberData(nameof(Providers))]
    public void DisposeUnadvisesEachSinkHelperByItsCookie(Type provider, Type helper, string iid) {
        var container = new Container { Point = new Point() };
        var events = Activator.CreateInstance(provider, container);
        Init(events);
        var helpers = (ArrayList)provider.GetField("m_aEventSinkHelpers", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(events);
        foreach (var cookie in new[] { 7, 9 }) {
            // The true argument allows a non-public constructor. Cookies 7 and 9 are set directly,
            // without calling Advise.
            var sink = Activator.CreateInstance(helper, true);
            helper.GetField("m_dwCookie").SetValue(sink, cookie);
            helpers.Add(sink);
        }
        ((IDisposable)events).Dispose();
        // The cookies must be unadvised in the order they were added: 7, then 9.
        Assert.Equal(new object[] { 7, 9 }, container.Point.Unadvised.ToArray());
    }
}
