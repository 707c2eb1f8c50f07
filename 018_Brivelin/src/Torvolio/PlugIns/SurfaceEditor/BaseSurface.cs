using System;
using System.Collections ;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyCore ;
using Torvolio.CyCore.Collections ;
using Torvolio.CyMath ;
using Torvolio.CyMath.Geo3D ;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements ;
using Torvolio.CaltaRa.Elements.Surfaces ;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.SurfaceEditor 
{


	/// <summary>
	/// Represents a surface object, like a wall or floor.
	/// </summary>
	[Serializable]
	public class BaseSurface : BaseSurfaceArea
	{
		private bool isMoving;
		private bool notifyingDocumentIsMoving;

		/// <summary>
		/// Initializes a new instance of the Torvolio.PlugIns.SurfaceEditor.BaseSurface.
		/// </summary>
		public BaseSurface(SurfaceProperties props) 
		{
			// A default surface gets one contour with no referenced object and a unit square in
			// the XZ plane, one unit wide and one high.
			SurfaceContour contour = new SurfaceContour( Guid.Empty ) ;
			props.Contours.Add(contour) ;
			this.objectProps.Add(props);
			
			Poly3 poly = new Poly3();

			poly.Points.Add(new Vector3(0.0, 0.0, 0.0));
			poly.Points.Add(new Vector3(1.0, 0.0, 0.0));
			poly.Points.Add(new Vector3(1.0, 0.0, 1.0));
			poly.Points.Add(new Vector3(0.0, 0.0, 1.0));
			poly.Closed = true;

			this.Contours.Add(new Poly3Ex(poly));
		}
		
		public BaseSurface( CyCore.Document doc, Poly3ExList contours, SurfaceProperties props, System.Collections.Generic.List< Guid > parentGuids, Plane plane ) : base( doc, contours, new BasePropertiesCollList(){ props }, parentGuids, plane )
		{
			// Openings are updated before the size is read so the properties reflect the current
			// geometry.
			base.UpdateOpenings( true ) ;
			SurfaceProperties sp = Properties.GetTypedObject( typeof( SurfaceProperties ) ) as SurfaceProperties ;
			if( sp != null )
			{
				Poly3Ex p = new Poly3Ex( contours[ 0 ] ) ;
				Plane p1 =  new Plane( contours[ 0 ].Contours[ 0 ] ) ;
				// The plane is built from the first ring of the first contour, so that ring sets
				// the local frame for sizing.
				p.Transform( p1.CreateInverseMatrix() ) ; 
				BBox3 bbox = p.GetBBox() ;
				sp.Width = bbox.Width ;
				// Width is the outline's extent along the plane's X and height its extent along Y,
				// measured after moving the first contour into its own plane so tilt does not
				// inflate the box. A 3 by 2 panel standing at any angle yields Width 3, Height 2.
				sp.Height = bbox.Depth ;
				sp.Materials.CloneOrInstantiateVisuMaterials() ;
				sp.Material.UpdateVisuMaterials( this.visualizationMaterials ) ;
				
			}
		}
		
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs) 
		{
			// While a document-wide move is under way, all notifications are dropped, including
			// rotates and property changes.
			if (isMoving) return;
			
			base.OnBaseObjectNotification(eventArgs);
			// Without a Foil there is nothing to update from referenced objects.
			if(Foil == null) return;
			
			if(ReferencedGuids.Contains(eventArgs.Sender.ObjectGuid)) 
			{
				switch(eventArgs.Description) 
				{
					case BaseObjectEventDescription.Properties : 
					{
						// The Editable test can never hold inside the Properties case, so only an
						// opening as data triggers a reapply here.
						if( eventArgs.Data is BaseOpening ||  
							( ( eventArgs.Description == BaseObjectEventDescription.Editable ) &&  eventArgs.Data == null )  ) 
						{
							this.OnAppliedData( null ); 
						}
					break;					
					}
					case BaseObjectEventDescription.Move : 
					case BaseObjectEventDescription.Moved : // the translation a base object's Move reports
					{
						// The false argument passes on to Move; the data must be a Vector3 or the
						// cast throws.
						this.Move( ( Vector3 ) eventArgs.Data  , false ); 
						// When the document signals a group move, the first referenced move is
						// applied and further notifications are ignored until ObjectsMoved clears
						// the flag, so a surface is not shifted twice when it and its references
						// move together.
						if( notifyingDocumentIsMoving ) 
							isMoving = true ;
					break;
					}
					case BaseObjectEventDescription.Rotate : 
					{
						BaseObjectEventDataRotated data = eventArgs.Data as BaseObjectEventDataRotated ; 
						// Rotate events without rotation data are ignored rather than failing.
						if( data == null )
							break ; 
						this.Rotate( data.Center, data.Axis, data.Angle, false ); 
						break; 
					}
				}
			}
		}
		
		/// <summary>
		/// Copy Constructor. Creates a new instance of the object as a copy from the source.
		/// </summary>
		/// <param name="source">An instance of the class that is to be copied on the new instance.</param>
		public BaseSurface(BaseSurface source):base(source)
		{
		}
		
		#region serialization
		/// <summary>
		/// Serialization constructor. Obtains the object data from a SerializationInfo instance.
		/// </summary>
		public BaseSurface(SerializationInfo info, StreamingContext context):base(info, context)
		{
		}
		#endregion
		
		#region public properties
		
		/// <summary>
		/// Inserts all 3D representations for MVC viewers to view 3D representation of the object.
		/// </summary>
		/// <param name="viewMan">ViewMan3D object where to create and add the 3D representation to.</param>
		public override void Insert3DRep( ViewMan3D viewMan )
		{
			if( viewMan ==  null )
				return ;
			base.Insert3DRep( viewMan ) ;
		}
		
		/// <summary>
		/// Returns the name of an object type depending on the specified case.
		/// </summary>
		/// <param name="nameCase">Specifies the case that is to be used. May be singular, plural, or genetive.</param>
		/// <returns>The typename according to the specified case.</returns> 
		public override string GetTypeName(TypeNameCase nameCase)
		{
			if(nameCase == TypeNameCase.Plural)
			{
				return ResourceHelper.GetString("strBaseSurfacePlural") ;
			}
			else if(nameCase == TypeNameCase.Genitive)
			{
				return ResourceHelper.GetString("strBaseSurfaceGenitive") ;
			}
			else
			{
				return ResourceHelper.GetString("strBaseSurfaceSingular") ;
			}
		} 
		
		#endregion
		
		#region BaseObject methods 
		/// <summary>
		/// Clones this BaseSurface for Undo operations.
		/// </summary>
		/// <returns>An independent copy of this BaseSurface.</returns>
		public override object CloneUndo()
		{
			return new BaseSurface(this);
		}
		
		/// <summary>
		/// Clones this BaseSurface.
		/// </summary>
		/// <returns>An independent copy of this BaseSurface.</returns>
		public override object Clone()
		{
			BaseSurface bs = new BaseSurface( this ) ;
			// A clone is a separate object and needs its own identity; CloneUndo keeps the guid so
			// the undo copy replaces the same object.
			bs.objectGuid = Guid.NewGuid() ; 
			return bs ;
		}
		#endregion
		#region IBasePropertyWindowHandler Members

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if(args.PageDialog== null) return null;
			args.PageDialog.Text = ResourceHelper.GetString("strBaseSurfaceTitle") ;
			IList pages = AddDialogPages( args ) ;
			
			// Edits from the dialog apply to the object's properties and also adjust openings that
			// refer to it.
			args.PageDialog.DataEventHandling = PageEventHandlingType.EditBaseObjectProperty | PageEventHandlingType.ModifyReferencingOpenings ;
			return pages ;
		}
		#endregion
		#region internal properties
		#region public virtual properties
		
		/// <summary>
		/// Gets the object type specific properties.
		/// </summary>
		public override BaseSurfaceProperties Props
		{
			get
			{
				return objectProps.GetTypedObject( typeof( SurfaceProperties ) )  as SurfaceProperties ;
			}
		}

		/// <summary>
		/// Indicates whether fill properties shall be shown in section views.
		/// </summary>
		/// <returns>True if fill properties shall be shown in section views.</returns>
		public override bool ShowFillPropsInSectionView
		{
			get { return true; }
		}

		#endregion
		#endregion
		
		#region eventhandler document
		void objectDocument_ObjectsMoving(object document, EventArgs e)
		{
			notifyingDocumentIsMoving = true; 
		}
		void objectDocument_ObjectsMoved(object document, EventArgs e)
		{
			// Both flags are reset together so the next move starts with notifications enabled.
			notifyingDocumentIsMoving = false;
			isMoving					= false;	
		}
		
		public override Document Document
		{

			set
			{
				// Handlers are moved from the old document to the new one so move events from a
				// document this surface has left no longer reach it.
				if( value != objectDocument )
				{
					if( objectDocument != null )
					{
						objectDocument.MovingObjects	-= objectDocument_ObjectsMoving;
						objectDocument.ObjectsMoved		-= objectDocument_ObjectsMoved;
					}
					objectDocument						= value;
					if( objectDocument != null )
					{
						objectDocument.MovingObjects	+= objectDocument_ObjectsMoving;
						objectDocument.ObjectsMoved		+= objectDocument_ObjectsMoved;
					}
				}
			}



			get
			{
				return objectDocument;
			}
		}
		#endregion
	}
}
