/*
 * Small data holders for the beam separation code. cutPlaneInfo keeps an intersection point, a ray
 * and a lambda value, and CutPlanePair keeps two of them. SeperateInfo collects the
 * SeperatedNcBeam entries that CutObjects groups by their original element.
 */
using System.Collections.Generic;
using Torvolio.CyRoof;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using static Torvolio.CyMath.Constants;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyNcStruct;

namespace FenviVan.MelvaTix.Elements.Beams
{
    class CutPlanePair
    {
        public cutPlaneInfo sp1;
        public cutPlaneInfo sp2;

        public CutPlanePair(cutPlaneInfo inf1, cutPlaneInfo inf2)
        {
            sp1 = inf1;
            sp2 = inf2;
        }
    }

    class cutPlaneInfo
    {
        public RayXYZ crossRay;
        public double lambda;
        public Vector3 interPt;

        /// <summary>
        /// Stores the given point and ray references as they are.
        /// </summary>
        public cutPlaneInfo(Vector3 interPt, RayXYZ r, double lamb)
        {
            this.interPt = interPt;
            this.crossRay = r;
            this.lambda = lamb;
        }

        /// <summary>
        /// Creates its own ray and point and copies the source's values into them, so the copy does
        /// not share those objects with the source.
        /// </summary>
        public cutPlaneInfo(cutPlaneInfo src)
        {
            crossRay = new RayXYZ();
            interPt = new Vector3();
            copyFrom(src);
        }

        /// <summary>
        /// Overwrites in place, so crossRay and interPt must already exist.
        /// </summary>
        public void copyFrom(cutPlaneInfo src)
        {
            crossRay.CopyValuesFrom(src.crossRay);
            lambda = src.lambda;
            interPt.CopyValuesFrom(src.interPt);
        }
    }
    
    class SeperateInfo{
        /// <summary>
        /// Starts empty. CutObjects adds entries in buffer order, so index 0 is the piece that
        /// takes over the original.
        /// </summary>
        public List<SeperatedNcBeam> list = new List<SeperatedNcBeam>();
    }
}
