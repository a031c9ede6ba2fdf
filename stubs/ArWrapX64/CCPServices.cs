// Stand-in for the render module's control-panel services CCPServices and its input handler CCPInput (not rebuilt here), over the in-memory scene.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

namespace ArWrapX64
{
    public unsafe struct CCPServices
    {
        public const int SkyIntensity = 0, SkySaturation = 1, SkyRotation = 2, SkyMirror = 3, SkyProjection = 4, SkyXScale = 5,
            SkyYScale = 6, SkyXOffset = 7, SkyYOffset = 8, SkyTop = 9, SkyBottom = 10, SkyAzimuth = 11;
        private static readonly string[] s_KindNames = { "Solid Color", "Metal", "Glass", "Plastic", "Glossy", "Clear Finish", "Textured", "Advanced" };

        public static readonly CCPServices* Instance = (CCPServices*)Marshal.AllocHGlobal(sizeof(CCPServices));
        private static CArDecal** s_DecalList;
        private int m_Reserved;
        private static ArScene Scene { get { return ArScene.Current; } }

        // Skies: which 0 is the background, 1 the lighting sky.
        public float GetSky(int which, int item)
        {
            ArSky s = Scene.Skies[which];
            float[] values = { s.Intensity, s.Saturation, s.Rotation, s.Mirror ? 1 : 0, s.Projection, s.XScale, s.YScale, s.XOffset, s.YOffset, s.Top, s.Bottom, s.Azimuth };
            return values[item];
        }

        public void SetSky(int which, int item, float value)
        {
            ArSky s = Scene.Skies[which];
            switch (item)
            {
                case SkyIntensity: s.Intensity = value; break;
                case SkySaturation: s.Saturation = value; break;
                case SkyRotation: s.Rotation = value; break;
                case SkyMirror: s.Mirror = value != 0; break;
                case SkyProjection: s.Projection = (int)value; break;
                case SkyXScale: s.XScale = value; break;
                case SkyYScale: s.YScale = value; break;
                case SkyXOffset: s.XOffset = value; break;
                case SkyYOffset: s.YOffset = value; break;
                case SkyTop: s.Top = value; break;
                case SkyBottom: s.Bottom = value; break;
                case SkyAzimuth: s.Azimuth = value; break;
            }
        }

        /// <summary>kind 1 is the HDR image, 2 the plain image; setting a file makes the sky that kind.</summary>
        public string GetSkyFile(int which, int kind) { return kind == 1 ? Scene.Skies[which].HdrFile : Scene.Skies[which].ImageFile; }

        public void SetSkyFile(int which, int kind, string file)
        {
            ArSky s = Scene.Skies[which];
            if (kind == 1) s.HdrFile = file; else s.ImageFile = file;
            s.Kind = kind;
        }

        // Render settings.
        public CArRenderSettings* Settings() { return Scene.Settings; }

        /// <summary>Asks for a point in the drawing; returns its distance from the viewport's eye, or -1.</summary>
        public double PickDistance()
        {
            double[] p = Scene.PromptPoint("Pick the focal point: ");
            if (p == null)
                return -1;
            ArCamera v = Scene.View;
            return Math.Sqrt((p[0] - v.X) * (p[0] - v.X) + (p[1] - v.Y) * (p[1] - v.Y) + (p[2] - v.Z) * (p[2] - v.Z));
        }

        // Object properties of the selection.
        /// <summary>Fills the flags every selected object has; returns how many are selected.</summary>
        public int GetSelection(CObjPropInfo* info)
        {
            info->m_Flags = Scene.Selection.Count == 0 ? 0 : -1;
            foreach (ArObject o in Scene.Selection) info->m_Flags &= o.Flags;
            info->m_Changed = 0;
            return Scene.Selection.Count;
        }

        /// <summary>Applies the changed flag bits to every selected object, keeping their other bits.</summary>
        public void SetObjectProps(CObjPropInfo* info)
        {
            foreach (ArObject o in Scene.Selection)
                o.Flags = (o.Flags & ~info->m_Changed) | (info->m_Flags & info->m_Changed);
            info->m_Changed = 0;
        }

        /// <summary>The decals of the first selected object, as an array the next call replaces.</summary>
        public CArDecal** GetDecals(int* count)
        {
            List<IntPtr> decals = Scene.Selection.Count > 0 ? Scene.Selection[0].Decals : new List<IntPtr>();
            if (s_DecalList != null)
                Marshal.FreeHGlobal((IntPtr)s_DecalList);
            s_DecalList = (CArDecal**)Marshal.AllocHGlobal(IntPtr.Size * Math.Max(1, decals.Count));
            for (int i = 0; i < decals.Count; i++) s_DecalList[i] = (CArDecal*)decals[i];
            *count = decals.Count;
            return s_DecalList;
        }

