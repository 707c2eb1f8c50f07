using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Materials;


using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Drawing=System.Drawing;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;



namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// This class is a base class for elements that can hold a row or an array of elements.
	/// </summary>
	[Serializable, ClassVersion(1)]
	public abstract class BaseGridArrayElement : AECElement
	{
		// the help array holds the grid elements. It is a simplified grid containing only
		// straight fields (horizontal and vertical).
		private GridOrientation	startFieldType;
		private GridPosition	start;

		private Profile2			profileH,
									profileV;

		protected GridArrayBase	fieldArray;
		private IMaterial		arrayMaterial;
		private ISceneNode		arrayMarker;

		// this is used to disable modifications of the underlying row when the user deletes this object
		private bool			deleted;

		/// <summary>
		/// the version of this class.
		/// </summary>
		private const int	classVersion = 1;

		#region constructors/destructor

		public abstract override object CloneUndo( );

		public abstract override object Clone( );

		protected BaseGridArrayElement( Document doc, BasePropertiesCollList props, GridOrientation fieldType, GridArrayBase fieldArray )
			: base( doc )
		{
			this.startFieldType = fieldType;
			this.fieldArray = fieldArray;

			//	基類のオブジェクトプロパティの初期化
			foreach ( BaseProperties o in props )
			{
				if ( o != null )
				{
					// Properties are cloned so this element never shares property objects with the
					// given list; null entries are skipped.
					objectProps.Add( (BaseProperties)o.Clone() );
				}
			}
		}

		private void BaseGridArrayElement_DocumentWritten( DocumentEventArgs e )
		{
			if ( e.Document == this.Document )
			{
				// After the owning document is written, all visualization materials are cleared;
				// writes of other documents are ignored.
				while ( visualizationMaterials.Count > 0 )
				{
					visualizationMaterials.RemoveAt( visualizationMaterials.Count - 1 );
				}
			}
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">the source object to copy</param>
		public BaseGridArrayElement( BaseGridArrayElement source ) : base( source )
		{
			source.CopyValues( this );
			// Copies and deserialized instances subscribe to DocumentWritten; the field-array
			// constructor does not.
			Application.DocManager.DocumentWritten += new DocumentEventHandler( BaseGridArrayElement_DocumentWritten );
		}

		/// <summary>
		/// Initializes a new instance of the BaseGridArrayElement class.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">serialization context</param>
		public BaseGridArrayElement( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
			// A failed read of the field array is ignored and leaves the array as it was; a read
			// array gets this element as parent.
			try
			{
				fieldArray = (GridArrayBase)info.GetValue( "fieldArray", typeof( GridArrayBase ) );
				if ( fieldArray != null )
				{
					fieldArray.Parent = this;
				}
			}
			catch
			{
			}

			Application.DocManager.DocumentWritten += new DocumentEventHandler( BaseGridArrayElement_DocumentWritten );
		}

		#endregion

		/// <summary>
		/// The start coordinate of the base line of this array or row.
		/// </summary>
		public GridPosition Position
		{
			get => start;
			set => start = value;
		}

		public virtual BaseGridArrayElementProperties Props
		{
			get
			{
				BaseGridArrayElementProperties props = null;

				foreach ( BaseProperties p in objectProps )
				{
					// Returns the first properties entry of the grid array type, or null if there
					// is none.
					props = p as BaseGridArrayElementProperties;
					if ( props != null )
					{
						break;
					}
				}

				return props;
			}
		}

		/// <summary>
		/// Copies all values from this element to the specified destination element.
		/// </summary>
		/// <param name="destination">the destination element</param>
		public void CopyValuesTo( BaseGridArrayElement destination )
		{
			if ( destination == null )
			{
				throw new BaseArgumentNullException( nameof( destination ) );
			}

			if ( destination == this )
			{
				return;
			}

			CopyValues( destination );
		}

		private void CopyValues( BaseGridArrayElement destination )
		{
			destination.startFieldType = startFieldType;
			destination.Position = Position;

			// A destination without an array gets its own clone so the two elements never share
			// one; an existing array is overwritten in place.
			if ( destination.fieldArray == null )
			{
				destination.fieldArray = fieldArray.Clone() as GridArrayBase;
			}
			else
			{
				destination.fieldArray.CopyValuesFrom( fieldArray );
			}
		}

		/// <summary>
		/// Copies all values from the specified source to this element object.
		/// </summary>
		/// <param name="source">the source element</param>
		public void CopyValuesFrom( BaseGridArrayElement source )
		{
			if ( source == null )
			{
				throw new BaseArgumentNullException( nameof( source ) );
			}

			if ( source == this )
			{
				return;
			}

			// Delegates to the source so both copy directions share one path and the same null and
			// self checks; copying onto itself is a no-op.
			source.CopyValuesTo( this );
		}

		#region geometry methods

		public override void ConstructSolidGeometry()
		{
			ClearSolidGeometry();
			if( ! Props.DrawHelpElement ) return;

			Solid solid = new Solid();
			// Sweeping the outline by 0.001 along Z gives the helper outline a thin slab instead
			// of a flat face.
			Vector3  vv = new Vector3( 0, 0, 0.001 );

			solid.Sweep( CreateRowOnSlabSweep(), vv, 0, 0, 0 );
			solids.Add( solid );
			// The transformation of the array's parent is applied after the solid is added to the
			// list.
			solid.Transform( fieldArray.Parent.Transformation.Matrix );
		}

		public override void Insert2DRep( ViewMan2D viewMan )
		{
			VisibilitySubType vst = viewMan.ViewVisibilities.ExcludedSubTypes.Find( types => types.BaseObjectType == this.GetType() );

			if ( visualizationObject == null )
			{
				return;
			}

			if ( Parent == null )
			{
				return;
			}

			CreateRowOnSlabSweep().Transform( this.Transformation.Matrix );
			Matrix4 trans = viewMan.Transform.Inverse();

			if ( arrayMarker != null )
			{
				if (Parent.IsSelected || IsSelected) 
				{
					if ( vst == null || !vst.Flags[ 0 ] )
					{
						// Flag 0 of the excluded subtype hides the marker, flag 1 hides the
						// fields; a missing entry hides nothing.
						V2DMeshObject obj = new V2DMeshObject( arrayMarker, arrayMarker.GetWorldPosition(), trans, new LineProperties(), V2DObjectBehaviorFlags.ComputeClosestPoint | V2DObjectBehaviorFlags.Dynamic | V2DObjectBehaviorFlags.Exportable, viewMan.RepresentationFlags );

						viewMan.InsertV2DObject( this, obj );
					}
				}
			}

			if ( vst == null || !vst.Flags[ 1 ] )
			{
				for ( int i = 0; i < visualizationObject.ChildCount; i++ )
				{
					// The marker is skipped here because it is inserted separately above, and only
					// while this element or its parent is selected.
					if ( visualizationObject.GetChild( i ) != arrayMarker )
					{
						// Every child is placed at the world position of child 0, not at its own
						// position.
						viewMan.InsertV2DObject( this, new V2DMeshObject( visualizationObject.GetChild( i ), visualizationObject.GetChild( 0 ).GetWorldPosition(), trans, new LineProperties(), V2DObjectBehaviorFlags.ComputeClosestPoint | V2DObjectBehaviorFlags.Dynamic | V2DObjectBehaviorFlags.Exportable, viewMan.RepresentationFlags ) );
					}
				}
			}
		}

		public override void Insert3DRep( ViewMan3D viewMan )
		{
			VisibilitySubType vst = viewMan.ViewVisibilities.ExcludedSubTypes.Find( types => types.BaseObjectType == GetType() );

			if ( Parent != null && visualizationObject != null )
			{
				// The marker is attached only while this element or its parent is selected and
				// flag 0 is clear; in every other case it is detached from the scene node.
				if ( vst == null || !vst.Flags[ 0 ] || !Parent.IsSelected && !IsSelected )
				{
					if ( arrayMarker != null )
					{
						if ( Parent.IsSelected || IsSelected )
						{
							if ( vst == null || !vst.Flags[ 0 ] )
							{
								if ( visualizationObject.FindChild( arrayMarker ) < 0 )
								{
									visualizationObject.AddChild( arrayMarker );
								}
							}
							else
							{
								visualizationObject.RemoveChild( arrayMarker );
							}
						}
						else
						{
							visualizationObject.RemoveChild( arrayMarker );
						}
					}
				}
				else
				{
					if ( arrayMarker != null )
					{
						visualizationObject.RemoveChild( arrayMarker );
					}
				}

				// Visibility is set on every child, the marker included, and only when an excluded
				// subtype entry exists and more than one child is present.
				if ( vst != null && visualizationObject.ChildCount > 1 )
				{
					for ( int i = 0; i < visualizationObject.ChildCount; i++ )
					{
						visualizationObject.GetChild( i ).Visible = !vst.Flags[ 1 ];
					}
				}
			}

			base.Insert3DRep( viewMan );
		}

		#endregion

		#region methods

		/// <summary>
		/// Called when a new story is inserted into the tree so the 
		/// element can update itself.
		/// </summary>
		/// <param name="story">the new story</param>
		/// <param name="offset">the offset of the new story</param>
		public override void OnNewStoryInserted(BStory story, double offset)
		{
			ConstructSolidGeometry();
			CreateVisualizationObject();

			base.OnNewStoryInserted( story, offset );
		}



		#region rebuild

		public void Rebuild()
		{
			try
			{
				// Set for the whole rebuild and cleared in finally, even when an exception is
				// logged.
				updatingObject = true;

				// Rebuilds only elements still registered in the document under their guid.
				if (objectDocument != null && objectDocument.FindBaseObjectByGuid(objectGuid) != null)
				{
					Document.DisableAllViewMans( ViewManUpdateFlags );
					objectDocument.ViewManRemove( this, false );

					ConstructSolidGeometry();
					CreateVisualizationObject();

					if ( objectDocument != null )
					{
						if ( Foil != null )
						{
							if ( IsTreeElement || IsPartOfTree )
							{
								AECElement root = GetRoot() as AECElement;

								// The tree root updates the whole tree; any other tree member
								// updates only its own bough.
								if ( this == root )
								{
									object updateData = GetUpdateData( TreeMutationReason.Changed );

									UpdateTree( Document.UndoMode.DoesNotProduceUndo, updateData, false, true, false );
								}
								else
								{
									UpdateBough( this, Document.UndoMode.DoesNotProduceUndo );
								}
							}
						}

						UpdateModified( new BaseObjectEventArgs( this, BaseObjectEventDescription.ObjectUpdated, null ) );
						FireBaseObjectModifiedEvent( BaseObjectEventDescription.ObjectUpdated );
						UpdateModified( new BaseObjectEventArgs( this, BaseObjectEventDescription.ObjectUpdated, null ) );
						FireBaseObjectModifiedEvent( BaseObjectEventDescription.ModificationCompleted );

						if ( !AECManager.ClippingEnabled() )
						{
							AECManager.EnableClipping();
						}

						if ( DataApplied ) // Refresh only if the data has been applied and not only changed in preview.
						{
							AECManager.ChangeElement( this, false );
						}
					}
				}
			}
			catch( Exception exc )
			{
				Logging.Log( this, exc );
			}
			finally
			{
				updatingObject = false;
			}
		}

		#endregion

		/// <summary>
		/// Adds a material to this element object.
		/// </summary>
		/// <param name="material">the material</param>
		/// <param name="index">the index where to insert the material - this will NOT affect the visual 3d material of this element</param>
		/// <param name="onlyVisuMaterial">flag, to set New visumaterial</param>
		public virtual void AddMaterial(IAECMaterial material, int index, bool onlyVisuMaterial = false )
		{
			// An index past the end is clamped so the material is appended instead of throwing.
			if ( index > visualizationMaterials.Count )
			{
				index = visualizationMaterials.Count;
			}

			visualizationMaterials.Insert( index, material.VisuMaterial );
		}

		/// <summary>
		/// Sets materials for visualization purposes.
		/// </summary>
		/// <param name="materials">the materials</param>
		public virtual void SetMaterials( AECMaterialList materials )
		{
			// remove old materials
			while( VisualizationMaterials.Count > 2 )
			{
				visualizationMaterials.RemoveAt( visualizationMaterials.Count - 1 );
			}
		}

		public virtual void ChangeVisuMaterial( IMaterial newMaterial, int index )
		{
			// Material slots start at position 2, so index 0 maps to slot 2; nothing changes if
			// that slot does not exist yet.
			if ( visualizationMaterials.Count < index + 2 )
			{
				return;
			}

			if ( visualizationMaterials.Count > index + 2 )
			{
				visualizationMaterials.RemoveAt( index + 2 );
			}

			visualizationMaterials.Insert( index + 2, newMaterial );
		}

		#endregion

		/// <summary>
		/// Create the helper outline of the row element
		/// </summary>
		/// <returns>the outline</returns>
		private Poly3 CreateRowOnSlabSweep()
		{
			// Without a first border line the outline is an empty polygon; the second border line
			// is assumed present whenever the first is.
			if ( fieldArray.BorderLines[ 0 ] == null )
			{
				return new Poly3();
			}

			Poly2 poly2 = new Poly2();

			// The points go p1 and p2 of line 0, then p2 and p1 of line 1, so the four corners run
			// around the outline without crossing.
			poly2.Points.Add( new Vector2( fieldArray.BorderLines[ 0 ].p1 ) );
			poly2.Points.Add( new Vector2( fieldArray.BorderLines[ 0 ].p2 ) );
			poly2.Points.Add( new Vector2( fieldArray.BorderLines[ 1 ].p2 ) );
			poly2.Points.Add( new Vector2( fieldArray.BorderLines[ 1 ].p1 ) );

			// Shrinks the outline by 0.01 on each side so it sits just inside the border lines.
			poly2.Inflate( -0.01 );

			return new Poly3( poly2 );
		}

		/// <summary>
		/// Creates a basic visual material. Visual attributes of the created 
		/// materials will be assigned later.
		/// </summary>
		private void CreateArrayMaterial()
		{
			arrayMaterial = SceneManager.CreateBaseMaterial();

			arrayMaterial.DiffuseIntensity = 0.8;
			arrayMaterial.BaseColor = new Color4(Drawing.Color.White);
		}

		#region properties

		/// <summary>
		/// Overridden by subclasses to update subtype-specific fields
		/// </summary>
		public virtual void UpdateFields()
		{
		}

		#region dyn actions

		public override bool IsSelected
		{
			get
			{
				return objectSelected;
			}

			set
			{
				objectSelected = value;

				// After Delete the selection flag is still stored, but the fields and the parent
				// row are no longer touched.
				if ( deleted )
				{
					return;
				}

				BaseGridElement parent = Parent as BaseGridElement;
				foreach (GridField f in fieldArray.GridFields)
				{
					if ( f.VisuObject != null )
					{
						f.VisuObject.Selected = value;
					}
				}

				// was the row marked too? if so -> unmark row
				if ( parent != null && !value )
				{
					parent.ChangeRowVisibility( false );
				}
			}
		}

		public override void Delete( bool createUndoEntry )
		{
			// Set before the base delete so selection changes raised during deletion leave the
			// underlying row untouched.
			deleted = true;

			base.Delete( createUndoEntry );
		}

		protected override void Dispose( bool disposing )
		{
			Application.DocManager.DocumentWritten -= new DocumentEventHandler( BaseGridArrayElement_DocumentWritten );
			base.Dispose( disposing );
		}

		public override bool IsMutableBy( Modifications modification )
		{
			return false;
		}

		protected override void OnAppliedData( AppliedDataEventArgs eventArgs )
		{
			foreach ( GridField f in fieldArray.GridFields )
			{
				// Removed fields keep their state; all other fields become absent or present from
				// NoElements, and every field, removed ones included, gets the material id.
				if ( f.State != FieldState.Removed )
				{
					if ( Props.NoElements )
					{
						f.State = FieldState.Absent;
					}
					else
					{
						f.State = FieldState.Present;
					}
				}

				f.MaterialId = Props.MaterialId;
			}

			base.OnAppliedData( eventArgs );
		}

		#endregion

		#region serialization

		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			base.GetObjectData( info, context );

			info.AddValue( "fieldArray", fieldArray );
		}

		#endregion

		#region geometry methods

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
		}

		#endregion

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();

			BaseGridArrayElementProperties p = Props;

			// The loader is looked up by the profile extension; the file name itself is never
			// opened.
			ProfileLoader loader = IOManager.IOCategories[ AECCategoryType.Profiles ].IORegister.FindLoaderByExtension( "test.profile" ) as ProfileLoader;

			if ( loader != null )
			{
				// A profile is loaded only when its path is set and the file exists; otherwise the
				// current profile stays as it is.
				if ( !string.IsNullOrEmpty( p.ProfileFileH ) && System.IO.File.Exists( p.ProfileFileH ) )
				{
					profileH = loader.Load( p.ProfileFileH ) as Profile2;
				}

				if ( !string.IsNullOrEmpty( p.ProfileFileV ) && System.IO.File.Exists( p.ProfileFileV ) )
				{
					profileV = loader.Load( p.ProfileFileV ) as Profile2;
				}
			}

			// to update the visualization object in the case the serialization is used by Drag&Drop
			Rebuild();
		}

		#endregion

		#region properties

		public Profile2 ProfileH
		{
			get => profileH;
			set => profileH = value;
		}

		public Profile2 ProfileV
		{
			get => profileV;
			set => profileV = value;
		}

		public bool MarkerVisible
		{
			// Reports whether the marker is currently attached as a child of the visualization
			// object.
			get => visualizationObject != null && visualizationObject.FindChild( arrayMarker ) > -1 ? true : false;
			set
			{
				if ( visualizationObject == null )
				{
					return;
				}

				if ( value && arrayMarker != null )
				{
					if ( visualizationObject.FindChild( arrayMarker ) < 0 )
					{
						visualizationObject.AddChild( arrayMarker );
					}
				}
				else if ( ! value && arrayMarker != null )
				{
					visualizationObject.RemoveChild( arrayMarker );
				}
			}
		}

		public override ISceneNode CreateVisualizationObject()
		{
			base.CreateVisualizationObject();

			// The first child of the visualization object is taken as the selection marker; a node
			// without children (the node of a single solid) is the element's node, without a marker.
			if( visualizationObject.ChildCount == 0 ) return visualizationObject;
			arrayMarker = visualizationObject.GetChild( 0 );
			return visualizationObject;
		}

		#endregion
	}
}
