/*
 * Declares native entry points that managed code calls directly, and adds managed helpers that
 * take native objects apart by fixed byte offsets. The externs cover narrow and wide strings, C++
 * exception objects, a database handle with table, row and cell access, date-time parts, FreeImage
 * bitmap loading, and stream and sentry objects. The helpers tear objects down through those
 * externs: SStringDestruct, GStringDestruct and ColumnDestruct forward to the string destructors,
 * and the vector helpers destroy element ranges, free the storage block with delete and zero the
 * header words. The vector helpers read stored pointers as 32-bit uint values, so the layouts they
 * expect use 4-byte pointers.
 */
using System;
using Evvono;
using System.Reflection;
using Fenterel;
using System.CodeDom.Compiler;

/// <summary>
/// Holds only static members: bodiless extern methods implemented in native code, followed by
/// managed helpers built on a few of them.
/// </summary>
class Module
{
    /// <summary>
    /// Every extern here carries the same pair of attributes: MethodImplOptions.Unmanaged with
    /// PreserveSig marks the body as native code called with its signature exactly as written, and
    /// SuppressUnmanagedCodeSecurity skips the code access security stack walk on each call. This
    /// overload and the one taking sbyte* differ only in their second pointer type, so the C#
    /// argument type picks between them.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.e* StringConstruct(std.e* a0, std.e* a1);
    /// <summary>
    /// Two ExceptionConstruct overloads exist, one taking only the exception storage and one taking
    /// a second exception pointer; SpecialName is set on these Construct methods as on the others.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe exception* ExceptionConstruct(exception* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void ExceptionDestruct(exception* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void StringDestruct(std.e* a0);
    /// <summary>
    /// Returns an 8-bit character pointer for a std.e; LogicErrorWhat below depends on this call.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* StringCStr(std.e* a0);
    /// <summary>
    /// Receives the block start that the vector helpers read from offset 4 of a vector header.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void delete(void* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void ReleaseBlock(void* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe exception* ExceptionConstruct(exception* a0, exception* a1);
    /// <summary>
    /// The __Cxx externs and _CxxThrowException are the C++ runtime's exception helpers; they pass
    /// raw void* blocks, and _CxxThrowException takes the thrown object together with its
    /// _s__ThrowInfo description.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void __CxxUnregisterExceptionObject(void* a0, int a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void _CxxThrowException(void* a0, _s__ThrowInfo* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxRegisterExceptionObject(void* a0, void* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern int __CxxQueryExceptionSize();
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxDetectRethrow(void* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxExceptionFilter(void* a0, void* a1, int a2, void* a3);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe GSerializable* SerializableConstruct(GSerializable* a0);
    /// <summary>
    /// Differs from the first StringConstruct overload by taking an 8-bit character pointer as its
    /// source.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.e* StringConstruct(std.e* a0, sbyte* a1);
    /// <summary>
    /// The @ prefix lets the C# keyword new serve as a method name; the size is a uint, so one
    /// request cannot exceed uint.MaxValue bytes.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* @new(uint a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void WideStringDestruct(std.f* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.f* WideStringAssign(std.f* a0, std.f* a1);
    /// <summary>
    /// Takes 16-bit characters through ushort*; GStringDestruct below releases a GString through
    /// WideStringDestruct.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe GString* GStringConstruct(GString* a0, ushort* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.f* WideStringConstruct(std.f* a0);
    /// <summary>
    /// Takes the database handle, a GSString and a table pointer and returns an int; ToSString
    /// produces a GSString* of the type this second parameter needs.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int FirebirdQuery(DB.GFirebird* a0, GSString* a1, DB.GTable* a2);
    /// <summary>
    /// Turns a GString into a GSString given as a1 and returns a GSString pointer.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe GSString* ToSString(GString* a0, GSString* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void TableDestruct(DB.GTable* a0);
    /// <summary>
    /// The row and cell lookups take uint indexes, the same type that TableRowCount and
    /// TableColumnCount return.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe DB.GRow* TableGetRow(DB.GTable* a0, uint a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe DB.GCell* RowGetCell(DB.GRow* a0, uint a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* CellText(DB.GCell* a0);
    /// <summary>
    /// Standard C strstr: returns a pointer into a0 at the first occurrence of a1, or null when a1
    /// does not occur.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* strstr(sbyte* a0, sbyte* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint TableRowCount(DB.GTable* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe DB.GFirebird* FirebirdConstruct(DB.GFirebird* a0);
    /// <summary>
    /// MarshalAs U1 reads the native return as a single byte; without it the default marshalling
    /// would expect a 4-byte Win32 BOOL and read bytes the native side never set. SentryIsValid,
    /// StreamGood, UncaughtException and CompareValues use the same rule.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static extern unsafe bool FirebirdConnect(DB.GFirebird* a0, sbyte* a1);
    /// <summary>
    /// The five component externs each return a ulong read from the same GDateTime; DateTimeValue
    /// returns a long, the same type DateTimeConstruct accepts as its second argument.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong DateTimeComponent1(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong DateTimeComponent2(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong DateTimeComponent3(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong DateTimeComponent4(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong DateTimeComponent5(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe long DateTimeValue(GDateTime* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe GDateTime* DateTimeConstruct(GDateTime* a0, long a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int CellInt(DB.GCell* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint TableColumnCount(DB.GTable* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void TableClear(DB.GTable* a0);
    /// <summary>
    /// FreeImage calls: FreeImage_Load takes a format, a file name and flags and returns an
    /// FIBITMAP*, which stays valid until FreeImage_Unload; GetBits, GetPitch, GetWidth and
    /// GetHeight describe its pixel memory, with the pitch giving bytes per scanline.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void FreeImage_Unload(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint FreeImage_GetPitch(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint FreeImage_GetHeight(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint FreeImage_GetWidth(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe byte* FreeImage_GetBits(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int FreeImage_GetColorType(FIBITMAP* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe FIBITMAP* FreeImage_Load(int a0, sbyte* a1, int a2);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void StreamBufferLock(std.aq* a0);
    /// <summary>
    /// Maps a std.j to the std.aq type that the lock, unlock and put-char externs take.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.aq* GetStreamBuffer(std.j* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void StreamBufferUnlock(std.aq* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static extern unsafe bool SentryIsValid(std.bx.sentry* a0);
    /// <summary>
    /// The sentry externs take caller-provided storage for std.bx.sentry or its _Sentry_base
    /// together with the std.bx it belongs to.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.bx._Sentry_base* SentryBaseConstruct(std.bx._Sentry_base* a0, std.bx* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void SentryBaseDestruct(std.bx._Sentry_base* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.e* StringAppend(std.e* a0, std.e* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.f* WideStringAppend(std.f* a0, std.f* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.f* WideStringConstruct(std.f* a0, std.f* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static extern unsafe bool StreamGood(std.ios_base* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static extern bool UncaughtException();
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.CompilerServices.SpecialName]
    public static extern unsafe std.bx.sentry* SentryConstruct(std.bx.sentry* a0, std.bx* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void SentryDestruct(std.bx.sentry* a0);
    /// <summary>
    /// Two StreamFlags overloads exist, one with an extra int argument; the argument count picks
    /// between them.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int StreamFlags(std.ios_base* a0, int a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void StreamSetState(std.j* a0, int a1, bool a2);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static extern unsafe bool CompareValues(int* a0, int* a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern int CharEof();
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int StreamFlags(std.ios_base* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint StringLength(std.e* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* StringAt(std.e* a0, uint a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte StreamFill(std.j* a0);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int StreamBufferPutChar(std.aq* a0, sbyte a1);
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int StreamWidth(std.ios_base* a0);

    /// <summary>
    /// Treats byte 12 of the logic_error as the start of a std.e and returns StringCStr of it; the
    /// offset is fixed, so any other object layout makes this read unrelated memory.
    /// </summary>
    public static unsafe sbyte* LogicErrorWhat(std.logic_error* error)
    {
        return StringCStr((std.e*)((nint)error + 12));
    }

    /// <summary>
    /// A GSString is destroyed as the std.e at its start; no other member of it is touched here.
    /// </summary>
    public static unsafe void SStringDestruct(GSString* text)
    {
        StringDestruct((std.e*)text);
    }

    /// <summary>
    /// Frees a vector's storage block and empties its header. The uint at offset 4 is the block
    /// start; if it is zero, delete is skipped, and in both cases the words at 4, 8 and 12 are then
    /// set to zero, so a second call finds start 0 and does nothing more. Unlike TidyColumnVector,
    /// no element gets a destructor call.
    /// </summary>
    public static unsafe void TidyVector(std.bn* vector)
    {
        // The start is read as a 32-bit uint and cast back to void*, so this assumes 4-byte
        // pointers.
        uint start = *(uint*)((nint)vector + 4);
        // Zero marks a vector that owns no block, and delete is skipped for it.
        if (start != 0u)
        {
            delete((void*)start);
        }

        *(int*)((nint)vector + 4) = 0;
        *(int*)((nint)vector + 8) = 0;
        *(int*)((nint)vector + 12) = 0;
    }

    /// <summary>
    /// Does what TidyVector does, but first destroys each GCol from the start at offset 4 up to the
    /// end at offset 8. Example: with start S and end S+80, ColumnDestruct runs on S and S+40, then
    /// the block at S is deleted and the three header words are zeroed.
    /// </summary>
    public static unsafe void TidyColumnVector(std.bp* vector)
    {
        uint start = *(uint*)((nint)vector + 4);
        if (start != 0u)
        {
            // The default tag and the vector passed as the allocator argument only fill
            // DestroyColumnRange's signature; it reads neither.
            std._Nonscalar_ptr_iterator_tag tag = default;
            // ColumnDestruct reads each element, so it has to run before delete releases the block
            // that holds them.
            DestroyColumnRange((DB.GCol*)start, (DB.GCol*)(*(uint*)((nint)vector + 8)), (std.bo*)vector, tag);
            // The start is read again from +4 rather than taken from start. Both hold the same value,
            // because DestroyColumnRange does not write to the vector.
            delete((void*)(*(uint*)((nint)vector + 4)));
        }

        *(int*)((nint)vector + 4) = 0;
        *(int*)((nint)vector + 8) = 0;
        *(int*)((nint)vector + 12) = 0;
    }

    /// <summary>
    /// Repeats TidyColumnVector step for step, so any change to the offsets or to the order
    /// destroy-then-delete-then-zero has to be made in both.
    /// </summary>
    public static unsafe void ReleaseColumnVector(std.bp* vector)
    {
        // A zero start means there is no block and no elements, so both the element teardown and
        // delete are skipped, and only the header words are zeroed.
        uint start = *(uint*)((nint)vector + 4);
        if (start != 0u)
        {
            std._Nonscalar_ptr_iterator_tag tag = default;
            // The end pointer comes from offset 8 and is read as a uint, like the start.
            DestroyColumnRange((DB.GCol*)start, (DB.GCol*)(*(uint*)((nint)vector + 8)), (std.bo*)vector, tag);
            // Frees the block only after every element in it has been destroyed.
            delete((void*)(*(uint*)((nint)vector + 4)));
        }

        *(int*)((nint)vector + 4) = 0;
        *(int*)((nint)vector + 8) = 0;
        *(int*)((nint)vector + 12) = 0;
    }

    /// <summary>
    /// Destroys the GCol elements from _First up to, but not including, _Last, without freeing the
    /// block or changing the vector header; the vector pointer is passed along only as the
    /// allocator argument.
    /// </summary>
    public static unsafe void DestroyColumns(std.bp* vector, DB.GCol* _First, DB.GCol* _Last)
    {
        std._Nonscalar_ptr_iterator_tag tag = default;
        DestroyColumnRange(_First, _Last, (std.bo*)(vector), tag);
    }

    /// <summary>
    /// Walks from _First to _Last in 40-byte steps, the GCol size this code assumes, calling
    /// ColumnDestruct on each. _Last must lie a whole multiple of 40 bytes past _First: with _First
    /// = P and _Last = P+120, columns at P, P+40 and P+80 are destroyed; an end off that grid never
    /// equals _First, and the loop runs past it.
    /// </summary>
    public static unsafe void DestroyColumnRange(DB.GCol* _First, DB.GCol* _Last, std.bo* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        // This test makes an empty range, where _First equals _Last, do nothing; the do-while
        // alone would destroy one column before testing.
        if (_First != _Last)
        {
            do
            {
                ColumnDestruct(_First);
                // Steps by bytes through nint rather than ++ on the pointer, so the stride is
                // exactly 40 whatever size the GCol struct declares.
                _First = (DB.GCol*)((nint)_First + 40);
            } while (_First != _Last);
        }
    }

    /// <summary>
    /// Only the std.e at offset 0 of the column is destroyed; the rest of its 40 bytes gets no call
    /// here.
    /// </summary>
    public static unsafe void ColumnDestruct(DB.GCol* column)
    {
        StringDestruct((std.e*)column);
    }

    /// <summary>
    /// A GString is torn down as the std.f at its start, through WideStringDestruct, in the same
    /// way that SStringDestruct handles the narrow string type.
    /// </summary>
    public static unsafe void GStringDestruct(GString* text)
    {
        WideStringDestruct((std.f*)text);
    }
}
