/*
 * Tests two things about the driver's interop types. First, the COM event provider named by
 * IUSB2IICcomEvents_Event's ComEventInterface attribute must pass sink calls to the handlers that
 * were added, stop delivering an event once its handler is removed, and unadvise every remaining
 * sink on Dispose. Second, the driver interface must declare its methods in rising DispId order.
 * The provider runs over a hand-made connection point, which records each advised sink by its
 * cookie and fires calls into all of them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices.ComTypes;
using USB2IIC;
using Xunit;

public class EventProviderTests
{
    // The driver's connection point, as the test makes it: it keeps the advised sinks.
    class ConnectionPoint : IConnectionPointContainer, IConnectionPoint
    {
        /// <summary>
        /// Keyed by the cookie that Advise hands out, so Unadvise and the count checks on Sinks can
        /// show which sinks the provider still holds.
        /// </summary>
        public readonly Dictionary<int, IUSB2IICcomEvents> Sinks = new Dictionary<int, IUSB2IICcomEvents>();
        int cookies;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            // The provider must ask for the event interface's own GUID; a request for any other
            // interface fails the test here.
            Assert.Equal(typeof(IUSB2IICcomEvents).GUID, riid);
            ppCP = this;
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            // Cookies start at 1 and rise with each Advise, so no two sinks share one.
            pdwCookie = ++cookies;
            Sinks.Add(pdwCookie, (IUSB2IICcomEvents)pUnkSink);
        }

        /// <summary>
        /// Removing a cookie that was never given out, or was already removed, fails the test.
        /// </summary>
        public void Unadvise(int dwCookie) => Assert.True(Sinks.Remove(dwCookie));

        /// <summary>
        /// ToList copies the sinks before firing, so a handler that advises or unadvises cannot
        /// change the dictionary during the loop.
        /// </summary>
        public void Fire(Action<IUSB2IICcomEvents> raise) => Sinks.Values.ToList().ForEach(raise);

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) => throw new NotSupportedException();
        public void GetConnectionInterface(out Guid pIID) => throw new NotSupportedException();
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) => throw new NotSupportedException();
        public void EnumConnections(out IEnumConnections ppEnum) => throw new NotSupportedException();
    }

    [Fact]
    public void Provider_HandsDriverEventsToTheirHandlers_UntilRemoved_AndUnadvisesAllOnDispose()
    {
        var point = new ConnectionPoint();
        // The provider type is looked up through the attribute and built with the connection point
        // as its only constructor argument.
        Type type = typeof(IUSB2IICcomEvents_Event).GetCustomAttribute<System.Runtime.InteropServices.ComEventInterfaceAttribute>().EventProvider;
        var provider = (IUSB2IICcomEvents_Event)Activator.CreateInstance(type, new object[] { point });
        var connected = new List<string>();
        var errors = new List<byte>();
        IUSB2IICcomEvents_BridgeConnectedEventHandler onConnected = (bridge, device) => connected.Add(bridge + "/" + device);
        provider.BridgeConnected += onConnected;
        provider.TransferError += code => errors.Add(code);

        point.Fire(sink => sink.BridgeConnected("B1", "D1"));
        point.Fire(sink => sink.TransferError(7));
        Assert.Equal(new[] { "B1/D1" }, connected);
        Assert.Equal(new byte[] { 7 }, errors);

        provider.BridgeConnected -= onConnected;
        // With the only BridgeConnected handler gone, one sink must remain, and the next lines
        // show it still carries TransferError: error 8 arrives while B2/D2 reaches no one.
        Assert.Single(point.Sinks);
        point.Fire(sink => sink.BridgeConnected("B2", "D2"));
        point.Fire(sink => sink.TransferError(8));
        Assert.Equal(new[] { "B1/D1" }, connected);
        Assert.Equal(new byte[] { 7, 8 }, errors);

        ((IDisposable)provider).Dispose();
        // Dispose must unadvise every sink that is still advised.
        Assert.Empty(point.Sinks);
    }

    [Fact]
    public void DriverInterface_StandsInDispIdOrder_ForItsVtableSlots()
    {
        // MetadataToken order is declaration order, which sets the vtable slots. A method without
        // a DispId attribute throws here and fails the test.
        var ids = typeof(IUSB2IICcom_Exe).GetMethods().OrderBy(m => m.MetadataToken)
            .Select(m => m.GetCustomAttribute<System.Runtime.InteropServices.DispIdAttribute>().Value).ToList();
        Assert.Equal(ids.OrderBy(id => id), ids);
    }
}
