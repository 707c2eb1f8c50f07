using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.Preview;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyVisu.Public;
using Util = Torvolio.PrilaZo.Serialization.Util;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// The properties of the terrain form hill.
	/// </summary>
    [Serializable]
	[ClassVersion(11)]
	public class TerrainFormHillProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		/// <summary>
		/// Private class fields.
		/// </summary>
		private double height;
		private Rect2 rect;
		private int segments;
		private TorvolioPreview preview3D = null;
		private TerrainFormHill previewObject = null;
		private const int dataVersion = 11;
		private LineProperties lineProps;
		private HatchFillProperties fillProps;
		private TerrainOp combineMode;
		private bool editInDialog;

		/// <summary>
		/// Initializes a new instance of the TerrainFormHillProperties class.
		/// </summary>
		public TerrainFormHillProperties() : base(typeof(TerrainFormHill), 0)
		{
			height = 1;
			// The default footprint is a 6 by 6 square whose left-bottom corner is at (-3, 3), so
			// the hill is centred on the x axis but not on y.
			rect = new Rect2(-3.0, 3.0, 6.0, 6.0);
			// This constructor starts with 13 segments, while ReadDefaults falls back to 12 when
			// no stored value exists.
			segments = 13;
			this.lineProps = new LineProperties(LineProperties.Default);
			this.fillProps = new HatchFillProperties(HatchFillProperties.Empty);
			this.combineMode = TerrainOp.Add;
			this.editInDialog = false;
		}

		/// <summary>
		/// Initializes a new instance of the TerrainFormHillProperties class.
		/// </summary>
		/// <param name="source">The source instance from which the new properties are initialized.</param>
		public TerrainFormHillProperties(TerrainFormHillProperties source) : base(source)
		{
			if (source == null) throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormHillProperties' object using a null reference.");
			this.height = source.height;
			this.rect = new Rect2(source.rect);
			this.segments = source.segments;
			this.lineProps = new LineProperties(source.lineProps);
			this.fillProps = new HatchFillProperties(source.fillProps);
			this.combineMode = source.CombineMode;
			this.editInDialog = source.editInDialog;
		}

		////////////////////////////////////////////////////////////////////////////
		// Serializing ...
		protected TerrainFormHillProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.height = (double)info.GetValue("Height", typeof(double));
			// The integer "Rect" value is always read first, because its coordinates become the
			// fallback if the precise "RectF" entry is absent.
			Rectangle rect = (Rectangle)info.GetValue("Rect", typeof(Rectangle));
			// When "RectF" is missing, the fractional parts are lost: a stored rectangle of -2.5
			// by 6.4 comes back as -2 by 6.
			this.rect = (Rect2)Util.Deserialize(info, "RectF", new Rect2(rect.X, rect.Y, rect.Width, rect.Height));
			this.segments = (int)info.GetValue("Segments", typeof(int));
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.combineMode = (TerrainOp)info.GetValue("CombineMode", typeof(TerrainOp));
			try
			{
				// Data versions below 11 stored a plain FillProperties, which is wrapped here into
				// the hatch fill type.
				if (base.DataVersion < 11)
				{
					this.fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
				}
				else
				{
					this.fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				this.fillProps = new HatchFillProperties();
			}
		}

		/// <summary>
		/// Copy a TerrainFormHillProperties class instance.
		/// </summary>
		/// <param name="destination">The destination instance which will receive the current property values.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) throw new BaseArgumentNullException("destination");
			// Copying onto itself would gain nothing, so it returns before the cast and the base
			// copy.
			if (destination == this) return;
			// A direct cast throws on a wrong type before the null check below can run.
			TerrainFormHillProperties a = (TerrainFormHillProperties)destination;
			if (a == null) throw new BaseArgumentException("Parameter has not type 'TerrainFormHillProperties'.", "destination");

			// Call the base class instance
			base.CopyValuesTo(destination);

			// Copy the local class fields
			a.height = this.height;
			// The rectangle, line and fill are copied into the destination's existing instances
			// rather than shared, so the two objects stay independent.
			this.rect.CopyValuesTo(a.rect);
			a.segments = this.segments;
			this.lineProps.CopyValuesTo(a.lineProps);
			this.fillProps.CopyValuesTo(a.fillProps);
			a.combineMode = this.combineMode;
			a.editInDialog = this.editInDialog;
		}

		/// <summary>
		/// Adds user dialog pages needed to edit this object.
		/// </summary>
		/// <param name="args">The event arguments provided by the building pages event.</param>
		/// <returns>Success state.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// Both the adding and the added events are fired with the same argument, so handlers
			// of the second see the pages added by the first.
			AddDialogPagesEventArgs arg = new AddDialogPagesEventArgs(args);
			this.FireAddingDialogPages(arg);
			this.FireAddedDialogPages(arg);
			return true;
		}

		#region ICyDialogDefaultsProvider Members

		/// <summary>
		/// Read in the default values of the terrain function.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Check transferred arguments
			bool success = true;
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat != null)
			{
				CyConfigOption op;

				// Terrain parameters
				op = cat.Options["Height"];
				// Every missing or empty option resets its field to a fixed default, so leftover
				// values from an earlier read are not kept.
				if (op != null && op.Value != null)
				{
					this.height = (double)op.Value;
				}
				else
				{
					this.height = 1.0;
				}
				op = cat.Options["Segments"];
				if (op != null && op.Value != null)
				{
					this.segments = (int)op.Value;
				}
				else
				{
					this.segments = 12;
				}

				// 2D part
				this.lineProps.ReadDefaults(eventArgs);
				this.fillProps.ReadDefaults(eventArgs);

				op = cat.Options["CombineMode"];
				if (op != null && op.Value != null)
				{
					this.combineMode = (TerrainOp)op.Value;
				}
				else
				{
					this.combineMode = TerrainOp.Add;
				}
			}
			else
			{
				success = false;
			}
			return success;
		}

		/// <summary>
		/// Write the default values of the terrain function to the configuration.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Check transferred arguments
			CyConfigCategory cat = eventArgs.ConfigCategory;
			// Nothing is written when there is no category, and false tells the caller that no
			// defaults were stored.
			if (cat == null) return false;

			CyConfigOption op;

			// Terrain parameters
			op = cat.Options["Height", true];
			if (op != null)
			{
				op.Value = this.height;
			}
			op = cat.Options["Segments", true];
			if (op != null)
			{
				op.Value = this.segments;
			}
			// 2D part
			this.lineProps.WriteDefaults(eventArgs);
			this.fillProps.WriteDefaults(eventArgs);

			op = cat.Options["CombineMode", true];
			if (op != null)
			{
				op.Value = this.combineMode;
			}
			// The result reflects only whether the configuration could be persisted.
			return cat.Configuration.PersistChanges();
		}
		#endregion

		#region ICyDialogPreviewProvider Members

		/// <summary>
		/// Preview Interface
		/// </summary>
		public TorvolioPreview Preview3D
		{
			get { return preview3D; }
			set { preview3D = value; }
		}

		public object PreviewObject
		{
			get { return previewObject; }
		}

		/// <summary>
		/// Creates the preview object.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (preview3D != null)
			{
				// The preview object is created only once; later calls reuse it and rebuild only
				// the scene.
				if (previewObject == null)
				{
					previewObject = new TerrainFormHill(this);
				}
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary>
		/// Updates the preview object.
		/// </summary>
		/// <param name="eventArgs">The change event arguments.</param>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (preview3D != null)
			{
				if (previewObject == null)
				{
					previewObject = new TerrainFormHill(this);
				}
				else
				{
					previewObject.ApplyDataToObject(this, eventArgs);
				}
				// Plain value changes update the existing object only; the scene is rebuilt just
				// on commit.
				if (eventArgs.Reason == DialogChangeReason.Commit)
				{
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
					preview3D.ShowAll();
					preview3D.Refresh();
				}
			}
		}
		#endregion

		#region ICloneable Members
		/// <summary>
		/// Override of Clone.
		/// </summary>
		/// <returns>The cloned object.</returns>
		public override object Clone()
		{
			return new TerrainFormHillProperties(this);
		}
		#endregion

		#region ISerializable Members
		/// <summary>
		/// Implementation of ISerializable
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Alwas write the current data version.
			base.DataVersion = dataVersion;
			base.GetObjectData(info, context);

			info.AddValue("Height", this.height);
			info.AddValue("Segments", this.segments);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("FillProps", this.fillProps);
			info.AddValue("CombineMode", this.combineMode);

			// The rectangle is written twice: truncated to integers under "Rect" and exact under
			// "RectF", so readers without "RectF" still get a value.
			Rectangle rect = new Rectangle((int)this.rect.leftBottom.x, (int)this.rect.leftBottom.y,
				(int)this.rect.Width, (int)this.rect.Height);
			info.AddValue("Rect", rect);
			info.AddValue("RectF", this.rect);
		}
		#endregion

		#region Properties
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		public Rect2 Rect
		{
			get { return this.rect; }
			set { this.rect = value; }
		}

		public int Segments
		{
			get { return this.segments; }
			set { this.segments = value; }
		}

		public LineProperties LineProps
		{
			get { return this.lineProps; }
		}

		public HatchFillProperties FillProps
		{
			get { return this.fillProps; }
		}

		public TerrainOp CombineMode
		{
			get { return this.combineMode; }
			set { this.combineMode = value; }
		}

		/// <summary>
		/// Gets or sets the flag for the editing of the hill in the dialog.
		/// </summary>
		public bool EditInDialog
		{
			get { return this.editInDialog; }
			set { this.editInDialog = value; }
		}
        #endregion //Properties
    }
}
