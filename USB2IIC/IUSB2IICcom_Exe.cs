/*
 * Declares the managed form of a COM component's interface, so each call leaves managed code and
 * runs inside the component. The file has no state or logic of its own. A string parameter or
 * result crosses as a BSTR, and a parameter or result typed object crosses as a VARIANT. Callers
 * therefore get plain object values back and must check their runtime type before casting. None of
 * the methods set PreserveSig, so a failing HRESULT from the component is raised as a COMException
 * instead of being returned. Most methods take a BridgeID string to name their target;
 * ISSP_ProgramBlock, ISSP_Abort and their Ex forms take none.
 */
namespace USB2IIC
{
    #pragma warning disable 0108

    /// <summary>
    /// The interface is matched to the COM type by this GUID, so it must not change while the
    /// registered component keeps it. TypeLibType 0x1040 marks a dual interface, so a late-bound
    /// call is selected by its DispId, and an early-bound one by its vtable slot: the methods stand
    /// in the component's order, which follows the DispIds.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("E0C25C98-93A6-4D0C-A58A-25A24CE993A6")]
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(0x1040)]
    public interface IUSB2IICcom_Exe
    {
        /// <summary>
        /// Renumbering or moving any of these methods would route calls to the wrong method on
        /// the component.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000001)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetBridgeList();

        /// <summary>
        /// BridgeID is sent as a BSTR. The recorded default is the one-character string "0", not
        /// the number zero or null, so a caller that relies on it sends that text. The list comes
        /// back as a VARIANT, like the result of GetBridgeList.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000002)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetDeviceList([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute("0")] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID);

        /// <summary>
        /// The arguments are positional and all seven must be given in this order. InData is sent
        /// as a VARIANT carrying whatever runtime type is boxed; a byte[] becomes a SAFEARRAY of
        /// unsigned bytes. DeviceAddr is a byte, so it is limited to 0 to 255, while the later
        /// methods take an int address. OutData is out-only, so no value goes in, and an empty
        /// VARIANT written back arrives as null.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000003)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object DataTransfer([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] byte DeviceAddr, [global::System.Runtime.InteropServices.InAttribute()] int Mode, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object InData, [global::System.Runtime.InteropServices.InAttribute()] int SyncMode, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object OutData);

        /// <summary>
        /// Both the argument and the result are sbyte, so they range from -128 to 127. A status
        /// byte above 127 has to be passed in its signed form; for example, 0x80 is written as
        /// unchecked((sbyte)0x80), which is -128. A result of -1 is the same bit pattern as 0xFF.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000004)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        sbyte GetBridgeStatus([global::System.Runtime.InteropServices.InAttribute()] sbyte WhatStatus);

        /// <summary>
        /// Takes no bridge and returns nothing, so any result can reach the caller only as a
        /// COMException raised from a failing HRESULT.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000005)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AbortTransfer();

        /// <summary>
        /// Takes no arguments and returns nothing; any failure is raised as an exception, not
        /// returned as a value.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000006)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void InitUSB();

        /// <summary>
        /// Has the same shape as InitUSB, with no arguments and no result.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000007)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UnInitUSB();

        /// <summary>
        /// Compared with DataTransfer, this call has no Mode, InData, SyncMode or out parameter.
        /// Anything it produces comes back only through the VARIANT it returns.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000008)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object DataTransferBurst([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] byte DeviceAddr, [global::System.Runtime.InteropServices.InAttribute()] int DataLen);

        /// <summary>
        /// Returns nothing; BridgeID is the only input and is sent as a BSTR.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x00000009)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopBurstMode([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID);

        /// <summary>
        /// The DispIds jump from 0x09 to 0xc9, which is 201 in decimal, and then rise by one for
        /// each method up to 0xe4. Late binding looks a method up by its number, so the gap causes
        /// no harm as long as each number matches the component.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000c9)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SetPower([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int Power);

        /// <summary>
        /// Speed is passed by value as a 32-bit int; the result is a VARIANT that the caller has to
        /// type-check.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000ca)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SetSpeed([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int Speed);

        /// <summary>
        /// A caller gets three separate values: the returned VARIANT and the two out VARIANTs Power
        /// and Speed. Each one can hold a different runtime type and needs its own check before
        /// use.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000cb)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetPowerSpeed([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Power, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Speed);

        /// <summary>
        /// Version is out-only and arrives as a VARIANT. The returned VARIANT is a separate value
        /// from it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000cc)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetBridgeVersion([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Version);

        /// <summary>
        /// Takes only the BridgeID string and returns a VARIANT.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000cd)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ResetBridge([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID);

        /// <summary>
        /// Data is sent as a VARIANT in the same way as DataTransfer's InData. DeviceAddress is an
        /// int here, so the signature accepts values outside 0 to 255, and only the component
        /// decides what happens with them.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000ce)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SendIICdata([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Data);

        /// <summary>
        /// Unlike most methods here, the result is a plain int and not a VARIANT. The data read is
        /// returned only through the out VARIANT DataIn, which the caller must type-check.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000cf)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ReadIICdata([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object DataIn);

        /// <summary>
        /// ReadAddr comes before DataLen and is sent as a VARIANT, so it may be any type the caller
        /// boxes, such as an int or a byte[]. The read data comes back in DataIn, and the result is
        /// an int, as in ReadIICdata.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d0)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ReadIICdataReg([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] int DeviceAddress, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object ReadAddr, [global::System.Runtime.InteropServices.InAttribute()] int DataLen, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object DataIn);

        /// <summary>
        /// The BSTR result is turned into a managed string. MsgCode is a plain int.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d1)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string GetStatusMsg([global::System.Runtime.InteropServices.InAttribute()] int MsgCode);

        /// <summary>
        /// Returns nothing. InitUSB2IIC_Ex takes the same int ProcessID argument but returns an
        /// int.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d2)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void InitUSB2IIC([global::System.Runtime.InteropServices.InAttribute()] int ProcessID);

        /// <summary>
        /// Takes no arguments and returns a VARIANT. It is a separate entry from
        /// ISSP_GetFamilyList, with its own DispId.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d3)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_GetSupportedFamilyList();

        /// <summary>
        /// Takes five inputs, in the order BridgeID, ICtype, PowerMode, HexFile and Verification;
        /// PowerMode and Verification are sbyte. It has two out-only results: Blocks arrives as a
        /// VARIANT and ChipID as a BSTR that becomes a string.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d4)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_Init([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// The only parameter is the out-only BlockID. No bridge, file or IC type is passed, so any
        /// of these that the call uses cannot come from this call.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d5)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_ProgramBlock([global::System.Runtime.InteropServices.OutAttribute()] out int BlockID);

        /// <summary>
        /// Takes no arguments and names no bridge; it returns a VARIANT.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d6)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_Abort();

        /// <summary>
        /// Uses the same parameter list and order as ISSP_Init, including the two out results
        /// Blocks and ChipID, but is reached through its own DispId, 0xd7.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d7)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_ProgramAll([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// The timeout is a plain int with no unit given in the signature. The call returns
        /// nothing, so a failure can surface only as an exception.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d8)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetTimeoutPeriod([global::System.Runtime.InteropServices.InAttribute()] int timeout);

        /// <summary>
        /// Has the same shape as ISSP_GetSupportedFamilyList, with no arguments and a VARIANT
        /// result, but a different DispId.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000d9)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_GetFamilyList();

        /// <summary>
        /// Family is sent as a BSTR, and the list comes back as a VARIANT.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000da)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_GetFamilyICsList([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Family);

        /// <summary>
        /// Pins, Flash and PowerMode lack OutAttribute, but C# out already marks them as out-only,
        /// so they are marshalled like the other out parameters. PowerMode is an sbyte, the same
        /// type that ISSP_Init and ISSP_ProgramAll take for it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000db)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_GetICInfo([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, out int Pins, out int Flash, out sbyte PowerMode);

        /// <summary>
        /// Gives two results: the VARIANT return and the sbyte PowerStatus written through out.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000dc)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object IsPowerDetected([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, out sbyte PowerStatus);

        /// <summary>
        /// Has exactly the same signature as ISSP_Init but is a separate entry with DispId 0xdd.
        /// Calling one of them never reaches the other.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000dd)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_InitEx([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID);

        /// <summary>
        /// Has the same shape as ISSP_ProgramBlock, with only an out BlockID, but uses its own
        /// DispId, 0xde.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000de)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_ProgramBlockEx([global::System.Runtime.InteropServices.OutAttribute()] out int BlockID);

        /// <summary>
        /// Has the same shape as ISSP_Abort, with no arguments and a VARIANT result.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000df)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_AbortEx();

        /// <summary>
        /// Verification comes last here, after the out parameters Blocks and ChipID, whereas
        /// ISSP_ProgramAll and ISSP_InitEx take it before them. A call copied from ISSP_ProgramAll
        /// must move that argument or it will not compile.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000e0)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object ISSP_ProgramAllEx([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ICtype, [global::System.Runtime.InteropServices.InAttribute()] sbyte PowerMode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HexFile, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] out object Blocks, [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] out string ChipID, [global::System.Runtime.InteropServices.InAttribute()] sbyte Verification);

        /// <summary>
        /// VoltageSource and the result are both sbyte, so each ranges from -128 to 127.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000e1)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        sbyte SetThreshold([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] sbyte VoltageSource);

        /// <summary>
        /// ThresholdFine is an sbyte, and the result is also an sbyte.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000e2)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        sbyte SetThresholdFine([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, [global::System.Runtime.InteropServices.InAttribute()] sbyte ThresholdFine);

        /// <summary>
        /// The two out values are sbyte, the same type that SetThreshold and SetThresholdFine take.
        /// Values read here can therefore be passed back to them without conversion. The return
        /// value is a separate sbyte.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000e3)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        sbyte GetThreshold([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string BridgeID, out sbyte VoltageSource, out sbyte ThresholdFine);

        /// <summary>
        /// Takes the same argument as InitUSB2IIC but returns an int. Its DispId, 0xe4, is 228 in
        /// decimal and is the highest in the interface.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x000000e4)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int InitUSB2IIC_Ex([global::System.Runtime.InteropServices.InAttribute()] int ProcessID);
    }

    #pragma warning restore 0108
}
