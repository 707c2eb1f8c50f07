/*
 * Collects beam elements picked in a view into a selection list and shows them on a
 * CursorBeamSelect cursor. TransferPoint snaps each accepted point to a beam, stores the picked
 * position in the beam's Bough.Tag and passes the beam to AddSelectedObject. Holding Shift turns
 * that call into a multi-select. The right-click menu can push a ToolBeamSelectOverLine onto the
 * document's tool stack, and when that tool returns, OnDataReceived merges its beams into this
 * selection. Return or the end menu item leaves the tool through LeaveObject.
 */
using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyGUI;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.Resources;
using System.Windows.Forms;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace FenviVan.MelvaTix.Elements.BeamTools {
    public class ToolBeamSelect : ToolNestable {
        /// <summary>
        /// The current selection in pick order; within this class it changes only through
        /// AddSelectedObject, and DrawTarget mirrors it onto the cursor.
        /// </summary>
        public BaseObjectCollList selectedObj = new BaseObjectCollList();

        /// <summary>
        /// Prefix for every status bar line this tool writes; it is also copied into a pushed
        /// line-selection tool.
        /// </summary>
        public string statusText = "";
        /// <summary>
        /// Optional prompt text; when empty, SetStatusbarText falls back to the
        /// statusToolBeamSelect resource.
        /// </summary>
        public string statusTodo = "";
        public ToolBeamSelect( Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList )
            : base( doc, foil, undoText, cursor, selTypeList ) {

            this.flags = Tool.ToolFlags.selectTool;
            // Without a caller-supplied cursor the tool builds its own CursorBeamSelect, since
            // DrawTarget does nothing unless the cursor is of that type.
            if( cursor == null ) {
                CursorBeamSelect cur = new CursorBeamSelect( this );
                cur.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxArrow;
                this.cursor = cur;
            }
        }

        public override Tool.Result OnKeyDown( object sender, KeyEventArgs e, IViewMapGeo viewMap ) {
            //Return-Taste
            if( e.KeyCode == Keys.Return  ) {
                return LeaveObject();
            }
            //shift-Taste
            else if( e.KeyCode == Keys.ShiftKey && IsNotSingleSelection ) {
                ShiftSelectionActive = true;
                return Tool.Result.Done;
            }
            else {
                return base.OnKeyDown( sender, e, viewMap );
            }
        }
        public override Tool.Result OnKeyUp( object sender, KeyEventArgs e, IViewMapGeo viewMap ) {
            //shift-Taste um rauszugehen
            if( e.KeyCode == Keys.ShiftKey ) {
                // Releasing Shift always clears the flag, even if it was never set, and the base
                // class still handles the key.
                ShiftSelectionActive = false;
            }
            return base.OnKeyUp( sender, e, viewMap );
        }

        public override Tool.Result OnMouseUp( object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu ) {
            // The base handler runs first; a right-button release with a menu supplied then fills
            // that menu, and every release reports Done.
            base.OnMouseUp( sender, e, viewMap, contextMenu );
            if( e.Button == MouseButtons.Right && contextMenu != null ) {
                menu = contextMenu;
                FillMenu();
            }
            return Tool.Result.Done;
        }

        public override void Menu_ExitClick( object sender, System.EventArgs e ) {
            base.Menu_ExitClick( sender, e );
            // Exit pops this tool with Done_Ignoring rather than with the LeaveObject result used
            // by the end command.
            document.ToolStack.Pop( Tool.Result.Done_Ignoring );
        }
        #region BeamSelection

        /// <summary>
        /// Applies one pick to the selection. An object that is already selected is removed in
        /// every mode. Otherwise, with multiSelect true, the object is appended, except that once a
        /// nonzero SelectionCount is reached it replaces the last entry. With multiSelect false the
        /// list is cleared first. Example: SelectionCount 2 and list [A, B]: a Shift-pick of C
        /// gives [A, C], a plain pick of C gives [C], and picking A gives [B]. The event and the
        /// redraw follow every pick, removals included.
        /// </summary>
        protected void AddSelectedObject( bool multiSelect, BaseObject obj ) {
                // check if obj is already part of selection, if so, unselect it
                if( selectedObj.IndexOf( obj ) >= 0 ) {
                    selectedObj.Remove( obj );
                }
                // if the selection is full, replace the last element
                else if( SelectionCount != 0 && selectedObj.Count >= SelectionCount && multiSelect != false ) {
                    selectedObj.RemoveAt( selectedObj.Count - 1 );
                    selectedObj.Add( obj );
                }
                // if the selection can contain any number of elements, add the created object to the selection
                else if( SelectionCount == 0 && multiSelect != false ) {
                    selectedObj.Add( obj );
                }
                else if( multiSelect ) {
                    selectedObj.Add( obj );
                }

                else {
                    //Clear Current and Add new if multiselection is not allowed
                    selectedObj.Clear();
                    selectedObj.Add( obj );
                }

                // fire the "onSelectedObject"-Event
                FireOnSelectedObject( this, new ToolEventSenderArgs( obj ) );
                DrawTarget();
        }

        //zeichnet die ausgewählten Balken
        internal virtual void DrawTarget() {

            // Rebuilds the cursor's beam list from scratch on each call, so removed beams leave
            // the cursor too; every selected object is cast to AECNcNodeElement.
            var cursor = this.Cursor as CursorBeamSelect;
            if( cursor == null ) {
                return;
            }
            cursor.ClearBeams();
            foreach( BaseObject obj in selectedObj ) {//BeamSelection
                AECNcNodeElement b = (AECNcNodeElement)obj;
                cursor.AddBeam( b );
            }
        }

        #region Transfer
        /// <summary>
        /// Snaps the picked point to a beam; if none is hit the selection is unchanged and the
        /// result is still Done.
        /// </summary>
        protected override Tool.Result TransferPoint( Vector3 point ) {
            //hier die automatische punktübernahme-korrektur
            AECNcNodeElement target = SnapBeamComponents( point );
            if( target != null ) {
                // The beam carries a clone of the picked point in Bough.Tag.
                target.Bough.Tag = point.Clone() as Vector3;
                //Tag Projektion für 2D
                if( CurrentViewMap.ViewMan is ViewMan2D ) {
                    RayXYZ beamRay = new NcPage( target.Bough, default( eRefPageTyp ), false ).GetRay( 0.0, 0.0 );
                    System.Drawing.Point windowsPoint = CurrentViewMap.WCtoDC( point );
                    Ray rayView = (this.CurrentViewMap as ViewMapGeo).GetViewRay( windowsPoint );
                    RayXYZ viewRay = new RayXYZ( false, rayView.origin, rayView.direction );
                    Vector3 intersectPoint = RayXYZ.InterSectionTwoRays( beamRay, viewRay );
                    if( intersectPoint != null ) {
                        target.Bough.Tag = intersectPoint;
                    }
                }
                //selectedObj ggf hinzufügen
                AddSelectedObject( ShiftSelectionActive, target );
            }
            return Tool.Result.Done;
        }
        #endregion

        public override void OnDataReceived( Tool.Result result ) {
            base.OnDataReceived( result );
            // Only a ToolBeamSelectOverLine result is merged. Each of its beams goes through
            // AddSelectedObject with multi-select on, so beams already selected are toggled off,
            // and under a limit later beams replace the last entry. Example: SelectionCount 1, an
            // empty list and beams [A, B, C] from the line leave [C].
            var selectOverLine = resultingObject as ToolBeamSelectOverLine;
            if( selectOverLine != null ) {
                foreach( BaseObject obj in selectOverLine.selectedObj ) //BeamSelection
                {
                    AddSelectedObject( true, obj );
                }
            }
        }

        public override void SetStatusbarText() {
            base.SetStatusbarText();
            string statusToDo = "";    // to do - text
            // An empty statusTodo selects the default prompt resource; the multi-select hint is
            // left out only when SelectionCount is exactly 1.
            if( statusTodo.Length < 1 ) {
                statusToDo = ResourceHelper.GetString( "statusToolBeamSelect" );
            }
            else {
                statusToDo = statusTodo;
            }
            if( this.SelectionCount == 1 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + statusToDo + ResourceHelper.GetString( "statusSpace" ) + ResourceHelper.GetString( "statusToolNextStep" );
            }
            else {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + statusToDo + ResourceHelper.GetString( "statusSpace" ) + ResourceHelper.GetString( "statusToolSelectMulti" ) + ResourceHelper.GetString( "statusSpace" ) + ResourceHelper.GetString( "statusToolNextStep" );
            }
        }

        /// <summary>
        /// Adds the end command and a separator. When more than one beam may be selected it also
        /// adds the line-selection command with its own separator, using trailing indices 0 to 3.
        /// </summary>
        public virtual void FillMenu() {

			ViewMapGeo.ContextMenuAddItem( menu, Strings.mnuToolBeamSelectionEnd, new System.EventHandler( this.Menu_BeamSelectionEnd ), null,
				null, Shortcut.None, true, 0 );
            ViewMapGeo.ContextMenuAddItem( menu, "-", null, null, null, Shortcut.None, true, 1 );

            if( IsNotSingleSelection ) {
                ViewMapGeo.ContextMenuAddItem( menu, Strings.mnuToolBeamSelectionOverLine, new System.EventHandler( this.Menu_BeamSelectionOverLine ), null,
                    null, Shortcut.None, true, 2 );
                ViewMapGeo.ContextMenuAddItem( menu, "-", null, null, null, Shortcut.None, true, 3 );
            }

        }

        public void Menu_BeamSelectionOverLine( object sender, System.EventArgs e ) {

            // The nested tool gets this tool's document, foil, undo text, cursor and status
            // prefix; its constructor adds the line and cross flags to the shared cursor, and its
            // selection comes back through OnDataReceived.
            ToolBeamSelectOverLine beamSelectionOverLine = new ToolBeamSelectOverLine( document, foil, undoText, cursor );
            beamSelectionOverLine.statusText = this.statusText;
            ToolStack toolStack = document.ToolStack;
            if( toolStack != null ) {
                toolStack.Push( beamSelectionOverLine, true );
            }
        }

        public void Menu_BeamSelectionEnd( object sender, System.EventArgs e ) {
            // The end command does nothing while the selection is empty; otherwise Finish(true)
            // runs before the pop that passes the LeaveObject result up.
            if( selectedObj.Count > 0 ) {
                ToolStack toolStack = document.ToolStack;
                if( toolStack != null ) {
                    this.Finish( true );
                    toolStack.Pop( LeaveObject() );
                }
            }

        }
        #endregion
    }
}
