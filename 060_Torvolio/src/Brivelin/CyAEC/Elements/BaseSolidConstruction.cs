/*
 * Keeps a building element whose shape comes from a CSG solid tree held in a
 * SolidConstructionProperties entry of objectProps. The constructors fill that entry in one of two
 * ways: by picking matching properties from a list, or by cloning another element's properties and
 * applying a tree operation (merge, separate, isolate, split). ConstructSolidGeometry turns the
 * tree into a solid in the shared solids list, and GetVisualizationObject wraps its mesh in a
 * selectable scene group. Move, Rotate, Transform and Reshape change the tree's root node as well
 * as the element. DoMutation cuts the built solids with mutator objects. Volume, area, snapping
 * and 2D views all read the built solids, which are rebuilt on demand.
 */
using System;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Logging;
using Brivelin.CyCore;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyCore.Quantities;
using Brivelin.CyCore.Collections;
using Brivelin.CyAEC.Elements.SolidConstruction;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;
using Brivelin.CyVisu.Public;
using Brivelin.CySolid;
using Brivelin.CySolid.Csg;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Serialization;

namespace Brivelin.CyAEC.Elements
{
	/// <summary>
	/// The tree lives in objectProps and is found by type through SolidProps. InternalSolidProps
	/// also requires a tree and a root, and most editing members do nothing when it returns null.
	/// </summary>
	[Serializable()]
	[ClassVersion(105)]
	public class BaseSolidConstruction : AECElement, ICustomTaskProvider,
		IReshapeable, IVolumeProvider, IAreaProvider, ISnapable
	{
		/// <summary>
		/// GetObjectData writes this into ObjectVersion. The deserialization constructor reads
		/// isMirrored only when the stored version is 100 or higher.
		/// </summary>
		private const int classVersion = 105;
		
		/// <summary>
		/// Each Mirror call toggles this flag. While it is set, ConstructSolidGeometry reverts the
		/// built solid and GetVisualizationObject reverts the mesh faces.
		/// </summary>
		bool								isMirrored;

		public BaseSolidConstruction( Document doc, IList propsList, bool previewObject )
			: base( doc ) {
		   
			// workaround for contructing derived objects
			Type baseType = typeof( BaseSolidConstruction );
			// Only BaseProperties whose BaseObjectType is exactly BaseSolidConstruction are taken;
			// entries for derived types are skipped.
			foreach( object item in propsList ) {
				BaseProperties baseProps = item as BaseProperties;
				if( baseProps != null && baseProps.BaseObjectType == baseType ) {
					// A preview object shares the list's instances. A real object gets clones, so
					// its later edits do not reach the list.
					objectProps.Add( ( previewObject ) ? baseProps :
						(BaseProperties)baseProps.Clone() );
				}
			}
			
			// SolidProps is null when the list held no SolidConstructionProperties, and material
			// setup is then skipped.
			SolidConstructionProperties props = this.SolidProps;
			if( props != null ) {
				// Preview materials are instantiated afresh with true; a real object clones or
				// instantiates them. Both paths then fill visualizationMaterials.
				if( previewObject ) {
					props.Materials.InstantiateVisuMaterials( true );
				} else {
					props.Materials.CloneOrInstantiateVisuMaterials();
				}
				props.Materials.UpdateVisuMaterials( visualizationMaterials );
			}
		}

		// for application purpose
		public BaseSolidConstruction( Document doc, BaseSolidConstruction subject,
			List< BaseSolidConstruction > operands, BooleanOperation booleanOperation )
			: base( doc ) {
			// The subject's properties are cloned, so merging the operands into the tree changes
			// only the new element and leaves the subject untouched.
			SolidConstructionProperties clonedProps =
				(SolidConstructionProperties)subject.SolidProps.Clone();
			objectProps.Add( clonedProps );

			clonedProps.MergeTrees( operands, booleanOperation );

			// This clone-or-instantiate, reset-indices, update sequence follows every tree
			// operation. ResetVisuMaterialIndices runs before UpdateVisuMaterials, which is the
			// same order used in OnAppliedData and CreateVisuMaterials.
			clonedProps.Materials.CloneOrInstantiateVisuMaterials();
			clonedProps.Materials.ResetVisuMaterialIndices();
			clonedProps.Materials.UpdateVisuMaterials( visualizationMaterials );

		}

		// apply separate leaf
		public BaseSolidConstruction( Document doc, BaseSolidConstruction subject,
			int leafIndex )
			: base( doc ) {
			SolidConstructionProperties clonedProps =
				(SolidConstructionProperties)subject.SolidProps.Clone();
			objectProps.Add( clonedProps );

			// SeparateLeaf reports failure by returning false. The exception aborts construction,
			// so the caller gets no element.
			bool done = clonedProps.SeparateLeaf( leafIndex );
			if( !done ) {
				throw new BaseInvalidOperationException( "Tree separation failed." );
			}
			
			clonedProps.Materials.CloneOrInstantiateVisuMaterials();
			clonedProps.Materials.ResetVisuMaterialIndices();
			clonedProps.Materials.UpdateVisuMaterials( visualizationMaterials );

		}

		// apply isolate leaf
		public BaseSolidConstruction( Document doc, BaseSolidConstruction subject,
			CsgTreeNode leafNode )
			: base( doc ) {
			SolidConstructionProperties clonedProps =
				(SolidConstructionProperties)subject.SolidProps.Clone();
			objectProps.Add( clonedProps );

			// IsolateLeaf fails in the same way as SeparateLeaf and turns into the same kind of
			// exception.
			bool done = clonedProps.IsolateLeaf( leafNode );
			if( !done ) {
				throw new BaseInvalidOperationException( "Tree isolation failed." );
			}
			
			clonedProps.Materials.CloneOrInstantiateVisuMaterials();
			clonedProps.Materials.ResetVisuMaterialIndices();
			clonedProps.Materials.UpdateVisuMaterials( visualizationMaterials );

		}

		// apply split operation
		public BaseSolidConstruction( Document doc, BaseSolidConstruction subject,
			Plane splitPlane )
			: base( doc ) {
			SolidConstructionProperties srcProps = subject.SolidProps;
			SolidConstructionProperties clonedProps = (SolidConstructionProperties)srcProps.Clone();
			objectProps.Add( clonedProps );

			// SplitRoot cuts the cloned root with the plane. A false result aborts construction
			// before any material setup runs.
			bool done = clonedProps.SplitRoot( splitPlane );

			if( !done ) {
				throw new BaseInvalidOperationException( "Split operation failed." );
			}
			
			clonedProps.Materials.CloneOrInstantiateVisuMaterials();
			clonedProps.Materials.ResetVisuMaterialIndices();
			clonedProps.Materials.UpdateVisuMaterials( visualizationMaterials );
		}

		/// <summary>
		/// Clone and CloneUndo use this constructor. Only isMirrored is copied here; everything
		/// else comes from the base copy constructor.
		/// </summary>
		public BaseSolidConstruction( BaseSolidConstruction source )
			: base( source ) {
			isMirrored = source.isMirrored;
		}

		protected BaseSolidConstruction( SerializationInfo info,
			StreamingContext context )
			: base( info, context ) {
			
			// Streams older than version 100 leave isMirrored false. A failed read is swallowed
			// and also leaves it false.
			try {
				if( ObjectVersion >= 100 ) {
					isMirrored = info.GetBoolean( "isMirrored" );
				}
			} catch {}
		}

		/// <summary>
		/// Finds the properties by type in objectProps and returns null when no such entry exists.
		/// </summary>
		[AssignableProperty( typeof( ResourceHelper ), "strCommonProps" )]
		public SolidConstructionProperties SolidProps {
			get {
				return objectProps.GetTypedObject(
					typeof( SolidConstructionProperties ) ) as SolidConstructionProperties;
			}
		}

		/// <summary>
		/// Returns null unless the properties, their tree and the tree's root all exist, so callers
		/// can use SolidTree.Root without further checks.
		/// </summary>
		SolidConstructionProperties InternalSolidProps {
			get {
				SolidConstructionProperties props = SolidProps;
				if( props == null || props.SolidTree == null ||
					props.SolidTree.Root == null ) {
					return null;
				}
				return props;
			}
		}

		protected override void OnAppliedData( AppliedDataEventArgs eventArgs ) {
			
			base.OnAppliedData( eventArgs );
			
			SolidConstructionProperties myProps = SolidProps;
			if( myProps == null ) {
				return;
			}
			
			// When the root is a single leaf, its transformation is copied into the element
			// matrix. Composite trees keep the element matrix unchanged.
			if( myProps.SolidTree.Root.IsLeaf ) {
				transformation.Matrix.CopyValuesFrom(
					myProps.SolidTree.Root.Transformation );
			}

			// With no dialog event the element is fully rebuilt. This does the same work as the
			// Creation case: the material list is rebuilt, geometry is reconstructed, the scene
			// object is recreated, and the selected node's box is redrawn.
			if( eventArgs == null || eventArgs.EventArgs == null ) {
				
				visualizationMaterials.Clear();
				myProps.Materials.ResetVisuMaterialIndices();
				myProps.Materials.UpdateVisuMaterials( visualizationMaterials );
				
				ConstructSolidGeometry();
				visualizationObject = GetVisualizationObject();
				if( myProps.SelectedNode != null ) {
					InsertSelectedTreeNode( myProps.SelectedNode );
				}
				return;
			}

			switch( eventArgs.EventArgs.Reason ) {

			// Value edits, style application and the default reason only refresh the existing
			// scene object; they do not rebuild the geometry.
			case DialogChangeReason.ValueModification:
			case DialogChangeReason.ApplyStyle:
			case DialogChangeReason.Default:
				UpdateVisualizationObject();
				break;

			case DialogChangeReason.Creation:
				visualizationMaterials.Clear();
				myProps.Materials.ResetVisuMaterialIndices();
				myProps.Materials.UpdateVisuMaterials( visualizationMaterials );
				
				ConstructSolidGeometry();
				visualizationObject = GetVisualizationObject();
				if( myProps.SelectedNode != null ) {
					InsertSelectedTreeNode( myProps.SelectedNode );
				}
				break;
			
			// RuntimeParameter carries the tree node picked in the dialog. The old box lines are
			// cleared and then drawn around the new node. Data that is not a CsgTreeNode clears
			// the selection and leaves no box.
			case DialogChangeReason.RuntimeParameter:
				myProps.SelectedNode = eventArgs.EventArgs.Data as CsgTreeNode;
				if( visualizationObject == null ) {
					visualizationObject = GetVisualizationObject();
				}
				if( visualizationObject != null ) {
					visualizationObject.Lines3D.Clear();
				}
				if( myProps.SelectedNode != null ) {
					InsertSelectedTreeNode( myProps.SelectedNode );
				}
				break;
			}
			
		}

		public override void UpdateModified( BaseObjectEventArgs eventArgs ) {
			base.UpdateModified( eventArgs );
			
			// When a material is dropped or its icon cleared, the thumbnail Image cached in the
			// matching visualization material's Tag is disposed and the Tag reset. A later reader
			// then cannot get a disposed image.
			if( eventArgs.Description == BaseObjectEventDescription.DroppedMaterial ||
				eventArgs.Description == BaseObjectEventDescription.ClearedMaterialIcon ) {
				BaseObjectEventDroppedMaterial dropped = eventArgs.Data
					as BaseObjectEventDroppedMaterial;
				if( dropped != null ) {
					IMaterial mat = SolidProps.Materials.FindVisuMaterial( dropped.materialGuid );
					if( mat != null ) {
						Image thumbNail = mat.Tag as Image;
						if( thumbNail != null ) {
							thumbNail.Dispose();
							mat.Tag = null;
						}
					}
				}
			}
		}

		//--------------------------------------------------------------------------------------
		public override void Insert2DRep( ViewMan2D viewMan ) {
			// Without solid properties nothing is drawn. Only top views and section views get a 2D
			// representation; other view managers get nothing.
			SolidConstructionProperties myProps = SolidProps;
			if( myProps == null ) {
				return;
			}
			
			if( viewMan is ViewManTopView ) {
				// With ShowMaterial set, only faces whose normal z is positive and not near zero
				// are drawn, filled with the first material's style. A face with normal (0,0,1) is
				// drawn, while vertical faces with z = 0 and downward faces are skipped.
				if( myProps.ShowMaterial ) {
					foreach( CsgSolidFace face in myProps.SolidTree.Root.SolidInfo.Faces ) {
						if( face.Plane.Normal.z > 0.0 && !Util.NearZero( face.Plane.Normal.z )) {
							viewMan.InsertPoly3Ex( this, face.Poly,
								myProps.LineProps, myProps.Materials[ 0 ].FillStyle );
						}
					}
				} else {
					// Without material display the solid is drawn as outlines with an empty hatch.
					// Section views always use this form.
					InsertSolid2DRep( viewMan, myProps.LineProps,
						HatchFillProperties.Empty );
				}
			} else if( viewMan is ViewManSection ) {
				InsertSolid2DRep( viewMan, myProps.LineProps, HatchFillProperties.Empty );
			}
		}
		
		//--------------------------------------------------------------------------------------

		public override void Move( Vector3 translation, bool createUndoEntry ) {
			base.Move( translation, createUndoEntry );
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}
			
			// The root transformation takes the same translation after the base call. This keeps
			// it in step with the element for later rebuilds.
			myProps.SolidTree.Root.Transformation.PostTranslate( translation );
		}

