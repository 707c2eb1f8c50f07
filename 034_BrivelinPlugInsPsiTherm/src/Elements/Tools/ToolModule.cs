/*
 * Places a copy of a module symbol into the document through a modal placement dialog. The
 * constructor builds a module cursor and collects the symbol's toggle offsets. TransferPoint opens
 * the dialog at the clicked point. While the dialog is open, its OnTransform events reach
 * dlg_OnTransform, which changes the shared cursor state (move, angle, mirroring, toggle index)
 * and redraws through UpdateCursor. When the dialog returns OK, that cursor state decides how the
 * clone is transformed. The clone is then inserted inside one undo entry.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Timers;
using Brivelin.PlugIns.PsiTherm.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Items;
using Brivelin.PlugIns.PsiTherm.V2D;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
    public class ToolModule : ToolPlaceObject
    {
        /// <summary>
        /// Static, so it is shared by every ToolModule instance. It holds the one-shot delay timer
        /// started by the dialog's start event.
        /// </summary>
        static System.Timers.Timer checkClick;

        public ToolModule(PsiModuleSymbol obj, Document doc, BFoil foil,
            string undoText, Tool.ExclusiveMode exclusiveMode)
            : base(obj, doc, foil, undoText, exclusiveMode)
        {
            // The cursor is created from the mutation origin of the same symbol, so the preview
            // starts where the symbol's own geometry is anchored.
            this.cursor = new CursorModule(this, obj, obj.GetMutationOrigin(Modifications.all6));

            // Only the module element itself draws cursor lines; every other 2D part of the symbol
            // has them turned off.
            foreach (V2DObject v in obj.V2DObjects)
            {
                v.DontCursorLines = !(v is V2DModuleElement);
            }

            // Symbols that do not implement IToggleOffsetProvider add no toggle offsets, so
            // ToggleOffset is left to the base tool's default.
            IToggleOffsetProvider itop = obj as IToggleOffsetProvider;
            if (itop != null)
                itop.AddToggleOffsets(this.toggleOffsets, Modifications.all6);
        }

        /// <summary>
        /// The drag object is cloned, so each placement inserts a new object and the tool can keep
        /// placing more.
        /// </summary>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            PsiModuleSymbol obj = this.dragObject.Clone() as PsiModuleSymbol;

            if (obj == null)
                return Result.error;

            CursorModule cursMod = cursor as CursorModule;
            if (cursMod == null)
                return Result.error;

            // b records whether this call disabled the view managers, so the finally block
            // re-enables them only in that case.
            bool b = document.DisableAllViewMans(ViewManEnableToggleFlags.all);
            ModulePlaceHelper dlg = null;
            bool entryOpen = false;

            try
            {
                dlg = new ModulePlaceHelper();

                dlg.StartPosition = FormStartPosition.Manual;

                dlg.Angle = Angle;
                dlg.Dx = cursMod.Move.x;
                dlg.Dy = cursMod.Move.y;
                // The dialog opens 100 pixels right of and below the view form's client origin,
                // converted to screen coordinates.
                Point ptGlob = this.CurrentViewMap.ViewForm.PointToScreen(
                    new Point(100, 100));
                dlg.Left = ptGlob.X;
                dlg.Top = ptGlob.Y;

                // While the dialog is shown, each change made in it arrives here and updates the
                // cursor preview live.
                dlg.OnTransform += new EventHandler<ModulePlaceHelper.ModuleTransEventArgs>(dlg_OnTransform);

                if (dlg.ShowDialog() != DialogResult.OK)
                    return Result.cancel;

                #region apply rotation and translation

                // modifiedRot is set by any rot, moveX or moveY event. The full matrix from
                // ModuleTransformToCenter is then used and translated to the picked point plus the
                // toggle offset.
                if (cursMod.modifiedRot)
                {
                    Matrix4 transform = cursMod.ModuleTransformToCenter(this);
                    transform *= Matrix4.Translation(point + ToggleOffset);

                    obj.Transformation.Matrix = transform;
                }
                else
                {
                    // Without dialog edits, the clone is only moved and then rotated about its own
                    // origin around Z. Moves with a squared length of 1e-10 or less, such as
                    // (0.00001, 0, 0), are skipped.
                    Vector3 move = point + ToggleOffset;
                    if (move.LengthSquared > 1e-10)
                        obj.Move(move, false);
                    if (!Util.NearZero(Angle))
                        obj.Rotate(obj.Transformation.Matrix.Origin,Vector3.unitZ ,Angle, false);
                }
                #endregion

                // The dialog offsets and angle are cleared so the next placement starts from zero.
                cursMod.Move.x = cursMod.Move.y = 0.0;
                cursMod.Angle = 0.0;

                bool newEntry = document.DocUndoManager.OpenEntry(UndoManager.UndoType.Additive, undoText);
                entryOpen = true;

                // In a top view the object goes into the tool's foil; in any other view it is
                // inserted exclusively into the start view map.
                if (startViewMap.ViewMan is ViewManTopView)
                    document.Insert(obj, foil, Document.UndoMode.dontUndo);
                else
                    document.InsertExclusively(obj, startViewMap, Document.UndoMode.dontUndo);

                // If a detail element exists for the new object's foil, it gets a reference to the
                // object and is re-initialised. The object is then removed from and reinserted
                // into the view managers so its display reflects the change.
                PsiDetailElement psiD = PsiDetailElement.Find(obj.Foil);
                if (psiD != null)
                {
                    psiD.AddReferenceToSuperelement(obj);
                    psiD.InitFromData(null);
                    this.document.ViewManRemove(obj,false);
                    this.document.ViewManInsert(obj,false);
                }


                // The flag is cleared before CloseEntry, so if CloseEntry throws, the catch block
                // does not close the same entry a second time.
                entryOpen = false;
                document.DocUndoManager.CloseEntry();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
                if (entryOpen)
                    document.DocUndoManager.CloseEntry();
                return Result.error;
            }
            finally { if (dlg != null) dlg.Dispose(); if (b) document.EnableAllViewMans(true); }

            return Result.redrawAllViews;
        }

        #region apply rotation in form

        void dlg_OnTransform(object sender, ModulePlaceHelper.ModuleTransEventArgs e)
        {
            CursorModule cursMod = cursor as CursorModule;
            if (cursMod == null)
                return;

            switch (e.Type)
            {
                case ModulePlaceHelper.eTransformType.next:
                    {
                        this.ToggleInputMode();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.prev:
                    {
                        // Steps back through the toggle offsets and wraps from the first to the
                        // last. With three offsets, index 0 becomes 2.
                        toggleIndex--;
                        if (toggleIndex < 0)
                            toggleIndex = this.toggleOffsets.Count - 1;

                        UpdateCursor();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.mirrowX:
                    {
                        cursMod.MirrorX();
                        UpdateCursor();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.mirrowY:
                    {
                        cursMod.MirrorY();
                        UpdateCursor();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.start:
                    {
                        // One-shot 500 ms timer (AutoReset is false) that calls UpdateCursor once
                        // after the delay. Without a SynchronizingObject, Elapsed runs on a
                        // thread-pool thread.
                        checkClick = new System.Timers.Timer(500);
                        //trigger event when the time has passed
                        checkClick.Elapsed += new ElapsedEventHandler(HandleCheckClickTimeElapsed);
                        //dont repeat (so just giving it a temporary pause.
                        checkClick.AutoReset = false;
                        //start checking.
                        checkClick.Enabled = true;
                    }
                    break;
                case ModulePlaceHelper.eTransformType.rot:
                    {
                        // These three cases switch TransferPoint to the matrix path that uses the
                        // cursor's own move and angle.
                        cursMod.modifiedRot = true;
                        cursMod.Angle = e.Value;
                        UpdateCursor();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.moveX:
                    {
                        cursMod.modifiedRot = true;
                        cursMod.Move.x = e.Value;
                        UpdateCursor();
                    }
                    break;
                case ModulePlaceHelper.eTransformType.moveY:
                    {
                        cursMod.modifiedRot = true;
                        cursMod.Move.y = e.Value;
                        UpdateCursor();
                    }
                    break;
            }
        }

        void HandleCheckClickTimeElapsed(object sender, ElapsedEventArgs e)
        {
            //stop checking.
            checkClick.Close();
            checkClick = null;
            UpdateCursor();
        }

        public void UpdateCursor()
        {
            try
            {
                if (this.ToolConstraintStack != null)
                {
                    // The constraint stack works on a local copy, so currentPoint itself is not
                    // changed by this call. Exceptions are logged and swallowed, so a failed
                    // redraw does not escape into the dialog's event.
                    Vector3 curP = currentPoint;
                    bool b = this.ToolConstraintStack.ConstrainPoint(this, ref curP);
                }

                this.UpdateAllViews(ViewUpdateReason.cursorMove);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
            }

        }
        #endregion

        #region mouse wheel
        /// <summary>
        /// Both overrides only defer to the base tool.
        /// </summary>
        public override Tool.Result OnMouseWheel(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {            
            return base.OnMouseWheel(sender, e, viewMap);
        }

        public override void ToggleInputMode()
        {
            base.ToggleInputMode();
        }
        #endregion
    }
}
