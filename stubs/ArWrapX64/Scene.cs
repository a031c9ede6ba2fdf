// Stand-in for the renderer core's in-memory scene (not rebuilt here): the drawing's objects, lights, materials, skies, render settings and views;
// objects, lights and materials are read from lines of their own in the drawing file.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

namespace ArWrapX64
{
    /// <summary>The CAD services the renderer calls back into: the command line. The host sets them.</summary>
    public static class ArHost
    {
        /// <summary>Shows a prompt and returns the typed answer; null when cancelled.</summary>
        public static Func<string, string> Prompt = p => null;
        public static Action<string> Write = t => { };
        /// <summary>Shows the render window (CRenderDlg's display) with the last rendered image.</summary>
        public static Action ShowRenderWindow = () => { };
    }

    /// <summary>A camera: eye point, compass azimuth (0 looks along +Y, clockwise), pitch, field of view and projection.</summary>
    public struct ArCamera
    {
        public double X, Y, Z, Azimuth, Pitch;
        public float Fov;
        public int Projection;    // 0 perspective, 1 two-point perspective, 2 panorama
    }

    /// <summary>One drawing object as the renderer sees it: a box with a layer, a colour, flags, decals and maybe lighting data.</summary>
    public sealed unsafe class ArObject
    {
        public int Id;
        public string Name, Layer, Material;   // Material null: the layer's material, if any
        public int Mapping = -1;               // AcGiMapper.Projection, -1 for none
        public double[] Min, Max;
        public float[] Color;
        public int Flags;                      // CObjPropInfo flag bits
        public readonly List<IntPtr> Decals = new List<IntPtr>();   // CArDecal*
        public CArLight* Light;                // null when the object carries no lighting data
        public double Center(int axis) { return (Min[axis] + Max[axis]) / 2; }
    }

    public sealed class ArSky
    {
        public int Kind;                       // 0 gradient, 1 HDR image, 2 image
        public string HdrFile = "", ImageFile = "";
        public float Intensity = 1, Saturation = 1, Rotation, XScale = 1, YScale = 1, XOffset, YOffset, Top = 45, Bottom, Azimuth;
        public int Projection;                 // 0 planar, 1 cylindrical, 2 spherical
        public bool Mirror;
    }

    public sealed unsafe class ArScene
    {
        public static ArScene Current { get; private set; } = new ArScene();
        private static readonly Dictionary<object, ArScene> s_Scenes = new Dictionary<object, ArScene>();

        /// <summary>Starts the scene of a drawing just opened, read from its file (none: an empty scene).</summary>
        public static void Open(object drawing, string file)
        {
            ArScene scene = s_Scenes[drawing] = new ArScene();
            if (!string.IsNullOrEmpty(file))
                foreach (string line in File.ReadAllLines(file))
                    scene.ReadLine(line);
        }

        /// <summary>Makes the scene of the drawing that became active the current one.</summary>
        public static void Activate(object drawing)
        {
            ArScene scene;
            if (!s_Scenes.TryGetValue(drawing, out scene))
                return;
            if (!s_Scenes.ContainsValue(Current))
                Current.Free();
            Current = scene;
        }

        /// <summary>Frees the scene of a drawing that closed; the current one stays in use until another drawing becomes active.</summary>
        public static void Close(object drawing)
        {
            ArScene scene;
            if (s_Scenes.TryGetValue(drawing, out scene) && s_Scenes.Remove(drawing) && scene != Current)
                scene.Free();
        }

        private void Free()
        {
            foreach (IntPtr p in m_Blocks) Marshal.FreeHGlobal(p);
        }

        /// <summary>
        /// Reads one of the scene's lines of the drawing file; the drawing's own lines are left to it.
        ///   RENDEROBJECT name|layer|minX,minY,minZ|maxX,maxY,maxZ|r,g,b
        ///   RENDERLIGHT object|pattern|brightness|units      RENDERMATERIAL name|kind|r,g,b
        /// </summary>
        private void ReadLine(string line)
        {
            int space = line.IndexOf(' ');
            string[] f = line.Substring(space + 1).Split('|');
            switch (space < 0 ? "" : line.Substring(0, space))
            {
                case "RENDEROBJECT":
                    double[] c = Numbers(f[4]);
                    AddObject(f[0], f[1], Numbers(f[2]), Numbers(f[3]), (float)c[0], (float)c[1], (float)c[2]);
                    break;
                case "RENDERLIGHT":
                    AddLight(FindObject(f[0]), int.Parse(f[1]), float.Parse(f[2], CultureInfo.InvariantCulture)).Light->m_Units = int.Parse(f[3]);
                    break;
                case "RENDERMATERIAL":
                    double[] m = Numbers(f[2]);
                    NewMaterial(int.Parse(f[1]), f[0], (float)m[0], (float)m[1], (float)m[2]);
                    break;
            }
        }

        private static double[] Numbers(string text)
        {
            return Array.ConvertAll(text.Split(','), v => double.Parse(v, CultureInfo.InvariantCulture));
        }

