/*
 * Dialog page that edits a PathConstructionProperties object: profile type, width and height, an
 * optional segment length, the material, and a cross-section profile that can be loaded from a
 * catalog file and rotated. OnInitDialogPage caches the object from Data, and UpdateDialogData
 * copies values between it and the controls in the direction its flag selects. The width, height,
 * type, file and rotate handlers change the profile face directly and then report a page change.
 * Setting a control fires its handler, so every such write happens while updatingDialogData is
 * true, and the handlers return at once while it is set.
 */
#region Using

using System;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyGUI.Controls;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Materials;

using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

#endregion

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
	public partial class PathConstructionPropertiesPage : CyUserDialogPage
	{
		#region Fields

		private IContainer components;
		private NumericEditor numWidth;
		private NumericEditor numHeight;
		private GroupBox grpLayoutSettings;
		private Label label2;
		private Label lblWidth;
		private GroupBox grpProfile;
		private Label lblPreview;
		private Label lblRotate;
		private Button btnRotRight45;
		private Button btnRotRight30;
		private Button btnRotLeft45;
		private Button btnRotRight90;
		private Button btnRotLeft30;
		private SketchProfile sketchProfile;
		private Button btnRotLeft90;
		private Label lblFileSelector;
		private CatalogFileSelector catalogFileSelector;
		private Label lblType;
		private ComboBox cboSimpleProfile;
		private Label label1;
		private AECMaterialSelector aecMaterialSelectorFold;
		private TextureTransformSelector textureTransformSelectorFold;
		private CheckBox chkSegmentLength;
		private NumericEditor numSegemtLength;

		private PathConstructionProperties properties;

		#endregion

		#region Constructors

		public PathConstructionPropertiesPage()
			: this(false)
		{
		}

		/// <summary>
		/// With preInitialize, only size and caption are read from resources and the controls are
		/// not built; PostInitialize builds them later.
		/// </summary>
		public PathConstructionPropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;

				ResourceManager resources = new ResourceManager(typeof(PathConstructionPropertiesPage));

				preInitSize = (Size)(resources.GetObject("$this.Size"));
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		#endregion

		#region Methods

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout. numHeight is also wired to numWidth_ValueChanged, so both size editors
		/// share one handler. The type list gets three entries, and the third (index 2) is the one
		/// that enables the profile group.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(PathConstructionPropertiesPage));
		    this.numWidth = new CyGUI.Controls.NumericEditor();
		    this.numHeight = new CyGUI.Controls.NumericEditor();
		    this.grpLayoutSettings = new System.Windows.Forms.GroupBox();
		    this.chkSegmentLength = new System.Windows.Forms.CheckBox();
		    this.numSegemtLength = new CyGUI.Controls.NumericEditor();
		    this.label1 = new System.Windows.Forms.Label();
		    this.aecMaterialSelectorFold = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
		    this.textureTransformSelectorFold = new CyCore.Graphics3D.TextureTransformSelector();
		    this.grpProfile = new System.Windows.Forms.GroupBox();
		    this.lblPreview = new System.Windows.Forms.Label();
		    this.lblRotate = new System.Windows.Forms.Label();
		    this.btnRotRight45 = new System.Windows.Forms.Button();
		    this.btnRotRight30 = new System.Windows.Forms.Button();
		    this.btnRotLeft45 = new System.Windows.Forms.Button();
		    this.btnRotRight90 = new System.Windows.Forms.Button();
		    this.btnRotLeft30 = new System.Windows.Forms.Button();
		    this.sketchProfile = new CyGUI.Sketches.SketchProfile();
		    this.btnRotLeft90 = new System.Windows.Forms.Button();
		    this.lblFileSelector = new System.Windows.Forms.Label();
		    this.catalogFileSelector = new CyGUI.Controls.CatalogFileSelector();
		    this.lblType = new System.Windows.Forms.Label();
		    this.cboSimpleProfile = new System.Windows.Forms.ComboBox();
		    this.label2 = new System.Windows.Forms.Label();
		    this.lblWidth = new System.Windows.Forms.Label();
		    this.grpLayoutSettings.SuspendLayout();
		    this.grpProfile.SuspendLayout();
		    ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
		    ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
		    ((System.ComponentModel.ISupportInitialize)(this.numSegemtLength)).BeginInit();
		    ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorFold)).BeginInit();
		    ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
		    this.SuspendLayout();
		    // 
		    // numWidth
		    // 
		    this.numWidth.BackColor = System.Drawing.Color.Transparent;
		    resources.ApplyResources(this.numWidth, "numWidth");
		    this.numWidth.Name = "numWidth";
		    this.numWidth.ValueType = CyGUI.Controls.NumericValueType.Linear;
		    this.numWidth.ValueChanged += new System.EventHandler(this.numWidth_ValueChanged);
		    // 
		    // numHeight
		    // 
		    this.numHeight.BackColor = System.Drawing.Color.Transparent;
		    resources.ApplyResources(this.numHeight, "numHeight");
		    this.numHeight.Name = "numHeight";
		    this.numHeight.ValueType = CyGUI.Controls.NumericValueType.Linear;
		    this.numHeight.ValueChanged += new System.EventHandler(this.numWidth_ValueChanged);
		    // 
		    // grpLayoutSettings
		    // 
		    this.grpLayoutSettings.Controls.Add(this.chkSegmentLength);
		    this.grpLayoutSettings.Controls.Add(this.numSegemtLength);
		    this.grpLayoutSettings.Controls.Add(this.label1);
		    this.grpLayoutSettings.Controls.Add(this.aecMaterialSelectorFold);
		    this.grpLayoutSettings.Controls.Add(this.textureTransformSelectorFold);
		    this.grpLayoutSettings.Controls.Add(this.grpProfile);
		    this.grpLayoutSettings.Controls.Add(this.lblType);
		    this.grpLayoutSettings.Controls.Add(this.cboSimpleProfile);
		    this.grpLayoutSettings.Controls.Add(this.label2);
		    this.grpLayoutSettings.Controls.Add(this.lblWidth);
		    this.grpLayoutSettings.Controls.Add(this.numWidth);
		    this.grpLayoutSettings.Controls.Add(this.numHeight);
		    resources.ApplyResources(this.grpLayoutSettings, "grpLayoutSettings");
		    this.grpLayoutSettings.Name = "grpLayoutSettings";
		    this.grpLayoutSettings.TabStop = false;
		    // 
		    // chkSegmentLength
		    // 
		    resources.ApplyResources(this.chkSegmentLength, "chkSegmentLength");
		    this.chkSegmentLength.Name = "chkSegmentLength";
		    this.chkSegmentLength.UseVisualStyleBackColor = true;
		    // 
		    // numSegemtLength
		    // 
		    this.numSegemtLength.BackColor = System.Drawing.Color.Transparent;
		    resources.ApplyResources(this.numSegemtLength, "numSegemtLength");
		    this.numSegemtLength.Name = "numSegemtLength";
		    this.numSegemtLength.ValueType = CyGUI.Controls.NumericValueType.Linear;
		    // 
		    // label1
		    // 
		    resources.ApplyResources(this.label1, "label1");
		    this.label1.Name = "label1";
		    // 
		    // aecMaterialSelectorFold
		    // 
		    this.aecMaterialSelectorFold.DynamicList = false;
		    resources.ApplyResources(this.aecMaterialSelectorFold, "aecMaterialSelectorFold");
		    this.aecMaterialSelectorFold.Name = "aecMaterialSelectorFold";
		    // 
		    // textureTransformSelectorFold
		    // 
		    resources.ApplyResources(this.textureTransformSelectorFold, "textureTransformSelectorFold");
		    this.textureTransformSelectorFold.Name = "textureTransformSelectorFold";
		    this.textureTransformSelectorFold.TextureTransform = null;
		    // 
		    // grpProfile
		    // 
		    this.grpProfile.Controls.Add(this.lblPreview);
		    this.grpProfile.Controls.Add(this.lblRotate);
		    this.grpProfile.Controls.Add(this.btnRotRight45);
		    this.grpProfile.Controls.Add(this.btnRotRight30);
		    this.grpProfile.Controls.Add(this.btnRotLeft45);
		    this.grpProfile.Controls.Add(this.btnRotRight90);
		    this.grpProfile.Controls.Add(this.btnRotLeft30);
		    this.grpProfile.Controls.Add(this.sketchProfile);
		    this.grpProfile.Controls.Add(this.btnRotLeft90);
		    this.grpProfile.Controls.Add(this.lblFileSelector);
		    this.grpProfile.Controls.Add(this.catalogFileSelector);
		    resources.ApplyResources(this.grpProfile, "grpProfile");
		    this.grpProfile.Name = "grpProfile";
		    this.grpProfile.TabStop = false;
		    // 
		    // lblPreview
		    // 
		    resources.ApplyResources(this.lblPreview, "lblPreview");
		    this.lblPreview.Name = "lblPreview";
		    // 
		    // lblRotate
		    // 
		    resources.ApplyResources(this.lblRotate, "lblRotate");
		    this.lblRotate.Name = "lblRotate";
		    // 
		    // btnRotRight45
		    // 
		    resources.ApplyResources(this.btnRotRight45, "btnRotRight45");
		    this.btnRotRight45.Name = "btnRotRight45";
		    this.btnRotRight45.UseVisualStyleBackColor = true;
		    this.btnRotRight45.Click += new System.EventHandler(this.btnRotRight45_Click);
		    // 
		    // btnRotRight30
		    // 
		    resources.ApplyResources(this.btnRotRight30, "btnRotRight30");
		    this.btnRotRight30.Name = "btnRotRight30";
		    this.btnRotRight30.UseVisualStyleBackColor = true;
		    this.btnRotRight30.Click += new System.EventHandler(this.btnRotRight30_Click);
		    // 
		    // btnRotLeft45
		    // 
		    resources.ApplyResources(this.btnRotLeft45, "btnRotLeft45");
		    this.btnRotLeft45.Name = "btnRotLeft45";
		    this.btnRotLeft45.UseVisualStyleBackColor = true;
		    this.btnRotLeft45.Click += new System.EventHandler(this.btnRotLeft45_Click);
		    // 
		    // btnRotRight90
		    // 
		    resources.ApplyResources(this.btnRotRight90, "btnRotRight90");
		    this.btnRotRight90.Name = "btnRotRight90";
		    this.btnRotRight90.UseVisualStyleBackColor = true;
		    this.btnRotRight90.Click += new System.EventHandler(this.btnRotRight90_Click);
		    // 
		    // btnRotLeft30
		    // 
		    resources.ApplyResources(this.btnRotLeft30, "btnRotLeft30");
		    this.btnRotLeft30.Name = "btnRotLeft30";
		    this.btnRotLeft30.UseVisualStyleBackColor = true;
		    this.btnRotLeft30.Click += new System.EventHandler(this.btnRotLeft30_Click);
		    // 
		    // sketchProfile
		    // 
		    resources.ApplyResources(this.sketchProfile, "sketchProfile");
		    this.sketchProfile.BackColor = System.Drawing.Color.White;
		    this.sketchProfile.DecimalPlaces = 0;
		    this.sketchProfile.Name = "sketchProfile";
		    this.sketchProfile.VirtualSize = new System.Drawing.Size(167, 167);
		    // 
		    // btnRotLeft90
		    // 
		    resources.ApplyResources(this.btnRotLeft90, "btnRotLeft90");
		    this.btnRotLeft90.Name = "btnRotLeft90";
		    this.btnRotLeft90.UseVisualStyleBackColor = true;
		    this.btnRotLeft90.Click += new System.EventHandler(this.btnRotLeft90_Click);
		    // 
		    // lblFileSelector
		    // 
		    resources.ApplyResources(this.lblFileSelector, "lblFileSelector");
		    this.lblFileSelector.Name = "lblFileSelector";
		    // 
		    // catalogFileSelector
		    // 
		    this.catalogFileSelector.DisplayFilter = null;
		    resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
		    this.catalogFileSelector.Name = "catalogFileSelector";
		    this.catalogFileSelector.SplitButton = false;
		    this.catalogFileSelector.UseVisualStyleBackColor = true;
		    this.catalogFileSelector.FileChanged += new CyGUI.Controls.FileChangedEventHandler(this.catalogFileSelector_FileChanged);
		    // 
		    // lblType
		    // 
		    resources.ApplyResources(this.lblType, "lblType");
		    this.lblType.Name = "lblType";
		    // 
		    // cboSimpleProfile
		    // 
		    this.cboSimpleProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		    this.cboSimpleProfile.FormattingEnabled = true;
		    this.cboSimpleProfile.Items.AddRange(new object[] {
            resources.GetString("cboSimpleProfile.Items"),
            resources.GetString("cboSimpleProfile.Items1"),
            resources.GetString("cboSimpleProfile.Items2")});
		    resources.ApplyResources(this.cboSimpleProfile, "cboSimpleProfile");
		    this.cboSimpleProfile.Name = "cboSimpleProfile";
		    this.cboSimpleProfile.SelectedIndexChanged += new System.EventHandler(this.comboBox_SelectedIndexChanged);
		    // 
		    // label2
		    // 
		    resources.ApplyResources(this.label2, "label2");
		    this.label2.Name = "label2";
		    // 
		    // lblWidth
		    // 
		    resources.ApplyResources(this.lblWidth, "lblWidth");
		    this.lblWidth.Name = "lblWidth";
		    // 
		    // PathConstructionPropertiesPage
		    // 
		    this.Controls.Add(this.grpLayoutSettings);
		    this.Name = "PathConstructionPropertiesPage";
		    resources.ApplyResources(this, "$this");
		    this.grpLayoutSettings.ResumeLayout(false);
		    this.grpLayoutSettings.PerformLayout();
		    this.grpProfile.ResumeLayout(false);
		    this.grpProfile.PerformLayout();
		    ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
		    ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
		    ((System.ComponentModel.ISupportInitialize)(this.numSegemtLength)).EndInit();
		    ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorFold)).EndInit();
		    ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
		    this.ResumeLayout(false);

		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// Kept for all later handlers. The material selector is filled only when there is at
			// least one material, and it selects the first.
			properties = Data as PathConstructionProperties;
			if (properties != null)
			{
				if (properties.Materials.Count > 0)
					aecMaterialSelectorFold.InitializeSelection(properties.Materials, 0);

				catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.erbin];
			}

			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Writing control values fires their change handlers; this flag makes Rotate, file,
			// size and type handlers ignore those calls.
			if (updatingDialogData)
				return UpdateDialogDataResult.None;

			updatingDialogData = true;

			if (properties == null)
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				// Data to controls: the combo index mirrors the ProfileType value.
				cboSimpleProfile.SelectedIndex = (int)properties.ProfileType;

				numHeight.Value = properties.Height;
				numWidth.Value = properties.Width;

				// A segment length of zero (size below 0.00001) means off: the box is unchecked
				// and the editor shows 0.5 as a starting value. For example, 0 gives 0.5
				// unchecked, and 2 gives 2 checked.
				numSegemtLength.Value = (Util.Abs(properties.SegmentLength) >= 0.00001) ? properties.SegmentLength : 0.5;
				chkSegmentLength.Checked = Util.Abs(properties.SegmentLength) >= 0.00001;

				result = UpdateDialogDataResult.DataToControls;
			}
			else
			{
				// Controls to data: width and height are not copied back here, because their
				// handler has already scaled the face.
				properties.ProfileType = (ProfileType)cboSimpleProfile.SelectedIndex;

				// Unchecked writes 0.0, the same off value that is read above.
				properties.SegmentLength = chkSegmentLength.Checked ? numSegemtLength.Value : 0.0;

				result = UpdateDialogDataResult.ControlsToData;
			}

			// Runs in both directions. It refreshes the preview, enables the profile group only
			// for the third type, and enables the length editor only when its box is checked.
			sketchProfile.Profile = properties.Face;
			grpProfile.Enabled = cboSimpleProfile.SelectedIndex == 2;
			numSegemtLength.Enabled = chkSegmentLength.Checked;
			updatingDialogData = false;
			return result;
		}

		protected override void OnDialogPageChanged(object sender, EventArgs e)
		{
			base.OnDialogPageChanged(sender, e);
		}

		private void Rotate(double angle)
		{
			if (updatingDialogData)
				return;

			// Rotates the face about its bounding-box centre, then shows the new box size. For
			// example, a 2 by 1 face turned a quarter turn shows width 1 and height 2.
			BBox2 bBox = properties.Face.GetBBox();

			properties.Face.Rotate(bBox.GetCenter(), angle);

			bBox = properties.Face.GetBBox();

			// The flag stops the size handler from rescaling the face to match these values.
			updatingDialogData = true;
			numHeight.Value = bBox.Height;
			numWidth.Value = bBox.Width;
			updatingDialogData = false;

			base.OnDialogPageChanged(this, null);
		}

		// Laedt neues Profil aus Datei
		private void catalogFileSelector_FileChanged(object sender, FileChangedEventArgs e)
		{
			if (updatingDialogData)
				return;

			// Falls back to Data in case the page has not been initialised yet.
			if (properties == null)
				properties = Data as PathConstructionProperties;

			if (properties == null)
				return;

			IFileTypeCategory fileTypeCategory = IOManager.IOCategories[AECCategoryType.erbin];
			if (fileTypeCategory != null)
			{
				// Files whose extension has no profile loader are ignored.
				ProfileLoader profileLoader = fileTypeCategory.IORegister.FindLoaderByExtension(e.FileName) as ProfileLoader;
				if (profileLoader != null)
				{
					Profile2 temp = profileLoader.Load(e.FileName) as Profile2;
                    // An existing face is overwritten in place; a new one is built only when none
                    // exists.
                    if (properties.Face == null)
                        properties.Face = new Profile2(temp);
                    else 
				        properties.Face.CopyValuesFrom(temp);
                    BBox2 bBox = properties.Face.GetBBox();
                    updatingDialogData = true;
                    numWidth.Value = bBox.Width;
                    numHeight.Value = bBox.Height;
                    updatingDialogData = false;
                    base.OnDialogPageChanged(sender, e);
				}
			}
		}

		/// <summary>
		/// Left buttons pass positive angles and right buttons negative ones, in radians: π/2, π/4
		/// and π/6 for 90, 45 and 30 degrees.
		/// </summary>
		private void btnRotLeft90_Click(object sender, System.EventArgs e)
		{
			Rotate(Math.PI / 2.0);
		}

		private void btnRotLeft45_Click(object sender, System.EventArgs e)
		{
			Rotate(Math.PI / 4.0);
		}

		private void btnRotLeft30_Click(object sender, System.EventArgs e)
		{
			Rotate(Math.PI / 6.0);
		}

		private void btnRotRight90_Click(object sender, System.EventArgs e)
		{
			Rotate(-Math.PI / 2.0);
		}

		private void btnRotRight45_Click(object sender, System.EventArgs e)
		{
			Rotate(-Math.PI / 4.0);
		}

		private void btnRotRight30_Click(object sender, System.EventArgs e)
		{
			Rotate(-Math.PI / 6.0);
		}

		protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishingDialogPage(sender, e);
		}

		public override void PostInitialize()
		{
			base.PostInitialize();

			// Builds the controls that a pre-initialized constructor skipped, after the base step.
			InitializeComponent();
		}

		private void numWidth_ValueChanged(object sender, EventArgs e)
		{
			if (updatingDialogData)
				return;

			// Scales the face per axis by new size over old size. For example, width 2 edited to 3
			// with height 1 unchanged gives a scale of (1.5, 1).
			double scaleX = numWidth.Value / properties.Width;
			double scaleY = numHeight.Value / properties.Height;

			properties.Face.Scale(new Vector2(scaleX, scaleY));

			base.OnDialogPageChanged(sender, e);
		}

		private void comboBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (updatingDialogData)
				return;

			// The combo index is cast straight to ProfileType, and then the face is regenerated
			// for that type.
			properties.ProfileType = (ProfileType)cboSimpleProfile.SelectedIndex;
			properties.CreateFace(true);

			base.OnDialogPageChanged(sender, e);
		}
		#endregion
	}
}
