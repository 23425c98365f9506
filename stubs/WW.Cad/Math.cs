// Stand-in for WW.Math (part of the WW.Cad DXF library): points, 4x4 transforms and bounding boxes.
using System;

namespace WW.Math
{
    public struct Point3D
    {
        public double X, Y, Z;
        public Point3D(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    public class Matrix4D
    {
        internal readonly double[,] M = new double[4, 4];
        public static Matrix4D Identity { get { var m = new Matrix4D(); for (int i = 0; i < 4; i++) m.M[i, i] = 1; return m; } }

        public Point3D Transform(Point3D p)
        {
            return new Point3D(M[0, 0] * p.X + M[0, 1] * p.Y + M[0, 2] * p.Z + M[0, 3],
                               M[1, 0] * p.X + M[1, 1] * p.Y + M[1, 2] * p.Z + M[1, 3],
                               M[2, 0] * p.X + M[2, 1] * p.Y + M[2, 2] * p.Z + M[2, 3]);
        }
    }

    public class Bounds3D
    {
        private bool initialized;
        public Point3D Corner1 { get; private set; }
        public Point3D Corner2 { get; private set; }
        public Point3D Center { get { return new Point3D((Corner1.X + Corner2.X) / 2, (Corner1.Y + Corner2.Y) / 2, (Corner1.Z + Corner2.Z) / 2); } }

        public void Update(Point3D p)
        {
            if (!initialized) { Corner1 = Corner2 = p; initialized = true; return; }
            Corner1 = new Point3D(System.Math.Min(Corner1.X, p.X), System.Math.Min(Corner1.Y, p.Y), System.Math.Min(Corner1.Z, p.Z));
            Corner2 = new Point3D(System.Math.Max(Corner2.X, p.X), System.Math.Max(Corner2.Y, p.Y), System.Math.Max(Corner2.Z, p.Z));
        }
    }
}
