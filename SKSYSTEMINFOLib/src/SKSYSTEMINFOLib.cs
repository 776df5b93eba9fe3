/*
 * Declares the managed interop layer for a COM control that answers queries about the host's
 * network state and can add, remove and list TCP connection blacklist entries or reset a
 * connection. The queries cover address translation, ICMP, interfaces, IP addresses and routing,
 * and the TCP and UDP tables. Calls on SKSystemInfoClass, or on the SKSystemInfo interface whose
 * new creates it, are bound by DispId through the _DSKSystemInfo dispatch interface. Each Get
 * method passes a by-ref object marshalled as a VARIANT. For events, the provider asks the
 * control's connection point container for the point of _DSKSystemInfoEvents and keeps sink
 * helpers with their cookies in a list; Finalize, or Dispose, unadvises each cookie and releases
 * the point, so Init must have run for there to be anything to undo.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SKSYSTEMINFOLib {
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM sees a sink only
    /// through _DSKSystemInfoEvents, which declares no methods.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _DSKSystemInfoEvents_SinkHelper : _DSKSystemInfoEvents {
        /// <summary>
        /// Connection cookie handed to IConnectionPoint.Unadvise in Finalize for each helper in the
        /// provider's list; zero means no connection has been recorded.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Internal, so helpers can be created only inside this assembly, each starting with a zero
        /// cookie.
        /// </summary>
        internal _DSKSystemInfoEvents_SinkHelper() {
            m_dwCookie = 0;
        }
    }

    internal sealed partial class _DSKSystemInfoEvents_EventProvider : _DSKSystemInfoEvents_Event, IDisposable {
        /// <summary>
        /// Set once by the constructor and read by Init to look up the events connection point.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sinks whose cookies Finalize unadvises; it is created by Init, so it stays null until
        /// Init has run.
        /// </summary>
        private System.Collections.Generic.List<_DSKSystemInfoEvents_SinkHelper> m_aEventSinkHelpers;
        /// <summary>
        /// Null until Init finds the point and null again after Finalize releases it; Finalize
        /// reads null as nothing to undo.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        private void Init() {
            // The IID of the outgoing interface, whose connection point is requested.
            Guid eventsInterfaceGuid = typeof(_DSKSystemInfoEvents).GUID;
            // The ComTypes FindConnectionPoint turns a failing HRESULT into an exception, so if
            // the control has no such point the sink list below is never created.
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsInterfaceGuid, out m_ConnectionPoint);
            m_aEventSinkHelpers = new System.Collections.Generic.List<_DSKSystemInfoEvents_SinkHelper>();
        }
        /// <summary>
        /// The cast queries the COM object for IConnectionPointContainer; an object that lacks it
        /// throws InvalidCastException here rather than later in Init.
        /// </summary>
        public _DSKSystemInfoEvents_EventProvider(object ConnectionPointContainer) {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(ConnectionPointContainer);
        }
        /// <summary>
        /// Runs the same cleanup as Finalize, then tells the runtime not to run a finalizer for
        /// this object. A second Dispose does nothing, because Finalize returns at once when the
        /// point is already null.
        /// </summary>
        public void Dispose() {
            Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Imported coclass: new creates the COM object registered under this GUID, and the runtime
    /// forwards each extern member below to it. The source-interfaces string names the events
    /// interface and ends in the double null that terminates the attribute's list.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("SKSYSTEMINFOLib._DSKSystemInfoEvents\0\0")]
    [Guid("6B459CE8-9F97-11D5-B7BA-00C0F02DFC67")]
    [TypeLibType((short)0x00026)]
    public class SKSystemInfoClass : _DSKSystemInfo,
                                     SKSystemInfo, _DSKSystemInfoEvents_Event {
        /// <summary>
        /// Each extern member carries the same DispId as its twin in _DSKSystemInfo, and the two
        /// sets must match. PreserveSig keeps the int result as declared and hands it to the caller
        /// unchecked. The ref object is marshalled as a VARIANT, so the control can return data of
        /// any shape in it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern int GetAddressTranslationTableInfo(
                        [MarshalAs(UnmanagedType.Struct)] 
                        ref object pvarAddressTranslationTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern int GetIcmpInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIcmpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern int GetInterfacesTableInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIfcTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern int GetIpAddressTableInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpAddrTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern int GetIpInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern int GetIpRoutingTableInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpRoutingTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern int GetTcpConnectTableInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpConnTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int GetTcpInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern int GetUdpConnectTableInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarUdpConnTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern int GetUdpInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarUdpInfo);
        /// <summary>
        /// Addresses cross as BSTRs, while ports and flags go as plain ints.
        /// TcpConnectionBlackListDel and TcpConnectionReset take the same five arguments in the
        /// same order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern int TcpConnectionBlackListAdd(
                        [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                        [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern int TcpConnectionBlackListDel(
                        [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                        [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        /// <summary>
        /// Unlike Add and Del, this reads the blacklist back through a VARIANT instead of taking an
        /// address pair.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern int TcpConnectionBlackListGetInfo(
                        [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpConnectionBlackListInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern int TcpConnectionReset(
                        [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                        [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        /// <summary>
        /// -552 is the standard dispatch ID for showing an About box; the call returns nothing.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        public virtual extern void AboutBox();
    }

    /// <summary>
    /// Dispatch-only interface: each call goes through IDispatch using the DispId given, so the
    /// numbers, not the order of the methods, bind a call to the control's method.
    /// </summary>
    [ComImport]
    [Guid("6B459CE6-9F97-11D5-B7BA-00C0F02DFC67")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DSKSystemInfo {
        /// <summary>
        /// A query that passes its result back through the by-ref VARIANT and returns an int, like
        /// the other Get methods here.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        int GetAddressTranslationTableInfo(
                [MarshalAs(UnmanagedType.Struct)] 
                ref object pvarAddressTranslationTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        int GetIcmpInfo([MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIcmpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        int GetInterfacesTableInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIfcTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        int GetIpAddressTableInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpAddrTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        int GetIpInfo([MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        int GetIpRoutingTableInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarIpRoutingTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        int GetTcpConnectTableInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpConnTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        int GetTcpInfo([MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        int GetUdpConnectTableInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarUdpConnTableInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        int GetUdpInfo([MarshalAs(UnmanagedType.Struct)]
                        ref object pvarUdpInfo);
        /// <summary>
        /// The five-argument shape, with addresses as BSTRs and ports and flags as ints, repeats in
        /// TcpConnectionBlackListDel and TcpConnectionReset.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        int TcpConnectionBlackListAdd(
                [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        int TcpConnectionBlackListDel(
                [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        int TcpConnectionBlackListGetInfo(
                [MarshalAs(UnmanagedType.Struct)]
                        ref object pvarTcpConnectionBlackListInfo);
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        int TcpConnectionReset(
                [MarshalAs(UnmanagedType.BStr)]
                        string strLocalAddress,
                        int lLocalPort,
                [MarshalAs(UnmanagedType.BStr)]
                        string strRemoteAddress,
                        int lRemotePort,
                        int lFlags);
        /// <summary>
        /// Uses the same standard About-box dispatch ID as the class member, with no arguments and
        /// no result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        void AboutBox();
    }

    /// <summary>
    /// The control's outgoing dispatch interface. It declares no events, so a sink implements
    /// nothing.
    /// </summary>
    [ComImport]
    [Guid("6B459CE7-9F97-11D5-B7BA-00C0F02DFC67")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DSKSystemInfoEvents {
    }

    /// <summary>
    /// The managed face of the outgoing interface; its events, none here, would be wired
    /// through the event provider.
    /// </summary>
    [ComEventInterface(typeof(_DSKSystemInfoEvents), typeof(_DSKSystemInfoEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface _DSKSystemInfoEvents_Event {
    }

    /// <summary>
    /// The coclass interface: it shares the dispatch interface's IID, and new on it creates
    /// SKSystemInfoClass.
    /// </summary>
    [ComImport]
    [Guid("6B459CE6-9F97-11D5-B7BA-00C0F02DFC67")]
    [CoClass(typeof(SKSystemInfoClass))]
    public interface SKSystemInfo : _DSKSystemInfo, _DSKSystemInfoEvents_Event {
    }

    internal sealed partial class _DSKSystemInfoEvents_EventProvider {
        /// <summary>
        /// Ends each sink's connection by its cookie and lets the connection point go. Nothing is
        /// held before Init has run.
        /// </summary>
        public void Finalize() {
            // Either Init has not run or cleanup already ran, so there is no connection point and
            // nothing to unadvise or release.
            if (m_ConnectionPoint == null) {
                return;
            }
            // Every cookie is unadvised while the connection point is still held, because the
            // point is released right after this loop.
            foreach (_DSKSystemInfoEvents_SinkHelper sinkHelper in m_aEventSinkHelpers) {
                m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
            }
            // Empties the list so that no helper stays referenced once its connection has ended.
            m_aEventSinkHelpers.Clear();
            // ReleaseComObject drops the wrapper's reference to the point. Setting the field to
            // null next is what the early return above checks, so the cleanup cannot run twice.
            Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
        }
    }
}
