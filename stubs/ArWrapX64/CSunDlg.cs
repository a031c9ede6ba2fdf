// Stand-in for the render module's sun and lights dialog CSunDlg (not rebuilt here): it hands the light dialog copies of the lights and takes them back.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ArWrapX64
{
    public unsafe struct CSunDlg
    {
        public static readonly CSunDlg* Instance = (CSunDlg*)Marshal.AllocHGlobal(sizeof(CSunDlg));
        private int m_Reserved;

        /// <summary>Copies the named objects' lights (all lights when no name is given) into a new array; *count gets its length.</summary>
        public CArLight* CopyLights(string[] names, int* count)
        {
            ArScene scene = ArScene.Current;
            List<ArObject> lights = (names.Length == 0 ? scene.Objects : scene.FindObjects(names)).FindAll(o => o.Light != null);
            CArLight* copy = (CArLight*)Marshal.AllocHGlobal(sizeof(CArLight) * Math.Max(1, lights.Count));
            for (int i = 0; i < lights.Count; i++)
            {
                copy[i] = *lights[i].Light;
                copy[i].SetName(lights[i].Name);
            }
            *count = lights.Count;
            return copy;
        }

        /// <summary>
        /// The light dialog's enable bits for these lights: 1 strength, 2 the common properties, 4 the beam angle
        /// (all spots), 8 the brightness (none from file), 16 the goniometry file (all goniometric).
        /// </summary>
        public int Varies(CArLight* lights, int count)
        {
            int bits = count > 0 ? 1 | 2 | 4 | 8 | 16 : 0;
            for (int i = 0; i < count; i++)
            {
                if (lights[i].m_Pattern != 1) bits &= ~4;
                if (lights[i].m_FromFile != 0) bits &= ~8;
                if (lights[i].m_Pattern != 3) bits &= ~16;
            }
            return bits;
        }

        /// <summary>Writes the edited copies back to their objects; a light's name names its object.</summary>
        public void StoreLights(CArLight* lights, int count)
        {
            for (int i = 0; i < count; i++)
            {
                ArObject o = ArScene.Current.Objects.Find(x => x.Id == lights[i].m_Id);
                if (o == null || o.Light == null)
                    continue;
                *o.Light = lights[i];
                if (lights[i].GetName().Length > 0)
                    o.Name = lights[i].GetName();
            }
        }

        public void FreeLights(CArLight* lights) { Marshal.FreeHGlobal((IntPtr)lights); }

        /// <summary>Strips the lighting data from the named objects; returns how many had some.</summary>
        public int RemoveLighting(string[] names)
        {
            int n = 0;
            foreach (ArObject o in ArScene.Current.FindObjects(names))
                if (o.Light != null) { o.Light = null; n++; }
            return n;
        }

        /// <summary>Deletes the named objects from the model; returns how many.</summary>
        public int DeleteObjects(string[] names)
        {
            List<ArObject> found = ArScene.Current.FindObjects(names);
            foreach (ArObject o in found)
            {
                ArScene.Current.Objects.Remove(o);
                ArScene.Current.Selection.Remove(o);
            }
            return found.Count;
        }
    }
}
