/*
 * A dialog page for the material of a ComponentBaseProperties. It shows a material selector, a
 * texture-transform editor and a checkbox for the manual-material flag. A page constructed with
 * preInitialize only reads its size and text from resources, and PostInitialize builds the
 * controls later. UpdateDialogData moves the material flag between Data and the checkbox, in the
 * direction its argument selects. Page_InitDialogPage fills the selector and the transform editor.
 * Key presses go to the beam tool reached through Data's parent beam.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Text;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.BeamTools;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Collections;

using Infragistics.Win.UltraWinEditors;

namespace FenviVan.MelvaTix.Elements.Common
{
	/// <summary>
	/// Dialog page to edit the material of a component.
	/// </summary>
	public partial class ComponentMaterialPage : CyUserDialogPage
	{
		private GroupBox gbxManuel;
		private UltraCheckEditor chkManuel;
		private Label lblMaterial;
		private Torvolio.CyCore.Graphics3D.TextureTransformSelector matTexturetransformer;
		private Torvolio.CaltaRa.Materials.AECMaterialSelector matSelector;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		/// <summary>
		/// 'ComponentMaterialPage'-contructor.
		/// </summary>
		public ComponentMaterialPage() : this(false)
		{
		}
		
		/// <summary>
		/// 'ComponentMaterialPage'-contructor.
		/// </summary>
		/// <param name="preInitialize">If 'true' the page will not be really initialized, in order to lazy
		/// loading, i.e when the dialog is opened.</param>
		public ComponentMaterialPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				
				// The resources are looked up by the page's runtime type and read from the "$this"
				// entries.
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(base.GetType());
				preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				// Without lazy loading the controls are built at once.
				InitializeComponent();
			}
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Returns null when Data is not BaseNcBeamProperties, when its Parent is not a BaseNcBeam,
		/// or when that beam's multiTool3D is not a ToolBeamBase.
		/// </summary>
		private ToolBeamBase toolBeam{
		get
			{
				BaseNcBeamProperties bm = this.Data as BaseNcBeamProperties;
				if (bm == null)
				{
					return null;
				}
				BaseNcBeam beam = bm.Parent as BaseNcBeam;
				if (beam == null)
				{
					return null;
				}
				return beam.multiTool3D as ToolBeamBase;
			}
		}
		
		/// <summary>
		/// Manages the keyboard input for cursor styles.
		/// </summary>
		private void Page_DL_ProcessKeyDown(Keys key)
		{
			ToolBeamBase tool = toolBeam;
			if (tool == null)
			{
				return;
			}
			
			// F5 always reshows the cursor in all views. Other keys reshow it only when
			// ChangeCursorStyle reports a change.
			if (key == Keys.F5) {
				tool.ShowCursorInAllViews();
			}
			else {
				if (tool.ChangeCursorStyle(key)) {
					tool.ShowCursorInAllViews();
				}
			}
		}
		
		/// <summary>
		/// Member of CyDialogPage providing access to the protected method CyDialogPage.UpdateDialogData().
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Guards against re-entry: while a load into the controls is running, further calls
			// return Unmodified.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Unmodified;
			}
			ComponentBaseProperties prop = this.Data as ComponentBaseProperties;
			if (prop == null)
			{
				return UpdateDialogDataResult.Failed;
			}
			UpdateDialogDataResult res;
			// With false, data is loaded into the checkbox and Redraw is returned. With true, the
			// checkbox is written back and PartialUpdate is returned.
			if (!updateDialogData)
			{
				updatingDialogData = true;
				
				{
					chkManuel.Checked = FlagSet.AnyFlagsSet(prop.ManuelStatus, (int)ComponentManuelFlags.material);
				}
				res = UpdateDialogDataResult.Redraw;
			}
			else
			{
				{
					if (chkManuel.Checked) {
						prop.ManuelStatus |= (int)ComponentManuelFlags.material;
					}
					else if(prop.ManuelStatus != 0) {
						int man = prop.ManuelStatus;
						FlagSet.RemoveFlag(ref man, (int)ComponentManuelFlags.material);
						prop.ManuelStatus = man;
					}
				}
				res = UpdateDialogDataResult.PartialUpdate;
			}
			
			// The checkbox label is refreshed after either direction.
			SetManuelState();
			updatingDialogData = false;
			return res;
		}
		
		#region Windows Form Designer generated code
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComponentMaterialPage));
			this.gbxManuel = new System.Windows.Forms.GroupBox();
			this.chkManuel = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.matTexturetransformer = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.matSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.gbxManuel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.matSelector)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			//
			// groupBox1
			//
			this.gbxManuel.Controls.Add(this.chkManuel);
			resources.ApplyResources(this.gbxManuel, "groupBox1");
			this.gbxManuel.Name = "groupBox1";
			this.gbxManuel.TabStop = false;
			//
			// chkManuel
			//
			resources.ApplyResources(this.chkManuel, "chkManuel");
			this.chkManuel.Name = "chkManuel";
			//
			// lblMaterial
			//
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			//
			// matTexturetransformer
			//
			resources.ApplyResources(this.matTexturetransformer, "matTexturetransformer");
			this.matTexturetransformer.Name = "matTexturetransformer";
			this.matTexturetransformer.TextureTransform = null;
			//
			// matSelector
			//
			resources.ApplyResources(this.matSelector, "matSelector");
			this.matSelector.Name = "matSelector";
			//
			// ComponentMaterialPage
			//
			this.Controls.Add(this.lblMaterial);
			this.Controls.Add(this.matTexturetransformer);
			this.Controls.Add(this.matSelector);
			this.Controls.Add(this.gbxManuel);
			resources.ApplyResources(this, "$this");
			this.Name = "ComponentMaterialPage";
			this.Load += new System.EventHandler(this.Page_Load);
			this.InitDialogPage += new CyInitDialogEventHandler(this.Page_InitDialogPage);
			this.gbxManuel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.matSelector)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion Windows Form Designer generated code
		
		/// <summary>
		/// Interface providing a homogenous way of drawing initializing content after initialization.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			
			// This builds the controls that the preInitialize constructor skipped.
			this.InitializeComponent();
		}
		
		#region SetGUI_content
		
		private void SetManuelState()
		{
			if (this.chkManuel.Checked) this.chkManuel.Text = ResourceHelper.GetString("strMaterialManuel1");
			else this.chkManuel.Text = ResourceHelper.GetString("strMaterialManuel2");
		}
		
		/// <summary>
		/// Attached to Load in InitializeComponent. It does nothing.
		/// </summary>
		private void Page_Load(object sender, EventArgs e)
		{
		}
		#endregion  SetGUI_content
		
		#region Init dialog page
		private void Page_InitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			ComponentBaseProperties bm = this.Data as ComponentBaseProperties;
			if (bm != null)
			{
				// The selector is initialised only when a material exists. It starts at index 0,
				// the same entry the Material property reads.
				if (bm.Materials.Count > 0)
				{
					this.matSelector.InitializeSelection(bm.Materials, 0);
				}
				// The editor receives the transform instance held by the properties.
				this.matTexturetransformer.TextureTransform = bm.TextureTransform;
			}
		}
		#endregion // Init dialog page
	}
}
