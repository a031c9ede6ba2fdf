internal partial class Module1
{
	internal static unsafe NativeIntArray* IntArrayAssign(NativeIntArray* self, NativeIntArray* source)
	{
		if ((nint)self != (nint)source)
		{
			uint count;
			int length;
			int* oldBuffer;
			int physicalLength;
			// The array header is read at these offsets. Offset 0 holds the buffer pointer as a
			// 32-bit value, offset 4 the capacity (physical length), and offset 8 the logical
			// length.
			int sourceLength = *(int*)((nint)source + 8);
			// An empty or negative source length only sets self's logical length to 0. Self's
			// buffer and capacity are kept for reuse.
			if (sourceLength <= 0)
			{
				*(int*)((nint)self + 8) = 0;
			}
			else
			{
				physicalLength = *(int*)((nint)self + 4);
				// The buffer is replaced only when self's capacity is below the source length, and
				// the new capacity is exactly that length. Example: self capacity 4 and source
				// length 6 frees the old buffer, sets capacity 6, allocates 24 bytes and copies 24
				// bytes. With self capacity 10, the buffer is kept and the same 24 bytes are
				// copied.
				if (physicalLength < sourceLength)
				{
					oldBuffer = (int*)*(int*)self;
					if (oldBuffer != null)
					{
						// The old buffer is freed and the pointer field cleared before the
						// capacity is rewritten. IntArrayAllocate then reads the new capacity, and
						// self never points at freed memory in between.
						IntArrayFreeBuffer(self, oldBuffer, (uint)physicalLength);
						*(int*)self = 0;
					}
					*(int*)((nint)self + 4) = *(int*)((nint)source + 8);
					// On allocation failure, IntArrayAllocate has already zeroed both lengths, so self is
					// returned as a valid empty array.
					if (!IntArrayAllocate(self))
					{
						return self;
					}
				}
				length = *(int*)((nint)source + 8);
				*(int*)((nint)self + 8) = length;
				count = (uint)length;
				int* destination;
				uint capacity;
				int* sourceBuffer = (int*)*(int*)source;
				capacity = (uint)(*(int*)((nint)self + 4));
				destination = (int*)*(int*)self;
				if (count > 0u)
				{
					// The destination size given to memcpy_s is self's full capacity in bytes. On
					// this path that is at least count × 4, so the bounds check passes.
					memcpy_s((void*)destination, capacity << 2, (void*)sourceBuffer, count << 2);
				}
			}
		}
		return self;
	}

	/// <summary>
	/// Sizes a buffer from the capacity at offset 4 and stores it at offset 0. Any previous pointer
	/// there is overwritten, not freed, so callers set the capacity and release the old buffer
	/// first.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool IntArrayAllocate(NativeIntArray* self)
	{
		void* buffer;
		uint physicalLength = (uint)(*(int*)((nint)self + 4));
		uint byteCount;
		// 1073741823 is the largest count whose byte size (count × 4) fits in a uint. Larger
		// counts request uint.MaxValue bytes instead of a wrapped size. Example: 0x40000000
		// elements shifted left 2 would wrap to 0 bytes, so uint.MaxValue is requested.
		if (physicalLength <= 1073741823u)
		{
			byteCount = physicalLength << 2;
		}
		else
		{
			byteCount = uint.MaxValue;
		}
		buffer = NewArray(byteCount);
		*(int*)self = (int)buffer;
		// The pointer is stored before this check, so on failure the field holds null alongside
		// the zeroed capacity and length.
		if (buffer == null)
		{
			*(int*)((nint)self + 4) = 0;
			*(int*)((nint)self + 8) = 0;
			return false;
		}
		return true;
	}

	/// <summary>
	/// Frees pBuf with DeleteArray when it is non-null. It returns true whether or not anything was
	/// freed.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool IntArrayFreeBuffer(NativeIntArray* self, int* pBuf, uint nCount)
	{
		if (pBuf != null)
		{
			DeleteArray((void*)pBuf);
		}
		return true;
	}

	/// <summary>
	/// Changes the capacity of an array of 16-byte elements, each itself an array header. Elements
	/// are deep-copied with IntArrayAssign rather than by memcpy, so each gets its own buffer. Equal or
	/// negative lengths leave the array untouched.
	/// </summary>
	internal static unsafe NativeSubIntArray* SubIntArraySetPhysicalLength(NativeSubIntArray* self, int newLength)
	{
		uint count;
		NativeIntArray* destination, source, oldBuffer;
		int physicalLength = *(int*)((nint)self + 4);
		if (newLength != physicalLength && newLength >= 0)
		{
			// The old pointer and capacity are saved before the header is rewritten.
			// SubIntArrayAllocate reads the new capacity and overwrites the pointer field.
			oldBuffer = (NativeIntArray*)*(int*)self;
			uint oldPhysicalLength = (uint)physicalLength;
			*(int*)((nint)self + 4) = newLength;
			*(int*)self = 0;
			// Shrinking below the logical length truncates it. Example: capacity 8, length 6 and
			// newLength 4 leave length 4, and 4 elements are copied.
			if (newLength < *(int*)((nint)self + 8))
			{
				*(int*)((nint)self + 8) = newLength;
			}
			// When newLength is 0 or allocation fails, nothing is copied, yet the old buffer is
			// still released below.
			if (newLength != 0 && SubIntArrayAllocate(self))
			{
				count = (uint)(*(int*)((nint)self + 8));
				source = oldBuffer;
				destination = (NativeIntArray*)*(int*)self;
				if (count != 0u)
				{
					do
					{
						count = count - 1u;
						IntArrayAssign(destination, source);
						// Each element is a 16-byte array header, so both pointers advance 16
						// bytes per step.
						destination = (NativeIntArray*)((nint)destination + 16);
						source = (NativeIntArray*)((nint)source + 16);
					}
					while (count != 0u);
				}
			}
			// The old buffer is released with its saved capacity, and only after the loop, because
			// the loop reads from it.
			SubIntArrayFreeBuffer(self, oldBuffer, oldPhysicalLength);
			return self;
		}
		return self;
	}

	/// <summary>
	/// Copies nCount ints into pDest, which has room for nBufLen ints. Both counts become byte
	/// sizes by shifting left 2, and a zero count makes no call.
	/// </summary>
	internal static unsafe void IntArrayCopyElements(int* pDest, uint nBufLen, int* pSource, uint nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bMove, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer)
	{
		if (nCount > 0u)
		{
			// bSameBuffer selects memmove_s, which handles overlapping ranges inside one buffer.
			// memcpy_s is used for separate buffers.
			if (bSameBuffer)
			{
				memmove_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
			}
			else
			{
				memcpy_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
			}
		}
	}

	/// <summary>
	/// Copies 16-byte headers one at a time through IntArrayAssign, walking forward from the first element.
	/// The destination is tracked as a fixed byte offset from the source.
	/// </summary>
	internal static unsafe void SubIntArrayCopyElements(NativeIntArray* pDest, uint nCopyLen, NativeIntArray* pSource, uint nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bMove, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer)
	{
		if (nCount != 0u)
		{
			// The byte distance between destination and source stays fixed while only pSource
			// advances. Example: pDest 32 bytes above pSource assigns element i into slot i + 2.
			int offset = (int)((nint)pDest - (nint)pSource);
			do
			{
				nCount = nCount - 1u;
				// Each element goes through IntArrayAssign, so a destination header keeps or
				// regrows its own buffer instead of sharing the source's.
				IntArrayAssign((NativeIntArray*)(offset + (nint)pSource), pSource);
				pSource = (NativeIntArray*)((nint)pSource + 16);
			}
			while (nCount != 0u);
		}
	}

	/// <summary>
	/// Reallocates the int buffer to exactly newLength elements and keeps the first min(newLength,
	/// length) ints. An unchanged or negative length returns at once. The old pointer and capacity
	/// are saved first, and the header gets the new capacity and a null buffer. The length is then
	/// clamped, the new buffer is allocated and filled, and the old one is freed last. Example:
	/// capacity 8, length 5 and newLength 3 give capacity 3, length 3 and 12 copied bytes.
	/// </summary>
	internal static unsafe NativeIntArray* IntArraySetPhysicalLength(NativeIntArray* self, int newLength)
	{
		uint count;
		int* oldBuffer;
		int physicalLength = *(int*)((nint)self + 4);
		if (newLength != physicalLength && newLength >= 0)
		{
			oldBuffer = (int*)*(int*)self;
			int* newBuffer;
			uint capacity;
			uint oldPhysicalLength = (uint)physicalLength;
			*(int*)((nint)self + 4) = newLength;
			*(int*)self = 0;
			if (newLength < *(int*)((nint)self + 8))
			{
				*(int*)((nint)self + 8) = newLength;
			}
			// newLength 0 leaves a null buffer with capacity 0. If allocation fails,
			// IntArrayAllocate has zeroed both lengths, so no data is copied.
			if (newLength != 0 && IntArrayAllocate(self))
			{
				count = (uint)(*(int*)((nint)self + 8));
				capacity = (uint)(*(int*)((nint)self + 4));
				newBuffer = (int*)*(int*)self;
				if (count > 0u)
				{
					memcpy_s((void*)newBuffer, capacity << 2, (void*)oldBuffer, count << 2);
				}
			}
			// The old buffer is freed on every path past the length check, including newLength 0
			// and a failed allocation.
			IntArrayFreeBuffer(self, oldBuffer, oldPhysicalLength);
			return self;
		}
		return self;
	}

	internal static unsafe void IntArrayInitDefault(NativeIntArray* self)
	{
		// The meaning of 0 and 8 is decided by IntArrayInitWithLengths.
		IntArrayInitWithLengths(self, 0, 8);
	}

	/// <summary>
	/// Registers StaticObjectCleanup01 through _atexit_m so it runs when the exit list is
	/// processed. Every RegisterStaticObjectCleanup method in this class follows the same pattern
	/// with its own cleanup function.
	/// </summary>
	internal static unsafe void RegisterStaticObjectCleanup01()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup01));
	}

	/// <summary>
	/// Reads lle when called, so lle must already hold its value. Every Initialize method here that
	/// scales one field by 3.0, 5.0 or 7.0 follows this ordering rule.
	/// </summary>
	internal static void InitializeLky()
	{
		lky = lle * 3.0;
	}

	/// <summary>
	/// llg, llb and llh all derive from llk by factors 3, 5 and 7. They are not recomputed if llk
	/// changes later.
	/// </summary>
	internal static void InitializeLlg()
	{
		llg = llk * 3.0;
	}

	internal static void InitializeLlb()
	{
		llb = llk * 5.0;
	}

	internal static void InitializeLlh()
	{
		llh = llk * 7.0;
	}

	/// <summary>
	/// Allocates a normal GCHandle with no target and stores it as a 32-bit value in the first
	/// field. The handle must be freed by ResultBufferRootFree, or it stays allocated.
	/// </summary>
	[System.Security.SecuritySafeCritical]
	[System.Diagnostics.DebuggerStepThrough]
	internal static unsafe ResultBufferGcRoot* ResultBufferRootInit(ResultBufferGcRoot* self)
	{
		System.IntPtr intPtr = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc(null);
		*(int*)self = (int)intPtr.ToPointer();
		return self;
	}

	[System.Security.SecurityCritical]
	[System.Diagnostics.DebuggerStepThrough]
	internal static unsafe void ResultBufferRootFree(ResultBufferGcRoot* self)
	{
		// Rebuilds the GCHandle from the stored 32-bit value and frees it. The field is then
		// zeroed so the freed handle value does not remain in it.
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		gCHandle.Free();
		*(int*)self = 0;
	}

	/// <summary>
	/// Sets the target of the existing handle without allocating a new one. value stays reachable
	/// by the garbage collector until it is replaced or the handle is freed. ResultBufferRootInit
	/// must have run first.
	/// </summary>
	[System.Security.SecurityCritical]
	[System.Diagnostics.DebuggerStepThrough]
	internal static unsafe ResultBufferGcRoot* ResultBufferRootAssign(ResultBufferGcRoot* self, EvnoTec.ZaldeLix.DatabaseServices.ResultBuffer value)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		gCHandle.Target = value;
		return self;
	}

	/// <summary>
	/// Returns the current target, which is null until a value is assigned. ResultBufferRootDeref
	/// performs the identical lookup.
	/// </summary>
	[System.Security.SecuritySafeCritical]
	internal static unsafe EvnoTec.ZaldeLix.DatabaseServices.ResultBuffer ResultBufferRootGet(ResultBufferGcRoot* self)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		return (EvnoTec.ZaldeLix.DatabaseServices.ResultBuffer)gCHandle.Target;
	}

	[System.Security.SecuritySafeCritical]
	internal static unsafe EvnoTec.ZaldeLix.DatabaseServices.ResultBuffer ResultBufferRootDeref(ResultBufferGcRoot* self)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		return (EvnoTec.ZaldeLix.DatabaseServices.ResultBuffer)gCHandle.Target;
	}

	internal static unsafe void RegisterStaticObjectCleanup02()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup02));
	}

	internal static void InitializeLme()
	{
		lme = lmk * 3.0;
	}

	internal static void InitializeLmm()
	{
		lmm = lmq * 3.0;
	}

	internal static void InitializeLmh()
	{
		lmh = lmq * 5.0;
	}

	internal static void InitializeLmn()
	{
		lmn = lmq * 7.0;
	}

	/// <summary>
	/// Sets up a header of 32-byte path elements. It holds a null buffer at offset 0, capacity
	/// initPhysicalLength at 4, length 0 at 8 and grow step initGrowLength at 12. A buffer is
	/// allocated only for a positive capacity, and its result is not checked here.
	/// </summary>
	internal static unsafe FullSubentPathArray* FullSubentPathArrayInit(FullSubentPathArray* self, int initPhysicalLength, int initGrowLength)
	{
		*(int*)self = 0;
		*(int*)((nint)self + 4) = initPhysicalLength;
		*(int*)((nint)self + 8) = 0;
		*(int*)((nint)self + 12) = initGrowLength;
		if (initPhysicalLength > 0)
		{
			FullSubentPathArrayAllocate(self);
		}
		return self;
	}

	internal static unsafe void FullSubentPathArrayDestroy(FullSubentPathArray* self)
	{
		// Releases the buffer using the current capacity. The header fields are left as they are.
		FullSubentPathArrayFreeBuffer(self, (ZcDbFullSubentPath*)*(int*)self, (uint)(*(int*)((nint)self + 4)));
	}

	internal static unsafe ZcDbFullSubentPath* FullSubentPathArrayAt(FullSubentPathArray* self, int index)
	{
		// Element i lives at buffer + 32 × i, so index 2 is 64 bytes in. There is no range check,
		// so the index must lie within the allocated capacity.
		return (ZcDbFullSubentPath*)(index * 32 + *(int*)self);
	}

	internal static unsafe int FullSubentPathArrayLength(FullSubentPathArray* self)
	{
		// Returns the logical count, not the capacity.
		return *(int*)((nint)self + 8);
	}

	internal static unsafe void RegisterStaticObjectCleanup03()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup03));
	}

	/// <summary>
	/// tin through tiu have empty bodies. Each call returns at once with no effect on self, the
	/// view or the class factory.
	/// </summary>
	internal static unsafe void tin(ZcGsReactor* self, ZcGsView* pView)
	{
	}

	internal static unsafe void tio(ZcGsReactor* self, ZcGsView* pView)
	{
	}

	internal static unsafe void tip(ZcGsReactor* self, ZcGsView* pView, int viewUpdateflags)
	{
	}

	internal static unsafe void tiq(ZcGsReactor* self, ZcGsView* pView, int viewUpdateflags)
	{
	}

	internal static unsafe void tir(ZcGsReactor* self, ZcGsClassFactory* pClassFactory)
	{
	}

	internal static unsafe void tis(ZcGsReactor* self)
	{
	}

	internal static unsafe void tit(ZcGsReactor* self, ZcGsView* pView, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool value)
	{
	}

	internal static unsafe void tiu(ZcGsReactor* self, ZcGsView* pView, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool value)
	{
	}

	internal static void InitializeLnk()
	{
		lnk = lnq * 3.0;
	}

	internal static void InitializeLns()
	{
		lns = lnw * 3.0;
	}

	internal static void InitializeLnn()
	{
		lnn = lnw * 5.0;
	}

	internal static void InitializeLnt()
	{
		lnt = lnw * 7.0;
	}

	internal static unsafe void GsReactorAddFlag(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self, int flag)
	{
		*(int*)((nint)self + 12) = *(int*)((nint)self + 12) | flag;
	}

	/// <summary>
	/// Clears the given bits and returns true only when no flag bits remain. Example: flags 0b101
	/// minus 0b100 leaves 0b001 and returns false. Removing 0b001 next leaves 0 and returns true.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool GsReactorRemoveFlag(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self, int flag)
	{
		*(int*)((nint)self + 12) = *(int*)((nint)self + 12) & ~flag;
		return (byte)(*(int*)((nint)self + 12) == 0 ? 1 : 0) != 0;
	}

	/// <summary>
	/// The managed Manager handle sits 8 bytes into the reactor, after its table pointer. A notice
	/// is forwarded only while that handle has a live target, so it is dropped after the Manager is
	/// cleared.
	/// </summary>
	internal static unsafe void GsReactorViewWasCreated(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self, ZcGsView* pView)
	{
		EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* manager = (EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl*)((nint)self + 8);
		// The Manager is compared as DisposableWrapper, so that type's != operator decides whether
		// the target counts as present.
		if ((EvnoTec.ZaldeLix.Runtime.DisposableWrapper)GsManagerRootGet((GsManagerGcRoot*)manager) != (EvnoTec.ZaldeLix.Runtime.DisposableWrapper)null)
		{
			// The native view pointer is wrapped through View.Create for each notice. It is handed
			// to the Manager inside ViewEventArgs.
			System.IntPtr intPtr = new System.IntPtr((void*)pView);
			GsManagerRootDeref((GsManagerGcRoot*)manager).viewWasNew(new EvnoTec.ZaldeLix.GraphicsSystem.ViewEventArgs(EvnoTec.ZaldeLix.GraphicsSystem.View.Create(intPtr, false, true)));
		}
	}

	/// <summary>
	/// Uses the same guard as GsReactorViewWasCreated and forwards the view to the Manager's
	/// ViewToDestroy instead.
	/// </summary>
	internal static unsafe void GsReactorViewToBeDestroyed(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self, ZcGsView* pView)
	{
		EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* manager = (EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl*)((nint)self + 8);
		if ((EvnoTec.ZaldeLix.Runtime.DisposableWrapper)GsManagerRootGet((GsManagerGcRoot*)manager) != (EvnoTec.ZaldeLix.Runtime.DisposableWrapper)null)
		{
			System.IntPtr intPtr = new System.IntPtr((void*)pView);
			GsManagerRootDeref((GsManagerGcRoot*)manager).ViewToDestroy(new EvnoTec.ZaldeLix.GraphicsSystem.ViewEventArgs(EvnoTec.ZaldeLix.GraphicsSystem.View.Create(intPtr, false, true)));
		}
	}

	/// <summary>
	/// Forwards System.EventArgs.Empty, so the class factory pointer is not passed on to the
	/// Manager.
	/// </summary>
	internal static unsafe void GsReactorGsToBeUnloaded(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self, ZcGsClassFactory* pClassFactory)
	{
		EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* manager = (EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl*)((nint)self + 8);
		if ((EvnoTec.ZaldeLix.Runtime.DisposableWrapper)GsManagerRootGet((GsManagerGcRoot*)manager) != (EvnoTec.ZaldeLix.Runtime.DisposableWrapper)null)
		{
			GsManagerRootDeref((GsManagerGcRoot*)manager).GsToUnload(System.EventArgs.Empty);
		}
	}

	/// <summary>
	/// Uses the same guard and forwards to ConfWasModi with System.EventArgs.Empty.
	/// </summary>
	internal static unsafe void GsReactorConfigWasModified(EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* self)
	{
		EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl* manager = (EvnoTec.ZaldeLix.GraphicsSystem.CGsReactorImpl*)((nint)self + 8);
		if ((EvnoTec.ZaldeLix.Runtime.DisposableWrapper)GsManagerRootGet((GsManagerGcRoot*)manager) != (EvnoTec.ZaldeLix.Runtime.DisposableWrapper)null)
		{
			GsManagerRootDeref((GsManagerGcRoot*)manager).ConfWasModi(System.EventArgs.Empty);
		}
	}

	/// <summary>
	/// Same handle pattern as ResultBufferRootInit, but for a graphics Manager.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough]
	[System.Security.SecuritySafeCritical]
	internal static unsafe GsManagerGcRoot* GsManagerRootInit(GsManagerGcRoot* self)
	{
		System.IntPtr intPtr = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc(null);
		*(int*)self = (int)intPtr.ToPointer();
		return self;
	}

	[System.Security.SecurityCritical]
	[System.Diagnostics.DebuggerStepThrough]
	internal static unsafe void GsManagerRootFree(GsManagerGcRoot* self)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		gCHandle.Free();
		*(int*)self = 0;
	}

	/// <summary>
	/// The Manager stays reachable through the handle until it is replaced or GsManagerRootFree
	/// runs. This is what lets the reactor notices above find it.
	/// </summary>
	[System.Security.SecurityCritical]
	[System.Diagnostics.DebuggerStepThrough]
	internal static unsafe GsManagerGcRoot* GsManagerRootAssign(GsManagerGcRoot* self, EvnoTec.ZaldeLix.GraphicsSystem.Manager value)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		gCHandle.Target = value;
		return self;
	}

	/// <summary>
	/// Returns null until a Manager is assigned, which is the case the reactor guards test for.
	/// </summary>
	[System.Security.SecuritySafeCritical]
	internal static unsafe EvnoTec.ZaldeLix.GraphicsSystem.Manager GsManagerRootGet(GsManagerGcRoot* self)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		return (EvnoTec.ZaldeLix.GraphicsSystem.Manager)gCHandle.Target;
	}

	[System.Security.SecuritySafeCritical]
	internal static unsafe EvnoTec.ZaldeLix.GraphicsSystem.Manager GsManagerRootDeref(GsManagerGcRoot* self)
	{
		System.IntPtr intPtr = new System.IntPtr(*(int*)self);
		System.Runtime.InteropServices.GCHandle gCHandle = (System.Runtime.InteropServices.GCHandle)intPtr;
		return (EvnoTec.ZaldeLix.GraphicsSystem.Manager)gCHandle.Target;
	}

	internal static unsafe void RegisterStaticObjectCleanup04()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup04));
	}

	internal static void InitializeLpc()
	{
		lpc = lpi * 3.0;
	}

	internal static void InitializeLpk()
	{
		lpk = lpo * 3.0;
	}

	internal static void InitializeLpf()
	{
		lpf = lpo * 5.0;
	}

	internal static void InitializeLpl()
	{
		lpl = lpo * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup05()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup05));
	}

	internal static void InitializeLqi()
	{
		lqi = lqo * 3.0;
	}

	internal static void InitializeLqq()
	{
		lqq = lqu * 3.0;
	}

	internal static void InitializeLql()
	{
		lql = lqu * 5.0;
	}

	internal static void InitializeLqr()
	{
		lqr = lqu * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup06()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup06));
	}

	internal static unsafe void* AllocateRawMemory(uint size)
	{
		// Passes the byte count to Allocate unchanged.
		return Allocate(size);
	}

	internal static unsafe void FreeRawMemory(void* p)
	{
		// A null pointer is skipped, so freeing null has no effect.
		if (p != null)
		{
			DeleteSingle(p);
		}
	}

	internal static unsafe void zcutDelString(char** pString)
	{
		// Passes the address of the string pointer, so zcutDelBuffer receives the pointer's
		// location rather than the characters.
		zcutDelBuffer((void**)pString);
	}

	internal static void InitializeLro()
	{
		lro = lru * 3.0;
	}

	internal static void InitializeLrw()
	{
		lrw = lsa * 3.0;
	}

	internal static void InitializeLrr()
	{
		lrr = lsa * 5.0;
	}

	internal static void InitializeLrx()
	{
		lrx = lsa * 7.0;
	}

	/// <summary>
	/// Runs DsdEntryArrayDestroy first, then frees the header memory only when bit 0 of flags is
	/// set. Self is returned in both cases. Example: flags 1 frees the header, while flags 0
	/// releases only the entry buffer.
	/// </summary>
	internal static unsafe void* DsdEntryArrayDeletingDestroy(DsdEntryArray* self, uint flags)
	{
		DsdEntryArrayDestroy(self);
		if ((flags & 1u) != 0u)
		{
			delete((void*)self);
		}
		return (void*)self;
	}

	/// <summary>
	/// Here the entry buffer pointer sits at offset 16 as a full pointer, and offset 0 is not
	/// written. Capacity, length and grow step use offsets 4, 8 and 12, and a buffer is allocated
	/// only for a positive capacity.
	/// </summary>
	internal static unsafe DsdEntryArray* DsdEntryArrayInit(DsdEntryArray* self, int initPhysicalLength, int initGrowLength)
	{
		*(ZcPlDSDEntry**)((nint)self + 16) = null;
		*(int*)((nint)self + 4) = initPhysicalLength;
		*(int*)((nint)self + 8) = 0;
		*(int*)((nint)self + 12) = initGrowLength;
		if (initPhysicalLength > 0)
		{
			DsdEntryArrayAllocate(self);
		}
		return self;
	}

	internal static unsafe void DsdEntryArrayDestroy(DsdEntryArray* self)
	{
		// Frees the buffer at offset 16 with the current capacity and leaves the header fields
		// unchanged.
		DsdEntryArrayFree(self, *(ZcPlDSDEntry**)((nint)self + 16), (uint)(*(int*)((nint)self + 4)));
	}

	/// <summary>
	/// Uses the same header layout and allocation rule as FullSubentPathArrayInit, with 4-byte
	/// string-pointer elements.
	/// </summary>
	internal static unsafe StringPointerArray* StringPointerArrayInit(StringPointerArray* self, int initPhysicalLength, int initGrowLength)
	{
		*(int*)self = 0;
		*(int*)((nint)self + 4) = initPhysicalLength;
		*(int*)((nint)self + 8) = 0;
		*(int*)((nint)self + 12) = initGrowLength;
		if (initPhysicalLength > 0)
		{
			StringPointerArrayAllocate(self);
		}
		return self;
	}

	internal static unsafe void StringPointerArrayDestroy(StringPointerArray* self)
	{
		StringPointerArrayFreeBuffer(self, (char**)*(int*)self, (uint)(*(int*)((nint)self + 4)));
	}

	internal static unsafe char** StringPointerArrayAt(StringPointerArray* self, int index)
	{
		// Element i sits 4 × i bytes into the buffer, with no range check.
		// StringPointerArrayAtConst computes the same address.
		return (char**)(index * 4 + *(int*)self);
	}

	internal static unsafe char** StringPointerArrayAtConst(StringPointerArray* self, int index)
	{
		return (char**)(index * 4 + *(int*)self);
	}

	/// <summary>
	/// Inserts at the current logical length, then reports length − 1. That is the new element's
	/// index when the insert grew the array by one. Example: length 3 inserts at index 3 and
	/// returns 3.
	/// </summary>
	internal static unsafe int StringPointerArrayAppend(StringPointerArray* self, char** value)
	{
		StringPointerArrayInsertAt(self, *(int*)((nint)self + 8), value);
		return *(int*)((nint)self + 8) - 1;
	}

	internal static unsafe int StringPointerArrayLength(StringPointerArray* self)
	{
		return *(int*)((nint)self + 8);
	}

	/// <summary>
	/// Same resize rules as IntArraySetPhysicalLength, for an array of 4-byte string pointers. Only the pointers are
	/// copied; the strings they point to are not.
	/// </summary>
	internal static unsafe StringPointerArray* StringPointerArraySetPhysicalLength(StringPointerArray* self, int newLength)
	{
		uint count;
		char** oldBuffer;
		int physicalLength = *(int*)((nint)self + 4);
		if (newLength != physicalLength && newLength >= 0)
		{
			// The old pointer and capacity are saved before the header is rewritten, because
			// StringPointerArrayAllocate overwrites the pointer field.
			oldBuffer = (char**)*(int*)self;
			char** newBuffer;
			uint capacity;
			uint oldPhysicalLength = (uint)physicalLength;
			*(int*)((nint)self + 4) = newLength;
			*(int*)self = 0;
			if (newLength < *(int*)((nint)self + 8))
			{
				*(int*)((nint)self + 8) = newLength;
			}
			if (newLength != 0 && StringPointerArrayAllocate(self))
			{
				count = (uint)(*(int*)((nint)self + 8));
				capacity = (uint)(*(int*)((nint)self + 4));
				newBuffer = (char**)*(int*)self;
				if (count > 0u)
				{
					memcpy_s((void*)newBuffer, capacity << 2, (void*)oldBuffer, count << 2);
				}
			}
			StringPointerArrayFreeBuffer(self, oldBuffer, oldPhysicalLength);
			return self;
		}
		return self;
	}

	/// <summary>
	/// Uses the same sizing limit and failure handling as IntArrayAllocate, for 4-byte pointers. On
	/// failure both lengths are zeroed and the pointer field is null.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool StringPointerArrayAllocate(StringPointerArray* self)
	{
		void* buffer;
		uint physicalLength = (uint)(*(int*)((nint)self + 4));
		uint byteCount;
		if (physicalLength <= 1073741823u)
		{
			byteCount = physicalLength << 2;
		}
		else
		{
			byteCount = uint.MaxValue;
		}
		buffer = NewArray(byteCount);
		*(int*)self = (int)buffer;
		if (buffer == null)
		{
			*(int*)((nint)self + 4) = 0;
			*(int*)((nint)self + 8) = 0;
			return false;
		}
		return true;
	}

	/// <summary>
	/// Releases only the pointer array. This method does not visit the strings the pointers refer
	/// to, and it returns true either way.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool StringPointerArrayFreeBuffer(StringPointerArray* self, char** pBuf, uint nCount)
	{
		if (pBuf != null)
		{
			DeleteArray((void*)pBuf);
		}
		return true;
	}

	/// <summary>
	/// Works like IntArrayCopyElements for 4-byte pointers: memmove_s for overlapping ranges within
	/// one buffer, memcpy_s otherwise.
	/// </summary>
	internal static unsafe void StringPointerArrayCopyElements(char** pDest, uint nBufLen, char** pSource, uint nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bMove, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer)
	{
		if (nCount > 0u)
		{
			if (bSameBuffer)
			{
				memmove_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
			}
			else
			{
				memcpy_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
			}
		}
	}

	internal static unsafe void RegisterStaticObjectCleanup07()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup07));
	}

	internal static void InitializeLsu()
	{
		lsu = lta * 3.0;
	}

	internal static void InitializeLtc()
	{
		ltc = ltg * 3.0;
	}

	internal static void InitializeLsx()
	{
		lsx = ltg * 5.0;
	}

	internal static void InitializeLtd()
	{
		ltd = ltg * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup08()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup08));
	}

	internal static void InitializeLua()
	{
		lua = lug * 3.0;
	}

	internal static void InitializeLui()
	{
		lui = lum * 3.0;
	}

	internal static void InitializeLud()
	{
		lud = lum * 5.0;
	}

	internal static void InitializeLuj()
	{
		luj = lum * 7.0;
	}

	/// <summary>
	/// Same assignment rules as IntArrayAssign, but entries are copied one at a time with AssignDsdEntry in 8-byte steps.
	/// </summary>
	internal static unsafe DsdEntryArray* DsdEntryArrayAssign(DsdEntryArray* self, DsdEntryArray* source)
	{
		if ((nint)self != (nint)source)
		{
			uint count;
			ZcPlDSDEntry* destination, sourceEntry;
			int length;
			ZcPlDSDEntry* oldBuffer;
			int physicalLength;
			int sourceLength = *(int*)((nint)source + 8);
			if (sourceLength <= 0)
			{
				*(int*)((nint)self + 8) = 0;
			}
			else
			{
				physicalLength = *(int*)((nint)self + 4);
				// The buffer is regrown only when capacity is short, and the new capacity equals
				// the source length exactly.
				if (physicalLength < sourceLength)
				{
					oldBuffer = *(ZcPlDSDEntry**)((nint)self + 16);
					if (oldBuffer != null)
					{
						DsdEntryArrayFree(self, oldBuffer, (uint)physicalLength);
						*(ZcPlDSDEntry**)((nint)self + 16) = null;
					}
					*(int*)((nint)self + 4) = *(int*)((nint)source + 8);
					// If allocation fails, self is returned without any entries copied.
					if (!DsdEntryArrayAllocate(self))
					{
						return self;
					}
				}
				length = *(int*)((nint)source + 8);
				*(int*)((nint)self + 8) = length;
				count = (uint)length;
				sourceEntry = *(ZcPlDSDEntry**)((nint)source + 16);
				destination = *(ZcPlDSDEntry**)((nint)self + 16);
				// Entries are assigned slot by slot. When the buffer was kept, its first count
				// slots are overwritten in place.
				if (count != 0u)
				{
					do
					{
						count = count - 1u;
						AssignDsdEntry(destination, sourceEntry);
						destination = (ZcPlDSDEntry*)((nint)destination + 8);
						sourceEntry = (ZcPlDSDEntry*)((nint)sourceEntry + 8);
					}
					while (count != 0u);
				}
			}
		}
		return self;
	}

	internal static unsafe int DsdEntryArrayAppend(DsdEntryArray* self, ZcPlDSDEntry* value)
	{
		// Inserts at the current length and returns length − 1, the appended entry's index when
		// the insert added one entry.
		DsdEntryArrayInsertAt(self, *(int*)((nint)self + 8), value);
		return *(int*)((nint)self + 8) - 1;
	}

	/// <summary>
	/// Removes one entry by shifting later entries left with AssignDsdEntry. An empty array or an out-of-range
	/// index leaves it unchanged. For example, length 5 with index 1 moves 3 entries and leaves
	/// length 4.
	/// </summary>
	internal static unsafe DsdEntryArray* DsdEntryArrayRemoveAt(DsdEntryArray* self, int index)
	{
		uint count;
		int length = *(int*)((nint)self + 8);
		// An empty array returns at once; otherwise the index must be in 0..length−1.
		if ((byte)(length == 0 ? 1 : 0) == 0)
		{
			ZcPlDSDEntry* destination, source;
			nint position;
			int isValid;
			if (index >= 0 && index < length)
			{
				isValid = 1;
			}
			else
			{
				isValid = 0;
			}
			if ((byte)isValid != 0)
			{
				// Removing the last entry moves nothing and only decrements the length. The old
				// last slot stays in the buffer beyond the logical length.
				if (index < length - 1)
				{
					count = (uint)(length - index - 1);
					// position is the address of the removed slot. Each later entry is assigned
					// one slot down, walking forward, so every source entry is read before its
					// slot is overwritten.
					position = index * 8 + *(nint*)((nint)self + 16);
					source = (ZcPlDSDEntry*)(position + 8);
					destination = (ZcPlDSDEntry*)position;
					if (count != 0u)
					{
						do
						{
							count = count - 1u;
							AssignDsdEntry(destination, source);
							destination = (ZcPlDSDEntry*)((nint)destination + 8);
							source = (ZcPlDSDEntry*)((nint)source + 8);
						}
						while (count != 0u);
					}
				}
				*(int*)((nint)self + 8) = *(int*)((nint)self + 8) + -1;
				return self;
			}
		}
		return self;
	}

	/// <summary>
	/// Removes entries startIndex..endIndex inclusive. Neither index is range-checked, and the
	/// method relies on 0 ≤ startIndex ≤ endIndex &lt; length.
	/// </summary>
	internal static unsafe DsdEntryArray* DsdEntryArrayRemoveSubArray(DsdEntryArray* self, int startIndex, int endIndex)
	{
		uint count;
		ZcPlDSDEntry* destination, source;
		nint buffer;
		int length = *(int*)((nint)self + 8);
		// When the range reaches the last entry, nothing needs shifting, so the length is cut to
		// startIndex. Example: length 10, start 6 and end 9 leave length 6.
		if (endIndex >= length - 1)
		{
			*(int*)((nint)self + 8) = startIndex;
			return self;
		}
		// Example: length 10, start 2 and end 4 remove 3 entries. The 5 entries at 5..9 move down
		// to 2..6, leaving length 7.
		int removedCount = endIndex - startIndex + 1;
		count = (uint)(length - endIndex - 1);
		buffer = *(nint*)((nint)self + 16);
		source = (ZcPlDSDEntry*)(endIndex * 8 + buffer + 8);
		destination = (ZcPlDSDEntry*)(startIndex * 8 + buffer);
		if (count != 0u)
		{
			do
			{
				count = count - 1u;
				AssignDsdEntry(destination, source);
				destination = (ZcPlDSDEntry*)((nint)destination + 8);
				source = (ZcPlDSDEntry*)((nint)source + 8);
			}
			while (count != 0u);
		}
		*(int*)((nint)self + 8) = *(int*)((nint)self + 8) - removedCount;
		return self;
	}

	internal static unsafe int DsdEntryArrayLength(DsdEntryArray* self)
	{
		return *(int*)((nint)self + 8);
	}

	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool DsdEntryArrayIsEmpty(DsdEntryArray* self)
	{
		// True when the logical length is 0, whatever the capacity.
		return (byte)(*(int*)((nint)self + 8) == 0 ? 1 : 0) != 0;
	}

	internal static unsafe ZcPlDSDEntry* DsdEntryArrayBuffer(DsdEntryArray* self)
	{
		// Returns the raw buffer pointer, which is null when no buffer is allocated.
		return *(ZcPlDSDEntry**)((nint)self + 16);
	}

	/// <summary>
	/// Copies 8-byte entries forward one at a time with AssignDsdEntry.
	/// </summary>
	internal static unsafe void DsdEntryArrayCopyEntries(ZcPlDSDEntry* pDest, uint nCopyLen, ZcPlDSDEntry* pSource, uint nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bMove, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer)
	{
		if (nCount != 0u)
		{
			// The destination stays a fixed byte distance from the advancing source. Example:
			// pDest 16 bytes above pSource assigns entry i into slot i + 2.
			int offset = (int)((nint)pDest - (nint)pSource);
			do
			{
				nCount = nCount - 1u;
				AssignDsdEntry((ZcPlDSDEntry*)(offset + (nint)pSource), pSource);
				pSource = (ZcPlDSDEntry*)((nint)pSource + 8);
			}
			while (nCount != 0u);
		}
	}

	/// <summary>
	/// Same resize rules as SubIntArraySetPhysicalLength, with 8-byte entries copied by AssignDsdEntry.
	/// </summary>
	internal static unsafe DsdEntryArray* DsdEntryArraySetPhysicalLength(DsdEntryArray* self, int newLength)
	{
		uint count;
		ZcPlDSDEntry* destination, source, oldBuffer;
		int physicalLength = *(int*)((nint)self + 4);
		if (newLength != physicalLength && newLength >= 0)
		{
			// The old pointer and capacity are saved first. newLength 0 or a failed allocation
			// copies nothing, but the old buffer is still freed below.
			oldBuffer = *(ZcPlDSDEntry**)((nint)self + 16);
			uint oldPhysicalLength = (uint)physicalLength;
			*(int*)((nint)self + 4) = newLength;
			*(ZcPlDSDEntry**)((nint)self + 16) = null;
			if (newLength < *(int*)((nint)self + 8))
			{
				*(int*)((nint)self + 8) = newLength;
			}
			if (newLength != 0 && DsdEntryArrayAllocate(self))
			{
				count = (uint)(*(int*)((nint)self + 8));
				source = oldBuffer;
				destination = *(ZcPlDSDEntry**)((nint)self + 16);
				if (count != 0u)
				{
					do
					{
						count = count - 1u;
						AssignDsdEntry(destination, source);
						destination = (ZcPlDSDEntry*)((nint)destination + 8);
						source = (ZcPlDSDEntry*)((nint)source + 8);
					}
					while (count != 0u);
				}
			}
			DsdEntryArrayFree(self, oldBuffer, oldPhysicalLength);
			return self;
		}
		return self;
	}

	/// <summary>
	/// Checks against the logical length, not the capacity. Example: with length 3, indices 0, 1
	/// and 2 are valid, while 3 and −1 are not.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static unsafe bool DsdEntryArrayIsValidIndex(DsdEntryArray* self, int index)
	{
		int isValid;
		if (index >= 0 && index < *(int*)((nint)self + 8))
		{
			isValid = 1;
		}
		else
		{
			isValid = 0;
		}
		return (byte)isValid != 0;
	}

	internal static unsafe void RegisterStaticObjectCleanup09()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup09));
	}

	/// <summary>
	/// lvg reads lvm, while lvo, lvj and lvp read lvs. Both sources must be set before these run.
	/// </summary>
	internal static void InitializeLvg()
	{
		lvg = lvm * 3.0;
	}

	internal static void InitializeLvo()
	{
		lvo = lvs * 3.0;
	}

	internal static void InitializeLvj()
	{
		lvj = lvs * 5.0;
	}

	internal static void InitializeLvp()
	{
		lvp = lvs * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup10()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup10));
	}

	internal static void InitializeLwm()
	{
		lwm = lws * 3.0;
	}

	internal static void InitializeLwu()
	{
		lwu = lwy * 3.0;
	}

	internal static void InitializeLwp()
	{
		lwp = lwy * 5.0;
	}

	internal static void InitializeLwv()
	{
		lwv = lwy * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup11()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup11));
	}

	/// <summary>
	/// lxs reads lxy, and the next three read lye, so each source must already be set.
	/// </summary>
	internal static void InitializeLxs()
	{
		lxs = lxy * 3.0;
	}

	internal static void InitializeLya()
	{
		lya = lye * 3.0;
	}

	internal static void InitializeLxv()
	{
		lxv = lye * 5.0;
	}

	internal static void InitializeLyb()
	{
		lyb = lye * 7.0;
	}

	/// <summary>
	/// Copies only the 4-byte field at offset 4 from other into self. Offset 0 is left untouched.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	internal static unsafe ZcPlObject* AssignPlotObject(ZcPlObject* self, ZcPlObject* other)
	{
		*(int*)((nint)self + 4) = *(int*)((nint)other + 4);
		return self;
	}

	/// <summary>
	/// Copies nothing and returns self, so this assignment leaves self unchanged.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	internal static unsafe ZcRxObject* AssignRxObject(ZcRxObject* self, ZcRxObject* other)
	{
		return self;
	}

	internal static unsafe void RegisterStaticObjectCleanup12()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup12));
	}

	internal static void InitializeLyz()
	{
		lyz = lzf * 3.0;
	}

	internal static void InitializeLzh()
	{
		lzh = lzl * 3.0;
	}

	internal static void InitializeLzc()
	{
		lzc = lzl * 5.0;
	}

	internal static void InitializeLzi()
	{
		lzi = lzl * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup13()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup13));
	}

	/// <summary>
	/// new string(char*) reads up to the first null character and copies those characters into a
	/// managed string.
	/// </summary>
	internal static unsafe string WcharToString(char* value)
	{
		return new string(value);
	}

	internal static void InitializeMao()
	{
		mao = mav * 3.0;
	}

	internal static void InitializeMax()
	{
		max = mbb * 3.0;
	}

	internal static void InitializeMar()
	{
		mar = mbb * 5.0;
	}

	internal static void InitializeMay()
	{
		may = mbb * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup14()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup14));
	}

	internal static void InitializeMbv()
	{
		mbv = mcb * 3.0;
	}

	internal static void InitializeMcd()
	{
		mcd = mch * 3.0;
	}

	internal static void InitializeMby()
	{
		mby = mch * 5.0;
	}

	internal static void InitializeMce()
	{
		mce = mch * 7.0;
	}

	/// <summary>
	/// Like AssignRxObject, copies nothing and returns self unchanged.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	internal static unsafe ZcPlPlotEngine* AssignPlotEngine(ZcPlPlotEngine* self, ZcPlPlotEngine* other)
	{
		return self;
	}

	internal static unsafe void RegisterStaticObjectCleanup15()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup15));
	}

	internal static void InitializeMdb()
	{
		mdb = mdh * 3.0;
	}

	internal static void InitializeMdj()
	{
		mdj = mdn * 3.0;
	}

	internal static void InitializeMde()
	{
		mde = mdn * 5.0;
	}

	internal static void InitializeMdk()
	{
		mdk = mdn * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup16()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup16));
	}

	internal static void InitializeMej()
	{
		mej = mep * 3.0;
	}

	internal static void InitializeMer()
	{
		mer = mev * 3.0;
	}

	internal static void InitializeMem()
	{
		mem = mev * 5.0;
	}

	internal static void InitializeMes()
	{
		mes = mev * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup17()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup17));
	}

	internal static void InitializeMft()
	{
		mft = mga * 3.0;
	}

	internal static void InitializeMgc()
	{
		mgc = mgg * 3.0;
	}

	internal static void InitializeMfx()
	{
		mfx = mgg * 5.0;
	}

	internal static void InitializeMgd()
	{
		mgd = mgg * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup18()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup18));
	}

	internal static void InitializeMhg()
	{
		mhg = mhm * 3.0;
	}

	internal static void InitializeMho()
	{
		mho = mhs * 3.0;
	}

	internal static void InitializeMhj()
	{
		mhj = mhs * 5.0;
	}

	internal static void InitializeMhp()
	{
		mhp = mhs * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup19()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup19));
	}

	internal static void InitializeMio()
	{
		mio = miu * 3.0;
	}

	internal static void InitializeMiw()
	{
		miw = mja * 3.0;
	}

	internal static void InitializeMir()
	{
		mir = mja * 5.0;
	}

	internal static void InitializeMix()
	{
		mix = mja * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup20()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup20));
	}

	internal static void InitializeMjy()
	{
		mjy = mke * 3.0;
	}

	internal static void InitializeMkg()
	{
		mkg = mkk * 3.0;
	}

	internal static void InitializeMkb()
	{
		mkb = mkk * 5.0;
	}

	internal static void InitializeMkh()
	{
		mkh = mkk * 7.0;
	}

	internal static unsafe void RegisterStaticObjectCleanup21()
	{
		_atexit_m((delegate*<void>)(&StaticObjectCleanup21));
	}

	/// <summary>
	/// mle reads mlk and mlm reads mlq, so each source field must be set before these run.
	/// </summary>
	internal static void InitializeMle()
	{
		mle = mlk * 3.0;
	}

	internal static void InitializeMlm()
	{
		mlm = mlq * 3.0;
	}
}
