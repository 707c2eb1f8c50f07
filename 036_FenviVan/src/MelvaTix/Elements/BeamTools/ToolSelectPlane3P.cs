/*
 * Lets the user define a plane by three clicked corners and returns it in inputPlane. Each click
 * fills the next corner of one shared triangle. Until the third click the last corner follows the
 * mouse, and the triangle is drawn on the CursorBeamSelect as a plane preview. Return, once at
 * least two corners are set, or the end menu item builds inputPlane through the first corner with
 * the triangle's normal. It attaches a one-triangle list to inputPlane.Point.Tag before leaving.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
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
using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.Resources;
using FenviVan.MelvaTix.Elements.BeamTools;
using Cursor = Torvolio.CyCore.Cursors.Cursor;


namespace FenviVan.MelvaTix.Elements.BeamTools {
    public class ToolSelectPlane3P : ToolNestable {
        /// <summary>
        /// True only when the tool was left by Return; the menu path leaves it false.
        /// </summary>
        public bool isDone;
        public string statusText = "";
        /// <summary>
        /// Replaced by a new plane when the tool finishes; its Point.Tag then holds the triangle
        /// list.
        /// </summary>
        public PlanePN inputPlane = new PlanePN();
        /// <summary>
        /// One triangle whose corners are overwritten in place by clicks and mouse moves.
        /// </summary>
        Triangle3 triangle = new Triangle3();
        /// <summary>
        /// Plane preview list registered with the cursor on the first draw; null until then.
        /// </summary>
        Triangle3List fakePoints;

        public ToolSelectPlane3P( Document doc, BFoil foil, string undoText, Cursor cursor )
            : base( doc, foil, undoText, cursor, null ) {
            this.flags = Tool.ToolFlags.selectTool;
            (cursor as CursorBeamSelect).cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxArrow | CursorBeamSelectFlags.plane;
        }

        #region EventHandler
        public override Tool.Result OnKeyDown( object sender, KeyEventArgs e, IViewMapGeo viewMap ) {
            // Return is accepted from Step 2 on, so after two clicks the third corner is wherever
            // the last mouse move put it. Example: clicks at A and B with the mouse at C, then
            // Return, give the plane through A with the normal of triangle A, B, C.
            if( e.KeyCode == Keys.Return && Step >= 2 ) {
                inputPlane = new PlanePN( triangle.p1, triangle.Normal );
                Triangle3List bottomPlane = new Triangle3List();
                bottomPlane.Add( triangle );
                inputPlane.Point.Tag = bottomPlane;
                isDone = true;
                return LeaveObject();
            }
            else {
                return base.OnKeyDown( sender, e, viewMap );
            }
        }
        public override Tool.Result OnMouseUp( object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu ) {
            // As in ToolBeamSelect, a right-button release with a menu supplied fills it, and
            // every release returns Done.
            base.OnMouseUp( sender, e, viewMap, contextMenu );
            if( e.Button == MouseButtons.Right && contextMenu != null ) {
                menu = contextMenu;
                FillMenu();
            }
            return Tool.Result.Done;
        }

        public override Tool.Result OnMouseMove( object sender, MouseEventArgs e, IViewMapGeo viewMap ) {
            // While IsCursor is set, the third corner tracks the mouse and all views redraw; once
            // the third click clears IsCursor, the triangle stops following.
            if( IsCursor ) {
                this.triangle.p3 = GetSpatialPoint( 0.0 );
                DrawTarget();
                UpdateAllViews( ViewUpdateReason.structureEdit );
            }
            return base.OnMouseMove( sender, e, viewMap );
        }



        public override void Menu_ExitClick( object sender, System.EventArgs e ) {
            base.Menu_ExitClick( sender, e );
            document.ToolStack.Pop( Tool.Result.Done_Ignoring );
        }

        //Zeichnet die Dreiecke bzw die Ebene
        private void DrawTarget() {

            // Does nothing unless the cursor is a CursorBeamSelect, in which case fakePoints stays
            // null.
            var cursor = this.Cursor as CursorBeamSelect;
            if( cursor == null ) {
                return;
            }
            if( fakePoints != null ) {
                fakePoints.Clear();
                fakePoints.Add( triangle );
                return;
            }
            fakePoints = new Triangle3List();
            fakePoints.Add( triangle );
            // The plane is added once; later mouse moves refresh its triangle in place.
            cursor.AddPlane( fakePoints );
        }
        #endregion

        /// <summary>
        /// The point argument is unused: each corner comes from GetSpatialPoint(0.0), and Step
        /// advances from 0 to 3, after which clicks change nothing.
        /// </summary>
        protected override Tool.Result TransferPoint( Vector3 point ) {
            PlanePN plan = new PlanePN();
            if( Step == 0 ) {
                Step++;
                triangle.p1 = GetSpatialPoint( 0.0);
                return Tool.Result.Done;
            }

            if( Step == 1 ) {
                Step++;
                triangle.p2 = GetSpatialPoint( 0.0 );
                return Tool.Result.Done;
            }

            if( Step == 2 ) {

                Step++;
                triangle.p3 = GetSpatialPoint( 0.0 );
                // Clearing IsCursor stops OnMouseMove from moving p3 once it is fixed.
                IsCursor = false;

                return Tool.Result.Done;
            }
            return Tool.Result.Done;
        }

        public override void SetStatusbarText() {
            base.SetStatusbarText();
            // One prompt per missing corner; from Step 3 on, the full prompt is shown with the
            // last-step hint.
            if( Step == 0 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolSelectPlane3P1" );
            }
            else if( Step == 1 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolSelectPlane3P2" );
            }
            else if( Step == 2 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolSelectPlane3P3" );
            }
            else {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolSelectPlane3P" ) + ResourceHelper.GetString( "statusSpace" ) + ResourceHelper.GetString( "statusToolLastStep" );
            }
        }


        /// <summary>
        /// Offers only the end command and a separator, at indices 0 and 1.
        /// </summary>
        private void FillMenu() {

            ViewMapGeo.ContextMenuAddItem( menu, Strings.mnuToolBeamSelectionEnd, new System.EventHandler( this.Menu_BeamSelectionEnd ), null,
                null, Shortcut.None, true, 0 );
            ViewMapGeo.ContextMenuAddItem( menu, "-", null, null, null, Shortcut.None, true, 1 );
        }


        /// <summary>
        /// Unlike Return, this works at any Step, so the triangle may still hold corners that were
        /// never clicked. Finish(true) runs before the pop that passes the LeaveObject result up.
        /// </summary>
        public void Menu_BeamSelectionEnd( object sender, System.EventArgs e ) {

            inputPlane = new PlanePN( triangle.p1, triangle.Normal );
            Triangle3List bottomPlane = new Triangle3List();
            bottomPlane.Add( triangle );
            inputPlane.Point.Tag = bottomPlane;
            ToolStack toolStack = document.ToolStack;
            if( toolStack != null ) {
                this.Finish( true );
                toolStack.Pop( LeaveObject() );
            }
        }
    }
}
