using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Attributes;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// A heat boundary of a detail: a polyline along the outline of the material areas with the
    /// boundary condition (temperature and surface resistance) of its BoundaryPropertries. After a
    /// calculation each of its sections is lettered with its number and heat flow.
    /// </summary>
    [Serializable]
    public class BoundaryElement : BasePoly, IPsiThermElement, IResizableObject
    {
        private BaseObject parentObj = null;

        /// <summary>
        /// section number -> line the number is written at (filled by the mesh, not stored)
        /// </summary>
        [NonSerialized]
        private SortedList<int, Line2> letteringList = new SortedList<int, Line2>();

        /// <summary>
        /// section number -> heat flow of the section [W/m] (not stored)
        /// </summary>
        [NonSerialized]
        private SortedList<int, double> heatFlowList = new SortedList<int, double>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public BoundaryElement(Document doc, bool viewSpecific, Poly3 poly, Filled2DProperties properties2D, BoundaryPropertries boundProps)
            : base(doc, viewSpecific, poly, properties2D)
        {
            drawingPriority = 9;
            this.poly.Closed = false;
            objectProps.Insert(0, ((CyDialogData)boundProps).Clone() as BaseProperties);
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public BoundaryElement(BoundaryElement source) : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected BoundaryElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// The detail the boundary belongs to.
        /// </summary>
        public PsiDetailElement ParentObj
        {
            get { return parentObj as PsiDetailElement; }
            set { parentObj = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strBoundaryProps")]
        public BoundaryPropertries BoundProps
        {
            get { return objectProps.GetTypedObject(typeof(BoundaryPropertries)) as BoundaryPropertries; }
        }

        /// <summary>
        /// The sections to letter: section number and the line it is written at.
        /// </summary>
        public SortedList<int, Line2> LetteringList
        {
            get
            {
                if (letteringList == null)
                    letteringList = new SortedList<int, Line2>();
                return letteringList;
            }
        }

        public bool IsPartOfPsiTherm
        {
            get { return true; }
        }

        public bool NewCalculationIsNecessary
        {
            get { return BoundProps == null || BoundProps.NewCalculationIsNecessary; }
        }

        /// <summary>
        /// Starts a new lettering without sections.
        /// </summary>
        public void InitLettering()
        {
            LetteringList.Clear();
        }

        /// <summary>
        /// Forgets the heat flows of the last calculation.
        /// </summary>
        public void InitHeatFlows()
        {
            if (heatFlowList == null)
                heatFlowList = new SortedList<int, double>();
            heatFlowList.Clear();
        }

        /// <summary>
        /// Letters the section with the given number at the given line.
        /// </summary>
        public void SetLettering(Line2 line, int number)
        {
            LetteringList[number] = new Line2(line);
        }

        /// <summary>
        /// Sets the heat flow written beside the number of a section.
        /// </summary>
        public void SetLetteringHeatflow(int number, double heatFlow)
        {
            if (heatFlowList == null)
                heatFlowList = new SortedList<int, double>();
            heatFlowList[number] = heatFlow;
        }

        /// <summary>
        /// Temperature correction factor Fx of an outside boundary after DIN 4108 table 5, from its
        /// temperature: Fx = (20 - theta) / (20 - (-5)), inside 20 °C and outside -5 °C as in the
        /// f value. False for a temperature outside -5 .. 20 °C, where no factor applies.
        /// </summary>
        public static bool CalcFactorFxFrom(double temperature, out double factorFx)
        {
            factorFx = 1.0;
            if (temperature < -5.0 || temperature > 20.0)
                return false;
            factorFx = (20.0 - temperature) / 25.0;
            return true;
        }

        /// <summary>
        /// The boundary is drawn as polyline; in the top view as V2DBoundaryElement (so a module
        /// symbol keeps its boundaries) with the section numbers beside it.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (!(viewMan is ViewManTopView) || poly.Points.Count < 2)
            {
                base.Insert2DRep(viewMan);
                return;
            }
            ((ViewManGeo)viewMan).RemoveRepresentation(this, null);

            Line2List lines = new Line2List();
            for (int i = 1; i < poly.Points.Count; i++)
            {
                lines.Add(new Line2(new Vector2(viewMan.WCtoViewManC(poly.Points[i - 1])), new Vector2(viewMan.WCtoViewManC(poly.Points[i]))));
            }
            V2DBoundaryElement v2d = new V2DBoundaryElement(lines, Props2D.LineProps,
                V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable, DrawingPriority);
            v2d.BoundProps = BoundProps;
            v2d.Fill2Dprops = Props2D;
            viewMan.InsertV2DObject(this, v2d);

            BoundaryPropertries props = BoundProps;
            if (props == null || LetteringList.Count < 1)
                return;
            double height = props.LetteringProps != null ? props.LetteringProps.TextHeight : 0.0025;
            foreach (KeyValuePair<int, Line2> entry in LetteringList)
            {
                string text = entry.Key.ToString(CultureInfo.CurrentCulture);
                double heatFlow;
                if (props.WithCustomizeLettering && heatFlowList != null && heatFlowList.TryGetValue(entry.Key, out heatFlow))
                {
                    text += ": " + heatFlow.ToString("0.000", CultureInfo.CurrentCulture) + " W/m";
                }
                TextProperties txtP = new TextProperties(typeof(PsiDetailElement), 0);
                txtP.Text = text;
                txtP.Angle = 0;
                txtP.TextData.HAlign = HAlignment.Center;
                txtP.TextData.VAlign = VAlignment.Bottom;
                Vector2 middle = (entry.Value.p1 + entry.Value.p2) * 0.5;
                viewMan.InsertText(this, new Vector3(middle.x, middle.y, 0.0), txtP, height, height * text.Length * 0.8, V2DObjectBehaviorFlags.XY);
            }
        }

        #region IResizableObject Members

        public bool CanDoModification(ResizeModifications modification)
        {
            return true;
        }

        public IGeo3D ResizeData
        {
            get { return this.Polygon; }
        }

        public Plane ResizePlane
        {
            get { return new Plane(Vector3.unitZ, transformation.Matrix.Origin); }
        }

        /// <summary>
        /// Takes over the moved points (ToolMoveEdges, ExtendPsiDetailTool).
        /// </summary>
        public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
        {
            base.Resize(resizeData, createUndoEntry);
            Poly3 newPoly = resizeData.newGeo as Poly3;
            if (newPoly == null)
                return;
            newPoly.RemoveDuplicates();
            this.poly.CopyValuesFrom(newPoly);
        }
        #endregion

        public override object Clone()
        {
            BoundaryElement elem = new BoundaryElement(this);
            elem.objectGuid = Guid.NewGuid();
            return elem;
        }

        public override object CloneUndo()
        {
            return new BoundaryElement(this);
        }
    }
}
