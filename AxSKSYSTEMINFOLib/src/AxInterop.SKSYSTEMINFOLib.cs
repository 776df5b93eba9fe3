/*
 * Wraps a COM control, identified by its class id, as a Windows Forms control, so callers reach
 * the control's network-table queries and TCP connection calls through plain .NET methods. The
 * wrapper keeps the control's interface in the ocx field, which AttachInterfaces fills or, when
 * handle creation throws NotSupportedException, CreateHandle fills. Each public method checks ocx
 * first, then forwards its arguments unchanged and hands back the control's int result as is.
 * CreateSink joins the control's event connection point to an AxSKSystemInfoEventMulticaster that
 * points back at the wrapper, and DetachSink cuts that link through the saved cookie.
 */
namespace AxSKSYSTEMINFOLib
{
    [System.Windows.Forms.AxHost.ClsidAttribute("{6b459ce8-9f97-11d5-b7ba-00c0f02dfc67}")]
    [System.ComponentModel.DesignTimeVisibleAttribute(true)]
    public class AxSKSystemInfo : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Stays null until a control instance exists; every forwarding method throws
        /// InvalidActiveXStateException while it is null.
        /// </summary>
        private SKSYSTEMINFOLib._DSKSystemInfo ocx;
        private AxSKSystemInfoEventMulticaster eventMulticaster;
        /// <summary>
        /// Returned by the connection in CreateSink and needed by DetachSink to undo it; null if
        /// CreateSink never ran or failed.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// The base gets the same class id as the attribute above, without braces; the two must
        /// match for the wrapper to create the right control.
        /// </summary>
        public  AxSKSystemInfo() : 
                base("6b459ce8-9f97-11d5-b7ba-00c0f02dfc67")
        {
            // Registers AboutBox with the base class so its about-box request reaches the
            // control's own dialog.
            SetAboutBoxDelegate(new System.Windows.Forms.AxHost.AboutBoxDelegate(AboutBox));
        }
        
        public virtual void AboutBox()
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.AboutBox();
        }
        
        /// <summary>
        /// Forwards the local and remote address and port plus the flags word unchanged; the int
        /// result is whatever the control returns, and this wrapper does not read it.
        /// </summary>
        public virtual int TcpConnectionReset(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TcpConnectionReset", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.TcpConnectionReset(strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort, lFlags);
        }
        
        /// <summary>
        /// The control fills the ref argument with its data, and the caller reads that object after
        /// the call; the int return is passed back unchanged.
        /// </summary>
        public virtual int TcpConnectionBlackListGetInfo(ref object pvarTcpConnectionBlackListInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TcpConnectionBlackListGetInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.TcpConnectionBlackListGetInfo(ref pvarTcpConnectionBlackListInfo);
        }
        
        /// <summary>
        /// Takes the same five arguments as TcpConnectionBlackListAdd.
        /// </summary>
        public virtual int TcpConnectionBlackListDel(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TcpConnectionBlackListDel", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.TcpConnectionBlackListDel(strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort, lFlags);
        }
        
        public virtual int TcpConnectionBlackListAdd(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TcpConnectionBlackListAdd", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.TcpConnectionBlackListAdd(strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort, lFlags);
        }
        
        /// <summary>
        /// The same pattern as TcpConnectionBlackListGetInfo holds for this method and for every
        /// Get method below it: the output comes back in the ref object and the status comes back
        /// as the int.
        /// </summary>
        public virtual int GetUdpInfo(ref object pvarUdpInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUdpInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetUdpInfo(ref pvarUdpInfo);
        }
        
        public virtual int GetUdpConnectTableInfo(ref object pvarUdpConnTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUdpConnectTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetUdpConnectTableInfo(ref pvarUdpConnTableInfo);
        }
        
        public virtual int GetTcpInfo(ref object pvarTcpInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetTcpInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetTcpInfo(ref pvarTcpInfo);
        }
        
        public virtual int GetTcpConnectTableInfo(ref object pvarTcpConnTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetTcpConnectTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetTcpConnectTableInfo(ref pvarTcpConnTableInfo);
        }
        
        public virtual int GetIpRoutingTableInfo(ref object pvarIpRoutingTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetIpRoutingTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetIpRoutingTableInfo(ref pvarIpRoutingTableInfo);
        }
        
        public virtual int GetIpInfo(ref object pvarIpInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetIpInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetIpInfo(ref pvarIpInfo);
        }
        
        public virtual int GetIpAddressTableInfo(ref object pvarIpAddrTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetIpAddressTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetIpAddressTableInfo(ref pvarIpAddrTableInfo);
        }
        
        public virtual int GetInterfacesTableInfo(ref object pvarIfcTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetInterfacesTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetInterfacesTableInfo(ref pvarIfcTableInfo);
        }
        
        public virtual int GetIcmpInfo(ref object pvarIcmpInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetIcmpInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetIcmpInfo(ref pvarIcmpInfo);
        }
        
        public virtual int GetAddressTranslationTableInfo(ref object pvarAddressTranslationTableInfo)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAddressTranslationTableInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return ocx.GetAddressTranslationTableInfo(ref pvarAddressTranslationTableInfo);
        }
        
        /// <summary>
        /// Any exception is swallowed, so a failed hookup leaves the wrapper working with no events
        /// and leaves cookie null.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                eventMulticaster = new AxSKSystemInfoEventMulticaster(this);
                // The connection uses the ocx field, so it depends on the control's interface
                // already being set.
                cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(SKSYSTEMINFOLib._DSKSystemInfoEvents));
            }
            catch (System.Exception)
            {
            }
        }
        
        /// <summary>
        /// If CreateSink failed, cookie is null and the resulting exception is caught here, so
        /// detaching never throws.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                cookie.Disconnect();
            }
            catch (System.Exception)
            {
            }
        }
        
        /// <summary>
        /// If the cast or GetOcx fails, the exception is swallowed and ocx stays null, so later
        /// calls raise InvalidActiveXStateException rather than failing here.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                ocx = ((SKSYSTEMINFOLib._DSKSystemInfo)(GetOcx()));
            }
            catch (System.Exception)
            {
            }
        }
        
        /// <summary>
        /// Mono's AxHost makes no ActiveX control off Windows: its CreateHandle throws
        /// NotSupportedException, and the stand-in in stubs/ then serves as the control, with no
        /// window of its own. Each later handle request tries again, and the stand-in made first is
        /// kept, so its blacklist lives as long as the control. Under Windows the real control is
        /// made as before.
        /// </summary>
        protected override void CreateHandle()
        {
            try
            {
                // Only NotSupportedException is caught below; any other exception from handle
                // creation still reaches the caller.
                base.CreateHandle();
            }
            catch (System.NotSupportedException)
            {
                ocx = ocx ?? new SKSystemInfo.SKSystemInfoControl();
            }
        }
    }

    /// <summary>
    /// No event members are shown here, so the sink holds only the back reference to its wrapper.
    /// </summary>
    public class AxSKSystemInfoEventMulticaster : SKSYSTEMINFOLib._DSKSystemInfoEvents
    {
        /// <summary>
        /// Set once by the constructor and never changed.
        /// </summary>
        private AxSKSystemInfo parent;
        
        public AxSKSystemInfoEventMulticaster(AxSKSystemInfo parent) : 
                base()
        {
            this.parent = parent;
        }
    }
}
