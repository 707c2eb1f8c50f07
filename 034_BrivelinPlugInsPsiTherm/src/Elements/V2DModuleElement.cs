/*
 * Keeps a polygon outline together with the module data of a window module, so the outline can be
 * drawn, copied and serialized, and later rebuilt into a PsiModuleElement. CreateBaseObject hands
 * over to CreateAsPsiModuleElement, which maps every contour point from view to world coordinates.
 * Serialization stores the module data beside the polygon's own fields.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// The 2D representation of a window module outline; it carries the module data so a module
    /// symbol can make the module element again.
    /// </summary>
    [Serializable]
    public class V2DModuleElement : V2DPolygon
    {
        /// <summary>
        /// Stays null after the polygon constructor until ModuleProps is set; while it is null, no
        /// module element can be made.
        /// </summary>
        private PsiModuleProperties moduleProps;

        public V2DModuleElement(Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority)
            : base(poly, fillProperties, lineProperties, behaviorFlags, priority)
        {
        }

        /// <summary>
        /// Clone relies on this constructor, so the module data must be carried over here as well
        /// as the base fields.
        /// </summary>
        public V2DModuleElement(V2DModuleElement source) : base(source)
        {
            moduleProps = source.moduleProps;
        }

        protected V2DModuleElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // The key must match the one written in GetObjectData, or restoring fails.
            moduleProps = (PsiModuleProperties)info.GetValue("moduleProps", typeof(PsiModuleProperties));
        }

        /// <summary>
        /// The module data.
        /// </summary>
        public PsiModuleProperties ModuleProps
        {
            get { return moduleProps; }
            set { moduleProps = value; }
        }

        /// <summary>
        /// Makes the module element of the outline (in world coordinates).
        /// </summary>
        public PsiModuleElement CreateAsPsiModuleElement(ViewMan2D viewMan2D)
        {
            // Any missing input yields null instead of a partial element, and CreateBaseObject
            // passes that null on.
            if (moduleProps == null || poly == null || viewMan2D == null)
                return null;
            Poly2Ex wcPoly = new Poly2Ex();
            foreach (Poly2 contour in poly.Contours)
            {
                Poly2 wcContour = new Poly2();
                // Each 2D point is lifted to a Vector3 for the view-to-world mapping and then
                // brought back to a Vector2.
                foreach (Vector2 point in contour.Points)
                    wcContour.AddPoint(new Vector2(viewMan2D.ViewManCtoWC(new Vector3(point))));
                // Every world contour is marked closed, whatever the setting of the source
                // contour.
                wcContour.Closed = true;
                wcPoly.AddPoly(wcContour);
            }
            // The module element takes a list of polygons; the one converted outline is its only
            // entry.
            Poly2ExList contur = new Poly2ExList();
            contur.Add(wcPoly);
            return new PsiModuleElement(viewMan2D.ViewManDoc, moduleProps, contur);
        }

        public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
        {
            return CreateAsPsiModuleElement(viewMan2D);
        }

        public override object Clone()
        {
            return new V2DModuleElement(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("moduleProps", moduleProps);
        }
    }
}
