/*
 * Variant of the beam picker that shows its selection as target beams on a plane-flagged cursor.
 * It keeps the base class's selection rules, Shift handling and menus, and changes only the cursor
 * flags, how the selection is drawn, the prompt text and the stored pick point.
 */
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
using System.Windows.Forms;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace FenviVan.MelvaTix.Elements.BeamTools {
    public class ToolBeamSelectTarget : ToolBeamSelect {
        public ToolBeamSelectTarget( Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList )
            : base( doc, foil, undoText, cursor, selTypeList ) {

            this.flags = Tool.ToolFlags.selectTool;
            // The base constructor already made a cursor when none was passed; because the
            // parameter is still null, that cursor is replaced by one that adds the plane flag.
            if( cursor == null ) {
                CursorBeamSelect cur = new CursorBeamSelect( this );
                cur.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxArrow | CursorBeamSelectFlags.plane;
                this.cursor = cur;
            }
        }

        //zeichnet die Zielbalken
        internal override void DrawTarget() {

            // Called by the inherited AddSelectedObject after each pick; it rebuilds the
            // target-beam list and wraps each selected beam in a new TargetBeam.
            var cursor = this.Cursor as CursorBeamSelect;
            if( cursor == null ) {
                return;
            }
            cursor.ClearTargetBeams();
            foreach( BaseObject obj in selectedObj ) {//BeamSelection
                AECNcNodeElement b = (AECNcNodeElement)obj;
                cursor.AddTargetBeam( new TargetBeam( b ) );
            }
        }

        public override void SetStatusbarText() {
            // The base call writes its own status text first, and this method then overwrites it
            // with the target prompt, using statusToolBeamSelectTarget when statusTodo is empty.
            base.SetStatusbarText();
            string statusToDo = "";    // to do - text
            if( statusTodo.Length < 1 ) {
                statusToDo = ResourceHelper.GetString( "statusToolBeamSelectTarget" );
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

        //die Transferfunktion overridet 
        protected override Tool.Result TransferPoint( Vector3 point ) {
            //hier die automatische punktübernahme-korrektur
            AECNcNodeElement target = SnapBeamComponents( point );
            // Unlike the base TransferPoint there is no 2D projection, so the tag always holds a
            // clone of the clicked point.
            if( target != null ) {
                target.Bough.Tag = point.Clone() as Vector3;
                //selectedObj ggf hinzufügen
                AddSelectedObject( ShiftSelectionActive, target );
            }
            return Tool.Result.Done;
        }
    }
}
