/*
 * xUnit tests that build a TIN from 12 points, write nodes, edges or a concave hull into a fresh
 * temp folder and read the binary output back. They check record layout, counts and values, and
 * the return codes for success, cancel and failure. Each test instance creates its folder in the
 * constructor, and Dispose deletes it with its contents.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using BriveLia;
using Xunit;

public class TinTests : IDisposable
{
    // A 10 x 10 square with interior points; z is the plane x + y but for a pit at (5, 5) and a
    // peak at (7, 8).
    static readonly double[] X = { 0, 10, 10, 0, 2, 5, 8, 3, 7, 5, 1.5, 8.5 };
    static readonly double[] Y = { 0, 0, 10, 10, 3, 1.5, 4, 7, 8, 5, 8.5, 1 };
    static readonly double[] Z = { 0, 10, 20, 10, 5, 6.5, 12, 10, 50, -5, 10, 9.5 };
    readonly string dir = Path.Combine(Path.GetTempPath(), "BriveLiaTests" + Guid.NewGuid().ToString("N"));
    frmRun noProg = null;

    public TinTests() { Directory.CreateDirectory(dir); }
    public void Dispose() { Directory.Delete(dir, true); }

    static clsTin Tin() { return new clsTin(X, Y, Z); }

    /// <summary>
    /// Reads an optional int32 header, then records of one int32 and `doubles` doubles up to the
    /// end of the file. A record has 4 + 8 * doubles bytes: 28 for three doubles, 52 for six.
    /// </summary>
    static List<double[]> Records(string file, int header, int doubles)
    {
        var list = new List<double[]>();
        using (var br = new BinaryReader(File.OpenRead(file)))
        {
            if (header > 0) br.ReadInt32();
            while (br.BaseStream.Position < br.BaseStream.Length)
                list.Add(new double[] { br.ReadInt32() }.Concat(Enumerable.Range(0, doubles).Select(_ => br.ReadDouble())).ToArray());
        }
        return list;
    }

    [Fact]
    public void wNodes_WritesAllNodesOrTheExtremes()
    {
        string f = Path.Combine(dir, "nodes.bin");
        // The return is minus the number of nodes written. For all nodes that is 12 records: the
        // input points in the order given, never the frame corners.
        Assert.Equal(-12, Tin().wNodes(f, false, false, ref noProg));
        var all = Records(f, 0, 3);
        Assert.Equal(12 * 28, new FileInfo(f).Length);
        Assert.All(all, r => Assert.Equal(0, r[0]));
        Assert.Equal(X, all.Select(r => r[1]));
        Assert.Equal(Z, all.Select(r => r[3]));

        // With the first flag set, three records are expected in a fixed order, with the first
        // field 1 or 2.
        int n = Tin().wNodes(f, true, false, ref noProg);
        var ext = Records(f, 0, 3).Select(r => string.Join(" ", r)).ToList();
        Assert.Equal(-ext.Count, n);
        Assert.Equal(new[] { "1 0 0 0", "2 7 8 50", "1 5 5 -5" }, ext);
    }

    [Fact]
    public void wEdges_WritesEachEdgeOfTheDataAreaOnce()
    {
        string f = Path.Combine(dir, "edges.bin");
        var tin = Tin();
        int n = tin.wEdges(f, ML_MA.edgeOptions.GetString("LS"), ref noProg);
        var edges = Records(f, 0, 6);
        // The size is an exact multiple of 52, so the edge file has no header.
        Assert.Equal(52 * edges.Count, new FileInfo(f).Length);
        // 12 points, 4 of them on the convex hull: 3 * 12 - 3 - 4 edges.
        Assert.Equal(-29, n);
        Assert.Equal(29, edges.Count);
        // Each edge is keyed by its two end points, sorted, so an edge written in both directions
        // would give a duplicate key.
        var keys = edges.Select(e => string.Join(" ", new[] { e[1] + "," + e[2], e[4] + "," + e[5] }.OrderBy(s => s))).ToList();
        Assert.Equal(29, keys.Distinct().Count());
        // All end points lie within 0 to 10, so no frame corner appears.
        Assert.All(edges, e => Assert.True(e[0] == 0 && e[1] >= 0 && e[1] <= 10 && e[5] >= 0 && e[5] <= 10));
        // This reuses the same TIN, whose edges the first call has already written.
        Assert.Equal(0, tin.wEdges(f, "LS", ref noProg));
    }

    [Fact]
    public void wConcaveHull_ShrinksAsTheDistanceFalls()
    {
        string f = Path.Combine(dir, "hull.bin");
        var areas = new List<double>();
        foreach (double d in new[] { 100.0, 6.0, 4.0 })
        {
            Assert.Equal(-1, Tin().wConcaveHull(d, f, ref noProg));
            using (var br = new BinaryReader(File.OpenRead(f)))
            {
                int count = br.ReadInt32();
                // The layout is a count, then count - 2 points, then four zero doubles: count 6
                // gives 4 + 64 + 32 = 100 bytes.
                Assert.Equal(4 + 16 * (count - 2) + 32, br.BaseStream.Length);
                var p = Enumerable.Range(0, count - 2).Select(_ => new[] { br.ReadDouble(), br.ReadDouble() }).ToList();
                Assert.All(Enumerable.Range(0, 4), _ => Assert.Equal(0.0, br.ReadDouble()));
                Assert.Equal(p.Count, p.Select(q => q[0] + "," + q[1]).Distinct().Count());
                // Shoelace area of the hull polygon.
                areas.Add(Math.Abs(p.Select((q, i) => q[0] * p[(i + 1) % p.Count][1] - p[(i + 1) % p.Count][0] * q[1]).Sum()) / 2);
                if (d == 100.0) Assert.Equal(4, p.Count);
            }
        }
        // At distance 100 the hull is the square's four corners, so the area is 100.
        Assert.Equal(100.0, areas[0], 9);
        Assert.True(areas[1] < areas[0] && areas[2] < areas[1], string.Join(" ", areas));
    }

    [Fact]
    public void Cancel_Returns1000001()
    {
        using (var frm = new frmRun())
        {
            // Cancel is set before the call, so the writers return 1000001 and the hull file is
            // never created.
            frm.cancelPressed = true;
            var prog = frm;
            Assert.Equal(1000001, Tin().wNodes(Path.Combine(dir, "n.bin"), false, false, ref prog));
            Assert.Equal(1000001, Tin().wConcaveHull(1.0, Path.Combine(dir, "h.bin"), ref prog));
            Assert.False(File.Exists(Path.Combine(dir, "h.bin")));
        }
    }

    [Fact]
    public void Error_Returns1000099()
    {
        // The missing folder makes the file open fail.
        Assert.Equal(1000099, Tin().wConcaveHull(1.0, Path.Combine(dir, "missing", "h.bin"), ref noProg));
        // A full disk: the writes fail when the file is closed.
        Assert.Equal(1000099, Tin().wNodes("/dev/full", false, false, ref noProg));
        Assert.Equal(1000099, Tin().wEdges("/dev/full", "LS", ref noProg));
    }
}
