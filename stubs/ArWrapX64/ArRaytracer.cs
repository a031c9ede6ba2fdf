// Stand-in for the renderer's raytracer (not rebuilt here): a plain ray cast of the scene's boxes, lit by its lights, over its sky.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using StbImageSharp;

namespace ArWrapX64
{
    internal static unsafe class ArRaytracer
    {
        private static readonly Dictionary<string, ImageResultFloat> s_Images = new Dictionary<string, ImageResultFloat>();

        /// <summary>Fills a 32-bit BGRA image, one ray a pixel.</summary>
        public static void Render(ArScene scene, ArCamera cam, int width, int height, byte* bits, int stride)
        {
            var lights = scene.Objects.FindAll(o => o.Light != null && o.Light->m_On != 0);
            double az = cam.Azimuth * Math.PI / 180, pitch = cam.Pitch * Math.PI / 180;
            double tanHalf = Math.Tan(Math.Max(1, Math.Min(170, (double)cam.Fov)) * Math.PI / 360), aspect = (double)width / height;
            double[] f = { Math.Sin(az) * Math.Cos(pitch), Math.Cos(az) * Math.Cos(pitch), Math.Sin(pitch) };
            double[] r = { Math.Cos(az), -Math.Sin(az), 0 };
            double[] up = { -Math.Sin(az) * Math.Sin(pitch), -Math.Cos(az) * Math.Sin(pitch), Math.Cos(pitch) };
            double[] o = { cam.X, cam.Y, cam.Z }, d = new double[3];
            for (int y = 0; y < height; y++)
            {
                byte* row = bits + y * stride;
                for (int x = 0; x < width; x++)
                {
                    double u = (x + 0.5) / width * 2 - 1, v = 1 - (y + 0.5) / height * 2;
                    if (cam.Projection == 2)
                    {
                        double a = az + u * Math.PI, e = Math.Max(-1.55, Math.Min(1.55, v * Math.PI / aspect));
                        d[0] = Math.Sin(a) * Math.Cos(e); d[1] = Math.Cos(a) * Math.Cos(e); d[2] = Math.Sin(e);
                    }
                    else if (cam.Projection == 1)
                    {
                        d[0] = Math.Sin(az) + r[0] * u * tanHalf; d[1] = Math.Cos(az) + r[1] * u * tanHalf;
                        d[2] = v * tanHalf / aspect + Math.Tan(pitch);
                    }
                    else
                        for (int i = 0; i < 3; i++) d[i] = f[i] + r[i] * u * tanHalf + up[i] * v * tanHalf / aspect;
                    Normalize(d);
                    float[] c = Trace(scene, lights, o, d, (double)x / width, (double)y / height);
                    row[x * 4] = ToByte(c[2]); row[x * 4 + 1] = ToByte(c[1]); row[x * 4 + 2] = ToByte(c[0]); row[x * 4 + 3] = 255;
                }
            }
        }

        private static float[] Trace(ArScene scene, List<ArObject> lights, double[] o, double[] d, double sx, double sy)
        {
            int axis;
            ArObject hit = Nearest(scene, o, d, null, double.MaxValue, out double t, out axis);
            if (hit == null)
                return Sky(scene.Skies[0], d, sx, sy);
            if (hit.Light != null)
                return new[] { hit.Light->m_Color[0], hit.Light->m_Color[1], hit.Light->m_Color[2] };
            double[] p = { o[0] + d[0] * t, o[1] + d[1] * t, o[2] + d[2] * t }, n = new double[3];
            n[axis] = d[axis] > 0 ? -1 : 1;
            CArMaterial* m = scene.MaterialOf(hit);
            float[] b = m != null ? new[] { m->m_Color[0], m->m_Color[1], m->m_Color[2] } : hit.Color;
            double light = 0.1 + 0.2 * scene.Skies[1].Intensity;
            float[] sum = { (float)light, (float)light, (float)light };
            if ((hit.Flags & CObjPropInfo.NoLighting) == 0)
                foreach (ArObject lo in lights)
                {
                    CArLight* l = lo.Light;
                    double[] L = { lo.Center(0) - p[0], lo.Center(1) - p[1], lo.Center(2) - p[2] };
                    double dist = Math.Sqrt(L[0] * L[0] + L[1] * L[1] + L[2] * L[2]);
                    for (int i = 0; i < 3; i++) L[i] /= dist;
                    double ndl = Math.Max(0, n[0] * L[0] + n[1] * L[1] + n[2] * L[2]);
                    double pattern = l->m_Pattern == 1 ? (L[2] >= Math.Cos(l->m_BeamAngle * Math.PI / 360) ? 1 : 0) : l->m_Pattern == 2 ? Math.Max(0, L[2]) : 1;
                    if (ndl * pattern == 0 || Nearest(scene, p, L, hit, dist, out double _, out int _) != null)
                        continue;
                    double power = l->m_Brightness * (l->m_Units == 1 ? 1 / 12.0 : 1) * l->m_Strength * 0.05 / (1 + dist * dist);
                    float[] lc = l->m_ObjectColor != 0 ? lo.Color : new[] { l->m_Color[0], l->m_Color[1], l->m_Color[2] };
                    for (int i = 0; i < 3; i++) sum[i] += (float)(lc[i] * power * ndl * pattern);
                }
            float glow = (hit.Flags & CObjPropInfo.Glow) != 0 ? 0.5f : 0;
            return new[] { b[0] * (sum[0] + glow), b[1] * (sum[1] + glow), b[2] * (sum[2] + glow) };
        }

