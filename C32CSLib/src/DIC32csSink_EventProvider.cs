/*
 * Bridges a COM component's outgoing DIC32csSink callbacks to .NET events through COM connection
 * points. Adding a handler to any event creates one DIC32csSink_SinkHelper holding only that
 * delegate and registers it with the component's connection point. Removing the handler
 * unregisters that helper. Every helper sits on the same connection point, so each callback from
 * the component reaches all helpers, and only those holding a delegate for that callback forward
 * it. The connection point is looked up lazily on the first add and released when the last helper
 * is removed; all add and remove work is serialized by locking the provider instance.
 */
namespace C32CSLib {
    using System;
    
    
    /// <summary>
    /// FHidden marks the type as hidden in type library browsers. ClassInterfaceType.None stops a
    /// class interface being generated, so COM callers see the helper only through the interfaces
    /// it implements, here DIC32csSink.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class DIC32csSink_SinkHelper : DIC32csSink {
        
        /// <summary>
        /// Each helper created by the provider gets exactly one of these four delegates set, and
        /// the other three stay null, so one helper forwards one event kind.
        /// </summary>
        public DIC32csSink_ProgressEventHandler m_ProgressDelegate;
        
        public DIC32csSink_DataCollectionFinishedEventHandler m_DataCollectionFinishedDelegate;
        
        public DIC32csSink_DataCollectionAbortedEventHandler m_DataCollectionAbortedDelegate;
        
        public DIC32csSink_TAPIMessageEventHandler m_TAPIMessageDelegate;
        
        /// <summary>
        /// Cookie returned by IConnectionPoint.Advise when the helper was registered; the provider
        /// passes it back to Unadvise to detach this specific helper.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Called by the COM source through DIC32csSink. Because every helper receives every
        /// callback, the null check is what lets helpers for other events ignore it. For example,
        /// with one Progress handler and one TAPIMessage handler, a Progress call reaches both
        /// helpers but only the first invokes a delegate.
        /// </summary>
        public void Progress(object first, object second) {
            if ((this.m_ProgressDelegate != null)) {
                this.m_ProgressDelegate(first, second);
                return;
            }
        }
        
        /// <summary>
        /// Same forwarding rule as Progress: runs the stored delegate if this helper was created
        /// for this event, otherwise does nothing.
        /// </summary>
        public void DataCollectionFinished(object data) {
            if ((this.m_DataCollectionFinishedDelegate != null)) {
                this.m_DataCollectionFinishedDelegate(data);
                return;
            }
        }
        
        public void DataCollectionAborted(object data) {
            if ((this.m_DataCollectionAbortedDelegate != null)) {
                this.m_DataCollectionAbortedDelegate(data);
                return;
            }
        }
        
        public void TAPIMessage(object data) {
            if ((this.m_TAPIMessageDelegate != null)) {
                this.m_TAPIMessageDelegate(data);
                return;
            }
        }
        
