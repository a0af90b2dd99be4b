/*
 * Declares a COM dispatch interface for a logon connection object; there is no managed
 * implementation, since every accessor and method is marked InternalCall and has no body. A caller
 * gets the COM object, casts it to this interface, and each property get, property set or method
 * call becomes an IDispatch call selected by its DispId, not by the member's name or order.
 * Strings cross in both directions as BSTRs. ComImport, Guid and TypeIdentifier together let this
 * embedded copy be treated as the same type as other declarations carrying the same GUID.
 */
namespace SAPLogonCtrl {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// The GUID is the identity used to bind to the component, so editing it stops the cast from
    /// matching.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("E2D74A49-184A-11CF-8984-0000E8A49FA0")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifierAttribute()]
    public interface _CSAPLogonConnection
    {
        
        /// <summary>
        /// The property and both accessors repeat DispId 2; they must agree, because the number
        /// alone decides which member the COM object runs.
        /// </summary>
        [DispId(2)]
        string System
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(3)]
        string GroupName
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(3)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(3)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// A plain int with no marshalling attribute; the set of accepted levels is decided by the
        /// COM object, not checked here.
        /// </summary>
        [DispId(6)]
        int TraceLevel
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(6)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(6)]
            set;
        }
        
        [DispId(8)]
        string SAPRouter
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(8)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(8)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(10)]
        string MessageServer
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(10)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(10)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Held as an int, so a number written with a leading zero such as 00 reaches the managed
        /// side as 0, while MSServPort further down stays a string.
        /// </summary>
        [DispId(11)]
        int SystemNumber
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(11)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(11)]
            set;
        }
        
        [DispId(13)]
        string ApplicationServer
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(13)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(13)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// With no MarshalAs, a bool on a COM interface is marshalled as VARIANT_BOOL rather than
        /// as a one-byte value.
        /// </summary>
        [DispId(25)]
        bool ABAPDebug
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(25)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(25)]
            set;
        }
        
        [DispId(27)]
        string SystemID
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(27)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(27)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Declared as an int rather than a bool, so it can carry more than two states; the meaning
        /// of each value belongs to the COM object.
        /// </summary>
        [DispId(35)]
        int AutoLogon
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(35)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(35)]
            set;
        }
        
        [DispId(38)]
        bool SNC
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(38)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(38)]
            set;
        }
        
        [DispId(39)]
        string SNCName
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(39)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(39)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(40)]
        string SNCQuality
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(40)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(40)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(42)]
        bool SNCWithNoSSO
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(42)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(42)]
            set;
        }
        
        /// <summary>
        /// A string, so a service name and a numeric port can both be passed through unchanged.
        /// </summary>
        [DispId(46)]
        string MSServPort
        {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(46)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispId(46)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// The optional parameters with an empty default let C# callers omit the two strings; the
        /// compiler then passes empty BSTRs, not missing arguments. PreserveSig keeps the declared
        /// bool as the call's result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(43)]
        bool ShowR3SystemDialog([In()] int displayDialogMode, [In()] [MarshalAs(UnmanagedType.BStr)] [Optional] [DefaultParameterValue("")] string strSystem, [In()] [MarshalAs(UnmanagedType.BStr)] [Optional] [DefaultParameterValue("")] string strSystemID);
        
        /// <summary>
        /// The short argument selects a label constant defined by the component, and the localized
        /// text comes back as a BSTR.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(44)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetLogonLabelLocalizedText(short nLabelConstantText);
        
        /// <summary>
        /// The count and the message string travel as separate arguments, and the string defaults
        /// to empty when omitted.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(47)]
        void SendSystemMessagesToLogOnControlDialog([In()] int nCountOfSysMessages, [In()] [MarshalAs(UnmanagedType.BStr)] [Optional] [DefaultParameterValue("")] string strSystemMsg);
        
        /// <summary>
        /// The dispatch numbers skip values, such as 45 between 44 and 46. A new member must carry
        /// the exact number the component uses, not the next free one.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(48)]
        void ShowSystemMessagesDialog([In()] int nCountOfSysMessages);
    }
}
