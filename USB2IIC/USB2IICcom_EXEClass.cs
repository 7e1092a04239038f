/*
 * Exposes a COM server's class to .NET as a runtime-callable wrapper, so each call below leaves
 * managed code and runs in the server. The marshaler converts the arguments on the way: strings
 * become BSTRs, object parameters and results become VARIANTs, and sbyte, byte and int pass as
 * signed 8-bit, unsigned 8-bit and 32-bit values. A failure HRESULT from the server reaches the
 * caller as an exception rather than as a return value. The four events are served by the runtime
 * through IUSB2IICcomEvents_EventProvider, which advises sinks on the server's IUSB2IICcomEvents
 * connection point and unadvises them in its Finalize. The marshaler lays arguments out by
 * position, so no parameter may be reordered, added or retyped here.
 */
namespace USB2IIC
{
    /// <summary>
    /// Runtime-callable wrapper for a COM class. The runtime creates the object by the GUID below,
    /// so that GUID must stay identical to the registered class or creation fails. No managed body
    /// exists here; every member is dispatched into the COM server.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(2)]
    [global::System.Runtime.InteropServices.GuidAttribute("61217CA7-6C0B-40F0-8174-26B99070CC79")]

    [global::System.Runtime.InteropServices.ComSourceInterfacesAttribute("USB2IIC.IUSB2IICcomEvents\0\0")]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class USB2IICcom_EXEClass : IUSB2IICcom_Exe, USB2IICcom_EXE, IUSB2IICcomEvents_Event
    {

        /// <summary>
        /// InternalCall together with extern means the runtime's COM interop layer supplies the
        /// call. Adding a managed body here is not possible. Every method in this class follows
        /// that pattern.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern object GetBridgeList();

        /// <summary>
        /// BridgeID crosses as a BSTR, and DefaultParameterValue records the string "0" as its
        /// default in metadata. The VARIANT result comes back typed only as object, so the caller
        /// must check or cast its runtime type before use.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object GetDeviceList([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute("0")] string BridgeID);

        /// <summary>
        /// Six inbound arguments and one outbound VARIANT. InData is converted from whatever
        /// managed object is passed, for example a byte[] becomes a SAFEARRAY of unsigned bytes.
        /// DeviceAddr is a byte, so only 0 through 255 fit; a C# int of 300 will not convert
        /// without an explicit cast, which would wrap it to 44. OutData is filled only by the
        /// server, and the return VARIANT is a separate value from it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern object DataTransfer([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] byte DeviceAddr, [global::System.Runtime.InteropServices.InAttribute()] int Mode, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object InData, [global::System.Runtime.InteropServices.InAttribute()] int SyncMode, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object OutData);

        /// <summary>
        /// Both the argument and the result are signed bytes, ranging -128 to 127. A caller holding
        /// a status code such as 0xFF must write unchecked((sbyte)0xFF), which is -1, and must read
        /// a negative result back the same way.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern sbyte GetBridgeStatus([global::System.Runtime.InteropServices.InAttribute()] sbyte WhatStatus);

        /// <summary>
        /// Takes and returns nothing, so the only sign that the server refused the call is the
        /// exception raised from its failure HRESULT.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void AbortTransfer();

        /// <summary>
        /// DispId 8 is declared ahead of DispIds 6 and 7, so the number, not the declaration order,
        /// ties this member to its dispatch entry. No data buffer goes in; DeviceAddr is limited to
        /// 0 through 255 by its byte type, and anything the server returns comes back only in the
        /// VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern object DataTransferBurst([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] byte DeviceAddr, [global::System.Runtime.InteropServices.InAttribute()] int DataLen);

        /// <summary>
        /// Only the bridge identifier crosses, as a BSTR; there is no result to check, so a failure
        /// shows up only as an exception.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern void StopBurstMode([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID);

        /// <summary>
        /// Carries DispId 6 although it is declared after DispIds 8 and 9; no argument or result
        /// crosses the boundary.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void InitUSB();

        /// <summary>
        /// Carries DispId 7 and, like InitUSB, has no arguments and no result, so an exception is
        /// its only failure signal.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void UnInitUSB();

        /// <summary>
        /// Power passes as a plain 32-bit int with no range check on this side; whatever the server
        /// reports comes back in the VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(201)]
        public virtual extern object SetPower([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int Power);

        /// <summary>
        /// Same shape as SetPower: a BSTR bridge identifier, a 32-bit Speed value unchecked here,
        /// and a VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(202)]
        public virtual extern object SetSpeed([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int Speed);

        /// <summary>
        /// Returns three separate values: Power and Speed as out VARIANTs and a third VARIANT as
        /// the result. The caller must declare both out variables even when only one is wanted.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(203)]
        public virtual extern object GetPowerSpeed([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Power, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Speed);

        /// <summary>
        /// Version arrives as an out VARIANT, separate from the VARIANT result, so the caller must
        /// decide which of the two to read; both are typed only as object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(204)]
        public virtual extern object GetBridgeVersion([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Version);

        /// <summary>
        /// Only the bridge identifier goes in; the server's response returns as a VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(205)]
        public virtual extern object ResetBridge([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID);

        /// <summary>
        /// DeviceAddress is an int here, unlike the byte DeviceAddr of DataTransfer, so values
        /// above 255 pass the marshaler unchanged and are left for the server to handle. Data is
        /// converted to a VARIANT, so an array or a single number may be passed.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(206)]
        public virtual extern object SendIICdata([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Data);

        /// <summary>
        /// Unlike most members, the result is a plain int rather than a VARIANT, while the read
        /// bytes come back in the out VARIANT DataIn. DataLen passes unchecked as a 32-bit value.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(207)]
        public virtual extern int ReadIICdata([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object DataIn);

        /// <summary>
        /// ReadAddr travels as a VARIANT, so either a single value or an array can be supplied. The
        /// argument order is BridgeID, DeviceAddress, ReadAddr, DataLen, then DataIn, and the
        /// result is a plain int as in ReadIICdata.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(208)]
        public virtual extern int ReadIICdataReg([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object ReadAddr, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object DataIn);

        /// <summary>
        /// The only member whose result is a BSTR; the marshaler copies it into a managed string
        /// and frees the BSTR, so the caller receives an ordinary string.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        [global::System.Runtime.InteropServices.DispIdAttribute(209)]
        public virtual extern string GetStatusMsg([global::System.Runtime.InteropServices.InAttribute()] int MsgCode);

        /// <summary>
        /// ProcessID passes as a 32-bit int and nothing returns. The variant InitUSB2IIC_Ex takes
        /// the same argument but returns an int.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(210)]
        public virtual extern void InitUSB2IIC([global::System.Runtime.InteropServices.InAttribute()] int ProcessID);

        /// <summary>
        /// Takes no input and returns a VARIANT that the caller must cast to its runtime type.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(211)]
        public virtual extern object ISSP_GetSupportedFamilyList();

        /// <summary>
        /// Five inbound arguments followed by two outputs: Blocks as a VARIANT and ChipID as a BSTR
        /// copied into a managed string. HexFile crosses only as a string, so nothing here opens or
        /// checks that file. PowerMode and Verification are sbytes, so values above 127 need an
        /// unchecked cast.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(212)]
        public virtual extern object ISSP_Init([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// Has no bridge, IC type or file argument. BlockID returns as a plain int next to the
        /// VARIANT result, and the caller must declare it even when it is not needed.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(213)]
        public virtual extern object ISSP_ProgramBlock(out int BlockID);

        /// <summary>
        /// No arguments; the server's answer comes back only in the VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(214)]
        public virtual extern object ISSP_Abort();

        /// <summary>
        /// Matches the ISSP_Init signature parameter for parameter, including Verification coming
        /// before the two outputs; compare ISSP_ProgramAllEx, which moves it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(215)]
        public virtual extern object ISSP_ProgramAll([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// The timeout is passed unchanged as a 32-bit int, with no range check or unit conversion
        /// on this side, and nothing returns.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(216)]
        public virtual extern void SetTimeoutPeriod([global::System.Runtime.InteropServices.InAttribute()] int timeout);

        /// <summary>
        /// No input; the VARIANT result must be cast by the caller to its runtime type.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(217)]
        public virtual extern object ISSP_GetFamilyList();

        /// <summary>
        /// Family crosses as a BSTR; the matching list returns in the VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(218)]
        public virtual extern object ISSP_GetFamilyICsList([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Family);

        /// <summary>
        /// Returns three out values besides the VARIANT result: Pins and Flash as ints and
        /// PowerMode as an sbyte. That sbyte has the same type as the PowerMode input of ISSP_Init
        /// and its variants, so it can be passed back without conversion.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(219)]
        public virtual extern object ISSP_GetICInfo([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, out int Pins, out int Flash, out sbyte PowerMode);

        /// <summary>
        /// PowerStatus comes back as a signed byte through an out parameter, separate from the
        /// VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(220)]
        public virtual extern object IsPowerDetected([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, out sbyte PowerStatus);

        /// <summary>
        /// Has exactly the same parameter list and output types as ISSP_Init; only the DispId, 221,
        /// tells the two apart at the dispatch level.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(221)]
        public virtual extern object ISSP_InitEx([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// Same shape as ISSP_ProgramBlock: no inbound arguments, BlockID as an out int, and a
        /// VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(222)]
        public virtual extern object ISSP_ProgramBlockEx(out int BlockID);

        /// <summary>
        /// Same shape as ISSP_Abort: no arguments and a VARIANT result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(223)]
        public virtual extern object ISSP_AbortEx();

        /// <summary>
        /// Verification comes last here, after the Blocks and ChipID outputs, whereas
        /// ISSP_ProgramAll takes it before them. A call copied from ISSP_ProgramAll therefore needs
        /// its arguments rearranged, and the declaration itself must keep this order to match the
        /// server's signature.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.InteropServices.DispIdAttribute(224)]
        public virtual extern object ISSP_ProgramAllEx([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification);

        /// <summary>
        /// VoltageSource goes in and the result comes back as signed bytes, so codes above 127 need
        /// unchecked casts in both directions.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(225)]
        public virtual extern sbyte SetThreshold([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] sbyte VoltageSource);

        /// <summary>
        /// ThresholdFine is a signed byte, limited to -128 through 127, and the result is also an
        /// sbyte.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(226)]
        public virtual extern sbyte SetThresholdFine([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] sbyte ThresholdFine);

        /// <summary>
        /// Returns three signed bytes: the result plus VoltageSource and ThresholdFine as outs,
        /// matching the argument types of SetThreshold and SetThresholdFine so the values can be
        /// written back unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(227)]
        public virtual extern sbyte GetThreshold([global::System.Runtime.InteropServices.InAttribute()][global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, out sbyte VoltageSource, out sbyte ThresholdFine);

        /// <summary>
        /// Takes the same ProcessID as InitUSB2IIC but returns an int, so the caller gets a value
        /// to inspect besides the exception path.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(228)]
        public virtual extern int InitUSB2IIC_Ex([global::System.Runtime.InteropServices.InAttribute()] int ProcessID);

        /// <summary>
        /// The runtime supplies add and remove, routing them through the event provider declared
        /// with IUSB2IICcomEvents_Event, which advises a sink on the server's connection point. A
        /// handler that is never removed stays advised until that provider's Finalize unadvises
        /// every remaining sink.
        /// </summary>
        public virtual extern event IUSB2IICcomEvents_BridgeConnectedEventHandler BridgeConnected;

        /// <summary>
        /// Subscribes through the same provider and connection point as BridgeConnected, with its
        /// own delegate type.
        /// </summary>
        public virtual extern event IUSB2IICcomEvents_BridgeDisconnectedEventHandler BridgeDisconnected;

        /// <summary>
        /// Wired the same way as the bridge events; the handler signature is fixed by the
        /// TransferFinished delegate type.
        /// </summary>
        public virtual extern event IUSB2IICcomEvents_TransferFinishedEventHandler TransferFinished;

        /// <summary>
        /// Wired the same way as the other three events; removing the handler unadvises its sink
        /// through the provider.
        /// </summary>
        public virtual extern event IUSB2IICcomEvents_TransferErrorEventHandler TransferError;
    }
}
