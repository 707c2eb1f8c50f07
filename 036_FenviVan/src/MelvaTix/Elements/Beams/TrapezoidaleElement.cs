/*
 * Defines a sheet element whose geometry, 2D and 3D drawing and serialization are handed to
 * SheetBaseElement, and adds localized type names, two clone variants and a line collector.
 * CollectLines reads the first TrapezoidaleProperties found in Properties and takes the first
 * solid of its Bough as a polygon swept along a spline. It finds the top edges of that
 * cross-section and emits one line per top edge, running the length of the element's box.
 */
using System;
using System.Runtime.Serialization;
using System.Text;
using AEC = Torvolio.CaltaRa;
using CyCore = Torvolio.CyCore;
using CyVisu = Torvolio.CyVisu;
using CyGUI = Torvolio.CyGUI;
using CyNC = Torvolio.CyNcStruct;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyVisu;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyCore.Views;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using FenviVan.MelvaTix.Elements.Roof.Cladding;

namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable()]
    public class TrapezoidaleElement : SheetBaseElement, ICloneable
    {
        /// <summary>
        /// Builds the solid geometry right after the base constructor has run; the matrix-based,
        /// copy and serialization constructors do not call it here.
        /// </summary>
        public TrapezoidaleElement(CyCore.Document doc, BaseNcBeamProperties properties)
            : base(doc,  properties)
        {
            ConstructSolidGeometry();
        }

        public TrapezoidaleElement(CyCore.Document doc, Matrix34 globalMatrix, double axisLen, TrapezoidaleProperties properties, Poly2 polyCrossSection)
          : base(doc, globalMatrix, axisLen, properties, polyCrossSection)
        {
        }

        public TrapezoidaleElement(TrapezoidaleElement src)
          : base(src)
        {
        }

        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
        }

        public override void Insert2DRep(CyCore.ViewMan2D viewMan)
        {
            base.Insert2DRep(viewMan);
        }

        public override void Insert3DRep(CyCore.ViewMan3D viewMan)
        {
            base.Insert3DRep(viewMan);
        }

        #region Serialisierung

        public TrapezoidaleElement(
            SerializationInfo info, StreamingContext context) :
            base(info, context)
        {
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion

        #region ICloneable Member

        /// <summary>
        /// Gets a new object that is a copy of the current instance.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            // Each Clone gets a fresh objectGuid so the copy counts as a separate object;
            // CloneUndo below skips that step and keeps whatever the copy constructor produced.
            return new TrapezoidaleElement(this) { objectGuid = Guid.NewGuid() };
        }

        public override object CloneUndo()
        {
            return new TrapezoidaleElement(this);
        }
        #endregion

        #region Erzeugungsmethoden
        
        public override string GetTypeName(CyGUI.Base.TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                // The none case returns the same singular string as singular and any unlisted
                // case; only plural differs.
                case CyGUI.Base.TypeNameCase.none:
                    {
                        return ResourceHelper.GetString("strTrapezoidaleElement");
                    }

                case CyGUI.Base.TypeNameCase.plural:
                    {
                        return ResourceHelper.GetString("strTrapezoidaleElements");
                    }

                case CyGUI.Base.TypeNameCase.singular:
                default:
                    {
                        return ResourceHelper.GetString("strTrapezoidaleElement");
                    }
            }
        }

        public TrapezoidaleProperties TrapezProps
        {
            get
            {
                // Scans Properties in order and returns the first entry that is a
                // TrapezoidaleProperties, or null when there is none.
                foreach (object prop in Properties)
                {
                    TrapezoidaleProperties trapezProps = prop as TrapezoidaleProperties;
                    if (trapezProps != null)
                    {
                        return trapezProps;
                    }
                }
                return null;
            }
        }

        internal override void CollectLines(Line3List lines)
        {
            // Needs TrapezProps to be non-null and its Bough to hold at least one solid; if the
            // first solid is not swept along a spline, no lines are added.
            SolidPolyAlongSpline splineSolid = TrapezProps.Bough.Solids[0] as SolidPolyAlongSpline;
            if (splineSolid == null)
            {
                return;
            }
            // Top edges are those whose two endpoints both sit at plus half the cross-section
            // height, within 1e-05; a height of 0.30 gives z = 0.15.
            double halfHeight = CrossSectionHeight / 2.0;
            Vector3List topCenters = new Vector3List();
            Poly3 crossSection = splineSolid.CreatePolyYZ(0.0);
            int count = crossSection.Points.Count;
            for (int i = 0; i < count; i++)
            {
                Vector3 p0 = crossSection.Points[i];
                // The modulo closes the polygon: for the last point, i = count-1, the partner is
                // point 0, so the closing edge is checked too.
                Vector3 p1 = crossSection.Points[(i + 1) % count];
                if (Math.Abs(p0.z - halfHeight) < 1e-05 && Math.Abs(p1.z - halfHeight) < 1e-05)
                {
                    // Stores the edge midpoint; endpoints at y = -0.03 and y = 0.03, both at z =
                    // 0.15, give a midpoint at y = 0, z = 0.15.
                    topCenters.Add((p0 + p1) * 0.5);
                }
            }
            Matrix34 boxMatrix = null;
            Vector3 boxSize = null;
            // Without box parameters nothing is added; otherwise each midpoint is shifted along
            // local x by the box length, and both ends are mapped through the box matrix to form
            // one line.
            if (GetBoxParameter(out boxMatrix, out boxSize))
            {
                Vector3 lengthDir = new Vector3(boxSize.x, 0.0, 0.0);
                foreach (Vector3 center in topCenters)
                {
                    Vector3 start = boxMatrix.MultPoint(center);
                    Vector3 end = boxMatrix.MultPoint(center + lengthDir);
                    lines.Add(new Line3(start, end));
                }
            }
        }
    }
    #endregion
}