        public readonly List<ArObject> Objects = new List<ArObject>();
        public readonly List<IntPtr> Materials = new List<IntPtr>();                 // CArMaterial*
        public readonly Dictionary<string, string> LayerMaterials = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public readonly ArSky[] Skies = { new ArSky(), new ArSky() };               // 0 background, 1 lighting
        public readonly List<KeyValuePair<string, ArCamera>> NamedViews = new List<KeyValuePair<string, ArCamera>>();
        public readonly List<ArObject> Selection = new List<ArObject>();
        public readonly CArRenderSettings* Settings;
        public readonly CRenderDlg* RenderDlg;
        public ArCamera View;                                                       // the current viewport
        public double ViewportAspect = 4.0 / 3.0;
        private readonly List<IntPtr> m_Blocks = new List<IntPtr>();
        private int m_NextId;

        private ArScene()
        {
            Settings = Alloc<CArRenderSettings>();
            RenderDlg = Alloc<CRenderDlg>();
            CArResolution* res = &Settings->m_Res;
            res->m_Total = 76800; res->m_Width = 320; res->m_Height = 240;
            res->m_PageWidth = 4; res->m_PageHeight = 3; res->m_Density = 80;
            res->m_ViewAspect = (float)ViewportAspect;
            Settings->m_FocalDistance = 10;
            View = new ArCamera { X = 5, Y = -6, Z = 1.7, Fov = 60 };
        }

        public T* Alloc<T>() where T : unmanaged
        {
            IntPtr p = Marshal.AllocHGlobal(sizeof(T));
            byte* b = (byte*)p;
            for (int i = 0; i < sizeof(T); i++) b[i] = 0;
            m_Blocks.Add(p);
            return (T*)p;
        }

        public ArObject AddObject(string name, string layer, double[] min, double[] max, float r, float g, float b)
        {
            var o = new ArObject { Id = ++m_NextId, Name = name, Layer = layer, Min = min, Max = max, Color = new[] { r, g, b } };
            Objects.Add(o);
            return o;
        }

        /// <summary>Gives the object lighting data: pattern, brightness, white, on and visible.</summary>
        public ArObject AddLight(ArObject o, int pattern, float brightness)
        {
            CArLight* l = Alloc<CArLight>();
            l->m_Id = o.Id; l->m_On = 1; l->m_Visible = 1; l->m_Pattern = pattern; l->m_Brightness = brightness;
            l->m_Strength = 1; l->m_BeamAngle = 30;
            l->m_Color[0] = l->m_Color[1] = l->m_Color[2] = 1;
            o.Light = l;
            return o;
        }

        /// <summary>A new library material of a kind (CArMaterial.m_Kind) with that kind's defaults.</summary>
        public CArMaterial* NewMaterial(int kind, string name, float r, float g, float b)
        {
            CArMaterial* m = Alloc<CArMaterial>();
            m->m_Kind = kind;
            m->m_Color[0] = r; m->m_Color[1] = g; m->m_Color[2] = b;
            m->m_Reflection = kind == 1 ? 0.6f : kind == 2 || kind == 4 ? 0.2f : kind == 5 ? 0.3f : 0;
            m->m_Transparency = kind == 2 ? 0.9f : 0;
            m->m_Gloss = kind == 1 || kind == 4 || kind == 5 ? 0.8f : kind == 3 ? 0.4f : 0;
            m->SetName(name);
            Materials.Add((IntPtr)m);
            return m;
        }

        public CArMaterial* FindMaterial(string name)
        {
            foreach (IntPtr p in Materials)
                if (string.Equals(((CArMaterial*)p)->GetName(), name, StringComparison.OrdinalIgnoreCase))
                    return (CArMaterial*)p;
            return null;
        }

        public ArObject FindObject(string name)
        {
            return Objects.Find(o => string.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>A name not yet used by a material: the base, then the base and a number.</summary>
        public string UniqueMaterialName(string name)
        {
            string result = name;
            for (int i = 2; FindMaterial(result) != null; i++)
                result = name + " " + i;
            return result;
        }

        /// <summary>The material an object renders with: its own, else its layer's, else none.</summary>
        public CArMaterial* MaterialOf(ArObject o)
        {
            string layerMaterial;
            if (o.Material != null)
                return FindMaterial(o.Material);
            return LayerMaterials.TryGetValue(o.Layer, out layerMaterial) ? FindMaterial(layerMaterial) : null;
        }

        /// <summary>Asks for object names (Enter takes the selection); unknown names are reported and skipped.</summary>
        public List<ArObject> PromptObjects(string prompt)
        {
            string answer = ArHost.Prompt(prompt);
            if (answer == null)
                return null;
            if (answer.Length == 0)
                return new List<ArObject>(Selection);
            return FindObjects(answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries));
        }

        public List<ArObject> FindObjects(IEnumerable<string> names)
        {
            var found = new List<ArObject>();
            foreach (string name in names)
            {
                ArObject o = FindObject(name);
                if (o == null)
                    ArHost.Write("No object \"" + name + "\"." + Environment.NewLine);
                else if (!found.Contains(o))
                    found.Add(o);
            }
            return found;
        }

        /// <summary>Asks for a point typed as x,y or x,y,z; null when cancelled or not a point.</summary>
        public double[] PromptPoint(string prompt)
        {
            string answer = ArHost.Prompt(prompt);
            string[] parts = answer == null ? new string[0] : answer.Split(',');
            if (parts.Length < 2 || parts.Length > 3)
                return null;
            var point = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out point[i]))
                    return null;
            return point;
        }
    }
}
