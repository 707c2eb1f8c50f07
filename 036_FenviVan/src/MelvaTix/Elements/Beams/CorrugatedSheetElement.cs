/*
 * Defines a corrugated-sheet roof element built on SheetBaseElement. It hides itself from top
 * views, and it clones with a new guid while an undo copy keeps the old one. CollectTopFaces keeps
 * the solid faces that point upward. CollectLines finds cross-section points at the crease's ledge
 * height and turns each one into a line running along the element's box length, which callers use
 * as ledge construction lines.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using System;


using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Dialogs;



using Torvolio.PrilaZo.Configuration;
using System.Runtime.Serialization;
using System.Windows.Forms;



namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable]
    public class CorrugatedSheetElement : SheetBaseElement, ICloneable
    {
        #region Constructor
        /// <summary>
        /// This constructor builds the solid geometry at once, while the other constructors leave
        /// that to the base class.
        /// </summary>
        public CorrugatedSheetElement(Document doc, BaseNcBeamProperties properties) : base(doc, properties)
        {
            this.ConstructSolidGeometry();
        }

        public CorrugatedSheetElement(Document doc, Matrix34 globalMatrix, double axisLen, CorrugatedProperties properties, Poly2 polyCrossSection) :
            base(doc, globalMatrix, axisLen, properties, polyCrossSection)
        { 
        }

        public CorrugatedSheetElement(CorrugatedSheetElement src) : base(src)
        {
        }

        /// <summary>
        /// In top views nothing is drawn, and other 2D views use the base drawing.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (!(viewMan is ViewManTopView))
            {
                base.Insert2DRep(viewMan);
            }
        }
        
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            base.Insert3DRep(viewMan);
        }
        #endregion

        #region Serialization
        public CorrugatedSheetElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion

        #region ICyProvideCopy
        public override Object Clone()
        {
            // A clone gets a new guid, so it is a separate object. CloneUndo keeps the guid so
            // that undo restores the same object.
            CorrugatedSheetElement cloned = new CorrugatedSheetElement(this) {objectGuid = Guid.NewGuid()};
            return cloned;
        }

        public override object CloneUndo()
        {
            return new CorrugatedSheetElement(this);
        }
        #endregion
        
        #region IElement
        /// <summary>
        ///   Gets the type name ( for the current culture).
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Plural and genitive cases have their own resource strings, and every other case
            // falls back to the singular name.
            switch (nameCase)
            {
                case TypeNameCase.TypeName_Nominative_Plural:
                    return ResourceHelper.GetString("strCorrugatedSheetElements");
                case TypeNameCase.TypeName_Genitive:
                    return ResourceHelper.GetString("strCorrugatedSheetElementGenitive");
            }
            return ResourceHelper.GetString("strCorrugatedSheetElement");
        }
        #endregion

        public CorrugatedProperties CorrugatedProps
        {
            get
            {
                // Returns the first CorrugatedProperties entry, or null if there is none.
                foreach (var item in this.Properties)
                {
                    if (item is CorrugatedProperties)
                    {
                        return item as CorrugatedProperties;
                    }
                }
                return null;
            }
        }
        

        /// <summary>
        /// Rebuilds topFaces from scratch from all solids. Faces whose plane normal has z above
        /// 1e-5 are kept, and faces with no plane are skipped. An exception ends the scan silently,
        /// and the faces found so far stay in the list.
        /// </summary>
        internal override void CollectTopFaces()
        {
            try
            {
                if (this.topFaces == null) this.topFaces = new Poly3ExList();
                else this.topFaces.Clear();

                foreach (var solid in this.solids)
                {
                    foreach (var poly in solid.FacesPolys())
                    {
                        var plane = poly.GetPolygonPlane();

                        if (plane != null && plane.Normal.z > 1.0E-5)
                        {
                            topFaces.Add(poly);
                        }
                    }
                }
            }
            catch { }
        }

        internal override void CollectLines(Line3List ledgeConstructionLines)
        {
            SolidPolyAlongSpline spline = CorrugatedProps.Bough.Solids[0] as SolidPolyAlongSpline;
            if (spline == null) return;

            // The ledge height comes from the enclosing roof crease. Without one, no lines are
            // added.
            BaseRoofCrease roofCrease = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            if (roofCrease == null) return;

            double ledgeHeight = roofCrease.CreaseProperties.Data.CorrugatedSheetCladding.LedgeHeight;

            Vector3List points = new Vector3List();
            Poly3 poly = spline.CreatePolyYZ(0);

            // Wraps around with a modulo, so the last point pairs with the first. Example: with 4
            // points, i = 3 gives j = 0. Only point i has to lie at ledge height.
            for (int i = 0; i < poly.Points.Count; i++)
            {
                int j = (i + 1) % poly.Points.Count;

                if (Math.Abs(poly.Points[i].z - ledgeHeight) < 1.0E-5)
                {
                    points.Add((poly.Points[i] + poly.Points[j]) * 0.5);
                }
            }

            Matrix34 src = null;
            Vector3 size = null;
            // If GetBoxParameter fails, the collected points add no lines.
            if (this.GetBoxParameter(out src, out size))
            {
                // Each midpoint is extended by the box length along local x, and both ends are
                // mapped to global coordinates by the box matrix.
                Vector3 localDir = new Vector3(size.x, 0, 0);

                foreach (var p in points)
                {
                    Vector3 a = src.MultPoint(p);
                    Vector3 b = src.MultPoint(p + localDir);

                    ledgeConstructionLines.Add(new Line3(a, b));
                }
            }
        }
    }
}
