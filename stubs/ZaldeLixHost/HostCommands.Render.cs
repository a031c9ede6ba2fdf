// Stand-in for the CAD's native render module (not rebuilt here): one command per LanmeZo dialog or tab, on the renderer stand-in's scene.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ArDisplayForm;
using ArWrapX64;
using LanmeZo;

namespace ZaldeLix.Host
{
    internal static partial class HostCommands
    {
        static partial void AddRenderCommands(Dictionary<string, Action<string[]>> table)
        {
            ArHost.Prompt = CommandLine.Prompt;
            ArHost.Write = CommandLine.Write;
            ArHost.ShowRenderWindow = ShowRenderWindow;
            DocManager.Opened = ArScene.Open;
            DocManager.Activated = ArScene.Activate;
            DocManager.Closed = ArScene.Close;
            table["LIGHTPROPS"] = LightProps;
            table["DELETELIGHT"] = DeleteLight;
            table["HDRSKY"] = HdrSky;
            table["IMAGESKY"] = ImageSky;
            table["RENDERSETTINGS"] = RenderSettings;
            table["WALKABOUT"] = WalkAbout;
            table["VIEWNAME"] = SaveViewName;
            table["OBJECTPROPS"] = ObjectProps;
            table["MATERIALS"] = Materials;
            table["RENDER"] = Render;
            table["RTVIEW"] = RealTimeView;
        }

        /// <summary>The light objects named after the command, or asked for; Enter takes every light.</summary>
        private static unsafe List<ArObject> SelectLights(string[] args)
        {
            string answer = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Select lights <All>: ");
            if (answer == null)
                return null;
            string[] names = answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            List<ArObject> lights = (names.Length == 0 ? ArScene.Current.Objects : ArScene.Current.FindObjects(names)).FindAll(o => o.Light != null);
            if (lights.Count == 0)
                CommandLine.Write("No lights selected." + Environment.NewLine);
            return lights.Count == 0 ? null : lights;
        }

        /// <summary>Shows a control-panel tab in a window of its own until it is closed.</summary>
        private static void ShowPanel(string title, Control tab)
        {
            using (Form panel = new Form())
            {
                panel.Text = title;
                panel.FormBorderStyle = FormBorderStyle.FixedToolWindow;
                panel.StartPosition = FormStartPosition.CenterScreen;
                panel.ClientSize = tab.Size;
                panel.Controls.Add(tab);
                panel.ShowDialog();
            }
        }

        private static int Which(string[] args)
        {
            return args.Length > 0 && args[0] == "1" ? 1 : 0;
        }

        private static unsafe void LightProps(string[] args)
        {
            List<ArObject> lights = SelectLights(args);
            if (lights == null)
                return;
            int count;
            CArLight* copies = CSunDlg.Instance->CopyLights(lights.ConvertAll(o => o.Name).ToArray(), &count);
            float* color = stackalloc float[3];
            for (int i = 0; i < 3; i++)
                color[i] = copies->m_Color[i];
            using (LightPropsForm form = new LightPropsForm())
            {
                form.m_pHost = CCPServices.Instance;
                form.m_pSunDlg = CSunDlg.Instance;
                form.m_pLight = copies;
                form.m_nLights = count;
                form.m_pCol = color;
                form.m_Varies = CSunDlg.Instance->Varies(copies, count);
                form.Color.BackColor = Color.FromArgb((int)(color[0] * 255), (int)(color[1] * 255), (int)(color[2] * 255));
                form.EnableControls();
                if (form.ShowDialog() == DialogResult.OK)
                {
                    CSunDlg.Instance->StoreLights(copies, count);
                    CommandLine.Write(count + " light(s) changed." + Environment.NewLine);
                }
            }
            CSunDlg.Instance->FreeLights(copies);
        }

        private static unsafe void DeleteLight(string[] args)
        {
            List<ArObject> lights = SelectLights(args);
            if (lights == null)
                return;
            string[] names = lights.ConvertAll(o => o.Name).ToArray();
            using (DeleteLightForm form = new DeleteLightForm())
            {
                form.Init(CSunDlg.Instance);
                DialogResult result = form.ShowDialog();
                if (result == DialogResult.OK)
                    CommandLine.Write("Lighting removed from " + CSunDlg.Instance->RemoveLighting(names) + " object(s)." + Environment.NewLine);
                else if (result == DialogResult.Yes)
                    CommandLine.Write(CSunDlg.Instance->DeleteObjects(names) + " object(s) deleted." + Environment.NewLine);
            }
        }

        private static unsafe void HdrSky(string[] args)
        {
            ShowPanel("HDR Sky", new HdrSkyForm { m_pHost = CCPServices.Instance, m_Which = Which(args) });
        }

        private static unsafe void ImageSky(string[] args)
        {
            ShowPanel("Image Sky", new ImageSkyForm { m_pHost = CCPServices.Instance, m_Which = Which(args) });
        }

