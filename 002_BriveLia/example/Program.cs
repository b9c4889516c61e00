using System;
using System.IO;
using BriveLia;

// Builds a TIN from a few points and writes its nodes, edges and concave hull to the temp folder.
class Program
{
    static void Main()
    {
        double[] x = { 0, 10, 10, 0, 2, 5, 8, 3, 7, 5 };
        double[] y = { 0, 0, 10, 10, 3, 1, 4, 7, 8, 5 };
        double[] z = { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
        frmRun noProgress = null;
        string dir = Path.GetTempPath();
        var tin = new clsTin(x, y, z);
        Console.WriteLine("wNodes: " + tin.wNodes(Path.Combine(dir, "nodes.bin"), false, false, ref noProgress));
        Console.WriteLine("wEdges: " + tin.wEdges(Path.Combine(dir, "edges.bin"), ML_MA.edgeOptions.GetString("LS"), ref noProgress));
        Console.WriteLine("wConcaveHull: " + tin.wConcaveHull(6.0, Path.Combine(dir, "hull.bin"), ref noProgress));
    }
}
