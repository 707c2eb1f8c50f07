/*
 * Holds the settings of a terrain slope form: height, a base rectangle, segment count, direction,
 * line and hatch fill styles, and the terrain combine mode. Besides copying and serialization, it
 * acts as dialog page, defaults and preview provider. The preview methods lazily build a
 * TerrainFormSlope from these settings and place its visualization in the preview scene.
 * Configuration defaults cover height, segments, combine mode and the line and fill styles, but
 * not the rectangle or direction. Serialization writes class version 11 and still reads older fill
 * data stored as plain FillProperties.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyCore.Hatchures;
using Torvolio.Preview;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	[Serializable]
	[ClassVersion( 11 )]
	public class TerrainFormSlopeProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		private double height;
		/// <summary>
		/// Starts as a 6 by 6 rectangle from (-3, -3), centred on the origin.
		/// </summary>
		private Rect2 rect;
		private int segments;
		private Vector2 direction;
		/// <summary>
		/// Preview state is neither copied nor serialized, so a clone starts without a preview or
		/// slope.
		/// </summary>
		private Torvolio.Preview.TorvolioPreview preview;
		/// <summary>
		/// Built from these settings on first preview use, then updated in place by
		/// UpdatePreviewObject.
		/// </summary>
		private TerrainFormSlope slope;
		private LineProperties _LineProps;
		private HatchFillProperties _FillProps;
		private TerrainOp _CombineMode;
		/// <summary>
		/// Copied and cloned but not written by GetObjectData, so a deserialized object starts with
		/// false.
		/// </summary>
		private bool editInDialog;
		private const int kClassVersion = 11;

		public TerrainFormSlopeProperties() : base( typeof( TerrainFormSlope ), 0 )
		{
			height = 1;
			rect = new Rect2( -3, -3, 6, 6 );
			segments = 20;
			direction = new Vector2( 1, 0 );
			preview = null;
			slope = null;
			_LineProps = new LineProperties( LineProperties.Default );
			_FillProps = new HatchFillProperties( HatchFillProperties.Empty );
			_CombineMode = TerrainOp.Add;
			editInDialog = false;
		}

		public TerrainFormSlopeProperties( TerrainFormSlopeProperties source )
		: base( source )
		{
			if( source == null )
				throw new BaseArgumentNullException( "source", "Trying to initialize a '" + "TerrainFormSlopeProperties" + "' object using a null reference." );

			//Copy data
			this.height = source.height;
			// The rectangle and both style objects are copied into new instances. Direction is
			// assigned directly here, while CopyValuesTo clones it.
			this.rect = new Rect2( source.rect );
			this.segments = source.segments;
			this.direction = source.direction;
			_LineProps = new LineProperties( source._LineProps );
			_FillProps = new HatchFillProperties( source._FillProps );
			_CombineMode = source.CombineMode;
			this.editInDialog = source.editInDialog;
		}

		protected TerrainFormSlopeProperties( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base( info, context )
		{
			//Get the data
			this.height = (double)info.GetValue( "Height", typeof( double ) );
			// "Rect" holds the rectangle truncated to integers and "RectF" holds the exact one. A
			// Rect2 built from the integer values is passed to Util.Deserialize together with the
			// "RectF" key.
			System.Drawing.Rectangle serRect = (System.Drawing.Rectangle)info.GetValue( "Rect", typeof( System.Drawing.Rectangle ) );
			this.rect = Torvolio.PrilaZo.Serialization.Util.Deserialize( info, "RectF", new Rect2( serRect.X, serRect.Y, serRect.Width, serRect.Height ) );
			this.segments = (int)info.GetValue( "Segments", typeof( int ) );
			this.direction = (Vector2)info.GetValue( "Direction", typeof( Vector2 ) );
			this._LineProps = (LineProperties)info.GetValue( "LineProps", typeof( LineProperties ) );
			this._CombineMode = (Torvolio.CaltaRa.Model.BTerrain.TerrainOp)info.GetValue( "CombineMode", typeof( Torvolio.CaltaRa.Model.BTerrain.TerrainOp ) );

			try
			{
				// Data older than version 11 stored a FillProperties, which is wrapped into a
				// HatchFillProperties here. Any read failure is logged and a newly constructed
				// fill is used instead.
				if( this.DataVersion < 11 )
					this._FillProps = new HatchFillProperties( (FillProperties)info.GetValue( "FillProps", typeof( FillProperties ) ) );
				else
					this._FillProps = (HatchFillProperties)info.GetValue( "FillProps", typeof( HatchFillProperties ) );
			}
			catch( Exception ex )
			{
				Logging.Log( this, ex );
				this._FillProps = new HatchFillProperties();
			}
		}

		public override void CopyValuesTo( CyDialogData destination )
		{
			if( destination == null )
				throw new BaseArgumentNullException( "destination" );
			if( destination == this )
				return;

			TerrainFormSlopeProperties traFormSlpProps = destination as TerrainFormSlopeProperties;
			if( traFormSlpProps == null )
				throw new BaseArgumentException( "Parameter has not type '" + "TerrainFormSlopeProperties" + "'.", "destination" );

			base.CopyValuesTo( destination );
			traFormSlpProps.height = this.height;
			// The rectangle, line and fill styles are copied into the destination's existing
			// objects, so the destination must already hold them; direction is cloned.
			this.rect.CopyValuesTo( traFormSlpProps.rect );
			traFormSlpProps.segments = this.segments;
			traFormSlpProps.direction = (Vector2)this.direction.Clone();
			this._LineProps.CopyValuesTo( traFormSlpProps._LineProps );
			this._FillProps.CopyValuesTo( traFormSlpProps._FillProps );
			traFormSlpProps._CombineMode = this._CombineMode;
			traFormSlpProps.editInDialog = this.editInDialog;
		}

		// IDialogPageProvider Members
		public bool AddDialogPages( CyDialogPageArgs args )
		{
			//IDialogPageProvider.AddDialogPages
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs( args );
			// This method adds no pages itself; it fires the adding and added events back to back
			// with the same arguments.
			base.FireAddingDialogPages( eventArgs );
			base.FireAddedDialogPages( eventArgs );
			return true;
		}

		// IDialogDefaultsProvider Members
		public bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			//IDialogDefaultsProvider.ReadDefaults
			bool returnValue = true;
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			if( configCat == null )
				returnValue = false;
			else
			{
				// Missing options fall back to the constructor's values: height 1, 20 segments
				// and, further down, the Add combine mode. Reading from an empty category
				// therefore restores the initial state of these fields.
				CyConfigOption co = configCat.Options[ "Height" ];
				if( co != null && co.Value != null )
					height = (double)co.Value;
				else
					height = 1.0;

				co = configCat.Options[ "Segments" ];
				if( co != null && co.Value != null )
					segments = (int)co.Value;
				else
					segments = 20;

				// The line and fill styles read their own options from the same event arguments.
				_LineProps.ReadDefaults( eventArgs );
				_FillProps.ReadDefaults( eventArgs );

				co = configCat.Options[ "CombineMode" ];
				if( co != null && co.Value != null )
					_CombineMode = (Torvolio.CaltaRa.Model.BTerrain.TerrainOp)co.Value;
				else
					_CombineMode = TerrainOp.Add;
			}

			// False only when there is no configuration category; missing options still count as
			// success.
			return returnValue;
		}

		public bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			//IDialogDefaultsProvider.WriteDefaults

			//Get the configuration category
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			if( configCat == null )
				return false;

			CyConfigOption configOpt = configCat.Options[ "Height", true ];
			if( configOpt != null )
				configOpt.Value = height;

			configOpt = configCat.Options[ "Segments", true ];
			if( configOpt != null )
				configOpt.Value = segments;

			// The line and fill styles write their own options into the same category before it is
			// persisted.
			_LineProps.WriteDefaults( eventArgs );
			_FillProps.WriteDefaults( eventArgs );

			configOpt = configCat.Options[ "CombineMode", true ];
			if( configOpt != null )
				configOpt.Value = _CombineMode;

			// Make the changes persistent
			return configCat.Configuration.PersistChanges();
		}

		public Torvolio.Preview.TorvolioPreview Preview3D
		{
			get
			{
				return preview;
			}
			set
			{
				preview = value;
			}
		}

		public object PreviewObject
		{
			get
			{
				return slope;
			}
		}

		/// <summary>
		/// Does nothing without a preview. Otherwise the slope is created once from these
		/// properties, and the scene is cleared and filled with the result of
		/// CreateVisualizationObject.
		/// </summary>
		public void CreatePreviewObject()
		{
			if( preview == null )
				return;

			if( slope == null )
			{
				slope = new TerrainFormSlope( this );
			}

			preview.Scene.ClearScene();
			preview.Scene.AddObject( slope.CreateVisualizationObject() );
			preview.ShowAll();
		}

		public void UpdatePreviewObject( CyDialogChangeEventArgs eventArgs )
		{
			if( preview == null )
				return;

			// The slope is brought up to date on every change. The scene is rebuilt and redrawn
			// only for ValueChanged, using GetVisualizationObject.
			if( slope == null )
				slope = new TerrainFormSlope( this );
			else
				slope.ApplyDataToObject( this, eventArgs );

			if( eventArgs.Reason == DialogChangeReason.ValueChanged )
			{
				preview.Scene.ClearScene();
				preview.Scene.AddObject( slope.GetVisualizationObject() );
				preview.ShowAll();
				preview.Refresh();
			}
		}

		public override object Clone()
		{
			return new TerrainFormSlopeProperties( this );
		}

		// ISerializable Members
		public override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			//ISerializable.GetObjectData
			//Set the class version
			base.DataVersion = kClassVersion;

			//Store the properties
			base.GetObjectData( info, context );
			info.AddValue( "Height", this.height );
			info.AddValue( "Segments", this.segments );
			info.AddValue( "Direction", this.direction );
			info.AddValue( "LineProps", this._LineProps );
			info.AddValue( "FillProps", this._FillProps );
			info.AddValue( "CombineMode", this._CombineMode );

			// The integer Rect truncates toward zero: a left-bottom x of -2.5 becomes -2 and a
			// width of 6.9 becomes 6. RectF keeps the exact values.
			System.Drawing.Rectangle serRect = new System.Drawing.Rectangle( (int)this.rect.leftBottom.x, (int)this.rect.leftBottom.y, (int)this.rect.Width, (int)this.rect.Height );
			info.AddValue( "Rect", serRect );
			info.AddValue( "RectF", this.rect );
		}

		// ClassMembers
		public double Height
		{
			get
			{
				return this.height;
			}
			set
			{
				this.height = value;
			}
		}

		public Rect2 Rect
		{
			get
			{
				return this.rect;
			}
			set
			{
				// Stores the given rectangle object itself; CopyValuesTo later writes into
				// whichever object is held here.
				this.rect = value;
			}
		}

		public int Segments
		{
			get
			{
				return this.segments;
			}
			set
			{
				this.segments = value;
			}
		}

		public Vector2 Direction
		{
			get
			{
				return this.direction;
			}
			set
			{
				this.direction = value;
			}
		}

		/// <summary>
		/// LineProps and FillProps have no setters. They are edited in place, which CopyValuesTo
		/// relies on when it copies into existing instances.
		/// </summary>
		public LineProperties LineProps
		{
			get
			{
				return this._LineProps;
			}
		}

		public HatchFillProperties FillProps
		{
			get
			{
				return this._FillProps;
			}
		}

		public TerrainOp CombineMode
		{
			get
			{
				return this._CombineMode;
			}

			set
			{
				this._CombineMode = value;
			}
		}

		/// <summary>
		/// Carried through copies; no other member of this class uses it.
		/// </summary>
		public bool EditInDialog
		{
			get
			{
				return this.editInDialog;
			}
			set
			{
				this.editInDialog = value;
			}
		}
	}
}
