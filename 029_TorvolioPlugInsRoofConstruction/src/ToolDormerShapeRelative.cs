/*
 * Places a dormer on a roof at a point given relative to a reference point. On its first
 * activation the tool pushes a NestToolPointRelativeTo onto the document's tool stack. While that
 * nested tool runs, its mouse-move event lets this tool pick the roof section under the cursor and
 * refresh the preview. A cancel reported back sets a flag, and the next activation then pops this
 * tool. A transferred point is converted into the reference edge's local frame; a dormer is built
 * there and shown in a modal dialog, and on OK it is inserted into its roof section and into the
 * document.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.RoofConstruction
{
    /// <summary>
    /// Tool um Gauben über einen Punkt relativ zu einem Bezugspunkt auf einem Dach abzusetzen.
    /// </summary>
    public class ToolDormerShapeRelative : ToolDormerShapeOnePoint
    {
        /// <summary>
        /// Set by a cancel result or by a transferred point; OnActivate then pops this tool instead
        /// of pushing the relative-point tool.
        /// </summary>
        private bool cancelled;

        /// <summary>
        /// Wird auf <code>false</code> gesetzt, wenn das Tool einmal aktiviert wurde. (Verhindert, dass bei jedem <code>OnActivate()</code> ein neues Punkt-Tool angelegt wird).
        /// </summary>
        private bool firstActivation = true;

        public ToolDormerShapeRelative(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, eDormerTypes dormerType) : base(doc, foil, undoText, null, exclusiveMode, dormerType)
        {
            // The cursor parameter is not passed on: the base gets null, and a dormer cursor bound
            // to this tool is set here instead.
            base.cursor = new CursorDormer(this);
        }

        public override void OnDataReceived(Result result)
        {
            // Reset on every result, so only the latest result decides whether the next activation
            // pops the tool.
            cancelled = false;
            // Both plain cancel kinds and the described cancel stop here and are not forwarded to
            // the base.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.CANCEL) || result == Result.DESCRIBED_CANCEL)
            {
                cancelled = true;
            }
            else
            {
                base.OnDataReceived(result);
            }
        }

        public override void OnActivate()
        {
            base.OnActivate();
            if (!cancelled)
            {
                // The relative-point tool is pushed only once and never on top of another instance
                // of itself; its result comes back through OnDataReceived.
                if (base.Document.ToolStack.Peek().GetType() != typeof(NestToolPointRelativeTo) && firstActivation)
                {
                    NestToolPointRelativeTo nestToolPointRelativeTo = new NestToolPointRelativeTo(this, base.Document, base.Foil, "Punkt relativ zu", null);
                    nestToolPointRelativeTo.RelativeToolMouseMove += OnRelativeToolMouseMove;
                    nestToolPointRelativeTo.AllowToggle = false;
                    base.Document.ToolStack.Push(nestToolPointRelativeTo, true);
                    firstActivation = false;
                }
            }
            else
            {
                // Views are redrawn for the tool change before the pop, and the pop hands a
                // described cancel to the tool below.
                base.Document.UpdateAllViews(ViewUpdateReason.TOOLCHANGED, currentViewMap);
                base.Document.ToolStack.Pop(Result.DESCRIBED_CANCEL);
            }
        }

        private void OnRelativeToolMouseMove(object sender, EventArgs e)
        {
            IViewMapGeo viewMapGeo = sender as IViewMapGeo;
            MouseEventArgs mouseEventArgs = e as MouseEventArgs;
            Point point = default(Point);
            // In a 2D view the device point comes from the current world point, not the mouse;
            // elsewhere the mouse position is used, and with neither the point stays at (0,0).
            if (viewMapGeo is ViewMap2D)
            {
                point = ((IViewMap)viewMapGeo).WCtoDC(currentPoint);
            }
            else if (mouseEventArgs != null)
            {
                point = new Point(mouseEventArgs.X, mouseEventArgs.Y);
            }
            // The 3D cursor is cleared in every view before redrawing, so no old preview remains
            // once the section changes.
            foreach (IView view in document.Views)
            {
                IViewMapGeo viewMapGeo2 = view.ViewMap as IViewMapGeo;
                cursor.Clear3D(viewMapGeo2);
            }
            UpdateAllViews(ViewUpdateReason.STANDARD);
            Vector3 point2 = null;
            // The picked section is kept for TransferPoint and the preview; the returned
            // intersection point is not used.
            mCurrentSection = PickRoofSection(viewMapGeo, point, ref point2);
            OnMouseMove(sender, e as MouseEventArgs, viewMapGeo);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // Setting the flag and reactivating pops this tool off the stack before the dormer is
            // built.
            cancelled = true;
            OnActivate();
            try
            {
                Line3 referenceEdge = mCurrentSection.ReferenceEdge;
                Vector3 direction = referenceEdge.p2 - referenceEdge.p1;
                // Moves the reference edge's start to the origin and rotates by the edge's plan
                // angle; for an edge from (2,1) to (5,1) the angle is 0, so the point (4,3)
                // becomes (2,2).
                Matrix34 matrix = Matrix34.Translation(0.0 - referenceEdge.p1.x, 0.0 - referenceEdge.p1.y, 0.0 - referenceEdge.p1.z) * Matrix34.RotationZ(Util.Atan2(direction.y, direction.x));
                Vector2 vector = matrix.MultPointUV(point.x, point.y, 0.0);
                DormerProps.ParentSection = mCurrentSection;
                DormerProps.LocalPosition = vector;
                BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
                basePropertiesCollList.Add(DormerProps);
                basePropertiesCollList.AddRange(base.WallProps);
                basePropertiesCollList.AddRange(base.LayoutProps);
                Torvolio.CaltaRa.Elements.BaseDormer baseDormer = NewDormer(vector, mCurrentSection, basePropertiesCollList, cursorring: false);
                if (baseDormer != null)
                {
                    CyTreeDialog curDlg = new CyTreeDialog(DialogCreateFlags.Modal | DialogCreateFlags.ShowTree);
                    if (curDlg.ShowDialog(base.CurrentViewMap.View as Form, baseDormer) == DialogResult.OK)
                    {
                        // View managers and clipping are suspended during insertion; the finally
                        // block turns each back on only if this call turned it off, and updates
                        // clipping in any case.
                        bool viewMansDisabled = document.DisableAllViewMans(Torvolio.CyCore.ViewMan.DefaultViewManUpdateFlags);
                        bool clippingDisabled = Torvolio.CaltaRa.AECManager.DisableClipping();
                        try
                        {
                            Torvolio.CaltaRa.Elements.AECElement sectionElement = baseDormer.GetSectionElement(mCurrentSection);
                            if (sectionElement != null)
                            {
                                Torvolio.CaltaRa.Elements.AECElement aECElement = baseDormer.Parent as Torvolio.CaltaRa.Elements.AECElement;
                                // A dormer already placed under a different element is detached
                                // from it first, so it ends up only under its section element.
                                if (aECElement != null && sectionElement != aECElement)
                                {
                                    aECElement.RemoveChildElement(baseDormer, false);
                                }
                                baseDormer.InsertIntoRoof(sectionElement);
                                base.Document.Insert(baseDormer, foil, undoText);
                                CreateSufaceBuffer();
                            }
                        }
                        finally
                        {
                            if (clippingDisabled)
                            {
                                Torvolio.CaltaRa.AECManager.EnableClipping();
                            }
                            Torvolio.CaltaRa.AECManager.UpdateClipping(document);
                            if (viewMansDisabled)
                            {
                                document.EnableAllViewMans(immediateUpdate: true);
                            }
                        }
                    }
                    else
                    {
                        // On a dialog cancel the built dormer is discarded, yet SUCCESS is still
                        // returned.
                        baseDormer.Dispose();
                    }
                    return Result.SUCCESS;
                }
                // FAILURE means NewDormer built nothing; exceptions are logged and turned into
                // CANCEL.
                return Result.FAILURE;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return Result.CANCEL;
            }
        }
    }
}