        /// <summary>The nearest box along the ray within maxT; shadow rays skip lights and "don't shadow" objects.</summary>
        private static ArObject Nearest(ArScene scene, double[] o, double[] d, ArObject from, double maxT, out double tHit, out int axisHit)
        {
            ArObject best = null;
            tHit = maxT; axisHit = 0;
            foreach (ArObject obj in scene.Objects)
            {
                if (obj == from || (obj.Light != null && (from != null || obj.Light->m_Visible == 0)) || (from != null && (obj.Flags & CObjPropInfo.NoShadow) != 0))
                    continue;
                double t0 = 1e-6, t1 = tHit;
                int axis = -1;
                for (int i = 0; i < 3 && t0 <= t1; i++)
                {
                    if (Math.Abs(d[i]) < 1e-12)
                    {
                        if (o[i] < obj.Min[i] || o[i] > obj.Max[i]) t0 = double.MaxValue;
                        continue;
                    }
                    double a = (obj.Min[i] - o[i]) / d[i], b = (obj.Max[i] - o[i]) / d[i];
                    if (a > b) { double s = a; a = b; b = s; }
                    if (a > t0) { t0 = a; axis = i; }
                    if (b < t1) t1 = b;
                }
                if (axis >= 0 && t0 <= t1 && t0 < tHit)
                {
                    best = obj; tHit = t0; axisHit = axis;
                }
            }
            return best;
        }

        /// <summary>The background: the sky's image where one is set and readable, else a gradient; scaled by intensity, mixed to grey by saturation.</summary>
        private static float[] Sky(ArSky sky, double[] d, double sx, double sy)
        {
            float[] c = null;
            ImageResultFloat image = sky.Kind == 0 ? null : Image(sky.Kind == 1 ? sky.HdrFile : sky.ImageFile);
            if (image != null)
            {
                double az = (Math.Atan2(d[0], d[1]) * 180 / Math.PI + 360) % 360, el = Math.Asin(d[2]) * 180 / Math.PI;
                double u, v;
                if (sky.Kind == 1)
                {
                    u = ((az - sky.Rotation) / 360 % 1 + 1) % 1;
                    if (!sky.Mirror) u = 1 - u;
                    v = (90 - el) / 180;
                }
                else if (sky.Projection == 0)
                {
                    u = ((sx * sky.XScale + sky.XOffset) % 1 + 1) % 1;
                    v = ((sy * sky.YScale + sky.YOffset) % 1 + 1) % 1;
                }
                else
                {
                    u = ((az - sky.Azimuth) / 360 % 1 + 1) % 1;
                    v = sky.Projection == 2 ? (90 - el) / 180 : sky.Top + sky.Bottom > 0 ? (sky.Top - el) / (sky.Top + sky.Bottom) : -1;
                }
                if (v >= 0 && v <= 1)
                {
                    int px = ((int)(v * (image.Height - 1)) * image.Width + (int)(u * (image.Width - 1))) * 3;
                    c = new[] { image.Data[px], image.Data[px + 1], image.Data[px + 2] };
                }
            }
            if (c == null)
                c = d[2] >= 0
                    ? new[] { (float)(0.8 - 0.5 * d[2]), (float)(0.85 - 0.35 * d[2]), 0.9f }
                    : new[] { 0.45f, 0.42f, 0.38f };
            float grey = (c[0] + c[1] + c[2]) / 3;
            for (int i = 0; i < 3; i++)
                c[i] = (grey + (c[i] - grey) * sky.Saturation) * sky.Intensity;
            return c;
        }

        /// <summary>A sky image as RGB floats: a Radiance .hdr as it is stored (StbImageSharp), the other formats read by System.Drawing and scaled to 0..1.</summary>
        private static ImageResultFloat Image(string file)
        {
            ImageResultFloat image;
            if (string.IsNullOrEmpty(file) || !File.Exists(file))
                return null;
            if (!s_Images.TryGetValue(file, out image))
            {
                try
                {
                    if (string.Equals(Path.GetExtension(file), ".hdr", StringComparison.OrdinalIgnoreCase))
                        using (Stream stream = File.OpenRead(file))
                            image = ImageResultFloat.FromStream(stream, ColorComponents.RedGreenBlue);
                    else
                        using (Bitmap bitmap = new Bitmap(file))
                        {
                            image = new ImageResultFloat { Width = bitmap.Width, Height = bitmap.Height, Data = new float[bitmap.Width * bitmap.Height * 3] };
                            for (int i = 0; i < image.Data.Length; i += 3)
                            {
                                Color px = bitmap.GetPixel(i / 3 % bitmap.Width, i / 3 / bitmap.Width);
                                image.Data[i] = px.R / 255f; image.Data[i + 1] = px.G / 255f; image.Data[i + 2] = px.B / 255f;
                            }
                        }
                }
                catch (InvalidOperationException) { image = null; }
                catch (ArgumentException) { image = null; }
                s_Images[file] = image;
            }
            return image;
        }

        private static void Normalize(double[] v)
        {
            double len = Math.Sqrt(v[0] * v[0] + v[1] * v[1] + v[2] * v[2]);
            for (int i = 0; i < 3; i++) v[i] /= len;
        }

        private static byte ToByte(float value)
        {
            return (byte)(Math.Max(0, Math.Min(1, value)) * 255 + 0.5f);
        }
    }
}
