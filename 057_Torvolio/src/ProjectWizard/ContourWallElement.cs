/*
 * Builds a placeholder wall solid for a plan contour and supplies snap offsets for its corners.
 * The constructor centres the contour on the origin, widens it by half the wall depth, sweeps it
 * up by the plan height and moves it down by half that height. AddToggleOffsets later reads the
 * same contour and plan settings.
 */
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PlugIns.StartWizard;

namespace ProjectWizard
{
    class ContourWallElement : BConstructionalElement
    {
        private Poly2 dummyPoly;
        private NewPlanData planData;

        public ContourWallElement(Document doc, Poly2 contour, NewPlanData planData)
            : base(doc)
        {
            dummyPoly = contour;
            this.planData = planData;

            Solid solidBase = new Solid();
            contour.Translate(-contour.GetCenter());
            Poly2 ptContour = new Poly2(contour);
            ptContour.Inflate(planData.WallDepth / 2.0);
            solidBase.Sweep(new Poly3(ptContour), new Vector3(0, 0, planData.Height), 0, 0, 0);
            Solid solid = new Solid();
            // The sweep spans z from 0 to Height; shifting by half of it centres the solid, so a
            // height of 2.5 spans -1.25 to 1.25.
            solidBase.Translate(new Vector3(0, 0, -planData.Height/2.0));
            Solids.Add(solidBase);

        }

        public override object CloneUndo()
        {
            return null;
        }

        public override object Clone()
        {
            return null;
        }

        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            Poly2 ptContour = new Poly2(dummyPoly);
            // Inner dimensions shrink the contour instead of growing it: a wall depth of 0.3
            // inflates by -0.15 rather than 0.15.
            ptContour.Inflate(planData.WallDepth / 2.0 * (planData.InnerDimensions ? -1 : 1));

            Poly3 ptContourInFlated3 = new Poly3(ptContour);
            Vector3 center = ptContourInFlated3.GetCenter();

            foreach (Vector3 v in ptContourInFlated3.Points)
                toggleOffsets.Add(center - v);

            return true;
        }
    }
}