        private static unsafe void RenderSettings(string[] args)
        {
            ShowPanel("Render Settings", new RenderTabForm { m_pHost = CCPServices.Instance });
        }

        /// <summary>A walk-about session from the current viewport, at the render resolution.</summary>
        private static unsafe void WalkAbout(string[] args)
        {
            CNavInfo* info = (CNavInfo*)Marshal.AllocHGlobal(sizeof(CNavInfo));
            *info = new CNavInfo();
            CCPServices.Instance->GetCurrentView(info);
            info->m_Res = CCPServices.Instance->Settings()->m_Res;
            info->m_Speed = 1;
            using (NavForm form = new NavForm())
            {
                form.m_pInfo = info;
                form.m_pHost = CCPServices.Instance;
                foreach (KeyValuePair<string, ArCamera> view in ArScene.Current.NamedViews)
                    fixed (char* name = view.Key)
                        form.AddView(name);
                form.ShowDialog();
            }
            Marshal.FreeHGlobal((IntPtr)info);
        }

        /// <summary>Saves the current viewport as a named view, named in the ViewName dialog.</summary>
        private static unsafe void SaveViewName(string[] args)
        {
            using (ViewName form = new ViewName())
            {
                form.m_pName = args.Length > 0 ? args[0] : "View" + (ArScene.Current.NamedViews.Count + 1);
                if (form.ShowDialog() != DialogResult.OK || string.IsNullOrEmpty(form.m_pName))
                    return;
                CNavInfo info = new CNavInfo();
                CCPServices.Instance->GetCurrentView(&info);
                CCPServices.Instance->SaveView(form.m_pName, &info);
                CommandLine.Write("View \"" + form.m_pName + "\" saved." + Environment.NewLine);
            }
        }

        /// <summary>Selects the objects named after the command (or asked for) and shows their render properties.</summary>
        private static unsafe void ObjectProps(string[] args)
        {
            string answer = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Select objects: ");
            if (answer == null)
                return;
            ArScene.Current.Selection.Clear();
            ArScene.Current.Selection.AddRange(ArScene.Current.FindObjects(answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries)));
            tabObjectProps tab = new tabObjectProps();
            tab.m_pHost = CCPServices.Instance;
            tab.m_nSelected = CCPServices.Instance->GetSelection(tab.m_pInfo);
            int decals;
            tab.m_ppDecalList = CCPServices.Instance->GetDecals(&decals);
            tab.m_nDecals = decals;
            tab.Status.Text = tab.m_nSelected == 0 ? "No Objects Selected" : tab.m_nSelected == 1 ? "1 Object Selected" : tab.m_nSelected + " Objects Selected";
            ShowPanel("Object Properties", tab);
        }

        private static unsafe void Materials(string[] args)
        {
            tabMaterials tab = new tabMaterials { m_pHost = CCPServices.Instance, m_pInput = CCPInput.Instance };
            for (int i = 0; i < CCPServices.Instance->MaterialCount(); i++)
            {
                CArMaterial* material = CCPServices.Instance->MaterialAt(i);
                fixed (char* name = material->GetName())
                    tab.AddItem(name, material, 0);
            }
            ShowPanel("Materials", tab);
        }

        /// <summary>Renders the current viewport at the render resolution and shows the render window.</summary>
        private static unsafe void Render(string[] args)
        {
            ArScene.Current.RenderDlg->Render(ArScene.Current.View, &ArScene.Current.Settings->m_Res);
            CommandLine.Write("Rendered " + ArScene.Current.RenderDlg->m_Width + " x " + ArScene.Current.RenderDlg->m_Height + "." + Environment.NewLine);
            ShowRenderWindow();
        }

        private static unsafe void ShowRenderWindow()
        {
            using (Form window = new Form())
            {
                window.Text = "Render";
                window.StartPosition = FormStartPosition.CenterScreen;
                window.ClientSize = new Size(Math.Min(800, Math.Max(200, ArScene.Current.RenderDlg->m_Width)), Math.Min(600, Math.Max(150, ArScene.Current.RenderDlg->m_Height)));
                window.Controls.Add(new DisplayButton { m_pRenderDlg = ArScene.Current.RenderDlg, Dock = DockStyle.Fill });
                window.ShowDialog();
            }
        }

        private static unsafe void RealTimeView(string[] args)
        {
            CArView* view = (CArView*)Marshal.AllocHGlobal(sizeof(CArView));
            *view = new CArView();
            using (Form window = new Form())
            {
                window.Text = "Realtime View";
                window.StartPosition = FormStartPosition.CenterScreen;
                window.ClientSize = new Size(400, 300);
                window.Controls.Add(new RTDisplay { m_pView = view, Dock = DockStyle.Fill });
                window.ShowDialog();
            }
            Marshal.FreeHGlobal((IntPtr)view);
        }
    }
}