        public CArDecal* NewDecal(string file)
        {
            if (Scene.Selection.Count == 0)
                return null;
            ArObject o = Scene.Selection[0];
            CArDecal* decal = Scene.Alloc<CArDecal>();
            decal->SetFile(file);
            decal->m_X = o.Center(0); decal->m_Y = o.Center(1); decal->m_Z = o.Max[2];
            o.Decals.Add((IntPtr)decal);
            return decal;
        }

        public int EditDecalPosition(CArDecal* decal)
        {
            double[] p = Scene.PromptPoint("Decal position: ");
            if (p == null)
                return 0;
            decal->m_X = p[0]; decal->m_Y = p[1]; decal->m_Z = p[2];
            return 1;
        }

        /// <summary>Moves the decal delta places in its object's list.</summary>
        public void MoveDecal(CArDecal* decal, int delta)
        {
            foreach (ArObject o in Scene.Objects)
            {
                int i = o.Decals.IndexOf((IntPtr)decal);
                if (i >= 0 && i + delta >= 0 && i + delta < o.Decals.Count)
                {
                    o.Decals.RemoveAt(i);
                    o.Decals.Insert(i + delta, (IntPtr)decal);
                }
            }
        }

        public void RemoveDecal(CArDecal* decal)
        {
            foreach (ArObject o in Scene.Objects) o.Decals.Remove((IntPtr)decal);
        }

        // Materials.
        public int MaterialCount() { return Scene.Materials.Count; }
        public CArMaterial* MaterialAt(int index) { return (CArMaterial*)Scene.Materials[index]; }
        public CArMaterial* FindMaterial(string name) { return Scene.FindMaterial(name); }

        /// <summary>Makes a material of a kind and opens it for editing; null, and no material, when cancelled.</summary>
        public CArMaterial* NewMaterial(int kind)
        {
            CArMaterial* m = Scene.NewMaterial(kind, Scene.UniqueMaterialName(s_KindNames[kind]), 0.8f, 0.8f, 0.8f);
            if (EditMaterial(m) != 0)
                return m;
            Scene.Materials.Remove((IntPtr)m);
            return null;
        }

        /// <summary>The material editor: asks for the colour (a line that is none is told and asked again); Enter keeps it. 0 when cancelled.</summary>
        public int EditMaterial(CArMaterial* m)
        {
            string answer = ArHost.Prompt("Color of " + m->GetName() + " <" + Rgb(m) + ">: ");
            if (answer == null)
                return 0;
            if (answer.Length > 0)
            {
                string[] parts = answer.Split(',');
                float[] rgb = new float[3];
                for (int i = 0; i < 3 && i < parts.Length; i++)
                    if (!float.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out rgb[i]))
                    {
                        ArHost.Write("Requires a color as r,g,b." + Environment.NewLine);
                        return EditMaterial(m);
                    }
                for (int i = 0; i < 3 && i < parts.Length; i++)
                    m->m_Color[i] = rgb[i];
            }
            return 1;
        }

        public CArMaterial* CopyMaterial(CArMaterial* source)
        {
            CArMaterial* m = Scene.NewMaterial(source->m_Kind, Scene.UniqueMaterialName(source->GetName() + " copy"), 0, 0, 0);
            string name = m->GetName();
            *m = *source;
            m->SetName(name);
            if (EditMaterial(m) != 0)
                return m;
            Scene.Materials.Remove((IntPtr)m);
            return null;
        }

        /// <summary>Writes the material as name=value lines.</summary>
        public int SaveMaterial(CArMaterial* m, string file)
        {
            File.WriteAllLines(file, new[] {
                "name=" + m->GetName(), "kind=" + m->m_Kind, "color=" + Rgb(m),
                "reflection=" + m->m_Reflection.ToString(CultureInfo.InvariantCulture),
                "transparency=" + m->m_Transparency.ToString(CultureInfo.InvariantCulture),
                "gloss=" + m->m_Gloss.ToString(CultureInfo.InvariantCulture), "map=" + m->GetMap() });
            return 1;
        }

