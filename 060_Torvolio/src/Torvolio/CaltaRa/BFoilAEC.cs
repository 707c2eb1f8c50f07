using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Helpers;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using static Torvolio.CyCore.Document;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// This class defines a floor (Foil) for a building or a storey using MelroLia as TORVOLIO system.
	/// </summary>
	[ Serializable ]
	public class BFoilAEC : BFoil
	{

		#region Declarations

		/// <summary>The related story.</summary>
		private BStory m_Story;

		/// <summary>The related story.</summary>
		private readonly Guid m_StoryGuid;
			
		#endregion

		#region Constructors

		/// <summary>
		/// Constructor of a selectable foil related to the given story.
		/// </summary>
		public BFoilAEC( Document doc, BStory story, string name, WorkingPlane workingPlane ) : base( doc, name, workingPlane, true )
		{
            // The name lives in this properties object because Name and Props read it from there.
            // It must be added here, or Props returns null and Name fails.
            FoilAECProperties foilAECProps = new FoilAECProperties();
            foilAECProps.ObjectName = name;
            objectProps.Add( foilAECProps );
			m_Story = story;
		}

		/// <summary>
		/// Constructor of a foil related to the given story.
		/// </summary>
		public BFoilAEC( Document doc, BStory story, string name, WorkingPlane workingPlane, bool selectable ) : base( doc, name, workingPlane, selectable )
		{
            FoilAECProperties foilAECProps = new FoilAECProperties();
            foilAECProps.ObjectName = name;
            objectProps.Add( foilAECProps );
			m_Story = story;
		}

		#endregion

		#region Copy Constructors

		/// <summary>Copy constructor.</summary>
		/// <param name="source">Source object containing the properties to be cloned.</param>
		public BFoilAEC( BFoilAEC source ) : base( source )
		{
			m_Story = source.m_Story;
		}

		#endregion

		#region Serialization/Deserialization

		/// <summary>Deserialization Constructor of the BFoilAEC object.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected BFoilAEC( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base( info, context )
		{
			// Only the story's Guid is read here. m_Story stays null until OnReconstructReferences
			// resolves it once all objects exist.
			m_StoryGuid = (Guid)info.GetValue( "Story", typeof(Guid) );
		}

		#endregion

		#region Overridden Methods

		/// <summary>Handles a changed event.</summary>
		/// <param name="eventArgs">The event arguments.</param>
		public override void UpdateModified( BaseObjectEventArgs eventArgs )
		{
			base.UpdateModified( eventArgs );
			if ( eventArgs.Description == BaseObjectEventDescription.TransformEnd )
			{
				BFoilAEC foil = eventArgs.Data as BFoilAEC;
				if ( foil != null )
				{
					// The offset passed on is the other foil's plane height minus this foil's
					// plane height. AdjustLevel may overwrite it, but the value is not used
					// afterwards.
					double dist = foil.WorkingPlane.PlanePoint.z - this.WorkingPlane.PlanePoint.z;
					AdjustLevel( ref dist );
				}
			}
		}

		/// <summary>This member overrides BaseObject.OnApplyingData.</summary>
		/// <param name="cancelEventArgs">Event arguments.</param>
		protected override void OnApplyingData( ApplyingDataCancelEventArgs cancelEventArgs )
		{
			// Base handling runs first. The level check below can still cancel the apply.
			base.OnApplyingData( cancelEventArgs );

			FoilAECProperties foilAECProps = null;
			if ( cancelEventArgs.DataObjects == null )
			{
				if ( cancelEventArgs.Data != null )
					foilAECProps = cancelEventArgs.Data as FoilAECProperties;
			}
			else
			{
				if ( cancelEventArgs.DataObjects.Count > 0 )
					foilAECProps = cancelEventArgs.DataObjects[0] as FoilAECProperties;
			}

			if ( foilAECProps != null )
			{
				double diff = foilAECProps.Level;
				// The apply is cancelled when the properties are unchanged, or when AdjustLevel
				// refuses because the user cancelled the level dialog. In both cases diff is
				// written back: it is unchanged if nothing changed, and reset to the current
				// Props.Level if the dialog was cancelled.
				if ( ( foilAECProps.Changed == true && AdjustLevel( ref diff ) == false ) || foilAECProps.Changed == false )
				{
					cancelEventArgs.Cancel = true;
					foilAECProps.Level = diff;
				}
			}
		}
		/// <summary>Called after the object data set has been applied to this object.</summary>
		/// <param name="eventArgs">Event arguments.</param>
		protected override void OnAppliedData( AppliedDataEventArgs eventArgs )
		{
			base.OnAppliedData( eventArgs );

			FoilAECProperties props = Props;

			if ( props != null )
			{
				this.Name = props.ObjectName;
				// The plane height is absolute and equals the story level plus the foil offset.
				// Example: story level 3.0 and offset 0.5 give plane z 3.5.
				this.WorkingPlane.PlanePoint.z = m_Story.Level + props.Level;
			}

			// When visibility is limited, the foil stays visible only in the listed views. Every
			// other view gets the foil in its exclusion list. Each view is refreshed afterwards.
			if ( props.OnlyInOneFoilVisible )
			{
				foreach ( ViewMan viewMan in Document.ViewManContainer )
				{
					if ( props.VisibleViewsGuids.Contains( viewMan.ViewManGuid ) )
					{
						// The Contains checks keep the exclusion list free of duplicates and avoid
						// removing an entry that is not there.
						if ( viewMan.ViewVisibilities.ExcludedFoils.Contains( this ) )
							viewMan.ViewVisibilities.ExcludedFoils.Remove( this );
					}
					else if ( !viewMan.ViewVisibilities.ExcludedFoils.Contains( this ) )
					{
						viewMan.ViewVisibilities.ExcludedFoils.Add( this );
					}

					viewMan.AdjustVisibility();
					viewMan.ViewMap.UpdateView( ViewUpdateReason.Visibility, viewMan.ViewMap );
				}
			}
		}
		/// <summary>
		/// Executes tasks during a reconstruction of object references.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// An empty Guid is what GetObjectData writes when no story was set, so it maps back to
			// null.
			if ( m_StoryGuid == Guid.Empty )
				m_Story = null;
			else
				m_Story = objectDocument.FindBaseObjectByGuid( m_StoryGuid ) as BStory;
		}

		/// <summary>Performs a clone of this object with all data fields.</summary>
		/// <returns>Cloned object.</returns>
		public override object CloneUndo()
		{
			// This keeps the same object Guid, unlike Clone, so an undo copy still identifies the
			// same foil.
			return new BFoilAEC( this );
		}

		/// <summary>This member overrides BaseObject.NameExtended.</summary>
		public override string NameExtended
		{
			get
			{ 
				// Without a story only the group name is shown. With one, for example "Foil
				// (Building A, Ground)".
				if ( m_Story == null )
					return Name;
				else
					return String.Format( "{0} ({1}, {2})", Name, m_Story.Building.Props.ObjectName, m_Story.Props.ObjectName);
			}
		}

		/// <summary>Returns the drop level based on the current X, Y position using the related story.</summary>
		/// <param name="x">X position.</param>
		/// <param name="y">Y position.</param>
		/// <param name="bottom">True if point must bottom level, otherwise top level.</param>
		/// <returns>Drop level.</returns>
		public override double GetDropLevel( double x, double y, bool bottom )
		{
			return GetDropLevel( new Vector2( x, y ), bottom );
		}

		/// <summary>Returns the drop level based on the current X, Y position using the related story.</summary>
		/// <param name="x">X position.</param>
		/// <param name="y">Y position.</param>
		/// <returns>Drop level.</returns>
		public override double GetDropLevel( double x, double y )
		{
			return GetDropLevel( x, y, true );
		}

		/// <summary>Called when the foil has been activated.</summary>
		public override void OnActivation()
		{
			// Each step of the chain story, building, environment is optional. The first missing
			// link stops the update, leaving the higher levels untouched.
			base.OnActivation();

			// Find foil's related story
			BStory story = AECManager.GetStoryFromFoil( objectDocument, this );
			if ( story == null ) return;
			story.CurrentFoil = this;

			BBuilding building = story.Parent as BBuilding;
			if ( building == null ) return;
			building.CurrentStory = story;

			// Find building's related environment
			BEnvironment env = building.Parent as BEnvironment;
			if ( env != null )
				env.CurrentBuilding = building;
		}
			
		/// <summary>Initialize inserting objects into foil. This method updates faces of inserting objects by face converting.</summary>
		/// <param name="objects">Collection of objects to be inserted.</param>
		/// <returns>Result of the insert initialization.</returns>
		public override FoilUpdateResult InitializeInsert( BaseObjectCollList objects )
		{
			// The flag returned by DisableClipping travels in the result. The matching Finalize
			// call re-enables clipping only when this flag is true, so nested updates do not
			// switch it on too early.
			return new FoilAECUpdateResult( base.InitializeInsert( objects ), AECManager.DisableClipping() );
		}

		/// <summary>Finalizes inserting of objects into foil.</summary>
		/// <param name="objects">Collection of objects to be inserted.</param>
		/// <param name="undoMode">Undo mode.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeInsert( BaseObjectCollList objects, UndoMode undoMode, FoilUpdateResult initializeResult )
		{
			// EnableAllViewMans is cleared while base finalization runs so the base does not
			// re-enable the views before the AEC elements are processed. It is then restored, and
			// the views are enabled once at the end of this method.
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeInsert( objects, undoMode, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeInsert( objects, undoMode, initializeResult );
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			// The elements are registered while clipping is still off. Clipping is then enabled
			// and recomputed once for the whole document.
			AECManager.InsertElements( this, objects );
			if ( updateResult != null && updateResult.EnableClipping == true )
			{
				AECManager.EnableClipping();
				AECManager.UpdateClipping( objectDocument );
			}
				
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initialize removing objects from foil.</summary>
		/// <param name="objects">Collection of objects to be removed.</param>
		/// <param name="undoMode">Undo mode.</param>
		/// <returns>Result of the remove initialization.</returns>
		public override FoilUpdateResult InitializeRemove( BaseObjectCollList objects, UndoMode undoMode )
		{
			return new FoilAECUpdateResult( base.InitializeRemove( objects, undoMode ), AECManager.DisableClipping() );
		}

		/// <summary>Finalizes removing objects from foil.</summary>
		/// <param name="objects">Collection of objects to be removed.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeRemove( BaseObjectCollList objects, FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeRemove( objects, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeRemove( objects, initializeResult );
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			// Here clipping is re-enabled before the elements are removed, so removal runs with
			// clipping active.
			if ( updateResult != null && updateResult.EnableClipping == true )
				AECManager.EnableClipping();
			AECManager.RemoveElements( this, objects );

			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initializes transforming objects in foil.</summary>
		/// <param name="objects">Collection of objects to be transformed.</param>
		/// <param name="undoMode">Undo mode.</param>
		/// <returns>Result of the transform initialization.</returns>
		public override FoilUpdateResult InitializeTransform( BaseObjectCollList objects, UndoMode undoMode )
		{
			FoilAECUpdateResult updateResult = new FoilAECUpdateResult( base.InitializeTransform( objects, undoMode ), 
				AECManager.DisableClipping() );
			// The elements are prepared for the transform while clipping is off. FinalizeTransform
			// completes the transform.
			AECManager.InitializeTransformElements( this, objects );
			return updateResult;
		}

		/// <summary>Finalizes transforming objects in foil.</summary>
		/// <param name="objects">Collection of objects that has been transformed.</param>
		/// <param name="eventDescription">Event description.</param>
		/// <param name="eventData">Event data.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeTransform( BaseObjectCollList objects, BaseObjectEventDescription eventDescription, object eventData, FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeTransform( objects, eventDescription, eventData, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeTransform( objects, eventDescription, eventData, initializeResult );
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			if ( updateResult != null && updateResult.EnableClipping == true )
			{
				// The element transform is finalized only when this call had switched clipping
				// off. Otherwise the outer operation that owns clipping is expected to handle it.
				AECManager.EnableClipping();
				AECManager.FinalizeTransformElements( this, objects, eventData );
			}
			
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initializes reshaping objects in foil.</summary>
		/// <param name="objects">Collection of objects to be reshaped.</param>
		/// <param name="undoMode">Undo mode.</param>
		/// <returns>Result of the reshape initialization.</returns>
		public override FoilUpdateResult InitializeReshape( BaseObjectCollList objects, UndoMode undoMode )
		{
			FoilAECUpdateResult updateResult = new FoilAECUpdateResult( base.InitializeReshape( objects, undoMode ),
				AECManager.DisableClipping() );
			AECManager.InitializeTransformElements( this, objects );
			return updateResult;
		}

		/// <summary>Finalizes reshaping objects in foil.</summary>
		/// <param name="objects">Collection of objects that has been reshaped.</param>
		/// <param name="eventDescription">Event description.</param>
		/// <param name="eventData">Event data.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeReshape( BaseObjectCollList objects, BaseObjectEventDescription eventDescription, object eventData, FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeReshape( objects, eventDescription, eventData, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeReshape( objects, eventDescription, eventData, initializeResult );
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			if ( updateResult != null && updateResult.EnableClipping == true )
			{
				AECManager.EnableClipping();
				AECManager.FinalizeTransformElements( this, objects, eventData );
			}

			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initializes updating objects (style changing, ...) in foil.</summary>
		/// <param name="objects">Collection of objects to be changed.</param>
		/// <param name="undoText">Undo text for the undo/redo system.</param>
		/// <param name="addUndoTypeText">True if type of objects shall be added to undo text, otherwise false.</param>
		/// <returns>Result of the update initialization.</returns>
		public override FoilUpdateResult InitializeUpdate( BaseObjectCollList objects, string undoText, bool addUndoTypeText )
		{
			return new FoilAECUpdateResult( base.InitializeUpdate( objects, undoText, addUndoTypeText ),
				AECManager.DisableClipping() );
		}

		/// <summary>Finalizes updating objects (style changing, ...) in foil.</summary>
		/// <param name="objects">Collection of objects that has been changed.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeUpdate( BaseObjectCollList objects, FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeUpdate( objects, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeUpdate( objects, initializeResult );
			}

			// Only AEC elements that belong to this foil are re-evaluated. Objects from other
			// foils in the batch are skipped.
			foreach ( BaseObject baseObject in objects )
			{
				if ( baseObject.Foil == this )
				{
					AECElement aecElem = baseObject as AECElement;
					if ( aecElem != null )
					{
						AECManager.ChangeElement( aecElem, false );
					}
				}
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			if ( updateResult != null && updateResult.EnableClipping == true )
				AECManager.EnableClipping();
			// The clipping update runs even when clipping stays disabled.
			AECManager.UpdateClipping( objectDocument );

			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initializes update for undo/redo replacing objects in foil.</summary>
		/// <returns>Result of the replace initialization.</returns>
		public override FoilUpdateResult InitializeUndoReplaceObjects()
		{
			return new FoilAECUpdateResult( base.InitializeUndoReplaceObjects(),
				AECManager.DisableClipping() );
		}

		/// <summary>Finalizes update for undo/redo replacing objects in foil.</summary>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeUndoReplaceObjects( FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeUndoReplaceObjects( initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeUndoReplaceObjects( initializeResult );
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			if ( updateResult != null && updateResult.EnableClipping == true )
				AECManager.EnableClipping();
			AECManager.UpdateClipping( objectDocument );

			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}

		/// <summary>Initialize updating mutations in foil.</summary>
		/// <param name="objects">Collection of objects to be mutated.</param>
		/// <returns>Result of the mutation initialization.</returns>
		public override FoilUpdateResult InitializeMutationUpdate( BaseObjectCollList objects )
		{
			return new FoilAECUpdateResult( base.InitializeMutationUpdate( objects ),
				AECManager.DisableClipping() );
		}

		/// <summary>Finalizes updating mutations in foil.</summary>
		/// <param name="objects">Collection of objects that has been mutated.</param>
		/// <param name="initializeResult">Foil update object with data from initialization.</param>
		public override void FinalizeMutationUpdate( BaseObjectCollList objects, FoilUpdateResult initializeResult )
		{
			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
			{
				initializeResult.EnableAllViewMans = false;
				base.FinalizeMutationUpdate( objects, initializeResult );
				initializeResult.EnableAllViewMans = true;
			}
			else
			{
				base.FinalizeMutationUpdate( objects, initializeResult );
			}

			foreach ( BaseObject baseObject in objects )
			{
				if ( baseObject.Foil == this )
				{
					AECElement aecElem = baseObject as AECElement;
					if ( aecElem != null )
					{
						// During a mutate update, only elements flagged as mutated are changed.
						// For any other reason, the flag is reset, and an element is changed only
						// if a mutator intersects it.
						if ( initializeResult != null && initializeResult.UpdateReason == BaseObjectEventDescription.Mutate )
						{
							if ( aecElem.HasBeenMutated == true )
								AECManager.ChangeElement( aecElem, false, false, true );
						}
						else
						{
							aecElem.HasBeenMutated = false;
							if ( aecElem.IsIntersectedByMutator() == true )
							{
								AECManager.ChangeElement( aecElem, false, false, true );
							}
						}
					}
				}
			}

			FoilAECUpdateResult updateResult = initializeResult as FoilAECUpdateResult;
			if ( updateResult != null && updateResult.EnableClipping == true )
				AECManager.EnableClipping();
			AECManager.UpdateClipping( objectDocument );

			if ( initializeResult != null && initializeResult.EnableAllViewMans == true )
				objectDocument.EnableAllViewMans( true );
		}
		
		/// <summary>This member overrides BaseObject.GetObjectData.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			// Guid.Empty stands for "no story" and is decoded again in OnReconstructReferences.
			info.AddValue ("Story", m_Story != null ? (Guid)m_Story.ObjectGuid : Guid.Empty);
		}

		#endregion

		#region Properties

		/// <summary>Gets the floors object properties.</summary>
		public FoilAECProperties Props
		{
			// This returns null if no FoilAECProperties entry was added to objectProps.
			get { return objectProps.GetTypedObject( typeof( FoilAECProperties ) ) as FoilAECProperties; }
		}

		/// <summary>This member overrides BaseObject.Name.</summary>
		public override string Name
		{
			get
			{
				return Props.ObjectName;
			}
			set
			{
				// Both the properties and the base name are set, so the two name sources stay in
				// step.
				Props.ObjectName = value;
				base.Name = value;
			}
		}

		/// <summary>Gets the related story.</summary>
		public BStory Story
		{ get { return m_Story; } internal set { m_Story = value; } }


		/// <summary>>This member overrides BaseObject.IgnoreOtherFoils.</summary>
		public override bool IgnoreOtherFoils
		{
			get { return Props.IgnoreOtherFoils; }
		}

		/// <summary>Gets the guid of the related story read during deserialization.</summary>
		internal Guid StoryGuid
		{ 
			get { return m_StoryGuid; }
		}

		#endregion

		#region Methods

		/// <summary>Adjusts the foils objects by a given height offset.</summary>
		/// <param name="offset">Height offset.</param>
		public void AdjustObjects( double offset )
		{	
			// The return value tells whether the views were enabled before. They are re-enabled
			// only in that case, so a caller that disabled them keeps control.
			bool enablingViewMansFlag = Document.DisableAllViewMans( ViewMan.DefaultViewManUpdateFlags );

			foreach ( BaseObject baseObject in BaseObjectList )
			{				
				if ( EvalElementOnFoilChange( baseObject as AECElement ) == true )
				{
					// The object is taken out of the views before it moves and reinserted
					// afterwards, so the views show its new height.
					Document.ViewManRemove( baseObject, false );
			
					AECElement aecElement = baseObject as AECElement;
					if ( aecElement != null )	
					{
						// Adjust element only, when this is its topmost parent.
						if ( aecElement.Parent == null )
							aecElement.OnFoilLevelChanged( m_Story, offset );
					}
					else
					{	
						// Objects that are not AEC elements are moved vertically by the raw
						// offset.
						baseObject.Move( new Vector3(0.0f, 0.0f, offset ), false );		
					}

					Document.ViewManInsert( baseObject, false );
				}
			}

			if ( enablingViewMansFlag )
				Document.EnableAllViewMans( true );
		}

		/// <summary>Clone this floor.</summary>
		/// <returns>Clone.</returns>
		public override object Clone()
		{
			BFoilAEC result = new BFoilAEC( this );
			// A clone needs a new Guid so it does not share identity with the source. CloneUndo
			// deliberately keeps the Guid.
			result.objectGuid = Guid.NewGuid();
			return result;
		}

		#endregion

		#region Private Methods
		/// <summary>Returns the drop level based on the current X, Y position using the related story.</summary>
		/// <param name="point">X, Y position.</param>
		/// <param name="bottom">True if point must bottom level, otherwise top level.</param>
		/// <returns>Drop level.</returns>
		private double GetDropLevel( Vector2 point, bool bottom )
		{
			// Without a story, the drop level is the foil's own plane height.
			if ( m_Story == null ) return WorkingPlane.PlanePoint.z;

			return m_Story.LevelAtPos( point, bottom ? StoryLevelType.BottomLevel : StoryLevelType.TopLevel, false );
		}

		/// <summary>Adjusts the level of the foil.</summary>
		/// <param name="dist">In/Out difference between new level and old level.</param>
		private bool AdjustLevel( ref double dist )
		{
			// A requested offset equal to the current one needs no work and counts as success.
			if ( Util.NearEqual( dist, Props.Level ) )
				return true;

			double diff = 0;
			// A negative value is taken as the movement itself. Otherwise the movement is the new
			// offset minus the current one. Example: current 0.5 and requested 1.2 move the
			// objects by 0.7.
			if ( dist < 0 )
			{
				diff = dist;
			}
			else
			{
				diff = dist - Props.Level;
			}

			if ( Util.NearZero( diff ) )
				return true;

			// The dialog appears when the new offset reaches the story height or goes below zero.
			// Example: story level 3.0, height 2.8, offset 3.0 gives 6.0 >= 5.8. The dialog is
			// told whether the offset is non-negative.
			if ( m_Story.Level + dist >= m_Story.Level + m_Story.Height || dist < 0.0 )
			{
				FoilLevelChangedDialog dlg = new FoilLevelChangedDialog( dist >= 0.0 );
				if ( dlg.ShowDialog() == System.Windows.Forms.DialogResult.Cancel )
				{
					// On cancel, dist is reset to the current level so the caller restores the
					// properties, and nothing moves.
					dist = Props.Level;
					return false;
				}
				else
				{
					AdjustObjects( diff );
				}
			}
			else
			{
				AdjustObjects( diff );		
			}

			// Clipping is recomputed after the objects have moved.
			AECManager.UpdateClipping( this.Document );

			return true;
		}

		/// <summary>Evaluates whether an object needs level adoption or not.</summary>
		/// <param name="baseObject">BaseObject.</param>
		/// <returns>Always true.</returns>
		private bool EvalElementOnFoilChange( BaseObject baseObject )
		{
			return true;
		}
		#endregion

        public override void AddBaseObject( BaseObject baseObject )
        {
            base.AddBaseObject( baseObject );
        }

        public override void Insert2DRep( ViewMan2D viewMan )
        {
            base.Insert2DRep( viewMan );
        }
    }
}
