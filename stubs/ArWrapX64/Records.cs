// Stand-in for the renderer core's native records (not rebuilt here) that the dialogs read and write: lights, materials, decals, object flags, resolution, navigation, views and the render window.
using System;
using System.Runtime.InteropServices;

namespace ArWrapX64
{
    internal static unsafe class Text
    {
        public static void Copy(string s, char* target, int capacity)
        {
            int n = Math.Min((s ?? "").Length, capacity - 1);
            for (int i = 0; i < n; i++) target[i] = s[i];
            target[n] = '\0';
        }
    }

    /// <summary>A light's data, copied out to the light dialog and back.</summary>
    public unsafe struct CArLight
    {
        public int m_Id;            // the object that carries the light
        public int m_On, m_Visible;
        public int m_Pattern;       // 0 omnidirectional, 1 spot, 2 diffuse, 3 goniometry file
        public int m_Units;         // 0 incandescent watts, 1 lumens
        public int m_FromFile, m_ObjectColor;
        public float m_BeamAngle, m_Brightness, m_Strength;
        public fixed float m_Color[3];
        public fixed char m_Name[64];
        public fixed char m_File[260];

        public string GetName() { fixed (char* p = m_Name) return new string(p); }
        public void SetName(string s) { fixed (char* p = m_Name) Text.Copy(s, p, 64); }
        public string GetFile() { fixed (char* p = m_File) return new string(p); }
        public void SetFile(string s) { fixed (char* p = m_File) Text.Copy(s, p, 260); }
    }

    /// <summary>A library material.</summary>
    public unsafe struct CArMaterial
    {
        public int m_Kind;          // 0 solid colour, 1 metal, 2 glass, 3 plastic, 4 glossy, 5 clear finish, 6 textured, 7 advanced
        public fixed float m_Color[3];
        public float m_Reflection, m_Transparency, m_Gloss;
        public fixed char m_Name[64];
        public fixed char m_Map[260];

        public string GetName() { fixed (char* p = m_Name) return new string(p); }
        public void SetName(string s) { fixed (char* p = m_Name) Text.Copy(s, p, 64); }
        public string GetMap() { fixed (char* p = m_Map) return new string(p); }
        public void SetMap(string s) { fixed (char* p = m_Map) Text.Copy(s, p, 260); }
    }

    /// <summary>A planar decal: an image placed on an object at a point.</summary>
    public unsafe struct CArDecal
    {
        public fixed char m_File[260];
        public double m_X, m_Y, m_Z;

        public string GetFile() { fixed (char* p = m_File) return new string(p); }
        public void SetFile(string s) { fixed (char* p = m_File) Text.Copy(s, p, 260); }
    }

    /// <summary>The render flags of the selected objects; m_Changed holds the bits to apply.</summary>
    public struct CObjPropInfo
    {
        public const int Thin = 1, DaylightPortal = 2, Caustics = 4, Alpha = 8, Glow = 16, NoShadow = 32, NoLighting = 64;
        public int m_Flags;
        public int m_Changed;
    }

    /// <summary>Output resolution: by viewport (total pixels), by pixels, or by print page and density.</summary>
    public struct CArResolution
    {
        public int m_Mode;          // 0 viewport, 1 pixels, 2 print
        public int m_Total, m_Width, m_Height;
        public float m_PageWidth, m_PageHeight;
        public int m_Units;         // 0 inches, 1 centimeters
        public float m_Density;     // pixels per unit
        public float m_ViewAspect;  // width / height of the viewport
    }

    public struct CArRenderSettings
    {
        public CArResolution m_Res;
        public float m_DepthOfField, m_FocalDistance;
    }

    /// <summary>A walk-about session: its camera, motion, speed and resolution.</summary>
    public unsafe struct CNavInfo
    {
        public ArCamera m_Camera;
        public CArResolution m_Res;
        public int m_Motion;        // 0 walkthrough, 1 flyover
        public float m_Speed;       // drawing units a step

        /// <summary>Moves forward: on the level when walking, along the line of sight when flying.</summary>
        public void Advance(double steps)
        {
            double az = m_Camera.Azimuth * Math.PI / 180, pitch = m_Motion == 1 ? m_Camera.Pitch * Math.PI / 180 : 0;
            double d = steps * m_Speed;
            m_Camera.X += d * Math.Sin(az) * Math.Cos(pitch);
            m_Camera.Y += d * Math.Cos(az) * Math.Cos(pitch);
            m_Camera.Z += d * Math.Sin(pitch);
        }

        public void Turn(double degrees) { m_Camera.Azimuth = ((m_Camera.Azimuth + degrees) % 360 + 360) % 360; }
        public void Tilt(double degrees) { m_Camera.Pitch = Math.Max(-89, Math.Min(89, m_Camera.Pitch + degrees)); }
        public void Rise(double steps) { m_Camera.Z += steps * m_Speed; }

        public void Render(byte* bits, int width, int height, int stride)
        {
            ArRaytracer.Render(ArScene.Current, m_Camera, width, height, bits, stride);
        }
    }

    /// <summary>The real-time view of the current viewport.</summary>
    public unsafe struct CArView
    {
        public int m_Viewport;

        public void Render(byte* bits, int width, int height, int stride)
        {
            ArRaytracer.Render(ArScene.Current, ArScene.Current.View, width, height, bits, stride);
        }
    }

    /// <summary>The render window: the output image (32-bit DIB bits) of the last render.</summary>
    public unsafe struct CRenderDlg
    {
        public byte* m_pBits;
        public int m_Width, m_Height, m_Stride;

        /// <summary>Renders the camera at the resolution into the window's image.</summary>
        public void Render(ArCamera camera, CArResolution* res)
        {
            int width = Math.Max(1, res->m_Width), height = Math.Max(1, res->m_Height);
            if (m_pBits != null)
                Marshal.FreeHGlobal((IntPtr)m_pBits);
            m_pBits = (byte*)Marshal.AllocHGlobal(width * height * 4);
            m_Width = width; m_Height = height; m_Stride = width * 4;
            ArRaytracer.Render(ArScene.Current, camera, width, height, m_pBits, m_Stride);
        }
    }
}