		public override void Rotate( Vector3 center, Vector3 axis, double angle,
			bool createUndoEntry ) {
			base.Rotate( center, axis, angle, createUndoEntry );
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}
			
			// The rotation is built about center and axis and post-concatenated onto the root, in
			// the same way the translation is applied in Move.
			Matrix4 rotation = Matrix4.Rotation( center, axis, angle );
			myProps.SolidTree.Root.Transformation.PostConcat( rotation );
		}

		public override void Transform( Matrix4 matrix, bool createUndoEntry ) {
			base.Transform( matrix, createUndoEntry );
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}
			
			// The full matrix is post-concatenated onto the root transformation.
			myProps.SolidTree.Root.Transformation.PostConcat( matrix );
		}

		//--------------------------------------------------------------------------------------
		public override void Reshape( BaseObjectEventDataReshaped reshapeData,
			bool createUndoEntry ) {
			// Reshaping only affects trees whose root is a leaf. Missing old or new geometry ends
			// the call after the base reshape.
			base.Reshape( reshapeData, createUndoEntry );
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}

			if( reshapeData == null || reshapeData.oldGeo == null ||
				reshapeData.newGeo == null ) {
				return;
			}
			
			if( !myProps.SolidTree.Root.IsLeaf ) {
				return;
			}
			
			Rect3 oldRect = reshapeData.oldGeo as Rect3;
			Rect3 newRect = reshapeData.newGeo as Rect3;
			CsgNodeSolid solidNode = myProps.SolidTree.Root as CsgNodeSolid;
			
			// A pair of rectangles resizes a CsgNodeSolid. Width is taken from the rectangle width
			// and depth from its height, and the center shift becomes a move. For example, old
			// center (0,0,0) and new center (2,1,0) move the element by (2,1,0).
			if( oldRect != null && newRect != null && solidNode != null ) {
				Vector3 oldCenter = oldRect.GetCenter();
				Vector3 newCenter = newRect.GetCenter();
				
				solidNode.SolidWidth = newRect.Width;
				solidNode.SolidDepth = newRect.Height;
				Move( newCenter - oldCenter );
				ConstructSolidGeometry();
			} else {
				Poly3 oldPoly = reshapeData.oldGeo as Poly3;
				Poly3 newPoly = reshapeData.newGeo as Poly3;
				if( oldPoly != null && newPoly != null ) {
					// GeometricData hands out polygons in world coordinates, so the new polygon is
					// taken back through the inverse element matrix before it is copied into local
					// nodes.
					newPoly.Transform( transformation.Matrix.Inverse() );
				
					CsgNodeSweep sweepNode = myProps.SolidTree.Root as CsgNodeSweep;
					if( sweepNode != null ) {
						sweepNode.Path.CopyValuesFrom( newPoly );
					}

					// Extrusion and rotation nodes take the XY projection of the local polygon as
					// their profile, while a sweep takes the full 3D polygon as its path.
					Poly2 profile = new Poly2( newPoly, Util.AxisType.XY );
					
					CsgNodeExtrusion extrusionNode = myProps.SolidTree.Root as CsgNodeExtrusion;
					if( extrusionNode != null ) {
						extrusionNode.Poly.CopyValuesFrom( profile );
					}

					CsgNodeRotation rotationNode = myProps.SolidTree.Root as CsgNodeRotation;
					if( rotationNode != null ) {
						rotationNode.Poly.CopyValuesFrom( profile );
					}
					
					ConstructSolidGeometry();
				}
			}
		}
		//--------------------------------------------------------------------------------------
		public override bool IsMutableBy( Modifications modification ) {
			// Every modification kind is accepted.
			return true;
		}

		public override Vector3 GetMutationOrigin( Modifications modification ) {
			Vector3 origin;
			// For translate or mirror, the origin is the bounding-sphere center lowered to the box
			// bottom. For example, box (0,0,0)–(4,2,3) with sphere center (2,1,1.5) gives origin
			// (2,1,0).
			if( FlagSet.AnyFlagsSet( modification,
				Modifications.Translate | Modifications.Mirror ) ) {
				IBounds ibounds = solids.GetBounds();
				origin = new Vector3( ibounds.SphereCenter );
				origin.z = ibounds.BoxMin.z;
			} else {
				origin = base.GetMutationOrigin( modification );
			}
			return origin;
		}

		public override object Clone() {
			BaseSolidConstruction clone = new BaseSolidConstruction( this );
			// A clone gets a new guid, while CloneUndo keeps the original guid.
			clone.objectGuid = Guid.NewGuid();
			return clone;
		}

		public override object CloneUndo() {
			return new BaseSolidConstruction( this );
		}
		
		public override string GetTypeName( TypeNameCase nameCase ) {
			switch( nameCase ) {
			case TypeNameCase.Singular:
				return ResourceHelper.GetString( "strSolidConstructionSingular" );
			case TypeNameCase.Plural:
				return ResourceHelper.GetString( "strSolidConstructionPlural" );
			case TypeNameCase.Genitive:
				return ResourceHelper.GetString( "strSolidConstructionGenitive" );
			}
			return base.GetTypeName( nameCase );
		}

		public override IList PreparePageDialog( CyDialogPageArgs args ) {
			if( args == null ) {
				return null;
			}
			IList pages = AddDialogPages( args );
			// Preview events are set to process data changes, so dialog edits reach OnAppliedData
			// while the dialog is open.
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.ProcessDataChanges;
			return pages;
		}

		public override ISceneNode GetVisualizationObject() {
			// Records whether the scene object was missing on entry; in that case
			// UpdateVisualizationObject runs after building.
			bool setup = visualizationObject == null;
			
			SolidConstructionProperties myProps = SolidProps;
			if( myProps == null ) {
				return null;
			}
				
			// Geometry is built lazily when the root has no solid info yet.
			if( myProps.SolidTree.Root.SolidInfo == null ) {
				ConstructSolidGeometry();
			}
				
			if( visualizationObject == null &&
				myProps.SolidTree.Root.SolidInfo != null ) {
				// The group carries the element's guid, is selectable and has LockDispose set. It
				// wraps the mesh built from the root's solid info with this element's materials.
				IGroupNode group = SceneManager.CreateGroupNode();
				group.GUID = ObjectGuid;
				ISceneNode viMeshObject =
					myProps.SolidTree.Root.SolidInfo.GetVisualizationObject(
					VisualizationMaterials );

				if( isMirrored ) {
					viMeshObject.RevertFaces( true );
				}

				group.AddChild( viMeshObject );
				group.Selectable = true;
				group.LockDispose = true;
				visualizationObject = group;
			}

			ISceneNode retVal = visualizationObject;
			if( setup ) {
				UpdateVisualizationObject();
			}
			return retVal;
		}

		public override void ConstructSolidGeometry() {
			// The old scene object, the solids and the cached face polygons are all discarded
			// first, so GetAreaResult recomputes faces afterwards. At most one solid is added.
			DisposeVisualizationObject( false );
			base.ClearSolidGeometry();
			solidFacePolys.Clear();
				
			SolidConstructionProperties myProps = SolidProps;
			if( myProps == null ) {
				return;
			}
				
			Solid solid = myProps.CreateSolid();
			if( solid == null ) {
				return;
			}
			if( isMirrored ) {
				solid.Revert();
			}
			solids.Add( solid );
		}
		
		public override void GetSolidFillProperties( Solid solid,
			out HatchFillProperties fillProps ) {
			// The first material's fill is used only when ShowMaterial is on, at least one
			// material exists and its FillStyle is not null. Otherwise the fill is empty.
			if( solid != null && SolidProps.ShowMaterial &&
				SolidProps.Materials.Count > 0 ) {
				fillProps = SolidProps.Materials[ 0 ].FillStyle;
				if( fillProps != null ) {
					return;
				}
			}
			fillProps = HatchFillProperties.Empty;
		}

		public override void OnReconstructSolidGeometry() {
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		public override bool AddToggleOffsets( Vector3List toggleOffsets,
			Modifications modification ) {
			// Adds twelve offsets from the mutation origin (sphere center x,y at box bottom z) to
			// box points. The first four are bottom corners, the next four sit at sphere-center
			// height, and the last four are top corners. For box (0,0,0)–(4,2,3) the origin is
			// (2,1,0) and the first offset is (2,1,0).
			IBounds bounds = solids.GetBounds();
			Vector3 sphereCenter = new Vector3( bounds.SphereCenter );
			sphereCenter.z = bounds.BoxMin.z;
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMin.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMin.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMin.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMin.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMin.y, bounds.SphereCenter.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMin.y, bounds.SphereCenter.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMax.y, bounds.SphereCenter.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMax.y, bounds.SphereCenter.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMax.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMax.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMax.z ) );
			toggleOffsets.Add(
				sphereCenter - new Vector3( bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMax.z ) );
			return true;
		}
		
		//--------------------------------------------------------------------------------------
		public override void DoMutation() {
			// subtract mutator solid from objectsolid and draw
			// remove from viewman
			// except when there is no intersection -> box won't even disappear
			if( !IsIntersectedByMutator() ) {
				// With no intersection the solids stay unchanged. The element is removed from the
				// view only if the mutator hides it, and it is not re-inserted.
				if( IsInvisibleByMutator() ) {
					objectDocument.ViewManRemove( this, false );
				}
				return;
			}
			
			// process mutation references
			if( MutatorReferences != null ) {
				bool objectAffected = false;
				IBounds objectBounds = GetBounds();
				// Empty or missing bounds end the mutation before any removal.
				if( objectBounds == null || objectBounds.Empty ) {
					// invalid objectBounds -> no re-insert
					return;
				}

				foreach( IMutatorObject mutator in MutatorReferences ) {
					// The first intersecting mutator removes the element from the view once; later
					// mutators only cut further.
					if( mutator.CheckBounds( objectBounds ) == BoundsIntersectionType.Intersecting ) {
						if( !objectAffected) {
							objectDocument.ViewManRemove( this, false );
							objectAffected = true;
						}
						// replace solid with difference only if solid intersects with solid
						// subtraction
						Solid subtractionSolid = mutator.GetSubtractionSolid();
						if( subtractionSolid != null ) {
							foreach( Solid solid in Solids ) {
								try {
									// Each solid is cut by its own clone of the subtraction solid,
									// and the clone is disposed afterwards. A BaseException skips
									// that solid silently; other exceptions are logged and the
									// loop continues.
									Solid tmpSolid = (Solid)subtractionSolid.Clone();
								
									solid.Difference( tmpSolid );

									tmpSolid.Dispose();
								} catch( BaseException ) {
								} catch( Exception ex ) {
									Logging.Log( this, ex );
								}
							}
							// The mutator's subtraction solid is disposed once every solid has
							// been cut.
							subtractionSolid.Dispose();
						}
						// split
						Plane subtractionPlane = mutator.GetSubtractionPlane();
						if( subtractionPlane != null ) {
							for( int i = 0; i < solids.Count; ++i ) {
								try {
									Solid solid = new Solid( solids[ i ] );
									Solid over = new Solid();
									Solid under = new Solid();
									// Only the part over the plane is kept. It replaces the solid
									// only when it is non-empty; otherwise the original solid
									// stays in place.
									solid.Split( subtractionPlane, over, under,
										SplitOptions.IgnoreSideValues |
										SplitOptions.KeepOnCoincident );
									solid.Dispose();
									under.Dispose();
									if( !over.IsEmpty ) {
										solids[ i ].Dispose();
										solids[ i ] = over;
									} else {
										over.Dispose();
									}
								} catch( BaseException ) {
								} catch( Exception ex ) {
									Logging.Log( this, ex );
								}
							}
						}
					}
				}

				if( objectAffected ) {
					DisposeVisualizationObject( false );
					// Solid info is rebuilt from the first solid only before re-insertion.
					SolidProps.SolidTree.Root.RebuildSolidInfo( solids[ 0 ] );
					objectDocument.ViewManInsert( this, false );
				}
			}
		}
		//## ICustomTaskProvider ## ---------------------------------------------------------------
		public bool AddCustomTasks( CustomTaskList customTasks ) {
			// The save and convert-to-subtraction tasks are always added. Invert-direction is
			// offered only when the root is a leaf sweep. The method always returns true.
			if( customTasks == null ) {
				throw new BaseArgumentNullException( "customTasks" );
			}
			
			// save construction type
			customTasks.Add( new CustomTask(
				ResourceHelper.GetString( "mnuSaveSolidConstruction" ),
				new EventHandler( OnSaveSolidConstruction ), Shortcut.None ) );
			
			// convert to subtraction
			customTasks.Add( new CustomTask(
				ResourceHelper.GetString( "mnuConstruction2Subtraction" ),
				new EventHandler( OnConstruction2Subtraction ), Shortcut.None ) );
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps != null && myProps.SolidTree.Root.IsLeaf &&
				myProps.SolidTree.Root is CsgNodeSweep ) {
				// invert poly direction
				customTasks.Add( new CustomTask(
					ResourceHelper.GetString( "mnuInvertPolyDirection" ),
					new EventHandler( OnInvertPolyDirection ), Shortcut.None ) );
			}
			
			return true;
		}
		
		void OnSaveSolidConstruction( object sender, EventArgs e ) {
			// Saving needs a registered IO entry for the custom construction file type and a
			// chosen writer implementing ISolidConstructionWriter; otherwise nothing is written.
			IORegister ioRegister = IOManager.IORegistry[
				AECManager.CustomSolidConstructionFileTypeID ];
			if( ioRegister == null ) {
				return;
			}
			
			CySaveFileDialog dialog = new CySaveFileDialog(
				AECManager.CustomSolidConstructionFileTypeID, ioRegister.Writers );
			dialog.InitialFolder = new FileSystemFolder(
				ioRegister.DefaultPaths.GetDefaultPath() );
			if( DialogResult.OK == dialog.ShowDialog( Application.MDIWindow ) ) {
				ISolidConstructionWriter writer = dialog.ChosenWriter
					as ISolidConstructionWriter;
				if( writer == null ) {
					return;
				}
				
				writer.Write( SolidProps, dialog.ChosenFile );
			}
		}
		
		void OnConstruction2Subtraction( object sender, EventArgs e ) {

			Document doc = objectDocument;
			BFoil foil = objectFoil;
			// Needs both a document and a foil. The new subtraction is built from this element,
			// which is removed first; the new one is then inserted on the same foil. Both steps
			// record undo when enabled.
			if( doc == null || foil == null) {
				return;
			}
			BaseSolidSubtraction newSubt = new BaseSolidSubtraction( doc, this );
			objectDocument.Remove( this, Document.UndoMode.IfEnabled );
			newSubt.ConstructSolidGeometry();
			objectDocument.Insert( newSubt, foil, Document.UndoMode.IfEnabled );
			// The transformation is copied onto the new element after its insertion and geometry
			// build.
			newSubt.Transformation.CopyValuesFrom( transformation );
		}
		
		void OnInvertPolyDirection( object sender, EventArgs e ) {
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}				
			if( !myProps.SolidTree.Root.IsLeaf ) {
				return;
			}
			
			// Only a sweep whose path is a Poly3 can be inverted. The reversal and rebuild run
			// between InitializeUpdate and FinalizeUpdate, with the returned flag passed through.
			CsgNodeSweep sweepNode = myProps.SolidTree.Root as CsgNodeSweep;
			if( sweepNode != null ) {
				Poly3 poly = sweepNode.Path as Poly3;
				if( poly != null ) {
					bool undo = InitializeUpdate();
					
					poly.Revert();
					ConstructSolidGeometry();

					FinalizeUpdate( undo );
				}
			}
		}
		
		/// <summary>
		/// Draws the twelve edges of the node's axis-aligned bounding box as colored lines on the
		/// scene object. Nodes without solid info or with empty bounds draw nothing.
		/// </summary>
		void InsertSelectedTreeNode( CsgTreeNode node ) {
			// CAVE! this method may add harmful modifications to the
			// viMeshObject, because the user may have implicitely
			// forced a re-insert during the preview process!!
			if( node == null ) {
				return;
			}
			
			if( visualizationObject == null ) {
				visualizationObject = GetVisualizationObject();
			}
			
			CsgSolidInfo solidInfo = node.SolidInfo;
			if( solidInfo == null || solidInfo.Bounds.Empty ) {
				return;
			}
			
			// P1–P4 go around the top face and P5–P8 around the bottom face in the same order. The
			// first four lines form the top ring, the next four the bottom ring, and the last four
			// are the vertical edges.
			Vector3 bboxP1 = new Vector3( solidInfo.Bounds.BoxMin.x,
				solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z );
			Vector3 bboxP2 = new Vector3( solidInfo.Bounds.BoxMin.x,
				solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z );
			Vector3 bboxP3 = new Vector3( solidInfo.Bounds.BoxMax.x,
				solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z );
			Vector3 bboxP4 = new Vector3( solidInfo.Bounds.BoxMax.x,
				solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z );
			Vector3 bboxP5 = new Vector3( solidInfo.Bounds.BoxMin.x,
				solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z );
			Vector3 bboxP6 = new Vector3( solidInfo.Bounds.BoxMin.x,
				solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z );
			Vector3 bboxP7 = new Vector3( solidInfo.Bounds.BoxMax.x,
				solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z );
			Vector3 bboxP8 = new Vector3( solidInfo.Bounds.BoxMax.x,
				solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z );
			InsertBoundsLine( bboxP1, bboxP2 );
			InsertBoundsLine( bboxP2, bboxP3 );
			InsertBoundsLine( bboxP3, bboxP4 );
			InsertBoundsLine( bboxP4, bboxP1 );
			InsertBoundsLine( bboxP5, bboxP6 );
			InsertBoundsLine( bboxP6, bboxP7 );
			InsertBoundsLine( bboxP7, bboxP8 );
			InsertBoundsLine( bboxP8, bboxP5 );
			InsertBoundsLine( bboxP5, bboxP1 );
			InsertBoundsLine( bboxP6, bboxP2 );
			InsertBoundsLine( bboxP7, bboxP3 );
			InsertBoundsLine( bboxP8, bboxP4 );
		}

		void InsertBoundsLine( Vector3 from, Vector3 to ) {
			// No line is added when there is no scene object.
			if( visualizationObject == null || from == null || to == null ) {
				return;
			}
			
			ColoredLine3 cLine = new ColoredLine3();
			cLine.Line.p1.CopyValuesFrom( from );
			cLine.Line.p2.CopyValuesFrom( to );
			cLine.ParentNode = visualizationObject;
			visualizationObject.Lines3D.Add( cLine );
		}

		void SolidOperations() {
			// Builds geometry only when no solids exist, and builds face polygons only when the
			// cache is empty. If construction yields nothing, the cache stays empty.
			if( solids == null || solids.Count == 0 ) {
				ConstructSolidGeometry();
			}
			
			if( solids != null && solidFacePolys.Count == 0 ) {
				foreach( Solid solid in solids ) {
					solidFacePolys.AddRange( solid.FacesPolys() );
				}
			}
		}
		//## IVolumeProvider ## -------------------------------------------------------------------
		public double GetVolume( params object[] options ) {
			// The volume comes from the first solid only, and is 0 when there are no solids.
			SolidOperations();
			if( solids != null && solids.Count > 0 ) {
				return solids[ 0 ].Volume();
			}
			return 0;
		}
		public VolumeResult GetVolumeResult( params object[] options ) {
			SolidOperations();
			// Returns null when there are no solids.
			if( solids != null && solids.Count > 0 ) {
				return FormulaCreator.CreateVolumeResult( solids[ 0 ] );
			}
			return null;
		}
		
		//## IAreaProvider ## ---------------------------------------------------------------------
		public double GetArea( params object[] options ) {
			AreaResult result = GetAreaResult( options );
			// Returns 0 when no area result is produced.
			return ( result != null ) ? result.Area : 0;
		}

		public AreaResult GetAreaResult( params object[] options ) {
			SolidOperations();
			// Area is computed from the cached face polygons of all solids.
			return FormulaCreator.CreateAreaResult( solidFacePolys );
		}
		
		//## IReshapeable ## ---------------------------------------------------------------------
		public IGeo3D GeometricData {
			get {
				// Returns a world-space copy of the leaf's editable geometry. The checks run in
				// order: sweep path, extrusion or rotation profile, plane rectangle, solid
				// rectangle. Non-leaf roots and other node types return null.
				SolidConstructionProperties myProps = InternalSolidProps;
				if( myProps == null ) {
					return null;
				}				
				if( !myProps.SolidTree.Root.IsLeaf ) {
					return null;
				}
				
				CsgNodeSweep sweepNode = myProps.SolidTree.Root as CsgNodeSweep;
				if( sweepNode != null ) {
					IGeo3D path = (IGeo3D)( (ICloneable)sweepNode.Path ).Clone();
					( (ITransformable)path ).Transform( transformation.Matrix );
					
					return path;
				}

				CsgNodeExtrusion extrusionNode = myProps.SolidTree.Root as CsgNodeExtrusion;
				if( extrusionNode != null ) {
					Poly3 poly = new Poly3( extrusionNode.Poly );
					poly.Transform( transformation.Matrix );
					
					return poly;
				}
				
				CsgNodeRotation rotationNode = myProps.SolidTree.Root as CsgNodeRotation;
				if( rotationNode != null ) {
					Poly3 poly = new Poly3( rotationNode.Poly );
					poly.Transform( transformation.Matrix );
					
					return poly;
				}
				
				CsgNodePlane planeNode = myProps.SolidTree.Root as CsgNodePlane;
				if( planeNode != null ) {
					// The rectangle is centered at the local origin at z = 0. For example, width 4
					// and depth 2 give a rectangle from (-2,-1,0) with size 4×2. It is moved into
					// the node plane by inverting the plane's inverse matrix, then into world
					// space.
					Rect3 rect = new Rect3( -0.5 * planeNode.SolidWidth, -0.5 * planeNode.SolidDepth,
						0, planeNode.SolidWidth, planeNode.SolidDepth );

					Matrix4 tmp = planeNode.Plane.CreateInverseMatrix();
					rect.Transform( tmp.Inverse() );
					rect.Transform( transformation.Matrix );
					
					return rect;
				}
				
				CsgNodeSolid solidNode = myProps.SolidTree.Root as CsgNodeSolid;
				if( solidNode != null ) {
					// A solid node uses the same centered width-by-depth rectangle, moved by the
					// element matrix only.
					Rect3 rect = new Rect3( -0.5 * solidNode.SolidWidth,
						-0.5 * solidNode.SolidDepth, 0, solidNode.SolidWidth,
						solidNode.SolidDepth );
					rect.Transform( transformation.Matrix );
					
					return rect;
				}
				
				return null;
			}
		}
		
		public Plane ReshapePlane {
			get {
				// Sweeps have no reshape plane. Extrusion and rotation use the plane of their
				// world-space profile, and a plane node returns its own plane untransformed.
				SolidConstructionProperties myProps = InternalSolidProps;
				if( myProps == null ) {
					return null;
				}				
				if( !myProps.SolidTree.Root.IsLeaf ) {
					return null;
				}
				
				if( myProps.SolidTree.Root is CsgNodeSweep ) {
					return null;
				}

				CsgNodeExtrusion extrusionNode = myProps.SolidTree.Root as CsgNodeExtrusion;
				if( extrusionNode != null ) {
					Poly3 poly = new Poly3( extrusionNode.Poly );
					poly.Transform( transformation.Matrix );
					
					return poly.GetPolygonPlane();
				}
				
				CsgNodeRotation rotationNode = myProps.SolidTree.Root as CsgNodeRotation;
				if( rotationNode != null ) {
					Poly3 poly = new Poly3( rotationNode.Poly );
					poly.Transform( transformation.Matrix );
					
					return poly.GetPolygonPlane();
				}
				
				CsgNodePlane planeNode = myProps.SolidTree.Root as CsgNodePlane;
				if( planeNode != null ) {
					return planeNode.Plane;
				}
				
				Vector3 Scale = new Vector3();
				Vector3 Trans = new Vector3();
				Vector3 rotate = new Vector3();
				Vector3 Shear = new Vector3();
				// For other leaves, the plane comes from decomposing the element matrix. With no
				// rotation it is the XY plane. Otherwise unit Z is rotated about X, then Y, then Z
				// by the decomposed angles, and the plane passes through the decomposed
				// translation.
				Matrix4.Decompose( transformation.Matrix, Scale, Trans, rotate, Shear );
				
				if( rotate.NearEqual( Vector3.zeroVector ) ) {
					return Plane.planeXY;
				} else {
					Vector3 normal = new Vector3( Vector3.unitZ );

					if( !Util.NearZero( rotate.x ) ) {
						normal.Rotate( Vector3.zeroVector, Vector3.unitX, rotate.x );
					}
					if( !Util.NearZero( rotate.y ) ) {
						normal.Rotate( Vector3.zeroVector, Vector3.unitY, rotate.y );
					}
					if( !Util.NearZero( rotate.z ) ) {
						normal.Rotate( Vector3.zeroVector, Vector3.unitZ, rotate.z );
					}

					return new Plane( normal, Trans );
				}
			}
		}
		
		public bool IsReshapeableNumeric {
			get {
				return false;
			}
		}
		
		public bool IsModifiableBy( ReshapeModifications modification ) {
			// Profile-based leaves (extrusion, rotation, sweep) accept any modification. Other
			// leaves accept only requests with the Move flag set, and non-leaf roots accept none.
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return false;
			}			
			if( !myProps.SolidTree.Root.IsLeaf ) {
				return false;
			}
			
			if( myProps.SolidTree.Root is CsgNodeExtrusion ||
				myProps.SolidTree.Root is CsgNodeRotation ||
				myProps.SolidTree.Root is CsgNodeSweep ) {
				return true;
			}
			
			if( ( modification & ReshapeModifications.Move ) == ReshapeModifications.Move ) {
				return true;
			}
			
			return false;
		}

		public AllowedReshapeViews AllowedViews {
			get {
				return AllowedReshapeViews.All;
			}
			set {}
		}
		
		//## Public Methods and Properties ## -----------------------------------------------------
		public bool IsMirrored {
			get {
				return isMirrored;
			}
			set {
				isMirrored = value;
			}
		}

		public void CreateVisuMaterials() {
			// Rebuilds the visualization material list from scratch, using the same sequence as
			// the tree-operation constructors. It does nothing without properties.
			SolidConstructionProperties myProps = SolidProps;
			if( myProps != null ) {
				visualizationMaterials.Clear();
				myProps.Materials.CloneOrInstantiateVisuMaterials();
				myProps.Materials.ResetVisuMaterialIndices();
				myProps.Materials.UpdateVisuMaterials( visualizationMaterials );
			}
		}
		
		public override void Mirror( Vector3 center, Vector3 axis, bool createUndoEntry ) {
			base.Mirror( center, axis, createUndoEntry );
				
			// The flag toggles on every call, even when the tree is missing or not a leaf.
			isMirrored = !isMirrored;
			
			SolidConstructionProperties myProps = InternalSolidProps;
			if( myProps == null ) {
				return;
			}
			if( !myProps.SolidTree.Root.IsLeaf ) {
				return;
			}
			
			if( myProps.SolidTree.Root is CsgNodeSweep ) {
				return;
			}
			
			CsgNodeExtrusion extrusionNode = myProps.SolidTree.Root as CsgNodeExtrusion;
			if( extrusionNode != null ) {
				Poly3 poleTmp = new Poly3( extrusionNode.Poly );
				poleTmp.Revert();
			}
	
			CsgNodeRotation rotationNode = myProps.SolidTree.Root as CsgNodeRotation;
			if( rotationNode != null ) {
				Poly3 poleTmp = new Poly3( rotationNode.Poly );
				poleTmp.Transform( transformation.Matrix );
				poleTmp.Revert();
			}
		}

		public override void GetObjectData( SerializationInfo info, StreamingContext context ) {
			// The class version is stamped before the base writes, so the stored ObjectVersion
			// matches the isMirrored field added below.
			ObjectVersion = classVersion;
			base.GetObjectData( info, context );
			info.AddValue( "isMirrored", isMirrored );
		}
		//## ISnapable ## -------------------------------------------------------------------------
		public bool CheckValid( ISnapable otherSnabObject ) {
			return true;
		}

		public virtual SnapOptions SnapOptions { get { return SnapOptions.None; } }
		
		public Vector3List RestrictedDirs { get { return null; } }
		
		public IGeo3D GetSnapGeo( ViewMan viewMan ) {
			// Snap geometry exists only in 2D views. It is the bounding box of the element's 2D
			// outline, as a closed polygon lifted to Poly3.
			if( !( viewMan is ViewMan2D ) ) {
				return null;
			}
			
			return new Poly3( new Poly2( GetPoly2D( (ViewMan2D)viewMan ) ).GetBBox().CreatePolygon() );
		}
		
		public List< Type > IncludeSnapTypes { get { return null; } }
		
		public bool IgnoreSnapRadius { get { return false; } }
	}
}
