/*
 * Connects managed handlers to a COM object's outgoing dispatch events. The provider keeps the
 * object's connection point container and looks up the connection point for the event interface
 * when the first handler is added. For each handler added it creates a separate sink object,
 * advises it to that point, and keeps it with its cookie in a list. When the COM object raises an
 * event it calls the matching method on every advised sink, and each sink forwards the call to its
 * one stored delegate if that is set. Removing the last handler releases the connection point, so
 * the next add looks it up again.
 */
namespace USB2IIC
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM calls into this sink through the dispatch interface it implements. Each instance serves
    /// exactly one handler of one event.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class IUSB2IICcomEvents_SinkHelper : IUSB2IICcomEvents
    {
        /// <summary>
        /// The provider sets only one of these four delegates per instance; the other three stay
        /// null, so this sink ignores the other three events.
        /// </summary>
        public IUSB2IICcomEvents_BridgeConnectedEventHandler m_BridgeConnectedDelegate;
        public IUSB2IICcomEvents_BridgeDisconnectedEventHandler m_BridgeDisconnectedDelegate;
        public IUSB2IICcomEvents_TransferFinishedEventHandler m_TransferFinishedDelegate;
        public IUSB2IICcomEvents_TransferErrorEventHandler m_TransferErrorDelegate;
        /// <summary>
        /// Cookie returned by Advise, kept so the provider can later Unadvise exactly this sink.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Forwards both IDs unchanged; when no delegate for this event is set, the call is
        /// silently dropped.
        /// </summary>
        public void BridgeConnected(string BridgeID, string DeviceID)
        {
            if (null != this.m_BridgeConnectedDelegate)
            {
                this.m_BridgeConnectedDelegate(BridgeID, DeviceID);
            }
        }

        public void BridgeDisconnected(string BridgeID)
        {
            if (null != this.m_BridgeDisconnectedDelegate)
            {
                this.m_BridgeDisconnectedDelegate(BridgeID);
            }
        }

        public void TransferFinished(object OutData)
        {
            if (null != this.m_TransferFinishedDelegate)
            {
                this.m_TransferFinishedDelegate(OutData);
            }
        }

        public void TransferError(byte ErrorCode)
        {
            if (null != this.m_TransferErrorDelegate)
            {
                this.m_TransferErrorDelegate(ErrorCode);
            }
        }

        /// <summary>
        /// Internal so only the provider creates sinks. The cookie stays 0 until the provider
        /// stores the value from Advise.
        /// </summary>
        internal IUSB2IICcomEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_BridgeConnectedDelegate = null;
            this.m_BridgeDisconnectedDelegate = null;
            this.m_TransferFinishedDelegate = null;
            this.m_TransferErrorDelegate = null;
        }
    }

    internal sealed partial class IUSB2IICcomEvents_EventProvider : IUSB2IICcomEvents_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor; only Init uses it, to find the connection point again after
        /// a full release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// List of every sink still advised, in the order they were added. It is null before the
        /// first add and again after the last removal.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not connected; each add method checks this to decide whether Init must run
        /// first.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Finds the connection point and starts an empty sink list. The add methods call it while
        /// holding the lock.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint point;
            // Same GUID as the Guid attribute on IUSB2IICcomEvents, so the connection point found
            // delivers calls through that interface.
            Guid guid = new Guid("80EFE271-EB62-4E20-969F-23208BE19E10");
            this.m_ConnectionPointContainer.FindConnectionPoint(ref guid, out point);
            this.m_ConnectionPoint = point;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        public void add_BridgeConnected(IUSB2IICcomEvents_BridgeConnectedEventHandler handler)
        {
            // Locking keeps Init, Advise and the list update together, so a concurrent add or
            // remove cannot see a half-built state.
            lock (this)
            {
                int cookie;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                IUSB2IICcomEvents_SinkHelper iHelper = new IUSB2IICcomEvents_SinkHelper();
                // Advise comes before the delegate is assigned. An event raised in that short gap
                // reaches a sink whose delegate is still null and is ignored.
                this.m_ConnectionPoint.Advise(iHelper, out cookie);
                iHelper.m_dwCookie = cookie;
                iHelper.m_BridgeConnectedDelegate = handler;
                // A handler added twice gets two sinks and two cookies, and so is called twice per
                // event.
                this.m_aEventSinkHelpers.Add(iHelper);
            }
        }

        /// <summary>
        /// Finds the first sink whose BridgeConnected delegate equals the handler (same target and
        /// method), removes it from the list and unadvises it. With no match, or with a null
        /// handler, nothing changes. A handler added twice must be removed twice.
        /// </summary>
        public void remove_BridgeConnected(IUSB2IICcomEvents_BridgeConnectedEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    // Count is read before removal, so "count <= 1" below means the list held only
                    // this sink. Example: with one sink, the match at index 0 empties the list and
                    // the connection point is released. With three sinks and the match at index 1,
                    // two remain and the point is kept.
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            // Sinks for other events have a null delegate here, so they are
                            // skipped and never unadvised by this method.
                            IUSB2IICcomEvents_SinkHelper helper = (IUSB2IICcomEvents_SinkHelper) this.m_aEventSinkHelpers[index];
                            if ((null != helper.m_BridgeConnectedDelegate) && helper.m_BridgeConnectedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Uses the cookie stored at add time; the connection point
                                // identifies the sink by this value alone.
                                this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if (count <= 1)
                                {
                                    // Drops the connection point once no sink is advised. The next
                                    // add then runs Init again and gets a fresh lookup and list.
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                return;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern as add_BridgeConnected, storing the handler in the BridgeDisconnected
        /// slot.
        /// </summary>
        public void add_BridgeDisconnected(IUSB2IICcomEvents_BridgeDisconnectedEventHandler handler)
        {
            lock (this)
            {
                int cookie;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                IUSB2IICcomEvents_SinkHelper iHelper = new IUSB2IICcomEvents_SinkHelper();
                this.m_ConnectionPoint.Advise(iHelper, out cookie);
                iHelper.m_dwCookie = cookie;
                iHelper.m_BridgeDisconnectedDelegate = handler;
                this.m_aEventSinkHelpers.Add(iHelper);
            }
        }

        /// <summary>
        /// Same search, unadvise and last-sink release as remove_BridgeConnected, matched on the
        /// BridgeDisconnected delegate.
        /// </summary>
        public void remove_BridgeDisconnected(IUSB2IICcomEvents_BridgeDisconnectedEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            IUSB2IICcomEvents_SinkHelper helper = (IUSB2IICcomEvents_SinkHelper) this.m_aEventSinkHelpers[index];
                            if ((null != helper.m_BridgeDisconnectedDelegate) && helper.m_BridgeDisconnectedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                return;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, storing the handler in the TransferFinished slot.
        /// </summary>
        public void add_TransferFinished(IUSB2IICcomEvents_TransferFinishedEventHandler handler)
        {
            lock (this)
            {
                int cookie;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                IUSB2IICcomEvents_SinkHelper iHelper = new IUSB2IICcomEvents_SinkHelper();
                this.m_ConnectionPoint.Advise(iHelper, out cookie);
                iHelper.m_dwCookie = cookie;
                iHelper.m_TransferFinishedDelegate = handler;
                this.m_aEventSinkHelpers.Add(iHelper);
            }
        }

        /// <summary>
        /// Same removal logic, matched on the TransferFinished delegate. The list is shared across
        /// all four events, so removing a handler here can release the point only when no sink of
        /// any event remains.
        /// </summary>
        public void remove_TransferFinished(IUSB2IICcomEvents_TransferFinishedEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            IUSB2IICcomEvents_SinkHelper helper = (IUSB2IICcomEvents_SinkHelper) this.m_aEventSinkHelpers[index];
                            if ((null != helper.m_TransferFinishedDelegate) && helper.m_TransferFinishedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                return;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, storing the handler in the TransferError slot.
        /// </summary>
        public void add_TransferError(IUSB2IICcomEvents_TransferErrorEventHandler handler)
        {
            lock (this)
            {
                int cookie;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                IUSB2IICcomEvents_SinkHelper iHelper = new IUSB2IICcomEvents_SinkHelper();
                this.m_ConnectionPoint.Advise(iHelper, out cookie);
                iHelper.m_dwCookie = cookie;
                iHelper.m_TransferErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(iHelper);
            }
        }

        /// <summary>
        /// Same removal logic, matched on the TransferError delegate.
        /// </summary>
        public void remove_TransferError(IUSB2IICcomEvents_TransferErrorEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            IUSB2IICcomEvents_SinkHelper helper = (IUSB2IICcomEvents_SinkHelper) this.m_aEventSinkHelpers[index];
                            if ((null != helper.m_TransferErrorDelegate) && helper.m_TransferErrorDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                return;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Only stores the container; no connection point is looked up until a handler is added.
        /// The cast queries the COM object for IConnectionPointContainer and throws
        /// InvalidCastException if it does not provide it.
        /// </summary>
        public IUSB2IICcomEvents_EventProvider(object pContainer)
        {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer) pContainer;
        }

        /// <summary>
        /// Runs this object's Finalize directly, then suppresses finalization so the garbage
        /// collector does not run it a second time.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Dispatch-only event interface; the COM source calls it by the DispIds below, not by vtable
    /// slot.
    /// </summary>
    [ComImport, Guid("80EFE271-EB62-4E20-969F-23208BE19E10"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IUSB2IICcomEvents
    {
        /// <summary>
        /// DispId 1 to 4 are the numbers the COM source uses to pick the event; the sink's methods
        /// are matched to them through this interface.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void BridgeConnected(
            [MarshalAs(UnmanagedType.BStr), In] string BridgeID,
            [MarshalAs(UnmanagedType.BStr), In] string DeviceID);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        void BridgeDisconnected(
            [MarshalAs(UnmanagedType.BStr), In] string BridgeID);

        /// <summary>
        /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so OutData arrives
        /// as whatever managed type that VARIANT converts to.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void TransferFinished(
            [MarshalAs(UnmanagedType.Struct), In] object OutData);

        /// <summary>
        /// PreserveSig means no HRESULT is translated into an exception for this call.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void TransferError([In] byte ErrorCode);
    }

    /// <summary>
    /// Hidden from COM; these signatures match the interface methods so the sink can pass arguments
    /// through unchanged.
    /// </summary>
    [ComVisible(false)]
    public delegate void IUSB2IICcomEvents_BridgeConnectedEventHandler([MarshalAs(UnmanagedType.BStr), In] string BridgeID, [MarshalAs(UnmanagedType.BStr), In] string DeviceID);

    [ComVisible(false)]
    public delegate void IUSB2IICcomEvents_BridgeDisconnectedEventHandler([MarshalAs(UnmanagedType.BStr), In] string BridgeID);

    [ComVisible(false)]
    public delegate void IUSB2IICcomEvents_TransferErrorEventHandler([In] byte ErrorCode);

    [ComVisible(false)]
    public delegate void IUSB2IICcomEvents_TransferFinishedEventHandler([MarshalAs(UnmanagedType.Struct), In] object OutData);
}
