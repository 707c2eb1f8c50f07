/*
 * Totals roof edge lengths by edge type and groups the totals by story for a report.
 * GetRoofEdgeList walks each roof shape in the collection and sends every edge ray of the roof's
 * own surfaces into one RoofValues. It sends the edge rays of each dormer into a separate
 * DormerValues. Tread adds each edge's length to the field chosen by the edge's type. Dormer
 * totals are attached to their roof, and the roofs are then bucketed under their story's title.
 * The class keeps no state besides the collection given to the constructor.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using FenviVan.MelvaTix.Elements.Roof;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Roof;
    using Torvolio.CyNcStruct.Lib3D;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyRoof;
    using System.Collections;
    using System.Collections.Generic;
    using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;

    public class RoofEdgeListElements
    {
        /// <summary>
        /// Only read by GetRoofEdgeList, which builds fresh value objects on every call, so
        /// repeated calls never add onto earlier totals.
        /// </summary>
        private BaseObjectCollList mRoofColl;

        public RoofEdgeListElements(BaseObjectCollList roofColl)
        {
            this.mRoofColl = roofColl;
        }

        public List<StoryWithRoofElements> GetRoofEdgeList()
        {
            List<StoryWithRoofElements> list = new List<StoryWithRoofElements>();
            ArrayList objectList = new ArrayList();
            // Roofs are numbered from 1 in collection order, so the third roof is named with the
            // resource string, a space and 3.
            int roofNumber = 1;
            foreach (IBaseObject roofObject in this.mRoofColl)
            {
                // The direct cast requires every item in the collection to be a BaseRoofShape.
                BaseRoofShape roofShape = (BaseRoofShape) roofObject;
                // Roofs without a parent story keep this empty name and end up together under one
                // story entry whose name is empty.
                string storyName = "";
                if (roofShape.ParentStory != null)
                {
                    storyName = roofShape.ParentStory.DialogTitle;
                }
                RoofValues values = new RoofValues(((ResourceHelper.GetString("strRoof") + " ") + roofNumber.ToString()).ToString(), storyName);
                foreach (IBaseObject surfaceObject in roofShape.FindChildren(typeof(BaseRoofSurface), true))
                {
                    BaseRoofSurface roofSurface = (BaseRoofSurface) surfaceObject;
                    // Surfaces lying under a dormer are skipped here so that their edges count
                    // only in that dormer's totals and not a second time in the roof's. Surfaces
                    // with no RoofSurface geometry add nothing.
                    if ((roofSurface.FindParent(typeof(BaseDormerShape)) == null) && (roofSurface.RoofSurface != null))
                    {
                        foreach (RayXYZ gxyz in roofSurface.RoofSurface.GetEdges(true).Rays)
                        {
                            this.Tread(gxyz, values);
                        }
                    }
                }
                // Dormer numbering restarts at 1 for every roof.
                int dormerNumber = 1;
                foreach (IBaseObject dormerObject in roofShape.FindChildren(typeof(BaseDormerShape), true))
                {
                    BaseDormerShape shape2 = (BaseDormerShape) dormerObject;
                    string item = ResourceHelper.GetString("strDormer");
                    // Unlike the roof name, the dormer name begins with a space before the
                    // resource string.
                    DormerValues values2 = new DormerValues((" " + item) + " " + dormerNumber.ToString(), storyName);
                    foreach (IBaseObject dormerSurfaceObject in shape2.FindChildren(typeof(BaseRoofSurface), true))
                    {
                        BaseRoofSurface surface = (BaseRoofSurface) dormerSurfaceObject;
                        // Only the RoofSurface null check applies here, because these surfaces are
                        // searched for under the dormer itself.
                        if (surface.RoofSurface != null)
                        {
                            foreach (RayXYZ gxyz in surface.RoofSurface.GetEdges(true).Rays)
                            {
                                this.Tread(gxyz, values2);
                            }
                        }
                    }
                    values.dormers.Add(values2);
                    dormerNumber++;
                }
                objectList.Add(values);
                roofNumber++;
            }
            // First pass: collects the distinct story names in the order in which their first roof
            // appears, and CheckNameExists keeps duplicates out.
            foreach (RoofValues values3 in objectList)
            {
                StoryWithRoofElements data = new StoryWithRoofElements(values3.storyName);
                if (!this.CheckNameExists(list, data.name))
                {
                    list.Add(data);
                }
            }
            // Second pass: attaches each roof to the story with the same name and keeps collection
            // order within a story. For roofs A (story X), B (story Y) and C (story X), the result
            // is X: A, C and Y: B.
            foreach (StoryWithRoofElements elements3 in list)
            {
                foreach (RoofValues values3 in objectList)
                {
                    if (elements3.name == values3.storyName)
                    {
                        elements3.objects.Add(values3);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Linear search with an exact, case-sensitive string comparison.
        /// </summary>
        private bool CheckNameExists(List<StoryWithRoofElements> liste, string name)
        {
            foreach (StoryWithRoofElements elements in liste)
            {
                if (elements.name == name)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Adds the length of one edge to a total in obj, chosen by the edge's Info.TypeID, and
        /// measures the length from the tag to its P2. TypeIDs 2, 6, 7 and 8 count only when
        /// Info.IsActive is set, and type IDs not listed are ignored. The ray's Tag must hold a
        /// CyRoofEdge.
        /// </summary>
        private void Tread(RayXYZ ray, CommonValues obj)
        {
            CyRoofEdge tag = ray.Tag as CyRoofEdge;
            int typeId = tag.Info.TypeID;
            double distanceTo;
            switch (typeId)
            {
                case 4:
                {
                    // A rise below 1E-08, meaning level or falling toward P2, goes to vergeLeft,
                    // and a rising edge goes to vergeRight. For example, a P2 0.5 higher goes to
                    // vergeRight, and equal heights go to vergeLeft.
                    double rise = tag.P2.z - tag.z;
                    distanceTo = tag.GetDistanceTo(tag.P2);
                    if (rise < 1E-08)
                    {
                        obj.vergeLeft += distanceTo;
                    }
                    else
                    {
                        obj.vergeRight += distanceTo;
                    }
                    return;
                }
                case 1:
                    distanceTo = tag.GetDistanceTo(tag.P2);
                    obj.eaves += distanceTo;
                    return;

                case 2:
                    if (tag.Info.IsActive)
                    {
                        distanceTo = tag.GetDistanceTo(tag.P2);
                        obj.ridge += distanceTo;
                    }
                    return;

                case 3:
                    distanceTo = tag.GetDistanceTo(tag.P2);
                    obj.halfRidge += distanceTo;
                    return;

                case 6:
                case 7:
                    if (tag.Info.IsActive)
                    {
                        distanceTo = tag.GetDistanceTo(tag.P2);
                        obj.angle += distanceTo;
                    }
                    return;

                case 9:
                    distanceTo = tag.GetDistanceTo(tag.P2);
                    obj.valley += distanceTo;
                    return;

                // Active edges of type 8 and all edges of type 9 add to the same valley total.
                case 8:
                    if (tag.Info.IsActive)
                    {
                        distanceTo = tag.GetDistanceTo(tag.P2);
                        obj.valley += distanceTo;
                    }
                    break;

                case 11:
                    distanceTo = tag.GetDistanceTo(tag.P2);
                    obj.hole += distanceTo;
                    break;
            }
        }
    }
}
