/*
 * Defines a purlin beam that adds purlin-specific behaviour to the shared beam base. The value of
 * the "Purlin" attribute on the beam node decides which context-menu tasks appear, and each task
 * raises a change event on this object. Moves inside a roof crease are re-fitted to the crease
 * surface before the base transform runs. A transform that turns the beam's horizontal directions
 * marks the purlin as manually rotated. Clone gives the copy a fresh identity; CloneUndo does not.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CaltaRa;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CaltaRa.Elements.Roof;

using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CyGUI.Base;

namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable]
    public class BeamPurlin : BaseNcBeam, ICustomTaskProvider
    {
	    #region Constructor/Destructor

	    /// <summary>
	    /// Registers the given properties and prepares their visualization materials before the
	    /// geometry is built, because ConstructSolidGeometry at the end works from the bough and
	    /// those properties.
	    /// </summary>
	    public BeamPurlin( Document doc, BaseNcBeamProperties properties ) : 
		    base( doc )
	    {
            objectProps.Add( properties );
            properties.Materials.CloneOrInstantiateVisuMaterials();
            properties.Material.UpdateVisuMaterials(visualizationMaterials);
            Bough.Typ = 10008;
            ConstructSolidGeometry();
	    }

        /// <summary>
        /// Builds its own beam node in a new tree from the global matrix and axis length, using the
        /// property width and height; unlike the other constructor it builds no solid geometry.
        /// </summary>
        public BeamPurlin(Document doc, Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties) : 
            base( doc, properties, false )
        {
            NcTree tree = new NcTree();
            Bough = tree.Root.CreateBeamNode(true, properties.Name, globalMatrix, eAxisPosture.ePosOben, axisLen, properties.Width, properties.Height, 1);
            Bough.Typ = 10008;
        }

	    public BeamPurlin(BeamPurlin src) : base((BaseNcBeam)src)
	    {
	    }

        public BeamPurlin( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
            : base( info, context )
        {
        }

        public override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
        {
            base.GetObjectData( info, context );
        }          

        /// <summary>
        /// A new objectGuid makes the clone a separate object; CloneUndo below leaves the guid as
        /// the copy constructor sets it, so undo snapshots stay tied to the same object.
        /// </summary>
        public override object Clone()
        {
            return new BeamPurlin( this ) { objectGuid = Guid.NewGuid() };
        }

        public override object CloneUndo()
        {
            return new BeamPurlin( this );
        }
		#endregion Constructor/Destructor
	
	    #region AddCustomTasks()
        /// <summary>
        /// Fuegt je nach Pfettentyp Menueeintraege hinzu.
        /// </summary>
	    public bool AddCustomTasks( CustomTaskList customTasks )
        {
            base.AddCustomTasks( customTasks );

            if( customTasks == null )
                throw new BaseArgumentNullException( "customTasks" );

            // With no "Purlin" attribute, or a value not listed below, no purlin entries are
            // added; "TypInfPurlin" is matched on purpose and also adds none. The method returns
            // true in every case that does not throw.
            NcAttribute att = Bough.Attributes.Find("Purlin");
            if (att != null)
            {
                switch (att.mVal)
                {
                    case "TypInfPurlin":
                        break;
                    case "TypRidgePurlin":
                        // The ridge entry and the first centre entry use different handlers and
                        // texts, but both fire eChangeSuppHeight.
                        customTasks.Add( new CustomTask( ResourceHelper.GetString("mnuChangeRidgePurlinSuppHeight"), new EventHandler( this.ExecMeChangeSuppHeight ), System.Windows.Forms.Shortcut.None ) );
                        break;
                    case "TypPurlin":
                        customTasks.Add( new CustomTask( ResourceHelper.GetString("mnuChangeCentrePurlinSuppHeight"), new EventHandler( this.ExecMeChangeCentreSuppHeight ), System.Windows.Forms.Shortcut.None ) );
                        customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuChangeCentrePurlinGroundDis"), new EventHandler(this.ExecMeChangeGroundDis), System.Windows.Forms.Shortcut.None));
                        break;
                }
            }
            return true;
        }
        #endregion AddCustomTasks()

        #region ExecMeChangeSuppHeight()
        /// <summary>
        /// Without a document the request is dropped silently and no event is fired; the two
        /// handlers below do the same.
        /// </summary>
        private void ExecMeChangeSuppHeight( object sender, EventArgs e )
        {
            if( Document == null )
                return;

            AECEvents.FireOnSelectChangeBaseObject( this, new AECEventArgs( eCustomTask.eChangeSuppHeight ) );
        }
        #endregion ExecMeChangeSuppHeight()

        #region ExecMeChangeCentreSuppHeight()
        private void ExecMeChangeCentreSuppHeight( object sender, EventArgs e )
        {
            if( Document == null )
                return;

            AECEvents.FireOnSelectChangeBaseObject( this, new AECEventArgs( eCustomTask.eChangeSuppHeight ) );
        }
        #endregion ExecMeChangeCentreSuppHeight()

        #region ExecMeChangeGroundDis()
        private void ExecMeChangeGroundDis(object sender, EventArgs e)
        {
            if (Document == null)
                return;

            AECEvents.FireOnSelectChangeBaseObject(this, new AECEventArgs(eCustomTask.eChangeGroundDis));
        }
        #endregion ExecMeChangeGroundDis()

        #region GetTypeName()
        public override string GetTypeName( Torvolio.CyGUI.Base.TypeNameCase nameCase )
        {
            switch( nameCase )
            {
                case TypeNameCase.eOne:
                    return ResourceHelper.GetString("strBeamPurlin");
                case TypeNameCase.ePlural:
                    return ResourceHelper.GetString("strBeamPurlins");
                default:
                    return ResourceHelper.GetString("strBeamPurlin");
            }
        }
        #endregion GetTypeName()

        #region Transform()
        public override void Transform( Matrix4 matrix, bool createUndoEntry )
        {
            // Only purlins nested in a roof crease are adjusted; anywhere else the requested
            // matrix is passed through unchanged.
            BaseRoofCrease dc = this.FindParent( typeof( BaseRoofCrease ) ) as BaseRoofCrease;
            if( dc != null )
            {
                // Kontrolle auf Neigungsaenderung, wenn Translation austgefuehrt wird.
                
                Matrix34 me = (Bough.Matrix.Clone() as Matrix34);
                Matrix34 result = Bough.Matrix * matrix.GetMatrix34();
                
                me.MultPointX( 1.0 );
                // ptB is one unit along the moved beam axis, so wsPtA and wsPtB below are the
                // crease surface points straight above or below the new origin and that axis
                // point.
                Vector3 ptB = result.MultPointX( 1.0 );

                // ws is the vertical offset from the current origin to the crease surface, and it
                // is subtracted from both surface points so the new matrix keeps the same offset.
                Vector3 ws = dc.CreaseProperties.Data.GetIntersectionPoint( me.Origin, me.Origin + new Vector3( 0.0, 0.0, 1.0 ) ) - me.Origin;
                Vector3 wsPtA = dc.CreaseProperties.Data.GetIntersectionPoint( result.Origin, result.Origin + new Vector3( 0.0, 0.0, 1.0 ) );
                Vector3 wsPtB = dc.CreaseProperties.Data.GetIntersectionPoint( ptB, ptB + new Vector3( 0.0, 0.0, 1.0 ) );
                // The matrix is only rebuilt when the surface height differs by more than 1e-5
                // between the two points; a move along a level stretch of the crease keeps the
                // requested matrix.
                if( Util.Abs( wsPtB.z - wsPtA.z ) > 0.00001 )
                {
                    Vector3 way = (wsPtA - ws);
                    Vector3 way2 = wsPtB - ws;
                    // Transformations-Matrix um Neigungshoehendifferenz erweitern.
                    var trans = Matrix34.FromTwoPoints( way, way2 );
                    // The new world matrix is made relative to the current one by multiplying with
                    // the inverse of me, so the base Transform receives a delta and not an
                    // absolute placement.
                    result = Matrix34.Invert( me ) * trans;
                    matrix = new Matrix4( result );
                }
            }

            base.Transform( matrix, createUndoEntry );
            
            try
            {
                // A pure translation leaves (1,1,0) unchanged and sets no flag; a 90° turn about z
                // gives (-1,1,0), which fails the 1e-8 comparison and marks the purlin as
                // geometrically and rotatedly manual. Any exception from this check is discarded
                // after the base transform has already been applied.
                Vector3 vRotKontrolle = new Vector3( 1.0, 1.0, 0.0 );
                vRotKontrolle.TransformDirection( matrix );
                if ((Util.NearEqual(vRotKontrolle.x, 1.0, 0.00000001) == false || Util.NearEqual(vRotKontrolle.y, 1.0, 0.00000001) == false || Util.NearEqual(vRotKontrolle.z, 0.0, 0.00000001) == false))
                {
                    // Pfette wurde gedreht.
                    NcBeamProperties.SetManuelFlag( ComponentManuelFlags.geometrical | ComponentManuelFlags.rotated );
                }
            }
            catch {}
        }	
        #endregion Transform()

        #region IsMutableBy()
        /// <summary>
        /// Accepts delete, property assignment, move, scale, mirror and rotate; every other
        /// modification is refused.
        /// </summary>
        public override bool IsMutableBy( Modifications modification )
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Delete))
                return true;

            if (FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties))    // S
                return true;

            // A move is accepted as well, unlike the rafter, so it can reach Transform.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
                return true;

            if (FlagSet.AnyFlagsSet(modification, Modifications.Scale | 
                                         Modifications.Mirror | 
                                         Modifications.Rotate))    // M|D|R
                return true;

            return false;
        }    
        #endregion IsMutableBy()
        
        #region Property BeamDrawingType
        public override eBeamDrawingType BeamDrawingType
        {
            get
            {
                return eBeamDrawingType.eBeamPurlin;
            }
        }
        #endregion Property BeamDrawingType
    }
}
