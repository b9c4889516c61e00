using System;
using System.Collections.Generic;

namespace BriveLia
{
    public partial class clsTin
    {
        public const double _zNAN = -99999.0; // z of a point without height
        private readonly double _dZero = 0.0;
        private int _dnodes;
        private readonly List<clsVertex> _vList = new List<clsVertex>();
        private readonly List<clsTriangle> _tList = new List<clsTriangle>();

        /// <summary>
        /// Builds the Delaunay TIN of the points (Bowyer-Watson). Vertices 0-3 are the corners of a
        /// square far around the data (10000 times its extent, so that the data triangles cover
        /// nearly all of its convex hull), in counter-clockwise order; the data points follow in the
        /// order given. A point on the x and y of an earlier one is skipped. Triangles that use a
        /// corner lie outside the data area (inDA 0); the others have inDA 1. Nothing here smooths
        /// or elevationizes an edge, so every half-edge has edgeType 0.
        /// </summary>
        public clsTin(double[] x, double[] y, double[] z)
        {
            double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue;
            for (int i = 0; i < x.Length; i++)
            {
                x0 = Math.Min(x0, x[i]); x1 = Math.Max(x1, x[i]);
                y0 = Math.Min(y0, y[i]); y1 = Math.Max(y1, y[i]);
            }
            double d = 10000.0 * Math.Max(x1 - x0, y1 - y0), cx = (x0 + x1) / 2, cy = (y0 + y1) / 2;
            if (!(d > 0)) d = 1.0;
            _vList.Add(new clsVertex(cx - d, cy - d, _zNAN));
            _vList.Add(new clsVertex(cx + d, cy - d, _zNAN));
            _vList.Add(new clsVertex(cx + d, cy + d, _zNAN));
            _vList.Add(new clsVertex(cx - d, cy + d, _zNAN));

            // Triangles as vertex indices, counter-clockwise.
            var tris = new List<int[]> { new[] { 0, 1, 2 }, new[] { 0, 2, 3 } };
            var seen = new HashSet<(double, double)>();
            for (int i = 0; i < x.Length; i++)
            {
                if (!seen.Add((x[i], y[i]))) continue;
                int p = _vList.Count;
                _vList.Add(new clsVertex(x[i], y[i], z[i]));
                var keep = new List<int[]>();
                var bad = new List<int[]>();
                var cavity = new HashSet<(int, int)>();
                foreach (var t in tris)
                {
                    if (inCircle(t, p)) { bad.Add(t); for (int k = 0; k < 3; k++) cavity.Add((t[k], t[(k + 1) % 3])); }
                    else keep.Add(t);
                }
                // The cavity's border edges (those not shared by two removed triangles) each make
                // a new triangle with the point.
                foreach (var t in bad)
                    for (int k = 0; k < 3; k++)
                        if (!cavity.Contains((t[(k + 1) % 3], t[k]))) keep.Add(new[] { t[k], t[(k + 1) % 3], p });
                tris = keep;
            }
            _dnodes = _vList.Count - 4;

            // Half-edges: he k of a triangle runs from t[k] to t[k + 1].
            var map = new Dictionary<(int, int), clsHEdge>();
            foreach (var t in tris)
            {
                var tri = new clsTriangle { inDA = (t[0] > 3 && t[1] > 3 && t[2] > 3) ? 1 : 0 };
                var h = new clsHEdge[3];
                for (int k = 0; k < 3; k++)
                {
                    h[k] = new clsHEdge { v2 = t[(k + 1) % 3] + 1, triangle = tri };
                    map[(t[k], t[(k + 1) % 3])] = h[k];
                    _vList[t[(k + 1) % 3]].he = h[k];
                }
                for (int k = 0; k < 3; k++) h[k].nextHE = h[(k + 1) % 3];
                tri.he = h[0];
                _tList.Add(tri);
            }
            foreach (var e in map)
            {
                clsHEdge twin;
                if (map.TryGetValue((e.Key.Item2, e.Key.Item1), out twin)) e.Value.twinHE = twin;
            }
        }

        // True when vertex p lies strictly inside the circumcircle of the counter-clockwise triangle t.
        private bool inCircle(int[] t, int p)
        {
            clsVertex a = _vList[t[0]], b = _vList[t[1]], c = _vList[t[2]], q = _vList[p];
            double ax = a.x - q.x, ay = a.y - q.y, bx = b.x - q.x, by = b.y - q.y, cx = c.x - q.x, cy = c.y - q.y;
            return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay)
                + (cx * cx + cy * cy) * (ax * by - bx * ay) > 0;
        }

        // Plan length of the half-edge's edge.
        private double calculateLength(ref clsHEdge he)
        {
            clsVertex a = _vList[he.nextHE.nextHE.v2 - 1], b = _vList[he.v2 - 1];
            return Math.Sqrt((a.x - b.x) * (a.x - b.x) + (a.y - b.y) * (a.y - b.y));
        }
    }
}
