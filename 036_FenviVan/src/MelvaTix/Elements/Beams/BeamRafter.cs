/*
 * Defines a rafter beam that follows roof surfaces and creases. CreateAndInsert shows a property
 * dialog and inserts a new rafter. GetTopRays rebuilds the rafter solid with only its cut nodes
 * and finds its two upper edges, and GetMeasurementLineOnTop takes the longer of them. A copy
 * remembers the roof surface of its original in PrepareForCopying. PrepareForPasting shares that
 * surface between a pasted object and its copy source, and UpdateModified attaches the rafter to
 * it once when the parent has recalculated it. Property and material changes re-centre the
 * cross-section and recut the rafter against its crease through the roof's static structure,
 * unless it is marked as manually changed.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Text;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;

using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Tools;


namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable]
    public class BeamRafter : BaseNcBeam, IItemTextProvider
    {        
        #region Constructor/Destructor

	    public BeamRafter( Document doc, BaseNcBeamProperties properties ) 
            : base( doc, properties ) 
	    {
        }

        public BeamRafter(Document doc, BaseNcBeamProperties properties, bool cloneVisuMat)
            : base( doc, properties, cloneVisuMat ) 
	    {
        }

        /// <summary>
        /// Sets the rafter name from resources and the node type after the base has built the bough
        /// from the matrix and axis length.
        /// </summary>
        public BeamRafter(Document doc, Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties)
            : base(doc, globalMatrix, axisLen, properties)
        {
            BeamProperties.Name = ResourceHelper.GetString("strRafter");
            Bough.Typ = 10006;
        }

        public BeamRafter(BeamRafter src) : base((BaseNcBeam)src)
	    {          
        }

        public BeamRafter( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
            : base( info, context )
        {
        }

        public override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
        {
            base.GetObjectData( info, context );
        }

        public override object Clone()
        {
            return new BeamRafter( this ) { objectGuid = Guid.NewGuid() };
        }

        public override object CloneUndo()
        {
            return new BeamRafter( this );
        }
        #endregion Constructor/Destructor

        #region GetTypeName()
        public override string GetTypeName( Torvolio.CyGUI.Base.TypeNameCase nameCase )
        {
            switch( nameCase )
            {
                case TypeNameCase.eOne:
                    return ResourceHelper.GetString("strBeamRafter");
                case TypeNameCase.ePlural:
                    return ResourceHelper.GetString("strBeamRafters");
                default:
                    return ResourceHelper.GetString("strBeamRafter");
            }
        }
        #endregion GetTypeName()

        #region InitDelegates()
        public override void InitDelegates( TreeMutationReason reason )
        {
            base.InitDelegates( reason );
        }
        #endregion InitDelegates()

        #region CreateAndInsert()
        /// <summary>
        /// The tool supplies the document, the foil and the undo text. A null clone of the
        /// properties ends the call with nothing inserted, and any exception is logged with its
        /// stack trace, not rethrown.
        /// </summary>
        public static void CreateAndInsert(ToolMulti3D theTool, BaseNcBeamProperties properties)
        {
            try
            {
                Document doc = theTool.Document;
                BFoil _refBFoil = theTool.FoilRef;
                string _refUndotxt = theTool.UndoTextRef;
                
                // Die Kopie erstellen, damit nicht die Eigenschaften des ersten Sparrens fuer alle anderen verwendet werden.
                BaseNcBeamProperties bprops = properties.Clone() as BaseNcBeamProperties;
                if( bprops == null )
                    return;
                
                // The rafter made here is only used to show the dialog; after OK a new one is
                // built from the confirmed properties and inserted into the document.
                BeamRafter sparren = new BeamRafter( doc, bprops, true );
                if( sparren != null )
                {
                    if( System.Windows.Forms.DialogResult.OK == sparren.ShowDialog( Torvolio.CyCore.Application.MDIParent as System.Windows.Forms.IWin32Window ) )
                    {
                        // Die Kopie erstellen, damit nicht die Eigenschaften des ersten Sparrens fuer alle anderen verwendet werden.                        
                        sparren = new BeamRafter( doc, bprops, true );
                        // Geometry is built before insertion so the inserted rafter already has
                        // its solid.
                        sparren.ConstructSolidGeometry();
                        doc.Insert( sparren, _refBFoil, _refUndotxt );
                    }
                }
            }
            catch( System.Exception e )
            {
                Logging.Log( null, e.StackTrace, Torvolio.PrilaZo.LoggingType.eError );
            }
        }
        #endregion CreateAndInsert()

        #region GetTopRays()
        /// <summary>
        /// Gibt die Oberkante des Sparren als 2 RayXYZ zurueck.
        /// </summary>
        public bool GetTopRays( out RayXYZ rayLeft, out RayXYZ rayRight )
        {     
            // Both outputs start as null. A false result can still leave one of them set, when
            // only one edge matched.
            rayLeft = rayRight = null;
            try
            {
                var physpage = new NcPage( Bough, eRefPageTyp.eNULL );
                // The nominal top edges lie at +half and -half the page width in y, both at +half
                // the height in z. The plane through the left one with the page z normal is the
                // nominal top face.
                var rayOrgLeft   = physpage.GetRay( 0.5 * physpage.sizeY, 0.5 * physpage.sizeZ );
                var rayOrgRight  = physpage.GetRay(-0.5 * physpage.sizeY, 0.5 * physpage.sizeZ );
                var planeOrg     = new Plane( physpage.matrix.MultNormal( new Vector3(0.0, 0.0, 1.0) ), rayOrgLeft.Org );
                
                NcTree tree = new NcTree();
                // The bough is placed in a separate tree so that child nodes can be removed
                // without touching the rafter in the document.
                NcNode pnode = tree.Root.InsertBough( Bough );
                NcBaseObjCollection c = new NcBaseObjCollection();
                // Non-cut children are collected first and removed in a second loop, because
                // removing them while iterating Clients would change the collection under the
                // enumerator. After this, the solid shows only the beam and its cuts.
                foreach( NcNode node in pnode.Clients )
                {
                    if( !node.CNC_IsCutNode() )
                        c.Add( node );
                }
                foreach( NcNode n in c )
                {
                    pnode.Clients.Remove( n );
                }

                SolidObjCollection solids = tree.CreateSolids( null );

                // A null or empty solid list means no edges can be found, and the method returns
                // false.
                if( solids == null || solids.Count < 1 )
                    return false;
                
                double a = 0.0;
                foreach( SolidObj sobj in solids )
                {
                    foreach( Poly3Ex pe in sobj.mCySolid.GetFacesPolysPlaneSpecific( planeOrg ) )
                    {
                        // Only the first contour of each face is scanned, and each edge is taken
                        // from point i to the next, wrapping the last point back to the first;
                        // with four points, i=3 pairs with 0.
                        var poly = pe.Contours[0];

                        for( int i = 0; i < poly.Points.Count; i++ )
                        {
                            int i1 = i;
                            int i2 = i+1;
                            if( i2 >= poly.Points.Count )
                                i2 = 0;
                            // Each edge is turned so that it runs from its lower point to its
                            // higher point, so a matching ray always points upward.
                            if( poly.Points[i2].z < poly.Points[i1].z )
                            {
                                int tmp = i1;
                                i1 = i2;
                                i2 = tmp;
                            }
                            var ray = new RayXYZ( true, poly.Points[i1], poly.Points[i2] );

                            // An edge is kept when it lies on a nominal edge within 1e-4; if
                            // several edges match, the last one scanned wins.
                            if( RayXYZ.LineAboutLine( ray, rayOrgLeft, 0.0001, ref a) )
                                rayLeft = ray;
                            if( RayXYZ.LineAboutLine( ray, rayOrgRight, 0.0001, ref a) )
                                rayRight = ray;

                        }
                    }
                }
                if( rayLeft != null && rayRight != null )
                    return true;

                return false;
            }
            catch( System.Exception e )
            {
                Logging.Log( this, e.StackTrace, Torvolio.PrilaZo.LoggingType.eError );
                return false;
            }  
        }
        #endregion GetTopRays()

        #region GetMeasurementLineOnTop()
        /// <summary>
        /// Gibt die laengere der beiden Oberkanten des Sparrens als Masslinie zurueck.
        /// Werden keine Oberkanten gefunden, wird die Standard-Masslinie verwendet.
        /// </summary>
        public override RayXYZ GetMeasurementLineOnTop()
        {
            RayXYZ rayLeft;
            RayXYZ rayRight;

            if( GetTopRays( out rayLeft, out rayRight ) )
            {
                // The 1e-6 margin favours the left edge on near ties: left 3.0 against right
                // 3.0000005 compares 3.0 > 2.9999995 and returns the left edge. When either edge
                // is missing, the base measurement line is used.
                if( rayLeft.Dir.Length > rayRight.Dir.Length-0.000001 )
                    return rayLeft;
                else
                    return rayRight;
            }
            return base.GetMeasurementLineOnTop();
        }
        #endregion GetMeasurementLineOnTop()


        #region AddToggleOffsets()
        /// <summary>
        /// Diese Methode fuegt die Toggle-Punkte hinzu.
        /// </summary>
        public override bool AddToggleOffsets( Vector3List toggleOffsets, Modifications modification )
        {
            Matrix34 m;
            Vector3 dim;
            // When the box parameters are not available, the list is left untouched and false is
            // returned.
            if( GetBoxParameter( out m, out dim ) )
            {
                toggleOffsets.Clear();
                // On success the list always holds three entries: a zero offset, then one point on
                // each side derived from half the box width dim.y.
                toggleOffsets.Add( new Vector3() );
                
                Matrix34 sparrenMatrix = m;
                Vector3 sparrenOrg = m.Origin - sparrenMatrix.MultPoint( new Vector3( 0.0, - 0.5 * dim.y, 0.0 ) );
                toggleOffsets.Add( sparrenOrg );

                sparrenOrg = m.Origin - sparrenMatrix.MultPoint( new Vector3( 0.0, 0.5 * dim.y, 0.0 ) );
                toggleOffsets.Add( sparrenOrg );

                return true;
            }
            return false;
        }
        #endregion AddToggleOffsets()

        #region IsMutableBy()
        /// <summary>
        /// Move is not accepted here, so a plain move does not reach this rafter; scale, mirror,
        /// rotate, delete and property assignment are accepted.
        /// </summary>
        public override bool IsMutableBy( Modifications modification )
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Scale | 
                                         Modifications.Mirror | 
                                         Modifications.Rotate))    // M|D|R
                return true;

            if (FlagSet.AnyFlagsSet(modification, Modifications.Delete))
                return true;  


            if (FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties)) // S
                return true;
          
            return false;
        }    
        #endregion IsMutableBy()

        #region PrepareForCopying()
        /// <summary>
        /// Roof surface of the original rafter, held from copy until paste so the copy can be
        /// attached again, then cleared in UpdateModified.
        /// </summary>
        private BaseRoofSurface dachflaeche;
        public override bool PrepareForCopying( bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies )
        {
            // The field is cleared first so a surface from an earlier copy is not carried over.
            // The copies and origs lists are matched by index, so copies[i] is the copy of
            // origs[i].
            dachflaeche = null;
            int idx = copies.IndexOf( this );
            if( idx >= 0 )
            {
                BeamRafter b = origs[idx] as BeamRafter;
                if( b != null )
                    dachflaeche = b.FindParent( typeof( BaseRoofSurface ) ) as BaseRoofSurface;
            }
            return base.PrepareForCopying( notifyDereferencedObjects, origs, copies );
        }
        #endregion PrepareForCopying() 

        #region PrepareForPasting()
        public override bool PrepareForPasting( Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects )
        {
            // Paste objects and copy objects are matched by index. The surface is filled in on
            // whichever side lacks it, and nothing changes when both have it or neither does.
            int idx = pasteObjects.IndexOf( this ); 
            if( idx >= 0 )
            {
                BeamRafter b = copyObjects[idx] as BeamRafter;
                if( b != null )
                {
                    if( dachflaeche == null )
                        dachflaeche = b.dachflaeche;
                    else if( b.dachflaeche == null )
                        b.dachflaeche = dachflaeche;
                }
            }

            return base.PrepareForPasting( document, foil, copyObjects, pasteObjects );
        }
        #endregion PrepareForPasting() 

        #region GetMutationConstraint()
        public override ToolConstraint GetMutationConstraint( Tool tool, Modifications modification )
        {
            // Inside a roof surface, mutations are bound to that surface; otherwise the base
            // constraint applies. The cursor below uses the roof-surface cursor whatever the
            // parent is.
            BaseRoofSurface ds = FindParent(typeof(BaseRoofSurface)) as BaseRoofSurface;
            if( ds != null )
            {
                return new RoofSurfaceToolConstraint( this, ds );
            }
            return base.GetMutationConstraint( tool, modification );
        }   
        #endregion GetMutationConstraint()

        #region GetMutationCursor()
        public override Torvolio.CyCore.Cursors.Cursor GetMutationCursor( Modifications modification, Tool tool, Vector3 refPoint )
        {
            return new CursorRoofSurfaceToolConstraint( tool, this, refPoint );
        }
        #endregion GetMutationCursor()

        #region Insert2DRep()
        /// <summary>
        /// Sparrenbeschriftung ausloesen, wenn Sparren im Schnitt eingefuegt wurden.
        /// </summary>
        public override void Insert2DRep( ViewMan2D viewMan )
        {
            try
            {
                base.Insert2DRep( viewMan );

                // Lettering is only triggered for section views; the base 2D representation is
                // inserted for every view first. Exceptions are logged and not rethrown.
                if( viewMan is ViewManSection )
                {
                    AECEvents.FireOnRafterLettering( this, new AECEventArgs( viewMan, eAECEventArgsDescription.eInsertedRep2D ) );
                }
            }
            catch( System.Exception e )
            {
                Logging.Log( this, e.StackTrace, LoggingType.eError );
            }
        }
        #endregion Insert2DRep()

        #region UpdateBoughFromProperties()
        /// <summary>
        /// Diese Methode passt die Geometrie an die manuelle Eingabe ueber das PropertyWindow an.
        /// Wird bei dem Instanzieren im ctor nicht gesetzt, da sich noch nicht in der CNC-Struktur liegt
        /// und somit keine Aenderungen auf dem Grafikbild uebertragen werden.
        /// NUR WENN NICHT manuel eingaben gemacht wurden!!!!!
        /// </summary>
        internal void UpdateBoughFromProperties()
        {
            try
            {
                // A rafter flagged as geometrically manual is never recut here, so edits made by
                // hand survive property changes.
                if( this.IsManuel( ComponentManuelFlags.geometrical ) )
                    return;

                BaseRoofCrease bc = this.FindParent( typeof( BaseRoofCrease ) ) as BaseRoofCrease;
                // Without a roof crease parent, nothing changes.
                if( bc != null )
                {
                    NcNode node = null;
                    RoofStaticalStructure rss = new RoofStaticalStructure( bc.FindParent( typeof( BaseRoofShape ) ) as AECRoofElement );

                    // Liste der zu schneidenden Elemente an 'TerminateBeams' uebergeben.
                    BaseObjectCollList objToCut = new BaseObjectCollList();
                    objToCut.Add( this );
                    // The crease transformations are refreshed first, because TerminateBeams
                    // works from them.
                    bc.UpdateCreaseMatrix();
                    bc.UpdateSurfaceLists();

                    RayXYZArray rayArray = rss.TerminateBeams( bc, objToCut );
                    // A null or empty ray result leaves Bough as it was. A first tag that is not a
                    // RafterBeamInfo fails on the next line, and that failure ends in the catch
                    // block, which logs it with the bough unchanged.
                    if( rayArray != null && rayArray.Rays.Count > 0 )
                    {
                        // Only the first result ray is used; its tag is expected to hold the
                        // rafter beam info with the new node.
                        ab.RafterBeamInfo trans = rayArray.Item(0).Tag as ab.RafterBeamInfo;
                        node = trans.ncNode;

                        NcTree tree = new NcTree();
                        // The node from TerminateBeams is inserted into a fresh tree and becomes
                        // the new bough, replacing the old geometry.
                        Bough = tree.Root.InsertBough( node );
                    }
                }
            }
            catch( System.Exception e )
            {
                Logging.Log( this, e.StackTrace, LoggingType.eError );
            }
        }
        #endregion UpdateBoughFromProperties()

        #region UpdateModified()
        /// <summary>
        /// Hier kommen von der Kommandozeile bzw. Properties Aenderungen rein
        /// und man kann fehlersichere Methoden aufrufen.
        /// </summary>
        public override void UpdateModified( BaseObjectEventArgs eventArgs )
        {
            try
            {
                // The switch runs only when the sender is an AECNcNodeElement, but
                // base.UpdateModified is called for every sender unless an exception occurs first.
                if( eventArgs.Sender is AECNcNodeElement )
                {
                    switch( eventArgs.Description )
                    {
                        case BaseObjectEventDescription.ePropertyChanged:

                            int exSkArt = -1;
                            Matrix34 mrk = null;
                            
                            if( BeamProperties.GetCrosssectionInfo( out exSkArt, out mrk ) )
                            {
                                // Nothing moves when the cross-section info is unavailable, when
                                // the kind is negative, or when it is already 5.
                                if( exSkArt != 5 && exSkArt >= 0 )
                                {
                                    Vector3 refPoint_neu = BeamProperties.GetCrosssectionCenterMovement(5);
                                    Vector3 refPoint_alt = BeamProperties.GetCrosssectionCenterMovement(exSkArt);
                                    // The offset is the centre movement for kind 5 minus the one
                                    // for the current kind; with the current kind 2, it is
                                    // movement(5) - movement(2). The axis is switched to 5 and the
                                    // bough is translated by that difference, applied on top of
                                    // its current matrix.
                                    Vector3 refPoint = refPoint_neu - refPoint_alt;
                                    
                                    MoveAxis( Bough, 5 );
                                    Bough.TransformCoordinates( true, Matrix34.Translation(refPoint.x, refPoint.y, refPoint.z) * Bough.Matrix );
                                }
                            }

                            UpdateBoughFromProperties();
                            break;
                        case BaseObjectEventDescription.eMatMatChanged:
                            // Manual geometry also blocks the rebuild of the solid on material
                            // changes, not only the recut.
                            if( IsManuel(ComponentManuelFlags.geometrical) )
                                break;
                            
                            UpdateBoughFromProperties();
                            
                            ConstructSolidGeometry();
                            break;
                        case BaseObjectEventDescription.eChildCalculatedByParent:
                            // Nach dem Einfuegen wieder in die urspruengliche Dachflaeche einhaengen.
                            if( dachflaeche != null && !eventArgs.Reactive )
                            {
                                // Einklinken in die Dachflaeche.
                                dachflaeche.AddChildElement( this, false );
                                dachflaeche = null;
                            }
                            break;
                    }
                }
                base.UpdateModified( eventArgs );

            }
            catch( System.Exception e )
            {
                Logging.Log( this, e.StackTrace, LoggingType.eError );
            }
        }
        #endregion UpdateModified()

        #region ConstructSolidGeometry()
        public override void ConstructSolidGeometry()
        {
            // With no bough there is nothing to build, so the call does nothing instead of
            // reaching the base.
            if( Bough != null )
                base.ConstructSolidGeometry();
        }
        #endregion ConstructSolidGeometry()

        #region Property BeamDrawingType
        public override eBeamDrawingType BeamDrawingType
        {
            get
            {
                return eBeamDrawingType.eBeamRafter;
            }
        }
        #endregion Property BeamDrawingType
    }
}
