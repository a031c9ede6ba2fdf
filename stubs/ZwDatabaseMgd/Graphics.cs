// Stand-in for the drawing-database API's colours and graphics interface (the CAD's, not shipped
// here): only the types the parts name; the stand-in host draws nothing.
using System;
using System.Collections.ObjectModel;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Colors
{
    public enum ColorMethod { ByLayer = 192, ByBlock = 193, ByColor = 194, ByAci = 195, None = 200 }

    /// <summary>A colour by index (ACI 1-255), by layer/block or by RGB.</summary>
    public sealed class Color
    {
        private Color(ColorMethod method, short index, byte r, byte g, byte b)
        {
            ColorMethod = method; ColorIndex = index; Red = r; Green = g; Blue = b;
        }

        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        public byte Red { get; }
        public byte Green { get; }
        public byte Blue { get; }

        public static Color FromColorIndex(ColorMethod method, short index) => new Color(method, index, 0, 0, 0);
        public static Color FromRgb(byte red, byte green, byte blue) => new Color(ColorMethod.ByColor, -1, red, green, blue);
        public override string ToString() => ColorMethod == ColorMethod.ByColor ? Red + "," + Green + "," + Blue : ColorMethod + ":" + ColorIndex;
    }
}

namespace EvnoTec.ZaldeLix.GraphicsInterface
{
    /// <summary>The draw context the host hands to a drawable; the stand-in records nothing.</summary>
    public abstract class WorldDraw : RXObject
    {
        protected WorldDraw(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete) { }
    }

    public abstract class ViewportDraw : RXObject
    {
        protected ViewportDraw(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete) { }
    }
}

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum PlotRotation { Degrees000 = 0, Degrees090 = 1, Degrees180 = 2, Degrees270 = 3 }
    public enum PlotPaperUnit { Inches = 0, Millimeters = 1, Pixels = 2 }

    /// <summary>A custom object snap mode registered with the host; the stand-in has none.</summary>
    public sealed class CustomObjectSnapMode
    {
        public CustomObjectSnapMode(string globalModeString, string localModeString) { GlobalModeString = globalModeString; LocalModeString = localModeString; }
        public string GlobalModeString { get; }
        public string LocalModeString { get; }
    }

    /// <summary>Dynamic dimensions a jig shows while dragging (the stand-in shows none).</summary>
    public sealed class DynamicDimensionDataCollection : Collection<object>
    {
        private IntPtr m_native;

        /// <summary>The collection's native object in the stand-in: a block that leads back to it.</summary>
        public IntPtr UnmanagedObject => m_native != IntPtr.Zero ? m_native : (m_native = NativeBlock.Alloc(this));
    }

    public sealed class DynamicDimensionChangedEventArgs : EventArgs
    {
        public DynamicDimensionChangedEventArgs(int index, object value) { Index = index; Value = value; }
        public int Index { get; }
        public object Value { get; }
    }
}