        /// <summary>
        /// Internal so only this assembly creates helpers; the provider sets the cookie and one
        /// delegate right after construction.
        /// </summary>
        internal DIC32csSink_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_ProgressDelegate = null;
            this.m_DataCollectionFinishedDelegate = null;
            this.m_DataCollectionAbortedDelegate = null;
            this.m_TAPIMessageDelegate = null;
            return;
        }
    }
    
    internal sealed partial class DIC32csSink_EventProvider : DIC32csSink_Event, System.IDisposable {
        
        /// <summary>
        /// Set once by the constructor; used by Init to find the connection point each time the
        /// provider goes from no subscribers to one.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Every helper currently advised on m_ConnectionPoint, across all four events, in
        /// subscription order. Init creates it and the last removal sets it back to null.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null until the first handler is added and again after the last is removed; the add
        /// accessors use that null to decide whether to call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Each call replaces m_aEventSinkHelpers with a new empty list, so it must only run while
        /// no helpers are registered, which the null check in the add accessors ensures.
        /// </summary>
        private void Init() {
            System.Guid tmpIID;
            // Interface identifier of the outgoing sink interface. It must match what the
            // component exposes, or FindConnectionPoint fails.
            tmpIID = typeof(DIC32csSink).GUID;
            // Asks the container for the connection point of the DIC32csSink interface; the out
            // argument stores it directly in the field.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out this.m_ConnectionPoint);
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
            return;
        }
        
        /// <summary>
        /// Add and remove both run under Monitor on this instance, so the lazy Init, the helper
        /// list and the connection point stay consistent across threads.
        /// </summary>
        public event DIC32csSink_ProgressEventHandler Progress {
            add {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    // The helper is advised before its delegate is assigned; a callback arriving
                    // in that gap finds a null delegate and is ignored. If Advise throws, the
                    // helper never enters the list and the finally block still releases the lock.
                    DIC32csSink_SinkHelper tmpSinkHelper = new DIC32csSink_SinkHelper();
                    this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpSinkHelper.m_dwCookie);
                    tmpSinkHelper.m_ProgressDelegate = value;
                    this.m_aEventSinkHelpers.Add(tmpSinkHelper);
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
            remove {
                System.Threading.Monitor.Enter(this);
                try {
                    // Null when nothing has been added yet or every handler was removed, in which
                    // case removal is a no-op.
                    if ((this.m_aEventSinkHelpers != null)) {
                        int tmpCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        // Finds the first helper whose Progress delegate equals the value, which
                        // for delegates means the same target and method. Only that helper is
                        // removed, so a handler added twice needs two removes. If no helper
                        // matches, nothing changes.
                        if ((0 < tmpCount)) {
                            do  {
                                DIC32csSink_SinkHelper tmpSinkHelper = ((DIC32csSink_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((tmpSinkHelper.m_ProgressDelegate != null) 
                                            && (tmpSinkHelper.m_ProgressDelegate.Equals(value)))) {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                    // tmpCount is the list size before RemoveAt, counting helpers
                                    // of every event. For example, with three helpers, removing
                                    // one leaves two and the connection point stays; the loop
                                    // stops at once, so the stale count is never used to index.
                                    if ((tmpCount > 1)) {
                                        break;
                                    }
                                    // Only reached when the removed helper was the sole one. The
                                    // connection point's COM reference is released and both fields
                                    // are nulled, so the next add runs Init again.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < tmpCount));
                        }
                    }
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
        }
        
        /// <summary>
        /// Identical lifecycle to Progress, keyed on the DataCollectionFinished delegate; removal
        /// still counts helpers of every event when deciding whether to release the connection
        /// point.
        /// </summary>
        public event DIC32csSink_DataCollectionFinishedEventHandler DataCollectionFinished {
            add {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    DIC32csSink_SinkHelper tmpSinkHelper = new DIC32csSink_SinkHelper();
                    this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpSinkHelper.m_dwCookie);
                    tmpSinkHelper.m_DataCollectionFinishedDelegate = value;
                    this.m_aEventSinkHelpers.Add(tmpSinkHelper);
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
            remove {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_aEventSinkHelpers != null)) {
                        int tmpCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < tmpCount)) {
                            do  {
                                DIC32csSink_SinkHelper tmpSinkHelper = ((DIC32csSink_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((tmpSinkHelper.m_DataCollectionFinishedDelegate != null) 
                                            && (tmpSinkHelper.m_DataCollectionFinishedDelegate.Equals(value)))) {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                    if ((tmpCount > 1)) {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < tmpCount));
                        }
                    }
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
        }
        
        /// <summary>
        /// Identical lifecycle to Progress, keyed on the DataCollectionAborted delegate.
        /// </summary>
        public event DIC32csSink_DataCollectionAbortedEventHandler DataCollectionAborted {
            add {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    DIC32csSink_SinkHelper tmpSinkHelper = new DIC32csSink_SinkHelper();
                    this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpSinkHelper.m_dwCookie);
                    tmpSinkHelper.m_DataCollectionAbortedDelegate = value;
                    this.m_aEventSinkHelpers.Add(tmpSinkHelper);
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
            remove {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_aEventSinkHelpers != null)) {
                        int tmpCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < tmpCount)) {
                            do  {
                                DIC32csSink_SinkHelper tmpSinkHelper = ((DIC32csSink_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((tmpSinkHelper.m_DataCollectionAbortedDelegate != null) 
                                            && (tmpSinkHelper.m_DataCollectionAbortedDelegate.Equals(value)))) {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                    if ((tmpCount > 1)) {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < tmpCount));
                        }
                    }
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
        }
        
        /// <summary>
        /// Identical lifecycle to Progress, keyed on the TAPIMessage delegate.
        /// </summary>
        public event DIC32csSink_TAPIMessageEventHandler TAPIMessage {
            add {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    DIC32csSink_SinkHelper tmpSinkHelper = new DIC32csSink_SinkHelper();
                    this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpSinkHelper.m_dwCookie);
                    tmpSinkHelper.m_TAPIMessageDelegate = value;
                    this.m_aEventSinkHelpers.Add(tmpSinkHelper);
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
            remove {
                System.Threading.Monitor.Enter(this);
                try {
                    if ((this.m_aEventSinkHelpers != null)) {
                        int tmpCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < tmpCount)) {
                            do  {
                                DIC32csSink_SinkHelper tmpSinkHelper = ((DIC32csSink_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((tmpSinkHelper.m_TAPIMessageDelegate != null) 
                                            && (tmpSinkHelper.m_TAPIMessageDelegate.Equals(value)))) {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                    if ((tmpCount > 1)) {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < tmpCount));
                        }
                    }
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
                return;
            }
        }
        
        /// <summary>
        /// The cast throws InvalidCastException if the object does not implement
        /// IConnectionPointContainer; no connection point is looked up until the first handler is
        /// added.
        /// </summary>
        public DIC32csSink_EventProvider(object container) {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        public void Dispose() {
            // Invoking Finalize through reflection dispatches virtually, so the most derived
            // Finalize for this instance runs now rather than waiting for the garbage collector.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            // Keeps the garbage collector from running the finalizer a second time after Dispose
            // has already run it.
            System.GC.SuppressFinalize(this);
        }
    }
}
