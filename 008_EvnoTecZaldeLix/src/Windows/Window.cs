using System;
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
    /// <summary>
    /// Provides an interface for defining a window.
    /// </summary>
    public partial class Window : DisposableWrapper, System.Windows.Forms.IWin32Window
    {
        internal Window(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete)
        {
        }

        /// <summary>
        /// Wraps a window handle; only WindowOnHandle, whose GetWnd reads a handle, wraps one.
        /// </summary>
        internal unsafe Window(HWND__* hWnd, bool autoDelete) : base(new IntPtr(hWnd), autoDelete)
        {
        }

        /// <summary>
        /// Gets a default scale factor for a window.
        /// </summary>
        public static unsafe System.Windows.Vector GetDeviceIndependentScale(IntPtr hWnd)
        {
            // Defaults to (1, 1) when the handle is zero or no device context can be obtained, so
            // callers always get a usable divisor.
            System.Windows.Vector result = new System.Windows.Vector(1.0, 1.0);
            HWND__* ptr = (HWND__*)(void*)hWnd;
            if (ptr != null)
            {
                HDC__* ptr2 = Module1.GetWindowDC(ptr);
                if (ptr2 != null)
                {
                    // Each axis is the device value divided by 96. For example, a reading of 144
                    // gives 1.5 and a reading of 96 gives 1.0.
                    result.X = Module1.GetDeviceCaps(ptr2, 88) / 96.0;
                    result.Y = Module1.GetDeviceCaps(ptr2, 90) / 96.0;
                    // The device context taken from GetWindowDC is released once both axes have
                    // been read. The release only runs when a context was obtained.
                    Module1.ReleaseDC(ptr, ptr2);
                }
            }
            return result;
        }

        /// <summary>
        /// Gets a scale factor for a window.
        /// </summary>
        private unsafe System.Windows.Vector GetDeviceIndependentScale()
        {
            // The native window handle is read from inside the CWnd object. Without a CWnd the
            // scale falls back to (1, 1).
            if (this.GetWnd() != null)
            {
                IntPtr hWnd = new IntPtr(this.GetWnd()->m_hWnd);
                return Window.GetDeviceIndependentScale(hWnd);
            }
            return new System.Windows.Vector(1.0, 1.0);
        }

        /// <summary>
        /// Closes the floating window.
        /// </summary>
        public unsafe void Close()
        {
            // Posts the message rather than sending it, so the window closes later on its own
            // thread and this call returns at once. It needs a CWnd; a null one is not checked.
            Module1.PostMessageW(this.GetWnd()->m_hWnd, 16U, 0UL, 0L);
        }

        /// <summary>
        /// Overrides the DisposableWrapper method.  Closes the window.
        /// </summary>
        protected override void DeleteUnmanagedObject()
        {
            // Releasing the wrapper closes the window, so disposing a Window also shuts it.
            this.Close();
        }

        /// <summary>
        /// Gets and sets the location of the floating window by its left, top corner.  
        /// Always specify the float window location  in device independent units.
        /// </summary>
        public virtual System.Windows.Point DeviceIndependentLocation
        {
            get
            {
                System.Windows.Point result = new System.Windows.Point(0.0, 0.0);
                System.Windows.Vector deviceIndependentScale = this.GetDeviceIndependentScale();
                // Physical pixels are divided by the scale. At a scale of 1.5, an X of 300 pixels
                // becomes 200.
                result.X = this.Location.X / deviceIndependentScale.X;
                result.Y = this.Location.Y / deviceIndependentScale.Y;
                return result;
            }
            set
            {
                System.Windows.Vector deviceIndependentScale = this.GetDeviceIndependentScale();
                // The scale is multiplied in, and the cast to int truncates. At a scale of 1.5, an
                // X of 201 becomes 301.5, which truncates to 301 pixels.
                this.Location = new System.Drawing.Point((int)(deviceIndependentScale.X * value.X), (int)(deviceIndependentScale.Y * value.Y));
            }
        }

        /// <summary>
        /// Gets and sets the size of the floating window.
        /// The size is device DEVICE INDEPENDENT.
        /// </summary>
        public virtual System.Windows.Size DeviceIndependentSize
        {
            get
            {
                System.Windows.Size result = new System.Windows.Size(0.0, 0.0);
                System.Windows.Vector deviceIndependentScale = this.GetDeviceIndependentScale();
                // Follows the same rule as location. A width of 450 pixels at a scale of 1.5 reads
                // back as 300.
                result.Width = this.Size.Width / deviceIndependentScale.X;
                result.Height = this.Size.Height / deviceIndependentScale.Y;
                return result;
            }
            set
            {
                System.Windows.Vector deviceIndependentScale = this.GetDeviceIndependentScale();
                // Truncation can shrink the size by up to one pixel on each axis. A width of 100.9
                // at a scale of 1.0 gives 100.
                this.Size = new System.Drawing.Size((int)(deviceIndependentScale.X * value.Width), (int)(deviceIndependentScale.Y * value.Height));
            }
        }

        /// <summary>
        /// Gets the window handle.
        /// </summary>
        public virtual unsafe IntPtr Handle => new IntPtr(((this.GetWnd() != null) ? (this.GetWnd()->m_hWnd) : null));

        /// <summary>
        /// Gets and sets the icon of the floating window.
        /// </summary>
        public virtual unsafe System.Drawing.Icon Icon
        {
            get
            {
                // Queries twice, first with 1 and then with 0 when the first returns null. Null is
                // returned only if both queries come back empty.
                HICON__* ptr = Module1.SendMessageW(this.GetWnd()->m_hWnd, 127U, 1UL, 0L);
                if (ptr == null)
                {
                    ptr = Module1.SendMessageW(this.GetWnd()->m_hWnd, 127U, 0UL, 0L);
                    if (ptr == null)
                    {
                        return null;
                    }
                }
                return System.Drawing.Icon.FromHandle(new IntPtr(ptr));
            }
            set
            {
                // A null icon is ignored, and the current icon stays as it is.
                if (value != null)
                {
                    Bitmap bitmap = null;
                    Graphics graphics = null;
                    try
                    {
                        // The icon is first drawn onto a 32-bit ARGB bitmap, and a new icon handle
                        // is made from that bitmap.
                        bitmap = new Bitmap(value.Width, value.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                        if (bitmap != null)
                        {
                            graphics = Graphics.FromImage(bitmap);
                            if (graphics != null)
                            {
                                graphics.DrawIcon(value, 0, 0);
                                HICON__* ptr;
                                ptr = (HICON__*)(void*)bitmap.GetHicon();
                                if (ptr != null)
                                {
                                    // The same handle is applied twice, with 1 and with 0. Nothing
                                    // here destroys the handle from GetHicon.
                                    Module1.CWnd_SetIcon(this.GetWnd(), ptr, 1);
                                    Module1.CWnd_SetIcon(this.GetWnd(), ptr, 0);
                                }
                            }
                        }
                    }
                    finally
                    {
                        // The bitmap and graphics objects are disposed even when a step throws.
                        // Only the managed drawing objects are freed here.
                        if (bitmap != null)
                        {
                            bitmap.Dispose();
                        }
                        if (graphics != null)
                        {
                            graphics.Dispose();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets and sets the location of the floating window by its left, top corner.
        /// Always specify the float window location in physical pixels.
        /// </summary>
        public virtual unsafe System.Drawing.Point Location
        {
            get
            {
                tagRECT rect;
                Module1.GetWindowRect(this.GetWnd()->m_hWnd, &rect);
                return new System.Drawing.Point(rect.left, rect.top);
            }
            set
            {
                // Location and Size pass different flag values, 21 and 22, to the same call. Each
                // one changes only its own value.
                Module1.CWnd_SetWindowPos(this.GetWnd(), null, value.X, value.Y, 0, 0, 21U);
            }
        }

        /// <summary>
        /// Gets and sets the size of the floating window.
        /// Always specify the window size in physical pixels.
        /// </summary>
        public virtual unsafe System.Drawing.Size Size
        {
            get
            {
                tagRECT rect;
                Module1.GetWindowRect(this.GetWnd()->m_hWnd, &rect);
                return new System.Drawing.Size(rect.right - rect.left, rect.bottom - rect.top);
            }
            set
            {
                Module1.CWnd_SetWindowPos(this.GetWnd(), null, 0, 0, value.Width, value.Height, 22U);
            }
        }

        /// <summary>
        /// Gets and sets the visibility of the floating window between 'true' and 'false'.
        /// </summary>
        public virtual unsafe bool Visible
        {
            get
            {
                // This getter needs a CWnd, since it reads the handle from it with no null check.
                return Module1.IsWindowVisible(this.GetWnd()->m_hWnd) != 0;
            }
            set
            {
                if (value)
                {
                    // Only true and false are handled, and each maps to a different numeric code.
                    Module1.CWnd_ShowWindow(this.GetWnd(), 5);
                    return;
                }
                Module1.CWnd_ShowWindow(this.GetWnd(), 0);
            }
        }

        /// <summary>
        /// Gets the window state of this window by the window state flag.
        /// The window state could be either normal, minimized, or maximized.
        /// </summary>
        public virtual unsafe Window.State WindowState
        {
            get
            {
                this.GetWnd();
                // Minimized is tested before maximized, and any other state reads as Normal.
                if (Module1.IsIconic(this.GetWnd()->m_hWnd) != 0)
                {
                    return Window.State.Minimized;
                }
                if (Module1.IsZoomed(this.GetWnd()->m_hWnd) != 0)
                {
                    return Window.State.Maximized;
                }
                return Window.State.Normal;
            }
            set
            {
                this.GetWnd();
                if (value == Window.State.Maximized)
                {
                    Module1.CWnd_ShowWindow(this.GetWnd(), 3);
                    return;
                }
                if (value == Window.State.Minimized)
                {
                    Module1.CWnd_ShowWindow(this.GetWnd(), 6);
                    return;
                }
                // Any value other than Maximized or Minimized, including values outside the enum,
                // restores the window to Normal.
                Module1.CWnd_ShowWindow(this.GetWnd(), 1);
            }
        }

        /// <summary>
        /// Gets pointer to unmanaged CWnd object.
        /// </summary>
        internal virtual unsafe CWnd* GetWnd()
        {
            // Reinterprets the wrapped unmanaged pointer as a CWnd. Subclasses that wrap a plain
            // handle override this method.
            return (CWnd*)base.UnmanagedObject.ToPointer();
        }

        /// <summary>
        /// Describes the window state of a window.
        /// </summary>
        public enum State
        {
            /// <summary>
            /// Default window state.
            /// </summary>
            Normal,
            /// <summary>
            /// Minimized state.
            /// </summary>
            Minimized,
            /// <summary>
            /// Maximized state.
            /// </summary>
            Maximized
        }
    }
}
