using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;
using Torvolio.PrilaZo.Configuration;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	#region Class TerrainFormDrainProperties

	/// <summary>
	/// Provides Properties of the terrain shaper class 'TerrainFormDrain'.
	/// </summary>
	[Serializable]
	[ClassVersion(11)]
	public class TerrainFormDrainProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		#region Variables
		private double				height;
		private Line2				line;
		private int					segments;
		private double				slope;
		private Torvolio.Preview.TorvolioPreview	previewWindow3dAECObject;
		private TerrainFormDrain	previewTFD;
		private LineProperties fixLineProps;
		private HatchFillProperties fixFillProps;
        private TerrainOp combineMode;
        private bool editInDialog;
		/// <summary>
		/// The <see cref="DataVersion"/> to assign.
		/// </summary>
		private const int				DATAVERSION=11;
		#endregion //Variables


		/// <summary>
		/// Constructor
		/// </summary>
		public TerrainFormDrainProperties():
		base( typeof(TerrainFormDrain), 0)
		{
			// Defaults used when no stored defaults are read; ReadDefaults falls back to the same
			// 13 Segments.
			this.height					= 1.0;
			// A 5-unit line centred on the origin along the x axis, from (-2.5, 0) to (2.5, 0).
			this.line					= new Line2( -2.5, 0.0, 2.5, 0.0 );
			this.segments				= 13;
			// PI/3 radians is a 60 degree side slope.
			this.slope					= Math.PI / 3.0;
			this.previewWindow3dAECObject	= null;
			this.previewTFD				= null;
			this.fixLineProps			= new LineProperties( LineProperties.Default );
			// Starts with no fill; ReadDefaults can overwrite this from the stored defaults.
			this.fixFillProps			= new HatchFillProperties( HatchFillProperties.Empty );
            this.combineMode			= TerrainOp.Add;
            this.editInDialog			= false;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public TerrainFormDrainProperties(TerrainFormDrainProperties source) :
			base( source)
		{
			if(source == null)
				throw( new BaseArgumentNullException("source",
					"Trying to initialize a 'TerrainFormDrainProperties' object using a null reference."));

			height				= source.height;
			// The line is cloned so this copy and the source never share one Line2 that either
			// could change.
			line				= (Line2)source.line.Clone();
			segments			= source.segments;
			slope				= source.slope;
			fixLineProps		= new LineProperties(source.fixLineProps);
			fixFillProps		= new HatchFillProperties(source.fixFillProps);
            // editInDialog is copied here but never serialized, so after a save and reload it is
            // back to false.
            combineMode			= source.CombineMode;
			editInDialog		= source.editInDialog;
		}

		#region Serialization

		/// <summary>
		/// Initializes a TerrainFormDrainProperties instance.
		/// </summary>
		/// <param name="info">The SerializationInfo to use.</param>
		/// <param name="context">The StreamingContext to use.</param>
		protected TerrainFormDrainProperties( SerializationInfo info, StreamingContext context) : base( info, context)
		{
			// These keys must match the names written in GetObjectData; a missing key makes
			// GetValue throw and the whole load fails.
			height				= (double)info.GetValue("Height", typeof(double));
			line				= (Line2)info.GetValue("Line", typeof(Line2));
			segments			= (int)info.GetValue("Segments", typeof(int));
			slope				= (double)info.GetValue("Slope", typeof(double));
			fixLineProps		= (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
            combineMode			= (TerrainOp)info.GetValue("CombineMode", typeof(TerrainOp));
			// Only the fill style is guarded: if it cannot be read it is logged and replaced by a
			// default fill, so older files still load.
			try
			{
				// Data written before version 11 stored the fill as the older FillProperties type,
				// which is converted to HatchFillProperties here.
				if( DataVersion < DATAVERSION)
				{
#pragma warning disable CS0618
					fixFillProps		= new HatchFillProperties(
						(FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
#pragma warning restore CS0618
				}
				else
				{
					fixFillProps		= (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
				}
			}
			catch(Exception ex)
			{
				Logging.Log( this, ex);
				fixFillProps = new HatchFillProperties();
			}

		}
		#endregion //Serialization



		#region NESTED INTERFACE IMPLEMENTATIONS

		#region BaseProperties Overrides
		/// <summary>
		/// Copies all properites of this instance to another one destinated by the passed reference to 'CyDialogData'.
		/// </summary>
		/// <param name="destination">The destination' <see cref="CyDialogData"/> to reveice all properties.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
				throw( new BaseArgumentNullException("destination"));

			// Copying onto itself is skipped, so the clone calls below never run against the same
			// instance.
			if(destination == this)
				return;

			TerrainFormDrainProperties data = destination as TerrainFormDrainProperties;
			if(data == null)
				throw( new BaseArgumentException("Parameter has not type 'TerrainFormDrainProperties'.","destination"));

			base.CopyValuesTo( destination);

			data.height				= this.height;
			data.line				= (Line2)this.line.Clone();
			data.segments			= this.segments;
			data.slope				= this.slope;
			// The style objects are copied into the destination's existing instances rather than
			// replaced, so references held elsewhere stay valid.
			this.fixLineProps.CopyValuesTo( data.fixLineProps);
			this.fixFillProps.CopyValuesTo( data.fixFillProps);
            data.combineMode				= this.combineMode;
			data.editInDialog			= this.editInDialog;
		}
		#endregion //BaseProperties Overrides

		#region ICyDialogPageProvider Members
		/// <summary>
		/// Adds the pages.
		/// </summary>
		/// <param name="args">The args.</param>
		/// <returns></returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// The same event args go to both the adding and the added notifications, so handlers
			// of the second see the pages added by the first.
			AddDialogPagesEventArgs afArgs = new AddDialogPagesEventArgs(args);
			this.FireAddingDialogPages(afArgs);

			this.FireAddedDialogPages(afArgs);

			return true;
		}
		#endregion //ICyDialogPageProvider Members


		#region ICyDialogDefaultsProvider Members
		/// <summary>
		/// Reads the defaults.
		/// </summary>
		/// <param name="eventArgs">The event args.</param>
		/// <returns></returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool ok = true;

			// Get the key section
			CyConfigCategory key = eventArgs.ConfigCategory;
			if(key != null)
			{
				CyConfigOption opt;

				// Each missing or empty option falls back to a fixed value, so settings from an
				// earlier read never linger.
				opt = key.Options["Height"];
                if (opt != null && opt.Value != null)
                    this.height = (double)opt.Value;
                else
                    this.height = 1.0;

				opt = key.Options["Segments"];
                if (opt != null && opt.Value != null)
                    this.segments = (int)opt.Value;
                else
                    this.segments = 13;

				opt = key.Options["Slope"];
                if (opt != null && opt.Value != null)
                    this.slope = (double)opt.Value;
                else
                    this.slope = Math.PI/3.0;

				// Read line style defaults
				this.fixLineProps.ReadDefaults( eventArgs);

				// Read fill style defaults
				((FillProperties)this.fixFillProps).ReadDefaults( eventArgs);

				opt = key.Options["CombineMode"];
				if( opt != null && opt.Value != null)
                    this.combineMode = (TerrainOp)opt.Value;
				else
                    this.combineMode = TerrainOp.Add;
			}
			else
				ok = false;

			return ok;
		}

		/// <summary>
		/// Writes the defaults.
		/// </summary>
		/// <param name="eventArgs">The event args.</param>
		/// <returns></returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Get the key section
			CyConfigCategory key = eventArgs.ConfigCategory;
			if(key == null)
				return false;

			// write all other properties
			CyConfigOption opt;

			// The second index argument creates the option when it does not yet exist, so a first
			// save also stores every value.
			opt = key.Options["Height",true];
			if(opt != null)
				opt.Value = this.height;
			opt = key.Options["Segments",true];
			if(opt != null)
				opt.Value = this.segments;
			opt = key.Options["Slope",true];
			if(opt != null)
				opt.Value = this.slope;

			// write line style defaults
			this.fixLineProps.WriteDefaults( eventArgs);

			// write fill style defaults
			((FillProperties)this.fixFillProps).WriteDefaults( eventArgs);

			opt = key.Options["CombineMode",true];
			if(opt != null)
				opt.Value = this.combineMode;

			// All option values are only set in memory until this call persists the configuration;
			// its result is returned to the caller.
			return ((CyConfigBase)key).Configuration.PersistChanges();
		}
		#endregion //ICyDialogDefaultsProvider Members

        #region IPreviewable Members
        /// <summary>
        /// Sets or gets the preview 3d AEC Object.
        /// </summary>
        public TorvolioPreview Preview3D
        {
            get { return this.previewWindow3dAECObject; }
            set { this.previewWindow3dAECObject = value; }
        }


        /// <summary>
		/// Gets an instance of 'TerrainFormDrain' represented by this properties dialog
		/// </summary>
		public object PreviewObject
		{
			get { return this.previewTFD; }
		}

        /// <summary>
		/// Creates a new instance of the <see cref="TerrainFormDrain"/>-Object for preview. 
		/// This new object uses the current data of this properties class.
		/// </summary>
		public void	CreatePreviewObject()
		{
			if(this.previewWindow3dAECObject!=null)
			{
				// One preview object is built and then reused; later changes go through
				// UpdatePreviewObject.
				if(this.previewTFD == null)
				{
					this.previewTFD = new TerrainFormDrain(this);
				}
				this.previewWindow3dAECObject.Scene.ClearScene();
				this.previewWindow3dAECObject.Scene.AddObject(
					this.previewTFD.CreateVisualizationObject() );
				this.previewWindow3dAECObject.ShowAll();
			}
		}

		/// <summary>
		/// Updates the <see cref="TerrainFormDrain"/>-Object used for preview.
		/// </summary>
		/// <param name="eventArgs">Event data of the change notification.</param>
		public void	UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if(this.previewWindow3dAECObject!=null)
			{
				if(this.previewTFD == null)
				{
					this.previewTFD = new TerrainFormDrain(this);
				}
				else
				{
					this.previewTFD.ApplyDataToObject( this, eventArgs);
				}

				// Data is applied to the preview object on every change, but the scene is redrawn
				// only when page data changed.
				if(eventArgs.Reason!=DialogChangeReason.PageDataChanged) return;

				this.previewWindow3dAECObject.Scene.ClearScene();
				this.previewWindow3dAECObject.Scene.AddObject(
					this.previewTFD.GetVisualizationObject() );
				this.previewWindow3dAECObject.ShowAll();
				this.previewWindow3dAECObject.Refresh();
			}
		}
		#endregion //IPreviewable Members
		#endregion NESTED INTERFACE IMPLEMENTATIONS


		/// <summary>
		/// Creates a copy of the 'TerrainFormDrainProperties'.
		/// </summary>
		/// <returns>A new 'TerrainFormDrainProperties'.</returns>
		public override object Clone()
		{
			return new TerrainFormDrainProperties( this);
		}


		#region ISerializable Members
		/// <summary>
		/// Called if this instance should be serialized.
		/// </summary>
		/// <param name="info">The SerializationInfo to use.</param>
		/// <param name="context">The StreamingContext to use.</param>
		public override void GetObjectData( SerializationInfo info, StreamingContext context)
		{
			// The version is set before the base class writes it, so a saved file always records
			// version 11 and the fill is read back as HatchFillProperties.
			this.DataVersion	= DATAVERSION;

			base.GetObjectData( info, context);

			info.AddValue("Height", this.height);
			info.AddValue("Line", this.line);
			info.AddValue("Segments", this.segments);
			info.AddValue("Slope", this.slope);
			info.AddValue("LineProps", this.fixLineProps);
			// The fill is written as HatchFillProperties, matching what the loader reads for
			// version 11 and later.
			info.AddValue("FillProps", this.fixFillProps);
			info.AddValue("CombineMode", this.combineMode);
		}
		#endregion //ISerializable Members


		#region PROPERTIES
		
		/// <summary>
		/// Height of the proposed 3D terrain model
		/// </summary>
		public double Height
		{
			get { return this.height; }
			set{ this.height = value; }
		}

		/// <summary>
		/// 2D line
		/// </summary>
		public Line2 Line
		{
			// The stored Line2 is returned and stored by reference, not copied.
			get { return this.line;}
			set { this.line = value;}
		}

		/// <summary>
		/// Number of segments
		/// </summary>
		public int Segments
		{
			get { return this.segments;}
			set { this.segments = value;}
		}

		/// <summary>
		/// Slope of the terrain's sides in radians (default PI/3, i.e. 60 degrees)
		/// </summary>
		public double Slope
		{
			get { return this.slope;}
			set { this.slope = value;}
		}

		/// <summary>
		/// Gets the line style.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.fixLineProps; }
		}

		/// <summary>
		/// Gets the fill style.
		/// </summary>
		public HatchFillProperties FillProps
		{
			get { return this.fixFillProps; }
		}

		/// <summary>
		/// Sets or gets how to combine the edited secondary surface with the primary surface
		/// </summary>
		public TerrainOp CombineMode
		{
			get {return this.combineMode;}
			set {this.combineMode = value;}
		}

		/// <summary>
		/// Sets or gets whether the dialog should be shown for a newly created terrain form.
		/// </summary>
		public bool EditInDialog
		{
			get { return this.editInDialog; }
			set { this.editInDialog = value; }
		}
		#endregion //PROPERTIES
	}
	#endregion //Class TerrainFormDrainProperties
}
