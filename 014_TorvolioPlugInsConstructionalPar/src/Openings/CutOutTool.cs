/*
 * Places cut-out openings into walls interactively. The constructor builds one template BaseCutOut
 * as the cursoring object. The cursor methods draw its opening outline and solid at the pointer,
 * and TransferPoint inserts a clone of it under the wall being hovered. The template is state
 * shared by all members: width edits and the insertion level read or write it. An insertion
 * suspends the view managers, removes the wall from its view manager, inserts and attaches the
 * clone, re-adds the wall, and re-enables the view managers in finally.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    public class CutOutTool : WallElementTool
    {
        /// <summary>
        /// Width is forwarded to the template cut-out. With any other cursoring object, the getter
        /// falls back to the base width and the setter drops the value.
        /// </summary>
        public override double ElementWidth
        {
            get
            {
                BaseCutOut baseCutOut = this.CursoringObject as BaseCutOut;
                double result;
                if (baseCutOut != null)
                {
                    result = baseCutOut.Width;
                }
                else
                {
                    result = base.ElementWidth;
                }
                return result;
            }
            set
            {
                BaseCutOut baseCutOut = this.CursoringObject as BaseCutOut;
                if (baseCutOut != null)
                {
                    baseCutOut.Width = value;
                }
            }
        }

        public CutOutTool(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode) : base(doc, foil, undoText, cursor, exclusiveMode, 1, InsertionDirection.Inside)
        {
            // Adds a default BaseCutOutProperties when the list is empty, so the template cut-out
            // below always receives at least one properties entry.
            BasePropertiesCollList basePropertiesCollList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseCutOut), 0);
            if (basePropertiesCollList.Count == 0)
            {
                basePropertiesCollList.Add(new BaseCutOutProperties());
            }
            // The template has no parent and sits at the zero vector; TransferPoint positions it
            // only when it inserts a clone.
            BaseCutOut baseCutOut = new BaseCutOut(doc, null, null, Vector3.zeroVector, basePropertiesCollList, true);
            this.cursoringObject = baseCutOut;
            // Runs after cursoringObject is assigned, so the offsets are updated with the new
            // template in place.
            base.UpdateToggleOffsets();
            CursorStandard cutOutCursor = new CursorStandard(this, CursorStandard.CursorType.CrossWire);
            // The 3D cursor is a group node holding the opening solid's visualization and, when
            // one exists, the insertion arrow.
            cutOutCursor.Cursor3D = SceneManager.CreateGroupNode();
            cutOutCursor.Cursor3D.AddChild(baseCutOut.OpeningSolid.VisualizationObject(null));
            if (this.arrowObject != null)
            {
                cutOutCursor.Cursor3D.AddChild(this.arrowObject);
            }
            this.cursor = cutOutCursor;
        }

        /// <summary>
        /// With AutoHeight the level is the working plane z plus half the height; otherwise the
        /// cut-out's Level is added as well. For example, plane z 0, Level 1.0 and Height 0.5 give
        /// 1.25, or 0.25 with AutoHeight.
        /// </summary>
        public override double GetInsertionLevel()
        {
            BaseCutOut baseCutOut = this.CursoringObject as BaseCutOut;
            double result;
            if (baseCutOut != null)
            {
                if (baseCutOut.CutOutProps.AutoHeight)
                {
                    result = this.foil.WorkingPlane.PlanePoint.z + 0.5 * baseCutOut.Height;
                }
                else
                {
                    result = this.foil.WorkingPlane.PlanePoint.z + baseCutOut.Level + 0.5 * baseCutOut.Height;
                }
            }
            else
            {
                result = base.GetInsertionLevel();
            }
            return result;
        }

        protected override void UpdateCursor()
        {
            CursorStandard cutOutCursor = this.cursor as CursorStandard;
            if (cutOutCursor != null)
            {
                // Without a wall under the pointer or a valid position, the cursor lines are
                // cleared and the cursor type is set to None.
                if (this.InsertionWall == null || !base.ValidPosition)
                {
                    cutOutCursor.Lines3DClear();
                    cutOutCursor.TypeOfCursor = CursorStandard.CursorType.None;
                }
                else
                {
                    BaseCutOut baseCutOut = this.CursoringObject as BaseCutOut;
                    if (baseCutOut != null)
                    {
                        // The opening polygons, with the arrow edges appended through Copy(), are
                        // rotated about the origin by RefNormalRotationZ before they become the
                        // cursor lines.
                        Poly3ExList polys = baseCutOut.GetOpeningPolys();
                        if (this.arrowEdges != null && polys != null)
                        {
                            polys.AddRange(this.arrowEdges.Copy());
                        }
                        if (polys != null)
                        {
                            polys.Rotate(Vector3.zeroVector, Vector3.unitZ, baseCutOut.RefNormalRotationZ);
                        }
                        cutOutCursor.TypeOfCursor = CursorStandard.CursorType.Standard;
                        cutOutCursor.Lines3DClear();
                        if (polys != null)
                        {
                            cutOutCursor.Lines3DAddPolys(polys);
                        }
                    }
                }
            }
        }

        protected override void UpdateCursor3D()
        {
            BaseOpening baseOpening = this.CursoringObject as BaseOpening;
            if (baseOpening != null)
            {
                this.cursor.Cursor3D = SceneManager.CreateGroupNode();
                // The solid is turned by the negative angle only while its visualization is built,
                // then turned back, so the template's solid ends up in its previous orientation.
                baseOpening.OpeningSolid.Rotate(0.0, 0.0, -baseOpening.RefNormalRotationZ);
                this.cursor.Cursor3D.AddChild(baseOpening.OpeningSolid.VisualizationObject(null));
                baseOpening.OpeningSolid.Rotate(0.0, 0.0, baseOpening.RefNormalRotationZ);
                if (this.arrowObject != null)
                {
                    this.cursor.Cursor3D.AddChild(this.arrowObject);
                }
            }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // Base handling runs first. If there is then no insertion wall or no valid position,
            // nothing is inserted and the tool continues.
            base.TransferPoint(point);
            if (this.InsertionWall == null || !base.ValidPosition)
            {
                return Tool.Result.Continue;
            }
            // The view managers are re-enabled in finally only when this call returned true.
            bool scriptMode = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Options);
            try
            {
                // A clone is inserted, so the template stays the cursoring object for the next
                // placement.
                BaseCutOut baseCutOut = this.CursoringObject.Clone() as BaseCutOut;
                if (baseCutOut == null)
                {
                    return Tool.Result.Error;
                }
                baseCutOut.SetInsertionParent(null);
                // The wall leaves its view manager before the cut-out is inserted and attached as
                // its child, and is re-inserted afterwards.
                this.document.ViewManRemove(this.InsertionWall, false);
                // The transformation is reset, rotated to the wall normal, then moved to
                // currentPoint plus ToggleOffset.
                baseCutOut.Transformation.Reset();
                baseCutOut.Transformation.RotateZ(baseCutOut.RefNormalRotationZ);
                baseCutOut.Transformation.Move(base.currentPoint + base.ToggleOffset);
                this.document.Insert(baseCutOut, this.foil, this.undoText);
                this.InsertionWall.AddChildElement(baseCutOut, false);
                this.document.ViewManInsert(this.InsertionWall, false);
            }
            catch (Exception e)
            {
                // Failures are logged and the tool still returns Continue, so placement can go on.
                Logging.Log(this, e);
            }
            finally
            {
                if (scriptMode)
                {
                    this.document.EnableAllViewMans(true);
                }
            }
            return Tool.Result.Continue;
        }
    }
}
