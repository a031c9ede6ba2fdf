// Stand-in for the drawing-database API's Runtime base types (the CAD's DB layer, not shipped here):
// wrappers over "native" objects, which in this stand-in are small unmanaged blocks whose first slot
// holds a GC handle to the managed object that plays the native one.
using System;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.Runtime
{
    /// <summary>
    /// Stands in for the drawing-database runtime's wrapper base types. An object made on the
    /// managed side gets a NativeBlock, an unmanaged block whose first slot holds a GC handle back
    /// to it. RXObject.Create turns such a pointer back into that same managed object. Disposing
    /// with AutoDelete set frees the block and its handle. RXClass instances are cached one per
    /// managed type in s_classes. Interop's checks turn a false result, a nonzero error status or a
    /// zds code other than RTNORM into a Runtime.Exception.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class WrapperAttribute : Attribute
    {
        public WrapperAttribute(string wrappedClass) { WrappedClass = wrappedClass; }
        public string WrappedClass { get; }
    }

    public abstract class DisposableWrapper : MarshalByRefObject, IDisposable
    {
        private IntPtr m_imp;
        private bool m_autoDelete;

        protected DisposableWrapper() { }

        protected DisposableWrapper(IntPtr unmanagedPointer, bool autoDelete)
        {
            m_imp = unmanagedPointer;
            m_autoDelete = autoDelete;
        }

        ~DisposableWrapper() { Dispose(false); }

        public IntPtr UnmanagedObject => m_imp;
        public bool AutoDelete { get => m_autoDelete; protected set => m_autoDelete = value; }
        public bool IsDisposed => m_imp == IntPtr.Zero;

        internal void SetAutoDelete(bool value) { m_autoDelete = value; }

        protected void SetUnmanagedObject(IntPtr unmanagedPointer) { m_imp = unmanagedPointer; }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (m_imp != IntPtr.Zero && m_autoDelete)
                DeleteUnmanagedObject();
            m_imp = IntPtr.Zero;
        }

        protected virtual void DeleteUnmanagedObject() { }
    }

    public abstract class RXObject : DisposableWrapper
    {
        protected RXObject() : this(IntPtr.Zero, false)
        {
            // A managed-side object of the stand-in is its own native object.
            SetUnmanagedObject(NativeBlock.Alloc(this));
            AutoDelete = true;
        }

        protected RXObject(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete) { }

        /// <summary>Gives the managed object behind a stand-in native object.</summary>
        public static RXObject Create(IntPtr unmanagedPointer, bool autoDelete)
        {
            return unmanagedPointer == IntPtr.Zero ? null : NativeBlock.Target(unmanagedPointer) as RXObject;
        }

        public static RXClass GetClass(Type type) { return RXClass.For(type); }

        public virtual RXClass GetRXClass() { return RXClass.For(GetType()); }

        protected override void DeleteUnmanagedObject() { NativeBlock.Free(UnmanagedObject); }
    }

    /// <summary>Run-time class of a stand-in object: the managed type that plays it.</summary>
    public sealed class RXClass : RXObject
    {
        private static readonly System.Collections.Generic.Dictionary<Type, RXClass> s_classes =
            new System.Collections.Generic.Dictionary<Type, RXClass>();

        private RXClass(Type type) { Type = type; }

        public Type Type { get; }
        public string Name => Type.Name;
        public bool IsDerivedFrom(RXClass other) => other != null && other.Type.IsAssignableFrom(Type);

        internal static RXClass For(Type type)
        {
            lock (s_classes)
            {
                RXClass c;
                if (!s_classes.TryGetValue(type, out c))
                    s_classes.Add(type, c = new RXClass(type));
                return c;
            }
        }

        protected override void DeleteUnmanagedObject() { }
    }

    public enum ErrorStatus
    {
        OK = 0,
        NotApplicable = 3,
        InvalidInput = 5,
        InvalidIndex = 10,
        NullObjectId = 18,
        WrongObjectType = 22,
        KeyNotFound = 26,
        FileNotFound = 28,
        NotImplementedYet = 51,
        NullPtr = 63,
        WasErased = 86,
    }

    public class Exception : System.Exception
    {
        public Exception() : this(ErrorStatus.NotApplicable) { }
        public Exception(ErrorStatus errorStatus) : this(errorStatus, errorStatus.ToString()) { }
        public Exception(ErrorStatus errorStatus, string message) : base(message) { ErrorStatus = errorStatus; }
        public ErrorStatus ErrorStatus { get; }
    }

    public static class Interop
    {
        public static void CheckBoolean(bool result)
        {
            if (!result)
                throw new Exception(ErrorStatus.InvalidInput);
        }

        public static void CheckBoolean(int result) { CheckBoolean(result != 0); }

        /// <summary>Throws unless an ads/zds return code is RTNORM (5100).</summary>
        public static void CheckZds(int result)
        {
            if (result != 5100)
                throw new Exception(ErrorStatus.InvalidInput, "zds error " + result);
        }

        public static void ThrowExceptionForErrorStatus(int errorStatus)
        {
            if (errorStatus != 0)
                throw new Exception((ErrorStatus)errorStatus);
        }

        public static void SetAutoDelete(DisposableWrapper wrapper, bool autoDelete) { wrapper.SetAutoDelete(autoDelete); }
    }

    /// <summary>
    /// The stand-in's native objects: a zeroed unmanaged block whose first pointer slot holds a
    /// GC handle to the managed object that plays it.
    /// </summary>
    public static unsafe class NativeBlock
    {
        public static IntPtr Alloc(object target, int size = 16)
        {
            IntPtr block = Marshal.AllocHGlobal(Math.Max(size, IntPtr.Size));
            for (int i = 0; i < Math.Max(size, IntPtr.Size); i++) ((byte*)block)[i] = 0;
            *(IntPtr*)block = GCHandle.ToIntPtr(GCHandle.Alloc(target));
            return block;
        }

        public static object Target(IntPtr block)
        {
            if (block == IntPtr.Zero || *(IntPtr*)block == IntPtr.Zero)
                return null;
            return GCHandle.FromIntPtr(*(IntPtr*)block).Target;
        }

        public static T Target<T>(void* block) where T : class { return Target((IntPtr)block) as T; }

        public static void Free(IntPtr block)
        {
            if (block == IntPtr.Zero)
                return;
            if (*(IntPtr*)block != IntPtr.Zero)
                GCHandle.FromIntPtr(*(IntPtr*)block).Free();
            Marshal.FreeHGlobal(block);
        }
    }
}
