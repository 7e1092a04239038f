namespace USB2IIC
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The driver class's own interface: its methods and its events. The CoClass attribute lets
    /// callers write New USB2IICcom_EXE, which creates USB2IICcom_EXEClass.
    /// </summary>
    [ComImport, Guid("E0C25C98-93A6-4D0C-A58A-25A24CE993A6"), CoClass(typeof(USB2IICcom_EXEClass))]
    public interface USB2IICcom_EXE : IUSB2IICcom_Exe, IUSB2IICcomEvents_Event
    {
    }

    /// <summary>
    /// The driver's events as .NET events. The runtime serves them through
    /// IUSB2IICcomEvents_EventProvider, which advises a sink on the IUSB2IICcomEvents source.
    /// </summary>
    [ComEventInterface(typeof(IUSB2IICcomEvents), typeof(IUSB2IICcomEvents_EventProvider))]
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IUSB2IICcomEvents_Event
    {
        event IUSB2IICcomEvents_BridgeConnectedEventHandler BridgeConnected;

        event IUSB2IICcomEvents_BridgeDisconnectedEventHandler BridgeDisconnected;

        event IUSB2IICcomEvents_TransferFinishedEventHandler TransferFinished;

        event IUSB2IICcomEvents_TransferErrorEventHandler TransferError;
    }

    internal sealed partial class IUSB2IICcomEvents_EventProvider
    {
        event IUSB2IICcomEvents_BridgeConnectedEventHandler IUSB2IICcomEvents_Event.BridgeConnected
        {
            add { this.add_BridgeConnected(value); }
            remove { this.remove_BridgeConnected(value); }
        }

        event IUSB2IICcomEvents_BridgeDisconnectedEventHandler IUSB2IICcomEvents_Event.BridgeDisconnected
        {
            add { this.add_BridgeDisconnected(value); }
            remove { this.remove_BridgeDisconnected(value); }
        }

        event IUSB2IICcomEvents_TransferFinishedEventHandler IUSB2IICcomEvents_Event.TransferFinished
        {
            add { this.add_TransferFinished(value); }
            remove { this.remove_TransferFinished(value); }
        }

        event IUSB2IICcomEvents_TransferErrorEventHandler IUSB2IICcomEvents_Event.TransferError
        {
            add { this.add_TransferError(value); }
            remove { this.remove_TransferError(value); }
        }

        /// <summary>
        /// Unadvises every sink still in the list and releases the connection point. Like a
        /// finalizer, it throws nothing.
        /// </summary>
        public void Finalize()
        {
            lock (this)
            {
                try
                {
                    if (this.m_ConnectionPoint == null) return;
                    foreach (IUSB2IICcomEvents_SinkHelper helper in this.m_aEventSinkHelpers)
                    {
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                }
                catch (Exception)
                {
                }
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
            }
        }
    }
}
