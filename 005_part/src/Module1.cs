/*
 * Lets managed code call a set of native libraries and the C runtime, and runs the start-up and
 * shut-down bookkeeping for a module that mixes managed and native code. Most members are
 * unmanaged entry points: geometry, database, tracer and C runtime functions reached through raw
 * pointers. Instance methods use the thiscall convention, so the first pointer argument is the
 * object. Small helpers work on raw memory: float three-vectors, UTF-8 conversion and object-id
 * comparison. The lifecycle half counts app domains with Interlocked operations and keeps an error
 * message in a GC handle so a failed stage can be named in a ModuleLoadException. When the last
 * domain unloads, it tears down per-domain state and then per-process state, using static fields
 * that every path shares.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using System.Diagnostics;
using d;

internal partial class Module1
{
	/// <summary>
	/// Zero until DomainUnload swaps it to 1 with Interlocked.Exchange, and that swap lets only the
	/// first unload event run teardown. FixedAddressValueType, used on every field here, keeps the
	/// static at one address for the life of the domain, so native code may hold a pointer to it.
	/// </summary>
	[FixedAddressValueType]
	internal static int Uninitialized;

	/// <summary>
	/// One of four progress markers; each has its own Reset method below that puts it back to
	/// NotStarted, and resetting one leaves the other three untouched.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress.State ProgressState1;

	/// <summary>
	/// ResetDomainFlag puts this back to false; nothing else in this class writes it.
	/// </summary>
	[FixedAddressValueType]
	internal static bool DomainFlag;

	[FixedAddressValueType]
	internal static Progress.State ProgressState2;

	/// <summary>
	/// DomainUnload does nothing while this is zero, so an unload event seen before it is set tears
	/// nothing down; ResetInitialized sets it back to zero.
	/// </summary>
	[FixedAddressValueType]
	internal static int Initialized;

	[FixedAddressValueType]
	internal static Progress.State ProgressState3;

	[FixedAddressValueType]
	internal static Progress.State ProgressState4;

	/// <summary>
	/// Capacity of the app-domain exit list in entries; _initatexit_app_domain sets it to 32, which
	/// matches the 128 bytes it allocates at 4 bytes per 32-bit function pointer.
	/// </summary>
	[FixedAddressValueType]
	internal static uint __exit_list_size_app_domain;

	/// <summary>
	/// Start of the app-domain exit list, stored in the form EncodePointer produced, so it has to
	/// go through DecodePointer before anything dereferences it.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// End of the used part of the same list, also encoded; _initatexit_app_domain sets it equal to
	/// the start, which is how an empty list is represented.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Raw value of a GCHandle; GetLockHandle turns it back into a handle only when it is non-null,
	/// and SetLockObject clears it before storing a new lock object.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static void* GCHandlePointer;

	/// <summary>
	/// Number of AddReference calls not yet matched by RemoveReference; reaching zero destroys the
	/// lock object. It is changed with plain reads and writes, not Interlocked operations.
	/// </summary>
	[FixedAddressValueType]
	internal static int ReferenceCount;

	/// <summary>
	/// Reverses EncodePointer with a per-process secret, so DecodePointer(EncodePointer(p)) gives
	/// back p; the exit-list pointers above are kept encoded and need this before use.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	public unsafe static extern void* DecodePointer(void* Ptr);

	/// <summary>
	/// Returns the encoded form of a null pointer. An encoded null is generally not zero, so an
	/// encoded slot is compared with this value rather than with null.
	/// </summary>
	[DllImport("MSVCR100.dll", EntryPoint = "_encoded_null", CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	public unsafe static extern void* _encoded_null();

	[DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	public unsafe static extern void* EncodePointer(void* Ptr);

	/// <summary>
	/// Constructor binding: p0 is uninitialised storage for the object, the native constructor
	/// fills it in place and returns the same pointer, so the caller owns and sizes that storage.
	/// SuppressUnmanagedCodeSecurity skips the per-call permission stack walk, and SetLastError
	/// makes the marshaler capture the last Win32 error after each call.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGeVector3d@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* ConstructVector3d(AcGeVector3d* p0);

	/// <summary>
	/// Copy-constructs into the storage p0 from the existing vector p1; both must point at memory
	/// of the vector's size.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGeVector3d@@QAE@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* ConstructVector3d(AcGeVector3d* p0, AcGeVector3d* p1);

	/// <summary>
	/// Builds a vector in p0 from the three components p1, p2 and p3.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGeVector3d@@QAE@NNN@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* ConstructVector3d(AcGeVector3d* p0, double p1, double p2, double p3);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGeVector3d@@QAE@ABV0@N@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* ConstructScaledVector3d(AcGeVector3d* p0, AcGeVector3d* p1, double p2);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?length@AcGeVector3d@@QBENH@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern double Vector3dLength(AcGeVector3d* p0, uint p1);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?asArray@AcGeVector3d@@QAENXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern double* Vector3dAsArray(AcGeVector3d* p0, uint p1);

	/// <summary>
	/// Point constructors follow the same in-place pattern as the vector ones: p0 is the storage
	/// and is returned.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGePoint3d@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* ConstructPoint3d(AcGePoint3d* p0);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGePoint3d@@QAE@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* ConstructPoint3d(AcGePoint3d* p0, AcGePoint3d* p1);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGePoint3d@@QAE@NNN@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* ConstructPoint3d(AcGePoint3d* p0, double p1, double p2, double p3);

	/// <summary>
	/// Compares p0 with p1 under the tolerance object p2. MarshalAs U1 reads the native one-byte
	/// bool; default BOOL marshaling would read four bytes and pick up whatever follows the flag.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isEqualTo@AcGePoint3d@@QBE_NABV1@ABVAcGeTol@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool Point3dIsEqualTo(AcGePoint3d* p0, AcGePoint3d* p1, AcGeTol* p2);

	/// <summary>
	/// Same one-byte return rule as above; this form takes no tolerance argument.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?operator__@AcGePoint3d@@QBE_NABV1@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool Point3dEquals(AcGePoint3d* p0, AcGePoint3d* p1);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??6AcGePoint3d@@QBE?AVAcGePoint2d@@ABVAcGeMatrix3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* Point3dWithVector(AcGePoint3d* p0, AcGePoint3d* p1, AcGeVector3d* p2);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?asAxb@?$PointLine3dTempl@VAcGePoint3d@@VAcGeVector3d@@@@QBE?AVAcGePoint3d@@ABV2@ABVAcGeVector3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* PointVectorOperation(AcGePoint3d* p0, AcGePoint3d* p1, AcGeVector3d* p2);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??M?$PointLine3dTempl@VAcGePoint3d@@VAcGeVector3d@@@@QBE?AVAcGeVector3d@@ABVAcGePoint3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* PointVectorOperation(AcGePoint3d* p0, AcGeVector3d* p1, AcGePoint3d* p2);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?asArray@AcGePoint3d@@QAENXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern double* Point3dAsArray(AcGePoint3d* p0, uint p1);

	/// <summary>
	/// Transforms the line p0 in place by the matrix p1 and returns a pointer to the line.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?transformBy@AcGeLine3d@@QAEAAV1@ABVAcGeMatrix3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeLine3d* Line3dTransformBy(AcGeLine3d* p0, AcGeMatrix3d* p1);

	/// <summary>
	/// Destructor bindings like this one run the native destructor on the object at p0 but do not
	/// free its storage; the memory stays with whoever allocated it.
	/// </summary>
	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtSun@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtSun(nXtSun* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtMapping@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtMapping(nXtMapping* p0);

	/// <summary>
	/// Double-precision C runtime sin; the float overloads further down widen to double and call
	/// this.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "sin", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern double sin(double p0);

	/// <summary>
	/// Returns the layer record's off flag, marshalled as a one-byte bool.
	/// </summary>
	[DllImport("AcDbAcLayerItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isOff@AcDbLayerTableRecord@@QBE_NXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool LayerIsOff(AcDbLayerTableRecord* p0);

	[DllImport("AcDbAcLayerItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isLocked@AcDbLayerTableRecord@@QBE_NXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool LayerIsLocked(AcDbLayerTableRecord* p0);

	/// <summary>
	/// The native method returns an object id by value, so under the C++ ABI used here the caller
	/// passes result storage in p1 and receives that same pointer back.
	/// </summary>
	[DllImport("AcDbAcLayerItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?material@AcDbLayerTableRecord@@QBE?AVAcDbObjectId@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbObjectId* LayerMaterial(AcDbLayerTableRecord* p0, AcDbObjectId* p1);

	[DllImport("AcTcMWInterface19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtIntArray@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtIntArray* ConstructNxtIntArray(nXtIntArray* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtLight@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtLight* ConstructNxtLight(nXtLight* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtLight@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtLight(nXtLight* p0);

	/// <summary>
	/// Double-precision fabs; see fabsf for why the float overloads cast before calling it.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fabs", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern double fabs(double p0);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?newIterator@AcDbDictionary@@QAE?AVAcDbDictionaryIterator@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbDictionaryIterator* DictionaryNewIterator(AcDbDictionary* p0, AcDbDictionaryIterator* p1);

	/// <summary>
	/// Copies the wide string p2 into p0, where p1 is the capacity of p0 in characters including
	/// the terminator; it returns 0 on success and a nonzero error code when the source does not
	/// fit or a pointer is null.
	/// </summary>
	[DllImport("msvcr100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "wcscpy_s", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int wcscpy_s(char* p0, uint p1, char* p2);

	[DllImport("AcTcMWInterface19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtBlockDef@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtBlockDef* ConstructNxtBlockDef(nXtBlockDef* p0);

	[DllImport("AcTcMWInterface19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtBlockDef@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtBlockDef(nXtBlockDef* p0);

	[DllImport("AcTcMWInterface19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtPlant@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtPlant(nXtPlant* p0);

	[DllImport("msvcr100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "abs", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern int abs(int p0);

	/// <summary>
	/// Declared with MethodImplOptions.Unmanaged and no DllImport, so the implementation is native
	/// code inside this module rather than an export of a separate DLL; the other bare extern
	/// declarations below follow the same rule.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* BinaryDataDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void BinaryDataFree(CArAcBinaryData* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0CArLight@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArLight* ConstructArLight(CArLight* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1CArLight@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyArLight(CArLight* p0);

	/// <summary>
	/// Assignment copies the contents of p1 into the already constructed light p0 and returns p0,
	/// unlike the constructor, which expects raw storage.
	/// </summary>
	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??4CArLight@@QAEAAV0@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArLight* AssignArLight(CArLight* p0, CArLight* p1);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?describe@CArLight@@QAEPAGXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern char* DescribeArLight(CArLight* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?create@CArLight@@QAEXPAG@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void CreateArLight(CArLight* p0, char* p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtTexture@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtTexture(nXtTexture* p0);

	/// <summary>
	/// Returns nonzero when p0 is neither infinite nor NaN, and zero otherwise.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_finite", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern int _finite(double p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DocAssertReadEnabled(CArAcDoc* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int DocAnalyseEntity(CArAcDoc* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* DocConvertTo(CArAcDoc* p0, AcGePoint3d* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int DocGetLayerIndex(CArAcDoc* p0, AcDbObjectId* p1, int* p2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int DocGetMaterialIndexForLayer(CArAcDoc* p0, AcDbObjectId* p1);

	/// <summary>
	/// Transforms the vector p0 in place by the matrix p1 and returns a pointer to the vector.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?transformBy@AcGeVector3d@@QAEAAV1@ABVAcGeMatrix3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* Vector3dTransformBy(AcGeVector3d* p0, AcGeMatrix3d* p1);

	/// <summary>
	/// Parallel test of p0 against p1 under tolerance p2, read back as a one-byte bool.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isParallelTo@AcGeVector3d@@QBE_NABV1@ABVAcGeTol@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool Vector3dIsParallelTo(AcGeVector3d* p0, AcGeVector3d* p1, AcGeTol* p2);

	/// <summary>
	/// crossProduct returns a vector by value, so p1 is the result storage and p2 the other
	/// operand; the product p0 × p2 is written into p1.
	/// </summary>
	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?crossProduct@AcGeVector3d@@QBE?AV1@ABV1@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* Vector3dCrossProduct(AcGeVector3d* p0, AcGeVector3d* p1, AcGeVector3d* p2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void ToolkitUpdate(CArAcToolkit* p0);

	/// <summary>
	/// Declared as returning void, so the caller keeps its own pointer to the storage it passed in.
	/// </summary>
	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtTransform@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void ConstructNxtTransform(nXtTransform* p0);

	[DllImport("AcDbAcDbEntItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?appName@AcRxClass@@QBEPBGXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern char* RxClassAppName(AcRxClass* p0);

	[DllImport("AcDbAcDbEntItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?name@AcRxClass@@QBEPBGXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern char* RxClassName(AcRxClass* p0);

	/// <summary>
	/// Reports whether class p0 derives from p1, marshalled as a one-byte bool.
	/// </summary>
	[DllImport("AcDbAcDbEntItem19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isDerivedFrom@AcRxClass@@QBE_NPBV1@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool RxClassIsDerivedFrom(AcRxClass* p0, AcRxClass* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArAcTriangulator* ConstructTriangulator(CArAcTriangulator* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyTriangulator(CArAcTriangulator* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void TriangulatorAddVertex(CArAcTriangulator* p0, int p1, int p2, int* p3, AcGePoint3d* p4);

	/// <summary>
	/// Sets vertex p1 of the polyline to the point p2 and reports the outcome as an ErrorStatus
	/// value rather than by throwing.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?setPointAt@AcDbPolyline@@QAE?AW4ErrorStatus@Acad@@IABVAcGePoint3d@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus PolylineSetPointAt(AcDbPolyline* p0, uint p1, AcGePoint3d* p2);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?area@AcDbPolyline@@QBENXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern double PolylineArea(AcDbPolyline* p0);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?normal@AcDbPolyline@@QBE?AVAcGeVector3d@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* PolylineNormal(AcDbPolyline* p0, AcGeVector3d* p1);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?numVerts@AcDbPolyline@@QBEIXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern uint PolylineNumVerts(AcDbPolyline* p0);

	/// <summary>
	/// p2 and p3 each receive one double for the vertex at index p1; the outcome comes back as an
	/// ErrorStatus value.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getPointAt@AcDbPolyline@@QBE?AW4ErrorStatus@Acad@@IAENAAN@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus PolylineGetPointAt(AcDbPolyline* p0, uint p1, double* p2, double* p3);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "?traceDocument@CArDoc@@SAXHPAVCArLight@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void TraceDocument(int p0, CArLight* p1);

	/// <summary>
	/// Returns true once the iterator has no more records, as a one-byte bool.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?done@AcDbSymbolTableIterator@@QAE_NXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool SymbolTableIteratorDone(AcDbSymbolTableIterator* p0);

	/// <summary>
	/// Both flags are marshalled as single bytes to match native bool parameters.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?setSkipHidden@AcDbSymbolTableIterator@@QAEX_N0@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void SymbolTableIteratorSetSkipHidden(AcDbSymbolTableIterator* p0, [MarshalAs(UnmanagedType.U1)] bool p1, [MarshalAs(UnmanagedType.U1)] bool p2);

	[DllImport("AcJSPC16.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acDocManagerPtr", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcApDocManager* acDocManagerPtr();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void TraceGroundPlane(CArAcGroundPlane* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* ObjectPropsDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArAcObjectProps* ConstructObjectProps(CArAcObjectProps* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyObjectProps(CArAcObjectProps* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int ObjectPropsTraceDocument(CArAcObjectProps* p0, AcDbObject* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* SubEntityTraitsDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArAcSubEntityTraits* AssignSubEntityTraits(CArAcSubEntityTraits* p0, CArAcSubEntityTraits* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroySubEntityTraits(CArAcSubEntityTraits* p0);

	/// <summary>
	/// C runtime acos; arguments outside -1 to 1 are a domain error.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acos", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern double acos(double p0);

	/// <summary>
	/// Despite its name this binds the C runtime free, as do FreeBlock, FreeBuffer, free and
	/// FreeAllocation; memory from malloc or AllocateMemory has to be released through one of
	/// these, not through Marshal.FreeHGlobal.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void delete(void* p0);

	/// <summary>
	/// A free function that returns a vector by value under cdecl: p0 is the result storage, p1 and
	/// p3 are vector operands and p2 a double.
	/// </summary>
	[DllImport("AcArRxC19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "?rotateBy@@YA?AVAcGeVector3d@@ABV1@NABV1@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeVector3d* RotateBy(AcGeVector3d* p0, AcGeVector3d* p1, double p2, AcGeVector3d* p3);

	/// <summary>
	/// Static comparison of two stub pointers; ObjectIdEquals and ObjectIdNotEquals feed it the
	/// stub read from each id.
	/// </summary>
	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "?c5ObjIdIsEqualTo@CArAcSubEntityTraits@@SA_NPAUAcDbStub@@0@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern bool c5ObjIdIsEqualTo(AcDbStub* p0, AcDbStub* p1);

	/// <summary>
	/// p2 receives the intersection point computed under the tolerance p3.
	/// </summary>
	[DllImport("AcArArxCol19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?intersectWith@AcGeLinearEnt3d@@QBEHABV1@AAVAcGePoint3d@@ABVAcGeTol@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int LinearEntIntersectWith(AcGeLinearEnt3d* p0, AcGeLinearEnt3d* p1, AcGePoint3d* p2, AcGeTol* p3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArUiLight* AssignUiLight(CArUiLight* p0, CArUiLight* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FreeUiLight(CArUiLight* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArUiLight* AssignUiLightFromLight(CArUiLight* p0, CArUiLight* p1);

	/// <summary>
	/// Returns the services object whose field at byte offset 8 HostDatabase reads.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acdbHostApplicationServices", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbHostApplicationServices* acdbHostApplicationServices();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* CommonDrawDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* VertexDataDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyCommonDraw(CArAcCommonDraw* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1CArArena@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyArena(CArArena* p0);

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FreeBlock(void* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtDecal@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtDecal(nXtDecal* p0);

	/// <summary>
	/// Copy-constructs a matrix into the storage p0 from p1.
	/// </summary>
	[DllImport("acgeNoCrt19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGeMatrix3d@@QAE@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeMatrix3d* CopyMatrix3d(AcGeMatrix3d* p0, AcGeMatrix3d* p1);

	/// <summary>
	/// Assigns p1 into the existing matrix p0 and returns p0.
	/// </summary>
	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??4AcGeMatrix3d@@QAEAAV0@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeMatrix3d* AssignMatrix3d(AcGeMatrix3d* p0, AcGeMatrix3d* p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtMaterial@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtMaterial* ConstructNxtMaterial(nXtMaterial* p0);

	/// <summary>
	/// Fills the already constructed p0 from the material p1.
	/// </summary>
	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getFromCArMaterial@nXtMaterial@@QAEXPBVCArMaterial@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void NxtMaterialFromArMaterial(nXtMaterial* p0, CArMaterial* p1);

	/// <summary>
	/// On success writes the opened object's pointer through p0; the id p1 is passed by value, p2
	/// selects the open mode, and failure is reported through the returned ErrorStatus.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acdbOpenAcDbObject", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus acdbOpenAcDbObject(AcDbObject** p0, AcDbObjectId p1, AcDb.OpenMode p2, [MarshalAs(UnmanagedType.U1)] bool p3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int CheckDecalCompleteness(CArAcDecalList* p0, AcDbObject* p1, int p2);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?createAndSetup@nXtLayer@@QAEPAVnXtLayerList@@PBD@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtLayer* NxtLayerCreateAndSetup(nXtLayer* p0, char* p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtLayer@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtLayer(nXtLayer* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "?desc@CArAcLight@@SAPAVAcRxClass@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* ArAcLightDesc();

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtMesh@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtMesh* ConstructNxtMesh(nXtMesh* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtMesh@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtMesh(nXtMesh* p0);

	/// <summary>
	/// Counts wide characters before the terminating zero; WideToUtf8 uses it to bound its loop.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "wcslen", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern uint wcslen(char* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?free@CArIntArray@@QAEXXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FreeIntArray(CArIntArray* p0);

	/// <summary>
	/// Blocks the calling thread for p0 milliseconds.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "Sleep", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void Sleep(uint p0);

	/// <summary>
	/// Writes a pointer to the current layer record, opened in mode p2, through p1.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getAt@AcDbLayerTableIterator@@QAE?AW4ErrorStatus@Acad@@AAPAVAcDbLayerTableRecord@@W4OpenMode@AcDb@@_N@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus LayerIteratorGetAt(AcDbLayerTableIterator* p0, AcDbLayerTableRecord** p1, AcDb.OpenMode p2, [MarshalAs(UnmanagedType.U1)] bool p3);

	/// <summary>
	/// Writes a pointer to the record's wide-character name through p1.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getName@AcDbSymbolTableRecord@@QAE?AW4ErrorStatus@Acad@@PAPAG@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus SymbolTableRecordGetName(AcDbSymbolTableRecord* p0, char** p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArAcLight* ConstructArAcLight(CArAcLight* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyArAcLight(CArAcLight* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int ArAcLightTraceDocument(CArAcLight* p0, AcDbEntity* p1, int p2);

	[DllImport("acge19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?set@AcGeLine3d@@QAEAAV1@ABVAcGePoint3d@@0@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeLine3d* Line3dSet(AcGeLine3d* p0, AcGePoint3d* p1, AcGePoint3d* p2);

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FreeBuffer(void* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* WalkPolyFacetMacroDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGePoint3d* GeometryPolygonPoints(CArAcGiGeometry* p0, AcGiVertexData** p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryFaceLoop(CArAcGiGeometry* p0, int* p1, int p2, int p3, int* p4, int* p5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryFace(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryExtrude(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryMesh(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void GeometryPath(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryPline(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryPolygon(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void GeometryPolypoint(CArAcGiGeometry* p0, AcDbEntity* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int GeometryXline(CArAcGiGeometry* p0, AcDbEntity* p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtSky@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtSky(nXtSky* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "?desc@CArAcClipPlaneObject@@SAPAVAcRxClass@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* ClipPlaneObjectDesc();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyClipPlaneObject(CArAcClipPlaneObject* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* FogDesc();

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtFile@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtFile(nXtFile* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0nXtInstance@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern nXtInstance* ConstructNxtInstance(nXtInstance* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtInstance@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtInstance(nXtInstance* p0);

	/// <summary>
	/// Writes the new iterator's pointer through p1; the two flags are single-byte bools.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?newIterator@AcDbLayerTable@@QAE?AW4ErrorStatus@Acad@@AAPAVAcDbLayerTableIterator@@_N1@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus LayerTableNewIterator(AcDbLayerTable* p0, AcDbLayerTableIterator** p1, [MarshalAs(UnmanagedType.U1)] bool p2, [MarshalAs(UnmanagedType.U1)] bool p3);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0CArInstance@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArInstance* ConstructArInstance(CArInstance* p0);

	/// <summary>
	/// Counts bytes, not characters, before the terminating zero; Utf8ToWide relies on that to
	/// bound its input loop.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "strlen", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern uint strlen(sbyte* p0);

	/// <summary>
	/// Returns null when the request cannot be met; the block must go back through the C runtime
	/// free.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "malloc", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void* malloc(uint p0);

	/// <summary>
	/// Compares at most p2 characters of two wide strings ignoring case and returns a negative,
	/// zero or positive result.
	/// </summary>
	[DllImport("msvcr100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_wcsnicmp", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int _wcsnicmp(char* p0, char* p1, uint p2);

	/// <summary>
	/// Copy-constructs a mapper into the storage p0 from p1.
	/// </summary>
	[DllImport("AcArArxCol19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0AcGiMapper@@QAE@ABV0@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGiMapper* CopyMapper(AcGiMapper* p0, AcGiMapper* p1);

	[DllImport("AcArArxCol19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1AcGiMapper@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyMapper(AcGiMapper* p0);

	[DllImport("AcArArxCol19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?projection@AcGiMapper@@QBE?AW4Projection@1@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGiMapper.Projection MapperProjection(AcGiMapper* p0);

	/// <summary>
	/// Returns a pointer to the matrix held inside the mapper rather than a copy, so it stays valid
	/// only as long as p0 does.
	/// </summary>
	[DllImport("AcArArxCol19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?worldToModel@AcGiMapper@@QBEABVAcGeMatrix3d@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcGeMatrix3d* MapperWorldToModel(AcGiMapper* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtGroup@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtGroup(nXtGroup* p0);

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void free(void* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FogFree(CArAcFog* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcRxClass* GeomConverterDesc();

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "cos", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern double cos(double p0);

	/// <summary>
	/// C runtime sqrt; a negative argument gives NaN.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "sqrt", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern double sqrt(double p0);

	/// <summary>
	/// Writes a pointer to the layer table, opened in mode p2, through p1.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getLayerTable@AcDbDatabase@@QBE?AW4ErrorStatus@Acad@@AAPAVAcDbLayerTable@@W4OpenMode@AcDb@@@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus DatabaseGetLayerTable(AcDbDatabase* p0, AcDbLayerTable** p1, AcDb.OpenMode p2);

	/// <summary>
	/// p1 is the result storage for the returned object id and p2 the colour number.
	/// </summary>
	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getAciLayerByColor@AcDbDatabase@@QBE?AVAcDbObjectId@@G@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbObjectId* DatabaseGetAciLayerByColor(AcDbDatabase* p0, AcDbObjectId* p1, ushort p2);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getGroupDictionary@AcDbDatabase@@QBE?AVAcDbObjectId@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbObjectId* DatabaseGetGroupDictionary(AcDbDatabase* p0, AcDbObjectId* p1);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getMLStyleDictionaryId@AcDbDatabase@@QBE?AVAcDbObjectId@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbObjectId* DatabaseGetMLStyleDictionaryId(AcDbDatabase* p0, AcDbObjectId* p1);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getMaterialDictionary@AcDbDatabase@@QBE?AVAcDbObjectId@@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern AcDbObjectId* DatabaseGetMaterialDictionary(AcDbDatabase* p0, AcDbObjectId* p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtLighting@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtLighting(nXtLighting* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??0CArMaterial@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern CArMaterial* ConstructArMaterial(CArMaterial* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1CArMaterial@@QAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyArMaterial(CArMaterial* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?getMapPath@CArMaterial@@QAEPAGH@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern char* ArMaterialGetMapPath(CArMaterial* p0, int p1);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?reset@CArMaterial@@QAEXXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void ArMaterialReset(CArMaterial* p0);

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "acutRelRb", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int acutRelRb(resbuf* p0);

	[DllImport("AcArTracer19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?isNullArPtr@CArArray@@QAE_NXZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void CheckArrayNullPtr(CArArray* p0);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtNode@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtNode(nXtNode* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern resbuf* gXdataGetSimple(int p0, resbuf* p1);

	/// <summary>
	/// A second binding of malloc under another name, with the same null-on-failure rule.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "malloc", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void* AllocateMemory(uint p0);

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void FreeAllocation(void* p0);

	[DllImport("AcDbCore19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "?recordGraphicsModified@AcDbObject@@AAE?AW4ErrorStatus@Acad@@_N@Z", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern Acad.ErrorStatus RecordGraphicsModified(AcDbObject* p0, [MarshalAs(UnmanagedType.U1)] bool p1);

	[DllImport("AcArDbObject19.dll", CallingConvention = CallingConvention.ThisCall, EntryPoint = "??1nXtPlantDef@@UAE@XZ", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void DestroyNxtPlantDef(nXtPlantDef* p0);

	/// <summary>
	/// Compares two wide strings ignoring case and returns a negative, zero or positive result.
	/// </summary>
	[DllImport("msvcr100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_wcsicmp", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int _wcsicmp(char* p0, char* p1);

	/// <summary>
	/// Copies p2 bytes from p1 to p0 and returns p0; the two ranges must not overlap.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "memcpy", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void* memcpy(void* p0, void* p1, uint p2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void* _getFiberPtrId();

	/// <summary>
	/// Ends the process with a C runtime error message selected by the code p0; it does not return.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_amsg_exit", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	internal static extern void _amsg_exit(int p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern void __security_init_cookie();

	/// <summary>
	/// Runs registered atexit handlers and flushes C runtime state without ending the process;
	/// UninitializeDefaultDomainCallback calls it only when this module owns native startup.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_cexit", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	internal static extern void _cexit();

	/// <summary>
	/// Calls the C++ terminate handler, which by default aborts the process.
	/// </summary>
	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "terminate", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	internal static extern void terminate();

	[DllImport("MSVCR100.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__FrameUnwindFilter", ExactSpelling = false, SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	internal unsafe static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

	/// <summary>
	/// The explicit cast to double selects the extern double overload. Without it the call would
	/// bind to fabs(float), which calls back into this method and recurses without end. Example:
	/// -2.5f widens to -2.5, fabs gives 2.5, and the result narrows back to 2.5f.
	/// </summary>
	internal static float fabsf(float _X)
	{
		return (float)fabs((double)_X);
	}

	/// <summary>
	/// Same widen, call and narrow pattern: 0f becomes cos(0.0) = 1.0 and returns 1f.
	/// </summary>
	internal static float cosf(float _X)
	{
		return (float)cos((double)_X);
	}

	internal static float sinf(float _X)
	{
		return (float)sin((double)_X);
	}

	internal static float sqrtf(float _X)
	{
		return (float)sqrt((double)_X);
	}

	/// <summary>
	/// The float overloads named like the C functions forward to the f-suffixed versions, which are
	/// the only place the widening cast to double happens.
	/// </summary>
	internal static float cos(float _X)
	{
		return cosf(_X);
	}

	internal static float fabs(float _X)
	{
		return fabsf(_X);
	}

	internal static float sin(float _X)
	{
		return sinf(_X);
	}

	internal static float sqrt(float _X)
	{
		return sqrtf(_X);
	}

	internal unsafe static void DestroyRxObject(AcRxObject* rxObject)
	{
	}

	/// <summary>
	/// Writes 0 into the leading slot that ObjectIdStub reads as the stub pointer, so a freshly
	/// built id carries a null stub.
	/// </summary>
	internal unsafe static AcDbObjectId* ConstructObjectId(AcDbObjectId* objectId)
	{
		*(int*)objectId = 0;
		return objectId;
	}

	/// <summary>
	/// Reads the first pointer-sized field of the id as its stub pointer, with no null check, so
	/// objectId must point at a constructed id.
	/// </summary>
	internal unsafe static AcDbStub* ObjectIdStub(AcDbObjectId* objectId)
	{
		return *(AcDbStub**)objectId;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ObjectIdEquals(AcDbObjectId* left, AcDbObjectId* right)
	{
		// Compares through the stubs rather than by raw memory, leaving the equality rule to the
		// native c5ObjIdIsEqualTo.
		return c5ObjIdIsEqualTo(ObjectIdStub(left), ObjectIdStub(right));
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ObjectIdNotEquals(AcDbObjectId* left, AcDbObjectId* right)
	{
		// Plain negation of the same call, so for any pair exactly one of ObjectIdEquals and
		// ObjectIdNotEquals is true.
		return !c5ObjIdIsEqualTo(ObjectIdStub(left), ObjectIdStub(right));
	}

	internal unsafe static void DestroyCommonDrawBase(AcGiCommonDraw* draw)
	{
		// Both base destroyers forward to DestroyRxObject after a pointer cast; a C# pointer cast
		// changes only the static type, never the address.
		DestroyRxObject((AcRxObject*)draw);
	}

	internal unsafe static void DestroyGeometryBase(AcGiGeometry* geometry)
	{
		DestroyRxObject((AcRxObject*)geometry);
	}

	/// <summary>
	/// Encodes the null-terminated UTF-16 string pIn as UTF-8 into pOut, one to three bytes per
	/// 16-bit unit, then appends a zero byte and returns the byte count without it. pOut must hold
	/// up to three bytes per input unit plus one, and nothing here checks its size.
	/// </summary>
	internal unsafe static int WideToUtf8(char* pIn, sbyte* pOut)
	{
		int outIndex = 0;
		int length = (int)wcslen(pIn);
		for (int i = 0; i < length; i++)
		{
			ushort ch = pIn[i];
			// Units below 128 are ASCII and are copied as one byte; the & 127 mask leaves these
			// values unchanged.
			if (ch < 128)
			{
				pOut[outIndex++] = (sbyte)(ch & 127);
			}
			else if (ch < 2048)
			{
				// Two-byte form, 110xxxxx 10xxxxxx: 'é' (233) gives (233 & 1984) >> 6 = 3, | 192 =
				// 195, then 233 & 63 = 41, | 128 = 169.
				pOut[outIndex++] = (sbyte)((ch & 1984) >> 6 | 192);
				pOut[outIndex++] = (sbyte)(ch & 63 | 128);
			}
			else
			{
				// Three-byte form, 1110xxxx 10xxxxxx 10xxxxxx: the euro sign (8364) gives 2 | 224
				// = 226, then 2 | 128 = 130, then 44 | 128 = 172.
				pOut[outIndex++] = (sbyte)((ch & 61440) >> 12 | 224);
				pOut[outIndex++] = (sbyte)((ch & 4032) >> 6 | 128);
				pOut[outIndex++] = (sbyte)(ch & 63 | 128);
			}
		}
		// The terminator is written after the count is final, so the return value leaves it out:
		// an empty input writes a single zero byte and returns 0.
		pOut[outIndex] = 0;
		return outIndex;
	}

	/// <summary>
	/// Decodes null-terminated UTF-8 in pIn into UTF-16 in pOut, one char per decoded sequence,
	/// then appends '\0' and returns the char count without it. pOut needs room for at most one
	/// char per input byte plus the terminator.
	/// </summary>
	internal unsafe static int Utf8ToWide(sbyte* pIn, char* pOut)
	{
		int inIndex = 0;
		int outIndex = 0;
		// The loop is bounded by the byte length, and each branch advances inIndex by the size of
		// the sequence it consumed.
		int length = (int)strlen(pIn);
		while (inIndex < length)
		{
			sbyte lead = pIn[inIndex];
			// lead is a signed byte, so values from 128 to 255 arrive negative; the masks still
			// see the original low eight bits, because sign extension only fills the bits above
			// them. A top-two-bits pattern of 11 marks a multi-byte lead.
			if ((lead & 192) == 192)
			{
				// Bit 32 set means a three-byte lead: 226, 130, 172 gives (2 << 12) = 8192, then |
				// (2 << 6) = 8320, then | 44 = 8364.
				if ((lead & 32) != 0)
				{
					pOut[outIndex] = (char)((lead & 15) << 12);
					inIndex++;
					pOut[outIndex] = (char)(pOut[outIndex] | (pIn[inIndex] & 63) << 6);
					inIndex++;
					pOut[outIndex] = (char)(pOut[outIndex] | pIn[inIndex] & 63);
					inIndex++;
				}
				else
				{
					// Two-byte lead: 195, 169 gives (195 & 31) << 6 = 192, then | (169 & 63) =
					// 233, which is 'é'.
					pOut[outIndex] = (char)((lead & 31) << 6);
					inIndex++;
					pOut[outIndex] = (char)(pOut[outIndex] | pIn[inIndex] & 63);
					inIndex++;
				}
			}
			else
			{
				// Any other byte, including ASCII, becomes one char on its own.
				pOut[outIndex] = (char)lead;
				inIndex++;
			}
			outIndex++;
		}
		pOut[outIndex] = '\0';
		return outIndex;
	}

	/// <summary>
	/// Returns the pointer stored at byte offset 8 of the services object, read as a database
	/// pointer; services must not be null.
	/// </summary>
	internal unsafe static AcDbDatabase* HostDatabase(AcDbHostApplicationServices* services)
	{
		return *(AcDbDatabase**)((byte*)services + 8);
	}

	/// <summary>
	/// Leaves the three floats untouched and returns vec, so the contents are whatever the storage
	/// already held.
	/// </summary>
	internal unsafe static ArVec3* ConstructVec3(ArVec3* vec)
	{
		return vec;
	}

	/// <summary>
	/// ArVec3 is read and written as three consecutive floats x, y and z, and every helper below
	/// relies on that layout.
	/// </summary>
	internal unsafe static ArVec3* ConstructVec3(ArVec3* vec, float x, float y, float z)
	{
		float* values = (float*)vec;
		values[0] = x;
		values[1] = y;
		values[2] = z;
		return vec;
	}

	internal unsafe static ArVec3* ConstructVec3(ArVec3* vec, float value)
	{
		float* values = (float*)vec;
		values[0] = value;
		values[1] = value;
		values[2] = value;
		return vec;
	}

	/// <summary>
	/// Narrows three doubles to float; extra precision is rounded away and values beyond float
	/// range become infinities. AssignVec3 does the same into an existing vector.
	/// </summary>
	internal unsafe static ArVec3* ConstructVec3(ArVec3* vec, double* source)
	{
		float* values = (float*)vec;
		values[0] = (float)source[0];
		values[1] = (float)source[1];
		values[2] = (float)source[2];
		return vec;
	}

	internal unsafe static ArVec3* AssignVec3(ArVec3* vec, double* source)
	{
		float* values = (float*)vec;
		values[0] = (float)source[0];
		values[1] = (float)source[1];
		values[2] = (float)source[2];
		return vec;
	}

	/// <summary>
	/// Returns a pointer to component index with no range check, so callers keep index between 0
	/// and 2 for x, y and z; the const twin below is identical.
	/// </summary>
	internal unsafe static float* Vec3At(ArVec3* vec, int index)
	{
		return (float*)vec + index;
	}

	internal unsafe static float* Vec3AtConst(ArVec3* vec, int index)
	{
		return (float*)vec + index;
	}

	internal unsafe static float* Vec3X(ArVec3* vec)
	{
		return (float*)vec;
	}

	internal unsafe static float* Vec3Y(ArVec3* vec)
	{
		return (float*)vec + 1;
	}

	internal unsafe static float* Vec3Z(ArVec3* vec)
	{
		return (float*)vec + 2;
	}

	internal unsafe static float* Vec3XConst(ArVec3* vec)
	{
		return (float*)vec;
	}

	internal unsafe static float* Vec3YConst(ArVec3* vec)
	{
		return (float*)vec + 1;
	}

	internal unsafe static float* Vec3ZConst(ArVec3* vec)
	{
		return (float*)vec + 2;
	}

	/// <summary>
	/// Sums in double and rounds each sum to float. result may alias left or right, because all six
	/// reads happen while the arguments are evaluated, before ConstructVec3 writes anything.
	/// </summary>
	internal unsafe static ArVec3* AddVec3(ArVec3* result, ArVec3* left, ArVec3* right)
	{
		float* l = (float*)left;
		float* r = (float*)right;
		ConstructVec3(result, (float)((double)l[0] + (double)r[0]), (float)((double)l[1] + (double)r[1]), (float)((double)l[2] + (double)r[2]));
		return result;
	}

	/// <summary>
	/// Component-wise product rather than a dot or cross product: (1,2,3) and (4,5,6) give
	/// (4,10,18).
	/// </summary>
	internal unsafe static ArVec3* MultiplyVec3(ArVec3* result, ArVec3* left, ArVec3* right)
	{
		float* l = (float*)left;
		float* r = (float*)right;
		ConstructVec3(result, (float)((double)l[0] * (double)r[0]), (float)((double)l[1] * (double)r[1]), (float)((double)l[2] * (double)r[2]));
		return result;
	}

	/// <summary>
	/// Scales in place and returns the same pointer, so calls can be chained.
	/// </summary>
	internal unsafe static ArVec3* ScaleVec3(ArVec3* vec, float factor)
	{
		float* values = (float*)vec;
		values[0] = (float)((double)values[0] * (double)factor);
		values[1] = (float)((double)values[1] * (double)factor);
		values[2] = (float)((double)values[2] * (double)factor);
		return vec;
	}

	/// <summary>
	/// Squared length accumulated in double: (3,4,0) gives 9 + 16 + 0 = 25.
	/// </summary>
	internal unsafe static float Vec3LengthSquared(ArVec3* vec)
	{
		float* values = (float*)vec;
		return (float)((double)values[0] * (double)values[0] + (double)values[1] * (double)values[1] + (double)values[2] * (double)values[2]);
	}

	internal unsafe static float Vec3Length(ArVec3* vec)
	{
		// Goes through the float sqrt overload, so (3,4,0) gives sqrt(25f) = 5f.
		return sqrt(Vec3LengthSquared(vec));
	}

	internal unsafe static float Vec3InverseLength(ArVec3* vec)
	{
		// Computed as 1 divided by the length in double, then narrowed; a zero-length vector gives
		// positive infinity.
		return (float)(1d / Vec3Length(vec));
	}

	internal unsafe static void NormalizeVec3(ArVec3* vec)
	{
		// Scales in place by the inverse length, so (3,4,0) becomes (0.6,0.8,0). A zero vector
		// multiplies 0 by infinity, and every component comes out NaN.
		ScaleVec3(vec, Vec3InverseLength(vec));
	}

	/// <summary>
	/// Passes the int at byte offset 36 of the triangulator, together with the index array, to
	/// AddTriangle, then increments the int that the pointer at offset 44 refers to; both offsets
	/// rely on the triangulator's native layout.
	/// </summary>
	internal unsafe static void AddSceneTriangle(nXtSceneTriangulator* triangulator, int* indices)
	{
		AddTriangle(*(int*)((byte*)triangulator + 36), indices);
		int* count = *(int**)((byte*)triangulator + 44);
		*count = *count + 1;
	}

	internal unsafe static int SceneWriterWrite(ArAcnXtSceneWriter* writer, char* Buffer, int buffSize)
	{
		return 0;
	}

	internal unsafe static void DestroySceneTriangulator(nXtSceneTriangulator* triangulator)
	{
		// The cast does not move the address, so a scene triangulator must begin with the
		// triangulator object that DestroyTriangulator expects.
		DestroyTriangulator((CArAcTriangulator*)triangulator);
	}

	internal unsafe static void DestroySceneWriter(ArAcnXtSceneWriter* writer)
	{
	}

	/// <summary>
	/// Decides whether managed initialization may run now. uint.MaxValue in __native_dllmain_reason
	/// passes at once, and so does any value other than uint.MaxValue in __native_vcclrit_reason.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsLoaderLockSafe()
	{
		if (__native_dllmain_reason == uint.MaxValue)
		{
			return true;
		}
		if (__native_vcclrit_reason != uint.MaxValue)
		{
			return true;
		}
		// Otherwise only the Windows DllMain reasons 1 (process attach) and 0 (process detach)
		// give false, since the loader lock is held during those notifications.
		return __native_dllmain_reason != 1u && __native_dllmain_reason != 0u;
	}

	/// <summary>
	/// Always throws. The exception carries both the error that stopped loading and the one raised
	/// while cleaning up; Cleanup passes null as the nested one when the thrown object was not an
	/// Exception.
	/// </summary>
	internal static void ThrowNestedModuleLoadException(Exception innerException, Exception nestedException)
	{
		throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	internal static void ThrowModuleLoadException(string errorMessage)
	{
		throw new ModuleLoadException(errorMessage);
	}

	internal static void ThrowModuleLoadException(string errorMessage, Exception innerException)
	{
		throw new ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// Adds the handler to the list ModuleUninitializer keeps; InitializeUninitializer registers
	/// DomainUnload this way.
	/// </summary>
	internal static void RegisterModuleUninitializer(EventHandler handler)
	{
		ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	/// <summary>
	/// Rebuilds a System.Guid from the Windows GUID layout, reading in place: a 32-bit field at
	/// offset 0, 16-bit fields at offsets 4 and 6, then eight single bytes at offsets 8 to 15.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static Guid FromGuid(_GUID* guid)
	{
		byte* bytes = (byte*)guid;
		return new Guid(*(uint*)guid, *(ushort*)(bytes + 4), *(ushort*)(bytes + 6), bytes[8], bytes[9], bytes[10], bytes[11], bytes[12], bytes[13], bytes[14], bytes[15]);
	}

	[SecuritySafeCritical]
	internal unsafe static int NoOpDomainCallback(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool NeedsDomainInitialization()
	{
		// True when per-process state exists but is not initialized. It is also true when native
		// state exists, is not initialized and native startup is still in the uninitialized state.
		return (HasPerProcessState() && !PerProcessInitialized) || (HasNativeState() && !NativeInitialized && __native_startup_state == __enative_startup_state.__uninitialized);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasDomainInitialized()
	{
		return DomainInitialized;
	}

	/// <summary>
	/// Each Reset method writes one field back to its starting value with no locking and no check
	/// of the current value.
	/// </summary>
	internal static void ResetInitialized()
	{
		Initialized = 0;
	}

	internal static void ResetUninitialized()
	{
		Uninitialized = 0;
	}

	internal static void ResetDomainFlag()
	{
		DomainFlag = false;
	}

	internal static void ResetProgressState3()
	{
		ProgressState3 = Progress.State.NotStarted;
	}

	internal static void ResetProgressState2()
	{
		ProgressState2 = Progress.State.NotStarted;
	}

	internal static void ResetProgressState4()
	{
		ProgressState4 = Progress.State.NotStarted;
	}

	internal static void ResetProgressState1()
	{
		ProgressState1 = Progress.State.NotStarted;
	}

	/// <summary>
	/// The message goes into the support's GC handle before the work starts, so if
	/// RunDefaultDomainInitialization throws, a handler that reads it back with GetGCHandleTarget,
	/// as Initialize does, names this stage.
	/// </summary>
	[SecurityCritical]
	internal unsafe static void InitializeDefaultDomain(LanguageSupport* support)
	{
		SetGCHandleTarget((GCHandleHolder*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		RunDefaultDomainInitialization();
	}

	/// <summary>
	/// Same message-first order; then DomainUnload is registered so it runs when the domain
	/// unloads.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void InitializeUninitializer(LanguageSupport* support)
	{
		SetGCHandleTarget((GCHandleHolder*)support, "The C++ module failed to load during registration for the unload events.\n");
		RegisterModuleUninitializer(new EventHandler(DomainUnload));
	}

	/// <summary>
	/// Runs the per-domain exit callback; DomainUnload and Cleanup call it before deciding whether
	/// process-wide teardown is due.
	/// </summary>
	[SecurityCritical]
	internal static void UninitializeAppDomain()
	{
		_app_exit_callback();
	}

	/// <summary>
	/// Runs the process exit callback before touching the C runtime, so those handlers still see a
	/// live runtime, then clears the initialization flags.
	/// </summary>
	[SecurityCritical]
	internal unsafe static int UninitializeDefaultDomainCallback(void* cookie)
	{
		_exit_callback();
		PerProcessInitialized = false;
		// Only when OwnsNativeStartup is set does it run _cexit and return the startup state to
		// uninitialized; the flag is cleared in the same block, so a second call skips it.
		if (OwnsNativeStartup)
		{
			_cexit();
			__native_startup_state = __enative_startup_state.__uninitialized;
			OwnsNativeStartup = false;
		}
		NativeInitialized = false;
		return 0;
	}

	/// <summary>
	/// Handler for the domain unload event. It acts only when Initialized is nonzero and this call
	/// is the one that flips Uninitialized from 0 to 1, so repeated or concurrent events tear down
	/// at most once.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[PrePrepareMethod]
	[SecurityCritical]
	internal static void DomainUnload(object source, EventArgs arguments)
	{
		if (Initialized != 0 && Interlocked.Exchange(ref Uninitialized, 1) == 0)
		{
			// The decrement happens first and its result is kept, so only the domain that takes
			// DomainCount to zero also runs UninitializeDefaultDomain. Example: with two domains
			// loaded, the first unload leaves 1 and skips it; the second reaches 0 and runs it.
			bool lastDomain = Interlocked.Decrement(ref DomainCount) == 0;
			UninitializeAppDomain();
			if (lastDomain)
			{
				UninitializeDefaultDomain();
			}
		}
	}

	/// <summary>
	/// Undoes the domain count taken by Initialize after a failed load, with the same last-domain
	/// rule as DomainUnload but without its Initialized and Uninitialized guard.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static void Cleanup(LanguageSupport* support, Exception innerException)
	{
		try
		{
			bool lastDomain = Interlocked.Decrement(ref DomainCount) == 0;
			UninitializeAppDomain();
			if (lastDomain)
			{
				UninitializeDefaultDomain();
			}
		}
		catch (Exception nestedException)
		{
			// A failure during cleanup is thrown together with the exception that started it, so
			// neither is lost; the untyped catch below covers thrown objects that are not
			// Exception, for which no nested exception exists.
			ThrowNestedModuleLoadException(innerException, nestedException);
		}
		catch
		{
			ThrowNestedModuleLoadException(innerException, null);
		}
	}

	/// <summary>
	/// The support object is treated as starting with a GC handle holder, so constructing and
	/// destroying it goes through the holder at the same address.
	/// </summary>
	[SecurityCritical]
	internal unsafe static LanguageSupport* ConstructLanguageSupport(LanguageSupport* support)
	{
		ConstructGCHandleHolder((GCHandleHolder*)support);
		return support;
	}

	[SecurityCritical]
	internal unsafe static void DestroyLanguageSupport(LanguageSupport* support)
	{
		DestroyGCHandleHolder((GCHandleHolder*)support);
	}

	/// <summary>
	/// Stores the generic load message, takes one domain count, then runs language-support
	/// initialization. On any failure it gives the count back through Cleanup and throws a
	/// ModuleLoadException carrying the last message stored in the holder.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static void Initialize(LanguageSupport* support)
	{
		bool countIncremented = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetGCHandleTarget((GCHandleHolder*)support, "The C++ module failed to load.\n");
			// The increment sits in the finally of an empty try inside a constrained region, so it
			// and the flag assignment cannot be split by a thread abort; countIncremented then
			// tells the handlers exactly whether a decrement is owed.
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref DomainCount);
				countIncremented = true;
			}
			InitializeLanguageSupport(support);
		}
		catch (Exception exception)
		{
			// Cleanup runs only if the count was taken, which keeps DomainCount balanced when the
			// failure happened in SetGCHandleTarget before the increment.
			if (countIncremented)
			{
				Cleanup(support, exception);
			}
			// The message read here is whatever the holder last held, so the exception names the
			// stage that failed, or the generic load message if no stage replaced it.
			ThrowModuleLoadException(GetGCHandleTarget((GCHandleHolder*)support), exception);
		}
		catch
		{
			if (countIncremented)
			{
				Cleanup(support, null);
			}
			ThrowModuleLoadException(GetGCHandleTarget((GCHandleHolder*)support), null);
		}
	}

	/// <summary>
	/// Allocates a normal GCHandle with no target and stores its raw value in the holder's first
	/// pointer-sized slot; SetGCHandleTarget and GetGCHandleTarget need this to have run first.
	/// </summary>
	[DebuggerStepThrough]
	[SecuritySafeCritical]
	internal unsafe static GCHandleHolder* ConstructGCHandleHolder(GCHandleHolder* holder)
	{
		*(void**)holder = ((IntPtr)GCHandle.Alloc(null)).ToPointer();
		return holder;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static void DestroyGCHandleHolder(GCHandleHolder* holder)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(void**)holder);
		handle.Free();
		*(void**)holder = null;
	}

	/// <summary>
	/// Rebuilds the GCHandle from the stored value and replaces its target; the handle keeps the
	/// string alive until the next set or until the holder is destroyed.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static GCHandleHolder* SetGCHandleTarget(GCHandleHolder* holder, string t)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(void**)holder);
		handle.Target = t;
		return holder;
	}

	/// <summary>
	/// Casts the target back to string; the result is null if no target was ever set.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static string GetGCHandleTarget(GCHandleHolder* holder)
	{
		return (string)((GCHandle)new IntPtr(*(void**)holder)).Target;
	}

	/// <summary>
	/// Returns the GCHandle boxed as a ValueType, so that null can stand for no handle while
	/// GCHandlePointer is null.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static ValueType GetLockHandle()
	{
		if (GCHandlePointer != null)
		{
			return GCHandle.FromIntPtr(new IntPtr(GCHandlePointer));
		}
		return null;
	}

	/// <summary>
	/// Clears the raw handle first, so GetLockHandle returns null until StoreLockObject has stored
	/// the new object.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void SetLockObject(object value)
	{
		GCHandlePointer = null;
		StoreLockObject(value);
	}

	[DebuggerStepThrough]
	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasLock()
	{
		return GetLockObject() != null;
	}

	/// <summary>
	/// Creates the lock object on the first reference and restarts the count at 0, then increments;
	/// the first call leaves ReferenceCount at 1 and a second at 2.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void AddReference()
	{
		if (!HasLock())
		{
			SetLockObject(new object());
			ReferenceCount = 0;
		}
		ReferenceCount = ReferenceCount + 1;
	}

	/// <summary>
	/// Each call undoes one AddReference; the call that brings the count to 0 destroys the lock
	/// object, and the next AddReference creates a fresh one.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void RemoveReference()
	{
		ReferenceCount = ReferenceCount - 1;
		if (ReferenceCount == 0)
		{
			DestroyLockObject();
		}
	}

	/// <summary>
	/// Reports whether a lock object exists after the reference is taken; both exit-list setup
	/// methods allocate only when this is true.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool AcquireReference()
	{
		AddReference();
		return HasLock();
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void ReleaseReference()
	{
		RemoveReference();
	}

	/// <summary>
	/// Sets up the module-wide exit list: 128 bytes from AllocHGlobal, room for 32 entries of 4
	/// bytes, with the start kept encoded and the end equal to it to mean empty. Returns 1 after
	/// setup and 0 when no lock object exists; AllocHGlobal throws OutOfMemoryException rather than
	/// returning null.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static int _initatexit_m()
	{
		int result = 0;
		if (AcquireReference())
		{
			__onexitbegin_m = (delegate*<void>*)EncodePointer(Marshal.AllocHGlobal(128).ToPointer());
			__onexitend_m = __onexitbegin_m;
			__exit_list_size = 32u;
			result = 1;
		}
		return result;
	}

	/// <summary>
	/// Same setup for the per-domain list, but it returns 1 whether or not the allocation happened,
	/// so the result does not tell the two outcomes apart.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static int _initatexit_app_domain()
	{
		if (AcquireReference())
		{
			__onexitbegin_app_domain = (delegate*<void>*)EncodePointer(Marshal.AllocHGlobal(128).ToPointer());
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32u;
		}
		return 1;
	}

	/// <summary>
	/// Taken from the ThisModule type, so it identifies the module that defines that type.
	/// </summary>
	[DebuggerStepThrough]
	internal static ModuleHandle GetModuleHandle()
	{
		return typeof(ThisModule).Module.ModuleHandle;
	}

	/// <summary>
	/// Treats the pointer value as a method metadata token, resolves it in this module and returns
	/// the method's native entry point; a value that is not a valid method token makes
	/// ResolveMethodHandle throw.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static delegate*<void*> ResolveMethodToken(delegate*<void*> methodToken)
	{
		return (delegate*<void*>)GetModuleHandle().ResolveMethodHandle((int)methodToken).GetFunctionPointer().ToPointer();
	}
}
