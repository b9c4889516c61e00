namespace BriveLia
{
    public class clsVertex
    {
        public double x, y, z;
        public clsHEdge he; // a half-edge that ends at this vertex

        public clsVertex(double px, double py, double pz) { x = px; y = py; z = pz; }
    }

    public class clsHEdge
    {
        public int v2;             // 1-based number of the end vertex; the start is twinHE.v2
        public clsHEdge twinHE;    // null on the outer boundary of the mesh
        public clsHEdge nextHE;    // next half-edge of the same triangle
        public clsTriangle triangle;
        public int edgeType;       // 0 smoothed, 1 elevationized edge, 2 elevationized triangle
        public int index;          // 0 until wEdges has written the edge
    }

    public class clsTriangle
    {
        public clsHEdge he;
        public int inDA;           // 0 outside the data area, 1 kept
    }

    public class clsEdge
    {
        public clsHEdge hEdge;
        public double edgeLength;

        public clsEdge(clsHEdge pHEdge) { hEdge = pHEdge; }
    }
}
