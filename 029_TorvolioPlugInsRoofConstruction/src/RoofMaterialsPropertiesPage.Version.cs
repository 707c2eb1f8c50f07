/*
 * Shows a roof style's materials as twelve pairs of material selector and texture-transform
 * selector, one pair per roof part, inside a single group box. When the dialog page initialises,
 * each pair is loaded from the RoofStyleBaseProperties held in Data, using the same list index for
 * the material and for its texture transform. A change in any selector is routed to one shared
 * handler. The updatingDialogData flag makes UpdateDialogData do nothing while the controls are
 * being filled. Building the controls can be deferred: a page constructed with preInitialize set
 * only reads its size and title until PostInitialize runs.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.Misc;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.RoofConstruction
{
	public class RoofMaterialsPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Parent of every selector and label; it is the only control added directly to the page.
		/// </summary>
		private UltraGroupBox grpMaterials;
		private Label lblCladding;
		private Label lblRidgePurlin;
		private Label lblRidgeTile;
		private Label lblVergeTiles;
		private Label lblNeckChannel;
		private Label lblLedge;
		private Label lblInfPurlin;
		private Label lblRafter;
		private Label lblCentrePurlin;
		private Label lblGutter;
		/// <summary>
		/// Each material selector is paired with the texture-transform selector of the same part,
		/// and both read the same index of their source lists.
		/// </summary>
		private AECMaterialSelector amsRidgeTiles;
		private AECMaterialSelector amsVergeTiles;
		private AECMaterialSelector amsNeckChannel;
		private AECMaterialSelector amsGutter;
		private AECMaterialSelector amsLedge;
		private AECMaterialSelector amsRafter;
		private AECMaterialSelector amsInfPurlin;
		private AECMaterialSelector amsCentrePurlin;
		private AECMaterialSelector amsRidgePurlin;
		private AECMaterialSelector amsCladding;
		private AECMaterialSelector amsExtension;
		private Label lblExtension;
		private AECMaterialSelector amsRoofBoarding;
		private Label lblRoofBoarding;
		private TextureTransformSelector tTsCladding;
		private TextureTransformSelector tTsRidgePurlin;
		private TextureTransformSelector tTsCentrePurlin;
		private TextureTransformSelector tTsInfPurlin;
		private TextureTransformSelector tTsRafter;
		private TextureTransformSelector tTsRoofBoarding;
		private TextureTransformSelector tTsExtension;
		private TextureTransformSelector tTsLedge;
		private TextureTransformSelector tTsGutter;
		private TextureTransformSelector tTsNeckChannel;
		private TextureTransformSelector tTsVergeTiles;
		private TextureTransformSelector tTsRidgeTiles;
		private IContainer components;



		/// <summary>
		/// Builds all controls and hooks their events immediately.
		/// </summary>
		public RoofMaterialsPropertiesPage()
			: this(false)
		{
		}

		public RoofMaterialsPropertiesPage(bool preInitialize)
		{
			// In the deferred path only the page size and text are read from the resources, under
			// the "$this" keys, so a host can size and title the page before any control exists;
			// PostInitialize must run later to create them.
			if (preInitialize) {
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoofMaterialsPropertiesPage));
				preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeControls();
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Layout must come first, because the event hookups below dereference the selector fields
		/// that InitializeComponent creates.
		/// </summary>
		private void InitializeControls()
		{
			InitializeComponent();
			// Every texture and material change, for all twelve parts, goes to the same
			// OnVisualSubParamChanged handler.
			this.tTsNeckChannel.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsVergeTiles.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsRidgeTiles.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsRidgePurlin.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsCentrePurlin.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsInfPurlin.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsRafter.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsRoofBoarding.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsExtension.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsLedge.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsGutter.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.tTsCladding.TextureTransformed += new EventHandler(this.OnVisualSubParamChanged);
			this.amsRidgePurlin.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsCentrePurlin.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsInfPurlin.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsRafter.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsRoofBoarding.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsExtension.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsLedge.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsGutter.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsNeckChannel.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsVergeTiles.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsRidgeTiles.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.amsCladding.MaterialChanged += new EventHandler(this.OnVisualSubParamChanged);
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// Anything in Data that is not a RoofStyleBaseProperties, including null, leaves the
			// controls in their designer state, where every texture transform is null.
			RoofStyleBaseProperties roofStyleBaseProperties = (Data as RoofStyleBaseProperties);
			// Only Materials being non-empty is checked, yet the indexing below reads
			// TextureTransformList up to index 11, so that list needs at least twelve entries.
			if (roofStyleBaseProperties != null && roofStyleBaseProperties.Materials.Count > 0)
			{
				// Set while the selectors are filled, so any UpdateDialogData call made during
				// this fill returns None at once instead of running.
				this.updatingDialogData = true;
				// Index order is alphabetical by part: 0 centre purlin, 1 cladding, 2 extension, 3
				// gutter, 4 inf purlin, 5 ledge, 6 neck channel, 7 rafter, 8 ridge purlin, 9 ridge
				// tiles, 10 roof boarding, 11 verge tiles.
				amsCentrePurlin.InitializeSelection(roofStyleBaseProperties.Materials, 0);
				amsCladding.InitializeSelection(roofStyleBaseProperties.Materials, 1);
				amsExtension.InitializeSelection(roofStyleBaseProperties.Materials, 2);
				amsGutter.InitializeSelection(roofStyleBaseProperties.Materials, 3);
				amsInfPurlin.InitializeSelection(roofStyleBaseProperties.Materials, 4);
				amsLedge.InitializeSelection(roofStyleBaseProperties.Materials, 5);
				amsNeckChannel.InitializeSelection(roofStyleBaseProperties.Materials, 6);
				amsRafter.InitializeSelection(roofStyleBaseProperties.Materials, 7);
				amsRidgePurlin.InitializeSelection(roofStyleBaseProperties.Materials, 8);
				amsRidgeTiles.InitializeSelection(roofStyleBaseProperties.Materials, 9);
				amsRoofBoarding.InitializeSelection(roofStyleBaseProperties.Materials, 10);
				amsVergeTiles.InitializeSelection(roofStyleBaseProperties.Materials, 11);

				this.tTsCentrePurlin.TextureTransform = roofStyleBaseProperties.TextureTransformList[0];
				this.tTsCladding.TextureTransform = roofStyleBaseProperties.TextureTransformList[1];
				this.tTsExtension.TextureTransform = roofStyleBaseProperties.TextureTransformList[2];
				this.tTsGutter.TextureTransform = roofStyleBaseProperties.TextureTransformList[3];
				this.tTsInfPurlin.TextureTransform = roofStyleBaseProperties.TextureTransformList[4];
				this.tTsLedge.TextureTransform = roofStyleBaseProperties.TextureTransformList[5];
				this.tTsNeckChannel.TextureTransform = roofStyleBaseProperties.TextureTransformList[6];
				this.tTsRafter.TextureTransform = roofStyleBaseProperties.TextureTransformList[7];
				this.tTsRidgePurlin.TextureTransform = roofStyleBaseProperties.TextureTransformList[8];
				this.tTsRidgeTiles.TextureTransform = roofStyleBaseProperties.TextureTransformList[9];
				this.tTsRoofBoarding.TextureTransform = roofStyleBaseProperties.TextureTransformList[10];
				this.tTsVergeTiles.TextureTransform = roofStyleBaseProperties.TextureTransformList[11];
				this.updatingDialogData = false;
			}
			// The base handler runs whether or not any data was loaded.
			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Returns None while a fill is in progress and Failure when Data is not a
			// RoofStyleBaseProperties. Otherwise it returns Success if updateDialogData is true
			// and NotUpdated if it is false.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.None;
			object roof = this.Data;
			if (!(roof is RoofStyleBaseProperties))
				return UpdateDialogDataResult.Failure;
			// The flag is set and then cleared around the result choice, so the method holds it
			// only for its own duration.
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if (!updateDialogData)
				result = UpdateDialogDataResult.NotUpdated;
			else
				result = UpdateDialogDataResult.Success;
			this.updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Sizes, positions and texts come from the resource file, keyed by control name. The
		/// cladding label is named and looked up under the key "lblGladding".
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofMaterialsPropertiesPage));
			this.grpMaterials = new Infragistics.Win.Misc.UltraGroupBox();
			this.tTsNeckChannel = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsVergeTiles = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsRidgeTiles = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsRidgePurlin = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsCentrePurlin = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsInfPurlin = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsRafter = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsRoofBoarding = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsExtension = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsLedge = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsGutter = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.tTsCladding = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.amsRidgePurlin = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsCentrePurlin = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsInfPurlin = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsRafter = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsRoofBoarding = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsExtension = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsLedge = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsGutter = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsNeckChannel = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsVergeTiles = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsRidgeTiles = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.amsCladding = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.lblRidgePurlin = new System.Windows.Forms.Label();
			this.lblRidgeTile = new System.Windows.Forms.Label();
			this.lblVergeTiles = new System.Windows.Forms.Label();
			this.lblNeckChannel = new System.Windows.Forms.Label();
			this.lblLedge = new System.Windows.Forms.Label();
			this.lblExtension = new System.Windows.Forms.Label();
			this.lblInfPurlin = new System.Windows.Forms.Label();
			this.lblRoofBoarding = new System.Windows.Forms.Label();
			this.lblRafter = new System.Windows.Forms.Label();
			this.lblCentrePurlin = new System.Windows.Forms.Label();
			this.lblGutter = new System.Windows.Forms.Label();
			this.lblCladding = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.grpMaterials)).BeginInit();
			this.grpMaterials.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.amsRidgePurlin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsCentrePurlin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsInfPurlin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRafter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRoofBoarding)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsExtension)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsLedge)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsGutter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsNeckChannel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsVergeTiles)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRidgeTiles)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.amsCladding)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpMaterials
			// 
			this.grpMaterials.Controls.Add(this.tTsNeckChannel);
			this.grpMaterials.Controls.Add(this.tTsVergeTiles);
			this.grpMaterials.Controls.Add(this.tTsRidgeTiles);
			this.grpMaterials.Controls.Add(this.tTsRidgePurlin);
			this.grpMaterials.Controls.Add(this.tTsCentrePurlin);
			this.grpMaterials.Controls.Add(this.tTsInfPurlin);
			this.grpMaterials.Controls.Add(this.tTsRafter);
			this.grpMaterials.Controls.Add(this.tTsRoofBoarding);
			this.grpMaterials.Controls.Add(this.tTsExtension);
			this.grpMaterials.Controls.Add(this.tTsLedge);
			this.grpMaterials.Controls.Add(this.tTsGutter);
			this.grpMaterials.Controls.Add(this.tTsCladding);
			this.grpMaterials.Controls.Add(this.amsRidgePurlin);
			this.grpMaterials.Controls.Add(this.amsCentrePurlin);
			this.grpMaterials.Controls.Add(this.amsInfPurlin);
			this.grpMaterials.Controls.Add(this.amsRafter);
			this.grpMaterials.Controls.Add(this.amsRoofBoarding);
			this.grpMaterials.Controls.Add(this.amsExtension);
			this.grpMaterials.Controls.Add(this.amsLedge);
			this.grpMaterials.Controls.Add(this.amsGutter);
			this.grpMaterials.Controls.Add(this.amsNeckChannel);
			this.grpMaterials.Controls.Add(this.amsVergeTiles);
			this.grpMaterials.Controls.Add(this.amsRidgeTiles);
			this.grpMaterials.Controls.Add(this.amsCladding);
			this.grpMaterials.Controls.Add(this.lblRidgePurlin);
			this.grpMaterials.Controls.Add(this.lblRidgeTile);
			this.grpMaterials.Controls.Add(this.lblVergeTiles);
			this.grpMaterials.Controls.Add(this.lblNeckChannel);
			this.grpMaterials.Controls.Add(this.lblLedge);
			this.grpMaterials.Controls.Add(this.lblExtension);
			this.grpMaterials.Controls.Add(this.lblInfPurlin);
			this.grpMaterials.Controls.Add(this.lblRoofBoarding);
			this.grpMaterials.Controls.Add(this.lblRafter);
			this.grpMaterials.Controls.Add(this.lblCentrePurlin);
			this.grpMaterials.Controls.Add(this.lblGutter);
			this.grpMaterials.Controls.Add(this.lblCladding);
			resources.ApplyResources(this.grpMaterials, "grpMaterials");
			this.grpMaterials.Name = "grpMaterials";
			// 
			// tTsNeckChannel
			// 
			resources.ApplyResources(this.tTsNeckChannel, "tTsNeckChannel");
			this.tTsNeckChannel.Name = "tTsNeckChannel";
			this.tTsNeckChannel.TextureTransform = null;
			// 
			// tTsVergeTiles
			// 
			resources.ApplyResources(this.tTsVergeTiles, "tTsVergeTiles");
			this.tTsVergeTiles.Name = "tTsVergeTiles";
			this.tTsVergeTiles.TextureTransform = null;
			// 
			// tTsRidgeTiles
			// 
			resources.ApplyResources(this.tTsRidgeTiles, "tTsRidgeTiles");
			this.tTsRidgeTiles.Name = "tTsRidgeTiles";
			this.tTsRidgeTiles.TextureTransform = null;
			// 
			// tTsRidgePurlin
			// 
			resources.ApplyResources(this.tTsRidgePurlin, "tTsRidgePurlin");
			this.tTsRidgePurlin.Name = "tTsRidgePurlin";
			this.tTsRidgePurlin.TextureTransform = null;
			// 
			// tTsCentrePurlin
			// 
			resources.ApplyResources(this.tTsCentrePurlin, "tTsCentrePurlin");
			this.tTsCentrePurlin.Name = "tTsCentrePurlin";
			this.tTsCentrePurlin.TextureTransform = null;
			// 
			// tTsInfPurlin
			// 
			resources.ApplyResources(this.tTsInfPurlin, "tTsInfPurlin");
			this.tTsInfPurlin.Name = "tTsInfPurlin";
			this.tTsInfPurlin.TextureTransform = null;
			// 
			// tTsRafter
			// 
			resources.ApplyResources(this.tTsRafter, "tTsRafter");
			this.tTsRafter.Name = "tTsRafter";
			this.tTsRafter.TextureTransform = null;
			// 
			// tTsRoofBoarding
			// 
			resources.ApplyResources(this.tTsRoofBoarding, "tTsRoofBoarding");
			this.tTsRoofBoarding.Name = "tTsRoofBoarding";
			this.tTsRoofBoarding.TextureTransform = null;
			// 
			// tTsExtension
			// 
			resources.ApplyResources(this.tTsExtension, "tTsExtension");
			this.tTsExtension.Name = "tTsExtension";
			this.tTsExtension.TextureTransform = null;
			// 
			// tTsLedge
			// 
			resources.ApplyResources(this.tTsLedge, "tTsLedge");
			this.tTsLedge.Name = "tTsLedge";
			this.tTsLedge.TextureTransform = null;
			// 
			// tTsGutter
			// 
			resources.ApplyResources(this.tTsGutter, "tTsGutter");
			this.tTsGutter.Name = "tTsGutter";
			this.tTsGutter.TextureTransform = null;
			// 
			// tTsCladding
			// 
			resources.ApplyResources(this.tTsCladding, "tTsCladding");
			this.tTsCladding.Name = "tTsCladding";
			this.tTsCladding.TextureTransform = null;
			// 
			// amsRidgePurlin
			// 
			resources.ApplyResources(this.amsRidgePurlin, "amsRidgePurlin");
			this.amsRidgePurlin.Name = "amsRidgePurlin";
			// 
			// amsCentrePurlin
			// 
			resources.ApplyResources(this.amsCentrePurlin, "amsCentrePurlin");
			this.amsCentrePurlin.Name = "amsCentrePurlin";
			// 
			// amsInfPurlin
			// 
			resources.ApplyResources(this.amsInfPurlin, "amsInfPurlin");
			this.amsInfPurlin.Name = "amsInfPurlin";
			// 
			// amsRafter
			// 
			resources.ApplyResources(this.amsRafter, "amsRafter");
			this.amsRafter.Name = "amsRafter";
			// 
			// amsRoofBoarding
			// 
			resources.ApplyResources(this.amsRoofBoarding, "amsRoofBoarding");
			this.amsRoofBoarding.Name = "amsRoofBoarding";
			// 
			// amsExtension
			// 
			resources.ApplyResources(this.amsExtension, "amsExtension");
			this.amsExtension.Name = "amsExtension";
			// 
			// amsLedge
			// 
			resources.ApplyResources(this.amsLedge, "amsLedge");
			this.amsLedge.Name = "amsLedge";
			// 
			// amsGutter
			// 
			resources.ApplyResources(this.amsGutter, "amsGutter");
			this.amsGutter.Name = "amsGutter";
			// 
			// amsNeckChannel
			// 
			resources.ApplyResources(this.amsNeckChannel, "amsNeckChannel");
			this.amsNeckChannel.Name = "amsNeckChannel";
			// 
			// amsVergeTiles
			// 
			resources.ApplyResources(this.amsVergeTiles, "amsVergeTiles");
			this.amsVergeTiles.Name = "amsVergeTiles";
			// 
			// amsRidgeTiles
			// 
			resources.ApplyResources(this.amsRidgeTiles, "amsRidgeTiles");
			this.amsRidgeTiles.Name = "amsRidgeTiles";
			// 
			// amsCladding
			// 
			resources.ApplyResources(this.amsCladding, "amsCladding");
			this.amsCladding.Name = "amsCladding";
			// 
			// lblRidgePurlin
			// 
			resources.ApplyResources(this.lblRidgePurlin, "lblRidgePurlin");
			this.lblRidgePurlin.Name = "lblRidgePurlin";
			// 
			// lblRidgeTile
			// 
			resources.ApplyResources(this.lblRidgeTile, "lblRidgeTile");
			this.lblRidgeTile.Name = "lblRidgeTile";
			// 
			// lblVergeTiles
			// 
			resources.ApplyResources(this.lblVergeTiles, "lblVergeTiles");
			this.lblVergeTiles.Name = "lblVergeTiles";
			// 
			// lblNeckChannel
			// 
			resources.ApplyResources(this.lblNeckChannel, "lblNeckChannel");
			this.lblNeckChannel.Name = "lblNeckChannel";
			// 
			// lblLedge
			// 
			resources.ApplyResources(this.lblLedge, "lblLedge");
			this.lblLedge.Name = "lblLedge";
			// 
			// lblExtension
			// 
			resources.ApplyResources(this.lblExtension, "lblExtension");
			this.lblExtension.Name = "lblExtension";
			// 
			// lblInfPurlin
			// 
			resources.ApplyResources(this.lblInfPurlin, "lblInfPurlin");
			this.lblInfPurlin.Name = "lblInfPurlin";
			// 
			// lblRoofBoarding
			// 
			resources.ApplyResources(this.lblRoofBoarding, "lblRoofBoarding");
			this.lblRoofBoarding.Name = "lblRoofBoarding";
			// 
			// lblRafter
			// 
			resources.ApplyResources(this.lblRafter, "lblRafter");
			this.lblRafter.Name = "lblRafter";
			// 
			// lblCentrePurlin
			// 
			resources.ApplyResources(this.lblCentrePurlin, "lblCentrePurlin");
			this.lblCentrePurlin.Name = "lblCentrePurlin";
			// 
			// lblGutter
			// 
			resources.ApplyResources(this.lblGutter, "lblGutter");
			this.lblGutter.Name = "lblGutter";
			// 
			// lblGladding
			// 
			resources.ApplyResources(this.lblCladding, "lblGladding");
			this.lblCladding.Name = "lblGladding";
			// 
			// RoofMaterialsPropertiesPage
			// 
			this.Controls.Add(this.grpMaterials);
			this.Name = "RoofMaterialsPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpMaterials)).EndInit();
			this.grpMaterials.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.amsRidgePurlin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsCentrePurlin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsInfPurlin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRafter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRoofBoarding)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsExtension)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsLedge)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsGutter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsNeckChannel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsVergeTiles)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsRidgeTiles)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.amsCladding)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Completes a page built with preInitialize set, creating the controls and wiring their
		/// events after the base step.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeControls();
		}
	}
}
