/*
 * Lets the user pick solids one at a time and combines them with a CSG operation into one new
 * construction that replaces them in the document. TransferPoint handles each pick: it fills
 * firstOperand, then toggles entries in otherOperands. Merge keeps collecting while only Shift is
 * held, and the other operations run as soon as a second operand exists. Finish, a finishing key
 * in OnKeyDown, or the completing pick all lead to PerformOperation, which may swap Merge and
 * Union by bounding-box overlap before building the result. UpdateCursor redraws the operand
 * outlines whenever the selection changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

using Torvolio.PrilaZo;

using Torvolio.CaltaRa.Elements;
using Torvolio.CySolid.Csg;
using Torvolio.CyVisu.Public;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolidConstruction.Tools
{
    /// <summary>
    /// Generic tool for performing CSG operations
    /// </summary>
    public class BooleanTool : ToolChooseObject
    {
        /// <summary>
        /// Operand picked first, or passed to the constructor; once set it never changes, because
        /// picking it again is ignored.
        /// </summary>
        private BaseSolidConstruction firstOperand;
        /// <summary>
        /// Further operands; picking a solid already in the list removes it instead of adding it,
        /// so no solid appears twice.
        /// </summary>
        private readonly List<BaseSolidConstruction> otherOperands;
        /// <summary>
        /// Not readonly: PerformOperation may switch it between Merge and Union, and the new value
        /// stays for later runs and for the status text.
        /// </summary>
        private Torvolio.CySolid.Csg.BooleanOperation operation;

        #region Constructors

        /// <summary>
        /// Creates a new boolean operation tool
        /// </summary>
        /// <param name="doc">The document to operate on</param>
        /// <param name="foil">Layer to place the new Solid on</param>
        /// <param name="booleanOperation">Operation to perform</param>
        /// <param name="subject">First operand, may be null</param>
        public BooleanTool(Document doc, BFoil foil, BooleanOperation booleanOperation, BaseSolidConstruction subject) : base(doc, foil, GetUndoText(booleanOperation))
        {
            exclusivityMode = ExclusiveMode.ExclusiveToSplines;
            operation = booleanOperation;
            // Initial capacity only; Merge expects several extra operands and the other operations
            // one, but the list can still grow.
            otherOperands = new List<BaseSolidConstruction>(booleanOperation == Torvolio.CySolid.Csg.BooleanOperation.Merge ? 8 : 1);
            if (booleanOperation == Torvolio.CySolid.Csg.BooleanOperation.Merge)
            {
                // Set only for Merge, the one operation where AddsOperand can be true.
                flags |= ToolFlags.AllowShift;
            }
            detectionArgs.IncludeTypes.Add(typeof(BaseSolidConstruction));
            cursor = new CursorChooseSolid(this);
            // Stops the detection from hitting the cursor's own 3D node instead of a solid.
            detectionArgs.IgnoreNode = cursor.Cursor3D;

            // With a preset subject the tool starts out waiting for the second operand, and that
            // subject's outline is drawn at once.
            if (subject != null)
            {
                firstOperand = subject;
                UpdateCursor();
            }
        }

        #endregion

        #region Generic tool implementation

        public override Result Finish(bool aborted)
        {
            // The base result is returned only on abort; otherwise the outcome depends on whether
            // PerformOperation ran.
            Result result = base.Finish(aborted);

            if (!aborted)
            {
                // Returns None while operands are still missing, so the tool stays active instead
                // of closing.
                if (!PerformOperation()) return Result.None;
                return Result.Finish;
            }

            return result;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);

            // Picks are taken only while operands are still wanted; once both exist and Shift is
            // not held, a click goes straight to PerformOperation below.
            if ((NeedsOperand || AddsOperand) && ToolStack.Kind(result) == ToolStack.Kind(Result.ObjectFound))
            {
                var processed = resultingObject as BaseSolidConstruction;
                // A hit that is not a BaseSolidConstruction ends the click without changing any
                // state.
                if (processed == null)
                    return Result.None;

                // First operand
                if (firstOperand == null)
                {
                    firstOperand = processed;
                }
                else if (processed != firstOperand)
                {
                    // Picking a chosen operand again deselects it; if that empties the list,
                    // NeedsOperand becomes true again.
                    if (otherOperands.Contains(processed))
                    {
                        otherOperands.Remove(processed);
                    }
                    else
                    {
                        otherOperands.Add(processed);
                    }
                }
            }

            // Checked after the pick. For Subtraction, the first pick sets A and the tool keeps
            // waiting; the second pick adds B, so the operation runs on that same click. For
            // Merge, holding Shift keeps it waiting through AddsOperand.
            if (NeedsOperand || AddsOperand)
            {
                UpdateCursor();
                return Result.None;
            }
            if (!PerformOperation()) return Result.None;
            return Result.Finish;
        }

        /// <summary>
        /// Updates the status bar for indicating the current state of the operation to the user
        /// </summary>
        public override void SetStatusbarText()
        {
            // Three prompts follow the pick state: no operand yet, Merge with its open-ended list,
            // or another operation waiting for its second operand.
            if (firstOperand == null)
            {
                Application.StatusbarText = $"{undoText}: {ResourceHelper.GetString("strStatusTextOperandOne")}";
            }
            else if (operation == CySolid.Csg.BooleanOperation.Merge)
            {
                Application.StatusbarText = $"{undoText}: {ResourceHelper.GetString("strStatusTextAddOperands")}";
            }
            else
            {
                Application.StatusbarText = $"{undoText}: {ResourceHelper.GetString("strStatusTextOperandTwo")}";
            }
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);
            // A key that makes the base tool finish runs the operation; if operands are missing
            // this returns None and the tool stays open.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finish))
            {
                if (!PerformOperation()) return Result.None;
                return Result.Finish;
            }
            return result;
        }

        #endregion

        #region Tool implementation

        /// <summary>
        /// Recreates the 3d cursor
        /// </summary>
        /// <param name="viewMap">View to use for cursor</param>
        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
            base.CreateCursorLines3D(viewMap);

            // Face outlines are added only in 2D views with a 2D view manager, and only for
            // otherOperands; UpdateCursor draws the bounds of every operand.
            if (!(viewMap is ViewMap2D)) return;

            if (!(viewMap.ViewMan is ViewMan2D)) return;

            foreach (BaseSolidConstruction item in otherOperands)
            {
                cursor.Lines3DAddPolys(item.FacesPolys);
            }
        }

        #endregion

        #region Boolean operation specific

        /// <summary>
        /// True until there is a first operand and at least one other.
        /// </summary>
        private bool NeedsOperand => firstOperand == null || otherOperands.Count == 0;

        /// <summary>
        /// Compares for equality, so Shift together with Ctrl or Alt does not count.
        /// </summary>
        private bool AddsOperand => operation == BooleanOperation.Merge && Control.ModifierKeys == Keys.Shift;

        /// <summary>
        /// Performs the requested boolean operation.
        /// Undo data is generated and the Solid is added to the document.
        /// </summary>
        /// <returns></returns>
        private bool PerformOperation()
        {
            // Guards the calls from Finish and OnKeyDown, which can arrive before both operands
            // exist.
            if (NeedsOperand)
                return false;

            // Lock all views during the operation
            var documentLocked = document.DisableAllViewMans(ViewManEnableToggleFlags.Live);

            // documentLocked records whether the views were actually disabled, so the finally
            // block re-enables only what this call turned off, even if building the geometry
            // throws.
            try
            {
                CurrentObject = null;

                // Check if actual intersection between parts
                if (operation == BooleanOperation.Merge || operation == BooleanOperation.Union)
                {
                    // Only the first solid of each operand is tested, and only against
                    // firstOperand, not between the other operands. An exception here is logged
                    // and the operation is left as it was.
                    try
                    {
                        // Test world bounds of operands
                        IBounds boundsA = firstOperand.Solids[0].GetBounds();
                        bool intersects = false;
                        foreach (BaseSolidConstruction item in otherOperands)
                        {
                            var boundsB = item.Solids[0].GetBounds();
                            if (boundsA.IntersectsBounds(boundsB))
                            {
                                intersects = true;
                                break;
                            }
                        }

                        // Overlap turns Merge into Union, and no overlap turns Union into Merge.
                        // For example, A and B with disjoint boxes under Union become a Merge. The
                        // field itself changes.
                        if (operation == BooleanOperation.Merge & intersects)
                            operation = BooleanOperation.Union;
                        if (operation == BooleanOperation.Union && !intersects)
                            operation = BooleanOperation.Merge;
                    }
                    catch (Exception e)
                    {
                        Logging.Log(this, e);
                    }
                }

                // The result is built from the operand objects before they are removed from the
                // document.
                var newOp = new BaseSolidConstruction(document, firstOperand, otherOperands, operation);
                newOp.ConstructSolidGeometry();

                // Group together this step's Undo-items
                string stepText = ResourceHelper.GetString("strToolStep");
                string newText = $"{undoText} ({stepText} 1/2)";
                // Two undo entries are recorded: step 1/2 removes every operand, and step 2/2
                // inserts the result on the tool's foil. Each entry is closed before the next one
                // opens.
                document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Delete, newText, null, false);

                // Remove operand objects from document
                document.Remove(firstOperand, Document.UndoMode.WithUndo);

                foreach (BaseSolidConstruction item in otherOperands)
                {
                    document.Remove(item, Document.UndoMode.WithUndo);
                }

                document.DocUndoManager.CloseEntry();
                
                // Insert operation result
                document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Insert, $"{undoText} ({stepText} 2/2)", null, false);
                document.Insert(newOp, foil, Document.UndoMode.WithUndo);
                document.DocUndoManager.CloseEntry();
            }
            finally
            {
                if (documentLocked)
                {
                    document.EnableAllViewMans(true);
                }
            }
            return true;
        }

        #endregion

        /// <summary>
        /// Updates the cursor by indicating the boundaries of the parts the user has
        /// selected as operands
        /// </summary>
        private void UpdateCursor()
        {
            // Clears the lines first, so with no first operand, or with a cursor of another type,
            // the outline stays empty.
            base.Cursor.Cursor3D.Lines3D.Clear();
            var usingCsgCursor = cursor as CursorChooseSolid;

            // Indicate other chosen parts (if any) in cursor
            if (usingCsgCursor == null || firstOperand == null) return;

            // Draws the bounds of every operand, the first operand included, in selection order.
            usingCsgCursor.AddSolidBounds(firstOperand);
            foreach (BaseSolidConstruction item in otherOperands)
            {
                usingCsgCursor.AddSolidBounds(item);
            }
        }

        /// <summary>
        /// An unknown operation gives an empty text, which the base constructor receives as the
        /// undo text.
        /// </summary>
        private static string GetUndoText(BooleanOperation e)
        {
            switch (e)
            {
                case BooleanOperation.Merge:
                    return ResourceHelper.GetString("strEditObjectsMerge");
                case BooleanOperation.Union:
                    return ResourceHelper.GetString("strEditObjectsUnion");
                case BooleanOperation.Intersection:
                    return ResourceHelper.GetString("strEditObjectsIntersection");
                case BooleanOperation.Subtraction:
                    return ResourceHelper.GetString("strEditObjectsDifference");
                default:
                    return string.Empty;
            }
        }
    }
}
