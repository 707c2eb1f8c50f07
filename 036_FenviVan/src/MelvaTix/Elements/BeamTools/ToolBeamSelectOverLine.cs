/*
 * Selects every beam crossed by a line drawn with two clicks and hands the list back to the tool
 * that pushed it. The first click clears the selection, fixes the line's start and selects any
 * beam snapped under the point. Mouse moves then drag the line's end, which ModifyCursorOnReplace
 * shows on the cursor. The second click fixes the end and adds the snapped beam, then the beams
 * GetBeamsOverLine finds along the line, and leaves the tool. Each selected beam carries its hit
 * point in Bough.Tag.
 */
using System;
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
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.BeamTools;
using FenviVan.MelvaTix.Tools;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace FenviVan.MelvaTix.Elements.BeamTools {
    class ToolBeamSelectOverLine : ToolNestable {
        /// <summary>
        /// Set by Return and cleared by the second click, so it is true only when the tool was left
        /// by key.
        /// </summary>
        public bool isDone;
        /// <summary>
        /// The drawn line: p1 is set on the first click, and p2 follows the mouse until the second
        /// click fixes it.
        /// </summary>
        Line3 lastUpdateLine = new Line3();
        /// <summary>
        /// Result list that ToolBeamSelect.OnDataReceived reads once this tool returns.
        /// </summary>
        public BaseObjectCollList selectedObj = new BaseObjectCollList();
        /// <summary>
        /// Default prefix, replaced by the pushing ToolBeamSelect with its own.
        /// </summary>
        public string statusText = "No ToolBeamsOnLine-Status!";

        public ToolBeamSelectOverLine( Document doc, BFoil foil, string undoText, Cursor cursor )
            : base( doc, foil, undoText, cursor, null ) {
            // A caller-supplied cursor keeps its flags and gains line and cross. If it is not a
            // CursorBeamSelect the cast yields null, and the resulting exception is logged instead
            // of thrown.
            try {
                this.flags = Tool.ToolFlags.selectTool;
            if( cursor == null ) {
                    CursorBeamSelect cur = new CursorBeamSelect( this );
                    cur.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxArrow | CursorBeamSelectFlags.line|CursorBeamSelectFlags.cross;
                    this.cursor = cur;
            }
                else {
                    (cursor as CursorBeamSelect).cursorFlags |= CursorBeamSelectFlags.line | CursorBeamSelectFlags.cross;
                }
            }
            catch( Exception exc ) {
                Logging.Log( this, exc.StackTrace, Torvolio.PrilaZo.LoggingType.Error );
            }
        }

        /// <summary>
        /// Finds the beams crossing selectLine and sets each hit beam's Bough.Tag to its crossing
        /// point. In 2D a cutting plane is built through p1, with a normal perpendicular to both
        /// the line and the view ray at p1, so the plane holds the line and the viewing direction.
        /// Top views test each beam's box axis against that plane; section views and 3D use
        /// IsPiercing; any other 2D view finds nothing. Any exception is logged and yields an empty
        /// list.
        /// </summary>
        internal BaseObjectCollList GetBeamsOverLine( Line3 selectLine ) {
            try {
            BaseObjectCollList listBeams = new BaseObjectCollList();

            if( (CurrentViewMap is ViewMap2D) ) {
                Torvolio.CyMath.Matrix34 selectLineCpBaseMat = null;
                Torvolio.CyMath.Vector3 selectLineBaseLength = null;

                    Torvolio.CyMath.Ray ray = (this.CurrentViewMap as ViewMapGeo).GetViewRay( selectLine.p1 );
                Vector3 cutterNormal = Torvolio.CyMath.Vector3.CrossProduct( Torvolio.CyMath.Vector3.Normalize( selectLine.p2 - selectLine.p1 ), ray.direction );
                PlanePN cutter = new PlanePN( selectLine.p1, cutterNormal );
                //2D Selektion
                if( CurrentViewMap.ViewMan is ViewManTopView ) {
                    foreach( BaseObject boughElement in ((BGroup)foil).BaseObjectList ) {
                        AECNcNodeElement beam = boughElement as AECNcNodeElement;
                        if(( beam != null) && (beam.GetBoxParameter( out selectLineCpBaseMat, out selectLineBaseLength)) ) {

                            // The beam's axis ray runs from the box base matrix over the box
                            // length in x; lambda is the plane hit parameter along that ray.
                            RayXYZ rayOfBeam = RayXYZ.GetXAxis( selectLineCpBaseMat, selectLineBaseLength.x );
                            double intersectParameter = rayOfBeam.GetLambdaInterSection( cutter );
                            Vector3 intersectPoint = (rayOfBeam.Org + (rayOfBeam.Dir * intersectParameter));
                            // A hit counts only when lambda is above 0.00001 and below the
                            // direction vector's length, and the hit point also lies on the drawn
                            // segment.
                            if( intersectParameter > 0.00001 && intersectParameter < rayOfBeam.Dir.Length && selectLine.OnLineSegment( intersectPoint ) ) {

                                beam.Bough.Tag = intersectPoint;

                                listBeams.Add( beam );
                            }

                        }
                    }
                }
                //2D ungenaue Selektion
                else if( CurrentViewMap.ViewMan is ViewManSection ) {
                    // IsPiercing fills this one scratch vector for every beam, so each tag is
                    // given a new Vector3 built from it rather than the scratch itself.
                    Vector3 intersectPoint = new Vector3();
                    foreach( BaseObject boughElement in ((BGroup)foil).BaseObjectList ) {
                        AECNcNodeElement beam = boughElement as AECNcNodeElement;
                        if( (beam != null) && beam.IsPiercing( selectLine, ref intersectPoint ) ) {
                            beam.Bough.Tag = new Vector3( intersectPoint );
                            listBeams.Add( beam );
                        }
                    }
                }
            }
            //3D
            else {
                // 3D uses the same piercing test as section views, whatever the view direction.
                Vector3 intersectPoint = new Vector3();
                foreach( BaseObject boughElement in ((BGroup)foil).BaseObjectList ) {
                    AECNcNodeElement beam = boughElement as AECNcNodeElement;

                    if( (beam != null) && beam.IsPiercing( selectLine, ref intersectPoint ) ) {
                        beam.Bough.Tag = new Vector3( intersectPoint );
                        listBeams.Add( beam );
                    }
                }
            }
            return listBeams;
            }
            catch( Exception exc ) {
                Logging.Log( this, exc.StackTrace, Torvolio.PrilaZo.LoggingType.Error );
                return new BaseObjectCollList();
            }
        }

        /// <summary>
        /// When the cursor is replaced, its line list is rebuilt to hold only lastUpdateLine, so
        /// the preview keeps showing the drawn line.
        /// </summary>
        public override void ModifyCursorOnReplace( IViewMapGeo viewMap ) {
            base.ModifyCursorOnReplace( viewMap );
            var cursor = this.Cursor as CursorBeamSelect;
            if( cursor == null ) {
                return;
            }
            cursor.ClearLines();
            cursor.AddLine( lastUpdateLine );
        }

        public override Tool.Result OnKeyDown( object sender, KeyEventArgs e, IViewMapGeo viewMap ) {
            if( e.KeyCode == Keys.Return ) {
                isDone = true;
                return LeaveObject();
            }
            else {
                return base.OnKeyDown( sender, e, viewMap );
            }

        }
        public override Tool.Result OnMouseMove( object sender, MouseEventArgs e, IViewMapGeo viewMap ) {
            // p2 is updated on every move, before the first click too, with 0.0 passed where the
            // clicked endpoints use EPSILON.
            lastUpdateLine.p2 = GetSpatialPoint( 0.0 );
            return base.OnMouseMove( sender, e, viewMap );
        }

        protected override Tool.Result TransferPoint( Vector3 point ) {
            base.TransferPoint( point );
            // Clicks are handled by Step; the clicked endpoints use GetSpatialPoint(EPSILON).
            double EPSILON = 0.005;//0.5 cm
            if( Step == 0 ) {
                // A first click empties any earlier result before collecting again.
                selectedObj.Clear();
                Step++;
                lastUpdateLine.p1 = GetSpatialPoint( EPSILON );
                // A beam snapped under the click is selected with the clicked point as its tag,
                // even if the line later finds no others.
                AECNcNodeElement target = SnapBeamComponents( point );
                if( target != null ) {
                    target.Bough.Tag = new Vector3( point );
                    this.selectedObj.Add( target );
                }
                return Tool.Result.Done;
            }
            else {
                isDone = false;
                lastUpdateLine.p2 = GetSpatialPoint( EPSILON );
                AECNcNodeElement target = SnapBeamComponents( point );
                if( target != null ) {
                    target.Bough.Tag = new Vector3( point );
                    this.selectedObj.Add( target );
                }
                // Line hits are appended only if not already present, so snapped beams come first
                // and beams along the line follow. GetBeamsOverLine has already rewritten
                // Bough.Tag for every beam it returns, including beams already in the list.
                foreach( BaseObject b in GetBeamsOverLine( new Line3( lastUpdateLine.p1, lastUpdateLine.p2 ) ) )
                {
                    if( !this.selectedObj.Contains( b ) ) {
                    this.selectedObj.Add( b );
                }
                }
                // Without a CursorBeamSelect the tool reports Done and stays, with Step already
                // past 0; otherwise the preview line is cleared and the tool leaves.
                var cursor = this.Cursor as CursorBeamSelect;
            if( cursor == null ) {
                return Tool.Result.Done;
            }
            cursor.ClearLines();
            return LeaveObject();
        }
        }
        public override void Menu_ExitClick( object sender, System.EventArgs e ) {
            base.Menu_ExitClick( sender, e );
            // Exit pops this tool with Done_Ignoring instead of leaving through LeaveObject.
            document.ToolStack.Pop( Tool.Result.Done_Ignoring );
        }
        public override void SetStatusbarText() {
            base.SetStatusbarText();
            // Step 0 prompts for the line's start, and any later step for its end.
            if( Step == 0 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolBeamsOnLineStart" );
            }
            else if( Step > 0 ) {
                Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString( "statusSeparator" ) + ResourceHelper.GetString( "statusToolBeamsOnLineEnd" );
            }
        }
    }
}
