namespace Torvolio.PlugIns.ConstructionalParts.Support
{
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Support;
	using Torvolio.CaltaRa.Model;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyRoof;
	using Torvolio.CySolid;
	using Torvolio.PrilaZo.Windows.Forms;
	using System;

	/// <summary>
	/// 	Implicit constructing tool for class <see cref="Torvolio.CyAEC.Elements.BaseSupport">BaseSupport</see>
	///		with the ablity to dynamic render in <see cref="Torvolio.CyCore.View">View</see>ports.
	/// </summary>
	public class SupportToolOnePoint : ToolOnePoint
	{
		protected BaseSupport cursoringSupport;
		protected BaseSupportProperties props;

		public SupportToolOnePoint( Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode )
			: base( doc, foil, undoText, null, exclusiveMode )
		{
			this.adjustAtObjectFlags = SnapOnObjectFlags.SnapPointOnPolys;

			// use dynamic visualization cursor
			this.cursor = new CursorStandard( this, CursorStandard.CursorType.CrossWire );
		}

		#region Tool member overrides
		public override BasePropertiesCollList Properties
		{
			// Null until CreateCursor has run or after deactivation; callers must handle a missing
			// property list.
			get { return this.cursoringSupport == null ? null : this.cursoringSupport.Properties; }
		}
		#endregion

		#region Public access
		protected internal BaseSupport CursoringSupport
		{
			get { return this.cursoringSupport; }
		}
		#endregion

		/// <summary>
		/// 	Implements transfering of points to this tool.
		/// </summary>
		protected override CyCore.Tools.Tool.Result TransferPoint( Vector3 point )
		{
			base.TransferPoint( point );

			// make sure ViewPlan marks will not be shown in ViewProp while tool is active
			bool viewManagerMarkersTemporarilyDisabled = document.DisableAllViewMans( ViewManEnableToggleFlags.Marker );

			try
			{
				// Applies the same toggle offset the preview uses, so the inserted support lands
				// where it was shown.
				currentPoint = currentPoint + ToggleOffset;

				// auto height is enabled?
				if( props.AutoHeight == true )
				{
					// gets level to current point
					BStory story = AECManager.GetStoryFromFoil( document, this.foil );
					// With auto height the support spans from the layer to the storey's structural
					// level at the placed point; the value is absolute, hence the subtraction
					// below. Example: level 3.0, layer at 0.5 gives a height of 2.5.
					props.Height = story.LevelAtPos( new Vector2( this.currentPoint ), StoryLevelType.Structure, true );

					// make relative - hack - forget about special case of level ref in BStoryForAttached
					BFoilAEC foilAec = this.foil as BFoilAEC;
					if( foilAec != null )
					{
						props.Height -= foilAec.Props.Level;
					}
				}

				// Dialog-edited properties on the preview support take precedence; the tool's own
				// props serve as a fallback.
				BaseSupportProperties suppProps = Properties.GetTypedObject( typeof( BaseSupportProperties ) ) as BaseSupportProperties;

				BaseSupport bSupport;
				if( suppProps != null )
				{
					bSupport = new BaseSupport( this.document, currentPoint, suppProps );
				}
				else
				{
					bSupport = new BaseSupport( this.document, currentPoint, this.props );
				}

				document.Insert( bSupport, foil, this.undoText );
			}
			catch ( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex );
			}
			finally
			{
				if( viewManagerMarkersTemporarilyDisabled == true )
				{
					document.EnableAllViewMans( true );
				}
			}

			// Returns None so the tool stays active for placing further supports.
			return Result.None;
		}
		#region CyUserTool and Tool virtual function implementation
		/// <summary>
		/// 	Called when tool is deactivated (e.g. as <see cref="CyCore.Tools.Tool">Tool</see>).
		/// </summary>
		public override void OnDeactivate( CyCore.Tools.Tool.Result result )
		{
			base.OnDeactivate( result );

			// dispose cursoring support
			if( this.cursoringSupport != null )
			{
				this.cursoringSupport.Dispose();
				this.cursoringSupport = null;
			}
		}

		/// <summary>
		/// 	Called when property mask was changed.
		/// </summary>
		/// <param name = "caseID">Identificator of property mask. (<see cref = "CyCore.Base.CyUserTool">CyUserTool</see>:PropMaskID.).</param>
		/// <param name = "e">Contains information about type of dialog layout that was used to change parameters (in e.ModifyParameters).</param>
		public override void OnPropertiesChanged( int caseID, DialogEventArgs e )
		{
			if( e.DialogResult == System.Windows.Forms.DialogResult.OK )
			{
				// get new data for support preview from dialog
				this.cursoringSupport.ApplyDataToObject( this.Properties, null );

				// update visualization
				base.ResetToggleOffsets();
				this.cursoringSupport.AddToggleOffsets( this.toggleOffsets, Modifications.Position | Modifications.Orientation | Modifications.Transform );
				UpdateCursor();
			}
		}
		#endregion

		#region Helpers
		/// <summary>
		/// 	Create visualization of cursor.
		/// </summary>
		protected void CreateCursor()
		{
			// The preview is built at the origin; the cursor moves it, with toggle offsets added
			// on top.
			this.cursoringSupport = new BaseSupport( this.document, Vector3.zeroVector, this.props );

			// update position with toggle offset
			this.cursoringSupport.AddToggleOffsets( this.toggleOffsets, Modifications.Position | Modifications.Orientation | Modifications.Transform );

			UpdateCursor();
		}

		/// <summary>
		/// 	Update geometry of cursor after changing some settings.
		/// </summary>
		protected void UpdateCursor()
		{
			CursorStandard cur = this.Cursor as CursorStandard;
			if( cur != null )
			{
				// This is a no-op unless the cursor is a CursorStandard.
				cur.TypeOfCursor = CursorStandard.CursorType.Crosshair;
				cur.Lines3DClear();

				// show cursor also in ViewPlan
				cur.Cursor3D = this.cursoringSupport.GetVisualizationObject();

				foreach( Solid solid in this.cursoringSupport.Solids )
				{
					Poly3ExList polysVisPlaceholder = solid.FacesPolys();
					cur.Lines3DAddPolys( polysVisPlaceholder );
				}

			}
		}
		#endregion
	}

}
