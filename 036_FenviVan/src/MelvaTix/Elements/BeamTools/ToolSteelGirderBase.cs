/*
 * Places one steel girder between two points, using section defaults shared by every instance
 * through a static property object. The constructor and ChangeCursorStyle build the cursor's unit
 * box from those defaults, and GetBeamMatrix offsets the girder by half its section height.
 * InsertBeam shows the girder dialog and on OK inserts a new girder, writing the chosen series and
 * size back to the shared defaults. ResetTool clears the points and the step count for the next
 * girder.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

using Torvolio.CySolid;

using Torvolio.PrilaZo;

using System;
using System.Windows.Forms;

using Torvolio.CyVisu;

using Torvolio.CyNcStruct;

using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
    public class ToolSteelGirderBase : ToolBeamBase
    {
        /// <summary>
        /// Shared by all instances and loaded once; SetCurrSeries and SetCurrSize write the field
        /// directly, which finds it set because the constructor reads the property first.
        /// </summary>
        static BaseSteelGirderProperties paraSteelGirderProps = null;
        /// <summary>
        /// First use fetches the application's registered properties for BaseSteelGirder with index
        /// 0 and also stores them in mProperties; when none exist, a new default set is created.
        /// </summary>
        BaseSteelGirderProperties ParaSteelGirderProps
        {
            get
            {
                if (ToolSteelGirderBase.paraSteelGirderProps == null)
                {
                    mProperties = (AECProperties)Torvolio.CyCore.Application.BaseProps
                        .FindBaseProperties(typeof(BaseSteelGirder), 0);

                    ToolSteelGirderBase.paraSteelGirderProps = mProperties as BaseSteelGirderProperties;

                    if (ToolSteelGirderBase.paraSteelGirderProps == null)
                    {
                        ToolSteelGirderBase.paraSteelGirderProps = new BaseSteelGirderProperties(
                            typeof(BaseSteelGirder), 0, true);
                    }
                }

                return ToolSteelGirderBase.paraSteelGirderProps;
            }
        }

        public void SetCurrSeries(string val)
        {
            ToolSteelGirderBase.paraSteelGirderProps.Series = val;
        }

        public void SetCurrSize(string val)
        {
            ToolSteelGirderBase.paraSteelGirderProps.Size = val;
        }

        protected int stepCount;

        /// <summary>
        /// Lets the canting in SetReferencePlane run only once per tool instance; ResetTool does
        /// not restore it.
        /// </summary>
        bool invertLeftRight = true;

        #region("Constructor")

        public ToolSteelGirderBase(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor,
            Torvolio.CyCore.Tools.Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // Cursor preview shape from the current series and size; a null result keeps the
            // existing unit box.
            Solid unitBox = CreateSteelGirderUnitBox(ParaSteelGirderProps.Series, ParaSteelGirderProps.Size);
            if (unitBox != null)
            {
                this.MultiCursor3D.TheUnitBox = unitBox;
            }
        }
        #endregion // Constructor

        public override bool ChangeCursorStyle(System.Windows.Forms.Keys keyCode)
        {
            bool retVal = base.ChangeCursorStyle(keyCode);

            // When the base class did not handle the key, the unit box is rebuilt from the current
            // defaults, and true is returned only if one was built.
            if (retVal == false)
            {
                Solid unitBox = CreateSteelGirderUnitBox(ParaSteelGirderProps.Series, ParaSteelGirderProps.Size);
                if (unitBox != null)
                {
                    this.MultiCursor3D.TheUnitBox = unitBox;

                    retVal = true;
                }
            }

            return retVal;
        }

        public override Matrix34 GetBeamMatrix(Line3 axis)
        {
            // Shifts the girder frame by half the cross-section height along its local z before
            // the base placement, e.g. a height of 300 gives -150.
            return Matrix34.Translation(0.0, 0.0, -0.5 * CrossSectionHeight) * base.GetBeamMatrix(axis);
        }

        protected override bool SetReferencePlane(Vector3 point)
        {
            bool retVal = base.SetReferencePlane(point);

            // On step 1 in a section view, the two canting calls run once per instance.
            if (stepCount == 1)
            {
                if (this.invertLeftRight && (this.CurrentViewMap.ViewMan is ViewManSection))
                {
                    Canting(500.0);

                    Canting(270.0);

                    this.invertLeftRight = false;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Builds a girder from P1 to the current target for the dialog. On OK a second girder is
        /// built from the same clone with a recomputed matrix, attached to mAecParent when set, and
        /// inserted. Returns false on cancel or on any exception.
        /// </summary>
        protected bool InsertBeam()
        {
            try
            {
                this.P2 = new Vector3(this.targetPoint);

                // The posture is set on both the shared defaults and the clone.
                ParaSteelGirderProps.AxisPosture = eAxisPosture.calcLine;

                Line3 axis = new Line3(P1, P2);

                Matrix34 locMat = GetBeamMatrix(axis);

                BaseSteelGirderProperties girderProps = ParaSteelGirderProps.Clone() as
                    BaseSteelGirderProperties;

                girderProps.AxisPosture = eAxisPosture.calcLine;

                BaseSteelGirder girder = new BaseSteelGirder(base.Document,
                                locMat,
                                this.AxisLength,
                                girderProps);

                if (girder != null)
                {
                    girder.multiTool3D = this;

                    if (girder.ShowDialog(Torvolio.CyCore.Application.MDIParent as System.Windows.Forms.IWin32Window)
                        == DialogResult.OK)
                    {
                        // Matrix and axis length are computed again after the dialog, before the
                        // girder that gets inserted is built.
                        axis = new Line3(P1, P2);

                        locMat = GetBeamMatrix(axis);

                        girder = new BaseSteelGirder(base.Document,
                                    locMat,
                                    this.AxisLength,
                                    girderProps);

                        if (mAecParent != null)
                        {
                            mAecParent.AddChildElement(girder, false);
                        }

                        girder.ConstructSolidGeometry();

                        base.Document.Insert(girder, this.foil, "NoText");

                        // The chosen series and size become the defaults for the next girder and
                        // cursor box.
                        ParaSteelGirderProps.Series = girder.SteelProperties.Series;
                        ParaSteelGirderProps.Size = girder.SteelProperties.Size;

                        return true;
                    }
                }

                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);

                return false;
            }
        }

        protected bool InsertSteelGirder()
        {
            return InsertBeam();
        }

        /// <summary>
        /// Clears points, target, step, plane and edge and sets the cursor to pick a surface, so
        /// the next girder starts from scratch.
        /// </summary>
        protected Result ResetTool()
        {
            this.P1 = null;
            this.P2 = null;

            P3 = null;

            TargetPoint = null;
            stepCount = 0;

            Poly.Points.Clear();
            this.MultiCursor3D.cursorFlags = 0;
            this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.surfaceUnderCursor;

            Referenceplane = null;
            RefEdge = null;

            return Result.success;
        }
    }
}