        /// <summary>Reads a material that SaveMaterial wrote, under a name not yet in use.</summary>
        public CArMaterial* LoadMaterial(string file)
        {
            var values = new Dictionary<string, string>();
            foreach (string line in File.ReadAllLines(file))
                if (line.IndexOf('=') > 0)
                    values[line.Substring(0, line.IndexOf('='))] = line.Substring(line.IndexOf('=') + 1);
            string name, kind, color, map, number;
            CArMaterial* m = Scene.NewMaterial(values.TryGetValue("kind", out kind) ? int.Parse(kind) : 0,
                Scene.UniqueMaterialName(values.TryGetValue("name", out name) ? name : Path.GetFileNameWithoutExtension(file)), 0.8f, 0.8f, 0.8f);
            if (values.TryGetValue("color", out color))
                for (int i = 0; i < 3; i++) m->m_Color[i] = float.Parse(color.Split(',')[i], CultureInfo.InvariantCulture);
            if (values.TryGetValue("reflection", out number)) m->m_Reflection = float.Parse(number, CultureInfo.InvariantCulture);
            if (values.TryGetValue("transparency", out number)) m->m_Transparency = float.Parse(number, CultureInfo.InvariantCulture);
            if (values.TryGetValue("gloss", out number)) m->m_Gloss = float.Parse(number, CultureInfo.InvariantCulture);
            if (values.TryGetValue("map", out map)) m->SetMap(map);
            return m;
        }

        /// <summary>Asks for objects and attaches the material to them; returns how many.</summary>
        public int AttachMaterial(CArMaterial* m)
        {
            List<ArObject> objects = Scene.PromptObjects("Select objects to attach " + m->GetName() + " to: ");
            if (objects == null)
                return 0;
            foreach (ArObject o in objects) o.Material = m->GetName();
            return objects.Count;
        }

        public int RemoveMaterial()
        {
            List<ArObject> objects = Scene.PromptObjects("Select objects to remove materials from: ");
            if (objects == null)
                return 0;
            foreach (ArObject o in objects) o.Material = null;
            return objects.Count;
        }

        public int AssignMaterialToLayers(CArMaterial* m)
        {
            string answer = ArHost.Prompt("Layers to assign " + m->GetName() + " to: ");
            if (string.IsNullOrEmpty(answer))
                return 0;
            string[] layers = answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string layer in layers) Scene.LayerMaterials[layer] = m->GetName();
            return layers.Length;
        }

        /// <summary>Asks for a projection and objects, and sets their material mapping.</summary>
        public int MaterialMapping()
        {
            string answer = ArHost.Prompt("Mapping [Planar/Box/Cylindrical/Spherical] <Planar>: ");
            if (answer == null)
                return 0;
            int mapping = Array.FindIndex(new[] { "P", "B", "C", "S" }, k => answer.StartsWith(k, StringComparison.OrdinalIgnoreCase));
            List<ArObject> objects = Scene.PromptObjects("Select objects: ");
            if (objects == null)
                return 0;
            foreach (ArObject o in objects) o.Mapping = Math.Max(0, mapping);
            return objects.Count;
        }

        // Views, for the walk-about window.
        public void GetCurrentView(CNavInfo* info) { info->m_Camera = Scene.View; }
        public void SetCurrentView(CNavInfo* info) { Scene.View = info->m_Camera; }

        public void SaveView(string name, CNavInfo* info)
        {
            Scene.NamedViews.RemoveAll(v => string.Equals(v.Key, name, StringComparison.OrdinalIgnoreCase));
            Scene.NamedViews.Add(new KeyValuePair<string, ArCamera>(name, info->m_Camera));
        }

        public int RestoreView(string name, CNavInfo* info)
        {
            int i = Scene.NamedViews.FindIndex(v => string.Equals(v.Key, name, StringComparison.OrdinalIgnoreCase));
            if (i < 0)
                return 0;
            info->m_Camera = Scene.NamedViews[i].Value;
            return 1;
        }

        public void Raytrace(CNavInfo* info) { Scene.RenderDlg->Render(info->m_Camera, &info->m_Res); }
        public void ShowRaytrace() { ArHost.ShowRenderWindow(); }

        private static string Rgb(CArMaterial* m)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", m->m_Color[0], m->m_Color[1], m->m_Color[2]);
        }
    }

    /// <summary>Input from the control panel into the drawing: dragging a material onto an object.</summary>
    public unsafe struct CCPInput
    {
        public static readonly CCPInput* Instance = (CCPInput*)Marshal.AllocHGlobal(sizeof(CCPInput));
        private int m_Reserved;

        /// <summary>Follows the drag into the drawing and attaches the material where it is dropped; 1 when dropped on an object.</summary>
        public int DragMaterial(CArMaterial* m)
        {
            string name = ArHost.Prompt("Drop " + m->GetName() + " on object: ");
            ArObject o = string.IsNullOrEmpty(name) ? null : ArScene.Current.FindObject(name);
            if (o == null)
                return 0;
            o.Material = m->GetName();
            return 1;
        }
    }
}
