/*
 * Writes parts of a triangulated mesh to binary files: selected vertices, selected edges, and one
 * outline polygon built by eroding long outer edges. All three methods read the shared vertex list
 * _vList through 1-based v2 indices (hence every "v2 - 1") and treat a triangle as kept when its
 * inDA flag is set. wConcaveHull clears inDA on the triangles it erodes, and wEdges marks written
 * half-edges through index, so later calls on the same mesh see those changes. Each method returns
 * minus the number of records written on success, 1000001 when the optional progress form reports
 * cancel, and 1000099 after logging an exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace BriveLia
{
    public partial class clsTin
    {
        /// <summary>
        /// Writes one record per selected vertex. With bType false a vertex is selected when any
        /// kept triangle touches it. With bType true it is selected when it is a local minimum or
        /// maximum against its neighbours across kept triangles, and bNoFlat makes an equal
        /// neighbour disqualify it.
        /// </summary>
        public int wNodes(string outFileName, bool bType, bool bNoFlat, ref frmRun frmProg)//Save node shapefile
        {
            int progressMax = default, progressStep = default;
            bool done;
            bool writeVertex;
            // The writer is opened before the try, so an error opening outFileName reaches the
            // caller instead of becoming 1000099.
            BinaryWriter bw = new BinaryWriter(File.Open(outFileName, FileMode.Create));

            int nodeType;
            int pointCount = 0;

            // nodeType is never reset per vertex, but in min/max mode it is always reassigned
            // before a write, because a written vertex has isMin or isMax true.
            nodeType = 0;
            bool hasProgress = false;
            int retVal;
            int num;
            try
            {
                if (frmProg != null) hasProgress = true;
                if (hasProgress)
                {
                    // progressRange derives the maximum and the step from _dnodes; progressStep is
                    // then used as the modulus below.
                    tCommon.progressRange(ref _dnodes, ref progressMax, ref progressStep);
                    frmProg.initStep(ML_MA.messages.GetString("MA0038"), "", 0, progressMax, progressStep);
                    frmProg.Show();
                    Application.DoEvents();
                }
                for (num = 0; num < _vList.Count; num++) //Var is vertex counter
                {
                    if (hasProgress)
                    {
                        // Cancel and progress are checked every progressStep written points, not
                        // every progressStep vertices visited. While pointCount does not change, the
                        // same test repeats.
                        if ((pointCount % progressStep) == (0))
                        {
                            if ((frmProg.cancelPressed))
                            {
                                var message = ML_MA.messages.GetString("MA0248"); var caption = ML_MA.messages.GetString("MA0038"); var flag = false;
                                tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                                // Records written before the cancel stay in the file.
                                retVal = 1000001;
                                bw.Close();
                                return retVal;
                            }
                            else
                            {
                                frmProg.updateProgress("", "", (pointCount));
                            }
                        }
                    }
                    // The first four entries of _vList are never visited, so they never appear in
                    // the output.
                    if (num > 3)
                    {
                        done = false;
                        writeVertex = false;

                        // he is where the ring walk starts, and reaching it again means a full
                        // turn around the vertex.
                        var he = this._vList[num].he;
                        clsVertex pVert = null;
                        clsHEdge ringHedge = he;
                        bool isMax = true;
                        bool isMin = true;
                        // A vertex whose z is _zNAN never enters the walk, so writeVertex stays
                        // false and it is not written.
                        if (this._vList[num].z != _zNAN)
                        {
                            do
                            {
                                // In min/max mode, isMin stays true only while no neighbour
                                // is lower, and isMax stays true only while no neighbour is
                                // higher. Neighbours with a z of _zNAN are ignored.
                                if (bType)
                                {
                                    // Only edges bordering at least one kept triangle count. A
                                    // vertex touching no kept triangle therefore keeps both flags
                                    // true and is written as a minimum.
                                    if ((ringHedge.triangle.inDA != 0 | ringHedge.twinHE.triangle.inDA != 0))
                                    {
                                        // twinHE.v2 is the vertex at the far end of this edge, and
                                        // v2 is 1-based.
                                        pVert = this._vList[ringHedge.twinHE.v2 - 1];
                                        // Example for a vertex at 4 with neighbours at 4 and 6:
                                        // with bNoFlat the equal neighbour clears both flags and
                                        // the vertex is dropped. Without it the equal neighbour is
                                        // ignored, and the vertex is written as a minimum.
                                        if ((bNoFlat))
                                        {
                                            if (pVert.z != _zNAN)
                                            {
                                                if ((this._vList[num].z > pVert.z))
                                                {
                                                    isMin = false;
                                                }
                                                else if ((this._vList[num].z < pVert.z))
                                                {
                                                    isMax = false;
                                                }
                                                else if ((this._vList[num].z == pVert.z))
                                                {
                                                    isMin = false;
                                                    isMax = false;
                                                }
                                            }
                                            // Once the vertex has both a lower and a higher
                                            // neighbour it cannot be an extremum, so the walk
                                            // stops early with writeVertex false.
                                            if ((!isMax & !isMin))
                                            {
                                                writeVertex = false;
                                                done = true;
                                            }
                                        }
                                        else
                                        {
                                            if (pVert.z != _zNAN)
                                            {
                                                if ((this._vList[num].z > pVert.z))
                                                {
                                                    isMin = false;
                                                }
                                                else if ((this._vList[num].z < pVert.z))
                                                {
                                                    isMax = false;
                                                }
                                            }
                                            if ((!isMax & !isMin))
                                            {
                                                writeVertex = false;
                                                done = true;
                                            }
                                        }
                                    }
                                    // nextHE.twinHE moves to the next edge around the same vertex.
                                    // The walk ends only when it arrives back at he.
                                    ringHedge = ringHedge.nextHE.twinHE;
                                    if (ReferenceEquals(ringHedge, he))
                                    {
                                        // After a full turn, the vertex is kept if it was never
                                        // exceeded on one side. For example, neighbours at 5, 7
                                        // and 9 around a vertex at 4 leave isMin true, so
                                        // the vertex is written as a minimum.
                                        writeVertex = (isMax | isMin);
                                        done = true;
                                    }
                                }
                                else
                                {
                                    // Outside min/max mode, a vertex is written as soon as any
                                    // triangle in its ring is kept, and nodeType stays 0 for every
                                    // record.
                                    if ((ringHedge.triangle.inDA != 0))
                                    {
                                        writeVertex = true;
                                        done = true;
                                    }
                                    else
                                    {
                                        // The ring only advances when the current triangle is not
                                        // kept. If no kept triangle is found in a full turn, the
                                        // walk ends with writeVertex still false.
                                        ringHedge = ringHedge.nextHE.twinHE;
                                    }
                                    if (ReferenceEquals(ringHedge, he))
                                    {
                                        done = true;
                                    }
                                }

                            } while (!done);
                        }
                        if ((writeVertex))
                        {
                            if ((bType))
                            {
                                // isMin is tested first, so a vertex with both flags still true
                                // (no counted neighbour, or only equal ones without bNoFlat) is
                                // labelled 1.
                                if ((isMin))
                                {
                                    nodeType = 1; //this is a minimum vertex
                                }
                                else if ((isMax))
                                {
                                    nodeType = 2; //this is a maximum vertex
                                }
                            }
                            // Record layout: the int node type, then the vertex's x, y and z in
                            // that order.
                            bw.Write(nodeType);
                            bw.Write(_vList[num].x);
                            bw.Write(_vList[num].y);
                            bw.Write(_vList[num].z);
                            pointCount = pointCount + 1;
                        }
                    }
                }
                if (hasProgress)
                    frmProg.Hide();
                bw.Close();
                // For example, 12 written nodes return -12, and none returns 0. Neither can be
                // confused with the positive status codes.
                retVal = 0 - pointCount;
            }
            catch (Exception ex)
            {
                var message = ML_MA.messages.GetString("MA0099") + ex.Message + tCommon.ET_GetVerString();
                var caption = ML_MA.messages.GetString("MA0038"); var flag = false;
                tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                retVal = 1000099;
                // The file is released on this path too. A flush that fails again (a full disk)
                // still releases it and was logged above.
                try { bw.Close(); } catch (Exception) { }
            }
            return retVal;
        }//end wNodes

        /// <summary>
        /// Writes one record per edge of the kept triangles that matches sOption. Each edge is
        /// written at most once even when both of its triangles are kept. The return value follows
        /// the same sign convention as wNodes.
        /// </summary>
        public int wEdges(string outFileName, string sOption, ref frmRun frmProg)//Save on gx and gy to save shapefile
        {
            int iOption = default;
            BinaryWriter bw = new BinaryWriter(File.Open(outFileName, FileMode.Create));
            bool hasProgress;
            clsHEdge he;
            clsTriangle tri;
            int cnt = 0;
            hasProgress = false;
            int retVal;
            int ik;
            try
            {
                if (frmProg != null)
                    hasProgress = true;
                if (hasProgress)
                {
                    // The form is set to step 1 of 2 and is never updated or checked for cancel in
                    // this method.
                    frmProg.initStep(ML_MA.messages.GetString("MA0034"), ML_MA.messages.GetString("MA0039"), 1, 2, 1);
                    frmProg.Show();
                    
                    Application.DoEvents();
                }
                    // If sOption matches none of the three strings, iOption keeps 0, and only
                    // edges whose edgeType is 0 are written. With "LS" the tag written is also 0.
                    if (sOption == ML_MA.edgeOptions.GetString("LS"))
                        iOption = 0; //gL string for SMOOTHEDGES
                    else if (sOption == ML_MA.edgeOptions.GetString("LE"))
                        iOption = 1; //gL string for ELEVATIONIZEDEDGES 
                    else if (sOption == ML_MA.edgeOptions.GetString("LET"))
                        iOption = 2; //gL string for ELEVATIONIZEDTRIANGLES

                    for (ik = 0; ik < _tList.Count; ik++)
                    {
                        tri = _tList[ik];
                        // Only kept triangles are visited, and their three half-edges are tested
                        // in turn through nextHE.
                        if ((tri.inDA != 0))
                        {
                            he = tri.he;
                            // The "LS" option writes every edge regardless of edgeType. The other
                            // options write only edges whose edgeType equals iOption.
                            // index 0 marks an edge not yet written. Both half-edges are set to -1
                            // afterwards, so an edge shared by two kept triangles is written only
                            // once. These marks stay on the mesh after the call, so a second call
                            // over the same mesh writes only edges still marked 0.
                            if (he.index == 0 && (sOption == ML_MA.edgeOptions.GetString("LS") || he.edgeType == iOption))
                            {
                                // Record layout: the int tag, then the x, y and z of the edge's
                                // start (the end of its twin), then those of its end. Example: a
                                // half-edge from vertex 3 to vertex 7 writes _vList[2] and then
                                // _vList[6].
                                bw.Write(iOption);
                                bw.Write(_vList[he.twinHE.v2 - 1].x);
                                bw.Write(_vList[he.twinHE.v2 - 1].y);
                                bw.Write(_vList[he.twinHE.v2 - 1].z);
                                bw.Write(_vList[he.v2 - 1].x);
                                bw.Write(_vList[he.v2 - 1].y);
                                bw.Write(_vList[he.v2 - 1].z);
                                he.index = -1;
                                he.twinHE.index = -1;
                                cnt = cnt + 1;
                            }
                            he = he.nextHE;
                            if (he.index == 0 && (sOption == ML_MA.edgeOptions.GetString("LS") || he.edgeType == iOption))
                            {
                                bw.Write(iOption);
                                bw.Write(_vList[he.twinHE.v2 - 1].x);
                                bw.Write(_vList[he.twinHE.v2 - 1].y);
                                bw.Write(_vList[he.twinHE.v2 - 1].z);
                                bw.Write(_vList[he.v2 - 1].x);
                                bw.Write(_vList[he.v2 - 1].y);
                                bw.Write(_vList[he.v2 - 1].z);
                                he.index = -1;
                                he.twinHE.index = -1;
                                cnt = cnt + 1;
                            }
                            he = he.nextHE;
                            if (he.index == 0 && (sOption == ML_MA.edgeOptions.GetString("LS") || he.edgeType == iOption))
                            {
                                bw.Write(iOption);
                                bw.Write(_vList[he.twinHE.v2 - 1].x);
                                bw.Write(_vList[he.twinHE.v2 - 1].y);
                                bw.Write(_vList[he.twinHE.v2 - 1].z);
                                bw.Write(_vList[he.v2 - 1].x);
                                bw.Write(_vList[he.v2 - 1].y);
                                bw.Write(_vList[he.v2 - 1].z);
                                he.index = -1;
                                he.twinHE.index = -1;

                                cnt = cnt + 1;
                            }
                        }
                    }
                if (hasProgress)
                    frmProg.Hide();
                bw.Close();
                // Returns minus the number of edges written.
                retVal = 0 - cnt;
            }
            catch (Exception ex)
            {
                var message = ML_MA.messages.GetString("MA0099") + ex.Message + tCommon.ET_GetVerString();
                var caption = ML_MA.messages.GetString("MA0039"); var flag = false;
                tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                retVal = 1000099;
                // The file is released on this path too. A flush that fails again (a full disk)
                // still releases it and was logged above.
                try { bw.Close(); } catch (Exception) { }
            }
            return retVal;
        }

        //Dummy point concave hull
        public int wConcaveHull(double dDist,string outFileName, ref frmRun frmProg)//Save on gx and gy to save shapefile
        {
            bool hasProgress;
            // Outline half-edges in walk order; each one's end vertex becomes one output point.
            List<clsHEdge> boundaryHEdgeList = new List<clsHEdge>();
            int cnt;
            // Kept in descending edgeLength order, so index 0 is always the longest candidate.
            // Each entry holds the half-edge lying inside the kept triangle.
            List<clsEdge> edgeSortStack = new List<clsEdge>();

            cnt = 0;
            hasProgress = false;
            int retVal;
            int nextIndex, hes;
            bool closed, onBoundary, foundNext;
            double dis;
            clsHEdge he;
            clsVertex v;
            clsHEdge nextHedge;
            clsEdge tempEdge;
            bool added;
            clsHEdge nextHedge1, nextHedge2;
            clsHEdge boundaryHedge;
            bool turned;
            string message;
            string caption;
            bool flag;
            try
            {

                if (frmProg != null)
                    hasProgress = true;
                if (hasProgress)
                {
                    frmProg.initStep(ML_MA.messages.GetString("MA0040"), ML_MA.messages.GetString("MA0039"), 1, 3, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // The search starts at _vList[1]. It rotates until it finds a half-edge with no
                // twin, then moves to the next half-edge of that triangle.
                v = _vList[1];
                he = v.he;
                
                while (he.twinHE != null)
                {
                    // twinHE.nextHE.nextHE moves to another half-edge ending at the same vertex,
                    // so v2 stays fixed during every rotation of this kind.
                    he = he.twinHE.nextHE.nextHE;
                }
                he = he.nextHE; //move to boundary hedge
                // hes is that fixed, 1-based end vertex. Both outline walks start there and stop
                // when they come back to it.
                hes = he.v2;
                // A boundary half-edge has an excluded triangle (inDA 0) on its own side and a
                // kept one (inDA > 0) on its twin's side.
                foundNext = (((he.triangle.inDA == 0) && (he.twinHE.triangle.inDA > 0)));
                while (!foundNext)
                {
                    he = he.twinHE.nextHE.nextHE;
                    foundNext = (((he.triangle.inDA == 0) && (he.twinHE.triangle.inDA > 0)));
                } // first boundary hedge found
                //Edges
                dis = calculateLength(ref he);
                if ((dis > dDist))
                {
                    // The twin is stored because it belongs to the kept triangle that the erosion
                    // may remove.
                    tempEdge = new clsEdge(he.twinHE);
                    tempEdge.edgeLength = dis;
                    edgeSortStack.Add(tempEdge); //add first edge
                }
                closed = false;
                // Each step rotates around the current vertex to the boundary half-edge that ends
                // there, then crosses to its twin to reach the next vertex.
                boundaryHedge = he.twinHE;
                while (!closed)
                {
                    do
                    {
                        boundaryHedge = boundaryHedge.twinHE.nextHE.nextHE;
                    } while (!((boundaryHedge.triangle.inDA == 0) && (boundaryHedge.twinHE.triangle.inDA > 0)));
                    
                    // Reaching hes ends the walk. The edge ending at hes that was found first was
                    // already measured before this loop.
                    if ((boundaryHedge.v2 == hes)) { closed = true; break; }
                    dis = calculateLength(ref boundaryHedge);
                    if ((dis > dDist))
                    {
                            tempEdge = new clsEdge(boundaryHedge.twinHE);
                            tempEdge.edgeLength = dis;
                        added = false;
                        // The new edge goes before the first strictly shorter entry. Example: the
                        // stack 25, 12 with a new 15 becomes 25, 15, 12, and a new 12 goes after
                        // the existing 12.
                        for (int i = 0; i < edgeSortStack.Count; i++)
                        {
                            if (((tempEdge.edgeLength) > edgeSortStack[i].edgeLength))
                            {
                                edgeSortStack.Insert(i, tempEdge);
                                added = true;
                                break;
                            }
                        }
                        if ((added == false))
                        {
                            edgeSortStack.Add(tempEdge);
                        }
                    }
                    boundaryHedge = boundaryHedge.twinHE;
                }

                // Cancel is checked only between phases. No output file exists yet at this point.
                if ((hasProgress))
                {
                    if ((frmProg.cancelPressed))
                    {
                        message = ML_MA.messages.GetString("MA0248"); caption = ML_MA.messages.GetString("MA0040"); flag = false;
                        tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                        retVal = 1000001;
                        return retVal;
                    }
                    else
                    {
                        frmProg.updateProgress(ML_MA.messages.GetString("MA0179"), "", 2);
                    }
                }
                while ((edgeSortStack.Count > 0))
                { //Starts with biggest hedge edge > tolerance
                    // The longest remaining candidate is handled first.
                    nextHedge = edgeSortStack[0].hEdge;
                    // nextHedge1 ends at the triangle's third vertex, the one opposite the
                    // candidate edge. The rotation below circles that vertex.
                    nextHedge1 = nextHedge.nextHE; //check vertex status of hedge

                    onBoundary = false;
                    turned = false;
                    // If any triangle around the third vertex is already excluded, that vertex is
                    // already on the outline, and the candidate is dropped with its triangle kept.
                    // This keeps the outline from meeting itself there. A triangle that is itself
                    // excluded is caught by this first test.
                    if (nextHedge1.triangle.inDA <= 0)
                    {
                        onBoundary = true;
                        turned = true;
                    }
                    while (!turned)
                    {
                        nextHedge1 = nextHedge1.twinHE.nextHE.nextHE;
                        if ((ReferenceEquals(nextHedge1, nextHedge.nextHE)))
                        {
                            turned = true;
                        }
                        else if (nextHedge1.triangle.inDA <= 0)
                        {
                            onBoundary = true;
                            turned = true;
                        }
                    }
                    if ((onBoundary == true))
                    {
                        edgeSortStack.RemoveAt(0);
                    }
                    else //It is a valid hedge and a outline edge...
                    {
                        edgeSortStack.RemoveAt(0);
                        // Clearing inDA removes the triangle from the kept region. The change
                        // stays on the mesh after the call, so wNodes and wEdges then see the
                        // eroded region.
                        nextHedge.triangle.inDA = 0; //Used de to arrange polygon points
                        // The removed triangle's other two edges become outline edges. Their twins
                        // lie in neighbouring kept triangles and are queued when longer than
                        // dDist, so erosion can continue inward.
                        nextHedge1 = nextHedge.nextHE.twinHE; //New edge replaces v of the deleted hedge => c
                        dis = calculateLength(ref nextHedge1);
                        if ((dis > dDist))
                        {
                            tempEdge = new clsEdge(nextHedge1);
                            tempEdge.edgeLength = dis;
                            added = false;
                            for (int i = 0; i < edgeSortStack.Count; i++)
                            {
                                if (((tempEdge.edgeLength) > edgeSortStack[i].edgeLength))
                                {
                                    edgeSortStack.Insert(i, tempEdge);
                                    added = true;
                                    break;
                                }
                            }
                            if ((added == false))
                            {
                                edgeSortStack.Add(tempEdge);
                            }
                        }
                        nextHedge2 = nextHedge.nextHE.nextHE.twinHE; //new edge replaces v of the current hedge ->b
                        dis = calculateLength(ref nextHedge2);
                        if ((dis > dDist))
                        {
                            tempEdge = new clsEdge(nextHedge2);
                            tempEdge.edgeLength = dis;
                            added = false;
                            for (int i = 0; i < edgeSortStack.Count; i++)
                            {
                                if (((tempEdge.edgeLength) > edgeSortStack[i].edgeLength))
                                {
                                    edgeSortStack.Insert(i, tempEdge);
                                    added = true;
                                    break;
                                }
                            }
                            if ((added == false))
                            {
                                edgeSortStack.Add(tempEdge);
                            }
                        }
                    }
                }//end while
                if ((hasProgress))
                {
                    if ((frmProg.cancelPressed))
                    {
                        caption = ML_MA.messages.GetString("MA0040");
                        message = ML_MA.messages.GetString("MA0248");
                        flag = false;
                        tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                        retVal = 1000001;
                        return retVal;
                    }
                    else
                    {
                        frmProg.updateProgress(ML_MA.messages.GetString("MA0180"), "", 3);
                    }
                }
                //Now arrange edges to polygon points
                v = _vList[hes - 1]; //New start point
                he = v.he;
                // The vertex's own half-edge is tested before any rotation, so it is used directly
                // if it is already a boundary half-edge.
                if (!(he.triangle.inDA == 0 && he.twinHE.triangle.inDA > 0))
                {
                    do
                    {
                        he = he.twinHE.nextHE.nextHE;
                    } while (!(he.triangle.inDA == 0 && he.twinHE.triangle.inDA > 0));
                }
                // first boundary hedge found
                boundaryHEdgeList.Add(he);
                boundaryHedge = he.twinHE;
                closed = false;
                while (!closed)
                {
                    do
                    {
                        boundaryHedge = boundaryHedge.twinHE.nextHE.nextHE;
                    } while (!(boundaryHedge.triangle.inDA == 0 && boundaryHedge.twinHE.triangle.inDA > 0));

                    // The check runs before the add, so the half-edge ending at hes is listed only
                    // once: as the first entry.
                    nextIndex = boundaryHedge.v2;
                    if ((nextIndex == hes))
                    {
                        closed = true; break;
                    }
                    boundaryHEdgeList.Add(boundaryHedge);
                    boundaryHedge = boundaryHedge.twinHE;
                }

                //SOrt out edges into polygon
                BinaryWriter bw = new BinaryWriter(File.Open(outFileName, FileMode.Create));

                // The file is created only after both walks, so a cancel never leaves a file. The
                // header counts the outline points plus two, e.g. 5 outline edges write 7 followed
                // by 5 x,y pairs.
                bw.Write(boundaryHEdgeList.Count + 2);
                for (int i = 0; i < boundaryHEdgeList.Count; i++)
                {
                    bw.Write(_vList[boundaryHEdgeList[i].v2 - 1].x);
                    bw.Write(_vList[boundaryHEdgeList[i].v2 - 1].y);
                }
                // Four _dZero values form two further x,y pairs, which match the +2 in the header.
                bw.Write(this._dZero);
                bw.Write(this._dZero);
                bw.Write(this._dZero);
                bw.Write(this._dZero);
                // Exactly one polygon is written, so success always returns -1.
                cnt = cnt + 1; //return polyline cnt
                bw.Close();
                if ((hasProgress))
                    frmProg.Hide();
                retVal = 0 - cnt;
            }
            catch (Exception ex)
            {
                message = ML_MA.messages.GetString("MA0099") + ex.Message + tCommon.ET_GetVerString();
                caption = ML_MA.messages.GetString("MA0040"); flag = false;
                tCommon.ET_WriteLogEntry(ref message, ref caption, ref flag);
                retVal = 1000099;
            }
            return retVal;
        }
    }
}
