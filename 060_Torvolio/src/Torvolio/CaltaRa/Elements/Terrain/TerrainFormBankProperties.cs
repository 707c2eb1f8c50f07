/*
 * Holds the editable settings of a terrain shape element: height, a 2D base line, segment count,
 * slope angle, outline and hatch fill styles, and the terrain combine operation. The settings move
 * along four paths: copying (copy constructor, Clone, CopyValuesTo), binary serialization, reading
 * and writing dialog defaults in a config category, and a 3D dialog preview. A TerrainFormBank
 * built from these settings is the preview object. The dialog must set Preview3D before
 * CreatePreviewObject or UpdatePreviewObject do anything. EditInDialog is copied but is neither
 * serialized nor stored as a default.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Terrain {
	// ==============================================================================================

	[Serializable]
	[ClassVersion(10)]
	public class TerrainFormBankProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider,
		ICyDialogPreviewProvider {

		// ------------------------------------------------------------------------------------------

		private double height;
		private Line2 line;
		private int segments;
		/// <summary>
		/// Default is Math.PI / 3, which is 60 degrees expressed in radians.
		/// </summary>
		private double slope;
		private Torvolio.Preview.TorvolioPreview preview3D;
		/// <summary>
		/// Built lazily from these settings the first time a preview is needed; copies and
		/// deserialized objects start with it null.
		/// </summary>
		private TerrainFormBank previewObject;
		/// <summary>
		/// Readonly: CopyValuesTo writes into the destination's existing style objects instead of
		/// replacing them, so references handed out by LineProps and FillProps stay valid after a
		/// copy.
		/// </summary>
		private readonly LineProperties lineProps;
		private readonly HatchFillProperties fillProps;
		private Model.BTerrain.TerrainOp combineMode;
		/// <summary>
		/// Only the copy constructor and CopyValuesTo carry this flag; after deserialization it is
		/// false.
		/// </summary>
		private bool editInDialog;

		private const int CurrentVersion = 10;

		// ------------------------------------------------------------------------------------------

		public TerrainFormBankProperties() : base(typeof(TerrainFormBank), 0) {

			height = 1.0;
			line = new Line2(-2.5, 0, 2.5, 0);
			// The constructor starts with 13 segments, as ReadDefaults does when the stored option
			// is missing.
			segments = 13;
			slope = Math.PI / 3.0;
			preview3D = null;
			previewObject = null;
			lineProps = new LineProperties(LineProperties.Default);
			fillProps = new HatchFillProperties(HatchFillProperties.Empty);
			combineMode = Model.BTerrain.TerrainOp.Add;
			editInDialog = false;
		}

		// ------------------------------------------------------------------------------------------

		public TerrainFormBankProperties(TerrainFormBankProperties source) : base(source) {

			if (source == null) {
				throw new Torvolio.PrilaZo.BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormBankProperties' object using a null reference.");
			}

			height = source.height;
			// The line is cloned so that a later change to one object's Line2, such as a
			// translate, does not move the other's. Preview3D and PreviewObject are left null in
			// the copy.
			line = (Line2)source.line.Clone();
			segments = source.segments;
			slope = source.slope;
			lineProps = new LineProperties(source.lineProps);
			fillProps = new HatchFillProperties(source.fillProps);
			combineMode = source.CombineMode;
			editInDialog = source.editInDialog;
		}

		// ------------------------------------------------------------------------------------------

		// Deserialization
		protected TerrainFormBankProperties(SerializationInfo info, StreamingContext context) : base(info, context) {

			height = (double)info.GetValue("Height", typeof(Double));
			line = (Line2)info.GetValue("Line", typeof(Line2));
			segments = (int)info.GetValue("Segments", typeof(int));
			slope = (double)info.GetValue("Slope", typeof(Double));
			lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			// A failure while reading the fill must not abort loading, so it is caught and the
			// fill falls back to an empty HatchFillProperties.
			try {
				// Data version below 11 may hold the fill as plain FillProperties, which is wrapped
				// into a HatchFillProperties here.
				if (DataVersion < 11) {
					// Read as object so that both stored types can be accepted and then checked
					// with "is".
					object storedFill = info.GetValue("FillProps", typeof(object));
					if (storedFill is HatchFillProperties) {
						fillProps = (HatchFillProperties)storedFill;
					} else {
						fillProps = new HatchFillProperties((FillProperties)storedFill);
					}
				} else {
					fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
				}
			} catch (Exception e) {
				// EditInDialog is not read here, so it keeps its default of false.
				Logging.Log(this, e);
				fillProps = new HatchFillProperties();
			}
			combineMode = (Model.BTerrain.TerrainOp)info.GetValue("CombineMode", typeof(Model.BTerrain.TerrainOp));
		}

		// ------------------------------------------------------------------------------------------

		public override void CopyValuesTo(CyDialogData destination) {

			if (destination == null) {
				throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");
			}
			if (destination == this) {
				// Copying onto itself is a no-op, so the style objects are never made to copy into
				// themselves.
				return;
			}

			TerrainFormBankProperties dest = destination as TerrainFormBankProperties;
			if (dest == null) {
				throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'TerrainFormBankProperties'.", "destination");
			}

			// Base values are copied first, and only after the type check has passed, so a
			// destination of the wrong type is never partly overwritten.
			base.CopyValuesTo(destination);

			// my members:
			dest.height = height;
			dest.line = (Line2)line.Clone();
			dest.segments = segments;
			dest.slope = slope;
			lineProps.CopyValuesTo(dest.lineProps);
			fillProps.CopyValuesTo(dest.fillProps);
			dest.combineMode = combineMode;
			dest.editInDialog = editInDialog;
		}

		// ------------------------------------------------------------------------------------------

		#region ICyDialogPageProvider Members

		public bool AddDialogPages(CyDialogPageArgs args) {

			AddDialogPagesEventArgs pageArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(pageArgs);
			FireAddedDialogPages(pageArgs);
			return true;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {

			// Returns false and leaves every field unchanged when the event carries no config
			// category.
			bool result = true;
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null) {
				CyConfigOption opt;

				// A missing or null option resets the field to its constructor default, so no
				// value survives from an earlier read. The casts unbox, so a stored value must
				// have exactly the field's type or an InvalidCastException follows. The base line
				// is never read from the defaults.
				opt = configCategory.Options["Height"];
				if (opt != null && opt.Value != null) {
					height = (double)opt.Value;
				} else {
					height = 1.0;
				}
				opt = configCategory.Options["Segments"];
				if (opt != null && opt.Value != null) {
					segments = (int)opt.Value;
				} else {
					segments = 13;
				}
				opt = configCategory.Options["Slope"];
				if (opt != null && opt.Value != null) {
					slope = (double)opt.Value;
				} else {
					slope = Math.PI / 3.0;
				}
				lineProps.ReadDefaults(eventArgs);
				fillProps.ReadDefaults(eventArgs);
				opt = configCategory.Options["CombineMode"];
				if (opt != null && opt.Value != null) {
					combineMode = (Model.BTerrain.TerrainOp)opt.Value;
				} else {
					combineMode = Model.BTerrain.TerrainOp.Add;
				}
			} else {
				result = false;
			}
			return result;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {

			// Returns false without writing anything when no category is supplied.
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null) {
				return false;
			}

			CyConfigOption opt;

			// The lookup passes true as its second argument; an option that still comes back null
			// is skipped silently.
			opt = configCategory.Options["Height", true];
			if (opt != null) {
				opt.Value = height;
			}
			opt = configCategory.Options["Segments", true];
			if (opt != null) {
				opt.Value = segments;
			}
			opt = configCategory.Options["Slope", true];
			if (opt != null) {
				opt.Value = slope;
			}
			lineProps.WriteDefaults(eventArgs);
			fillProps.WriteDefaults(eventArgs);
			opt = configCategory.Options["CombineMode", true];
			if (opt != null) {
				opt.Value = combineMode;
			}

			// The result comes from persisting the whole configuration, not just from the options
			// set here.
			return configCategory.Configuration.PersistChanges();
		}

		/// <summary>
		/// A CyDialog sets a 3D preview if the object's dialog has 3D previews.
		/// </summary>
		public Torvolio.Preview.TorvolioPreview Preview3D {
			get {
				return preview3D;
			}
			set {
				preview3D = value;
			}
		}

		/// <summary>
		/// Object, that is previewed for visual feedback when changing dialog values. If this is null,
		/// previews of all PageControls must be handled seperately (not recommended).
		/// The PreviewObject must support cloning (ICloneable) and data-change-notification via
		/// CyCore.BaseObject.ApplyDataToObject(...).
		/// </summary>
		public object PreviewObject {
			get {
				return previewObject;
			}
		}

		/// <summary>
		/// Has no effect while Preview3D is null. Otherwise it builds the preview object once, then
		/// replaces the whole scene with a newly created visualization of it.
		/// </summary>
		public void CreatePreviewObject() {

			if (preview3D != null) {
				if (previewObject == null) {
					previewObject = new TerrainFormBank(this);
				}
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary>
		/// The first call builds the preview object from these settings; later calls push the
		/// current values into it. The scene is rebuilt only when the change reason is OK, and it
		/// uses GetVisualizationObject, which may return a cached visualization.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs) {

			if (preview3D != null) {
				if (previewObject == null) {
					previewObject = new TerrainFormBank(this);
				} else {
					previewObject.ApplyDataToObject(this, eventArgs);
				}
				if (eventArgs.Reason == DialogChangeReason.OK) {
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
					preview3D.ShowAll();
					preview3D.Refresh();
				}
			}
		}

		#endregion ICyDialogPageProvider Members

		// ------------------------------------------------------------------------------------------

		public override object Clone() {

			return new TerrainFormBankProperties(this);
		}

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Our implementation of Serializable.GetObjectData(...). Serializes
		/// all object-stuff.
		/// </summary>
		/// <param name="info">Serialization-target.</param>
		/// <param name="context">Our current (serialization) context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {

			// The version is stamped before the base call so the base sees the current version.
			// EditInDialog is not written.
			this.DataVersion = CurrentVersion;
			base.GetObjectData(info, context);

			// my members:
			info.AddValue("Height", height);
			info.AddValue("Line", line);
			info.AddValue("Segments", segments);
			info.AddValue("Slope", slope);
			info.AddValue("LineProps", lineProps);
			info.AddValue("FillProps", fillProps);
			info.AddValue("CombineMode", combineMode);
		}

		// ------------------------------------------------------------------------------------------

		public double Height {
			get {
				return height;
			}
			set {
				height = value;
			}
		}

		/// <summary>
		/// Returns the stored instance itself, so a caller that changes the returned line changes
		/// these settings directly.
		/// </summary>
		public Line2 Line {
			get {
				return line;
			}
			set {
				line = value;
			}
		}

		public int Segments {
			get {
				return segments;
			}
			set {
				segments = value;
			}
		}

		public double Slope {
			get {
				return slope;
			}
			set {
				slope = value;
			}
		}

		public LineProperties LineProps {
			get {
				return lineProps;
			}
		}

        public Torvolio.CyCore.Hatchures.HatchFillProperties FillProps {
			get {
				return fillProps;
			}
		}

		public Model.BTerrain.TerrainOp CombineMode {
			get {
				return combineMode;
			}
			set {
				combineMode = value;
			}
		}

		public bool EditInDialog {
			get {
				return editInDialog;
			}
			set {
				editInDialog = value;
			}
		}
	}
}
