// Stand-in for WW.Cad (the DXF library 006's DxfViewer uses): DxfReader reads the LINE, ARC and CIRCLE entities
// of an ASCII DXF file's ENTITIES section into a DxfModel; GDIGraphics3D draws them with GDI+ through a 2D
// transform that DxfUtil.GetScaleTransform makes to fit a box into the window.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Math;

namespace WW.Cad.Model
{
    public class DxfModel
    {
        public List<DxfEntity> Entities { get; } = new List<DxfEntity>();
    }
}

namespace WW.Cad.Model.Entities
{
    /// <summary>An entity as the points of its outline (arcs and circles in 64 steps).</summary>
    public abstract class DxfEntity
    {
        public abstract IEnumerable<Point3D> Points { get; }
    }

    public class DxfLine : DxfEntity
    {
        public Point3D Start, End;
        public override IEnumerable<Point3D> Points { get { return new[] { Start, End }; } }
    }

    public class DxfArc : DxfEntity
    {
        public Point3D Center;
        public double Radius, StartAngle, EndAngle = 360;

        public override IEnumerable<Point3D> Points
        {
            get
            {
                double end = EndAngle <= StartAngle ? EndAngle + 360 : EndAngle;
                for (int i = 0; i <= 64; i++)
                {
                    double a = (StartAngle + (end - StartAngle) * i / 64) * System.Math.PI / 180;
                    yield return new Point3D(Center.X + Radius * System.Math.Cos(a), Center.Y + Radius * System.Math.Sin(a), Center.Z);
                }
            }
        }
    }

    public class DxfCircle : DxfArc { }
}

namespace WW.Cad.IO
{
    public static class DxfReader
    {
        public static DxfModel Read(string path)
        {
            var model = new DxfModel();
            string[] lines = File.ReadAllLines(path);
            var pairs = new List<KeyValuePair<int, string>>();
            // Only ASCII code and value line pairs are read. A binary DXF file makes int.Parse
            // throw, whereas WW.Cad also reads binary DXF.
            for (int i = 0; i + 1 < lines.Length; i += 2) pairs.Add(new KeyValuePair<int, string>(int.Parse(lines[i].Trim()), lines[i + 1].Trim()));
            bool inEntities = false;
            for (int i = 0; i < pairs.Count; i++)
            {
                if (pairs[i].Key == 2 && i > 0 && pairs[i - 1].Value == "SECTION") inEntities = pairs[i].Value == "ENTITIES";
                if (!inEntities || pairs[i].Key != 0) continue;
                var codes = new Dictionary<int, double>();
                for (int j = i + 1; j < pairs.Count && pairs[j].Key != 0; j++)
                {
                    double d;
                    if (double.TryParse(pairs[j].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) codes[pairs[j].Key] = d;
                }
                Func<int, double> c = k => codes.ContainsKey(k) ? codes[k] : 0;
                switch (pairs[i].Value)
                {
                    case "LINE": model.Entities.Add(new DxfLine { Start = new Point3D(c(10), c(20), c(30)), End = new Point3D(c(11), c(21), c(31)) }); break;
                    case "CIRCLE": model.Entities.Add(new DxfCircle { Center = new Point3D(c(10), c(20), c(30)), Radius = c(40) }); break;
                    case "ARC": model.Entities.Add(new DxfArc { Center = new Point3D(c(10), c(20), c(30)), Radius = c(40), StartAngle = c(50), EndAngle = c(51) }); break;
                }
            }
            return model;
        }
    }
}

namespace WW.Cad.Base
{
    public static class DxfUtil
    {
        /// <summary>Maps the box (from1, from2) around fromCenter onto (to1, to2) around toCenter, with one
        /// scale for both axes (the smaller fit) and each axis turned the way the target corners run.</summary>
        public static Matrix4D GetScaleTransform(Point3D from1, Point3D from2, Point3D fromCenter, Point3D to1, Point3D to2, Point3D toCenter)
        {
            double sx = (to2.X - to1.X) / (from2.X - from1.X), sy = (to2.Y - to1.Y) / (from2.Y - from1.Y);
            double s = System.Math.Min(System.Math.Abs(sx), System.Math.Abs(sy));
            if (double.IsInfinity(s) || double.IsNaN(s)) s = 1;
            var m = Matrix4D.Identity;
            m.M[0, 0] = sx < 0 ? -s : s;
            m.M[1, 1] = sy < 0 ? -s : s;
            m.M[2, 2] = s;
            m.M[0, 3] = toCenter.X - m.M[0, 0] * fromCenter.X;
            m.M[1, 3] = toCenter.Y - m.M[1, 1] * fromCenter.Y;
            return m;
        }
    }
}

namespace WW.Cad.Drawing.GDI
{
    public class GDIGraphics3D
    {
        private readonly List<DxfEntity> entities = new List<DxfEntity>();

        public Matrix4D To2DTransform { get; set; } = Matrix4D.Identity;

        public void CreateDrawables(DxfModel model)
        {
            entities.Clear();
            entities.AddRange(model.Entities);
        }

        public void BoundingBox(Bounds3D bounds, Matrix4D transform)
        {
            foreach (DxfEntity e in entities) foreach (Point3D p in e.Points) bounds.Update(transform.Transform(p));
        }

        /// <summary>
        /// The clip rectangle is ignored, and every entity is drawn with a black pen whatever its
        /// colour in the file.
        /// </summary>
        public void Draw(Graphics graphics, Rectangle clip)
        {
            foreach (DxfEntity e in entities)
            {
                PointF[] pts = e.Points.Select(p => To2DTransform.Transform(p)).Select(p => new PointF((float)p.X, (float)p.Y)).ToArray();
                graphics.DrawLines(Pens.Black, pts);
            }
        }

        public void Clear() { entities.Clear(); }
    }
}
