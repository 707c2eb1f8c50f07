/*
 * Dialog page that shows and edits the roof style's preview display flags and lets the user raise
 * or lower the whole roof by an offset. Controls are built either in the constructor or later in
 * PostInitialize, depending on the preInitialize flag. UpdateDialogData copies the flags between
 * Data and the checkboxes in either direction, and the updatingDialogData flag blocks reentry.
 * btnDisplace_Click shifts the default section, every section and each dormer, then clears the
 * offset field and asks the dialog to refresh.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.CyCore;

namespace Torvolio.PlugIns.RoofConstruction
{
	public partial class CommonPage : CyUserDialogPage
	{
		#region Fields
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox grpCommon;
		private NumericEditor numBaseHeight;
		private System.Windows.Forms.Label lblBaseHeight;
		private System.Windows.Forms.Button btnTimberPartsList;


		private System.Windows.Forms.GroupBox grpPreview;
		private System.Windows.Forms.CheckBox chkRoofCladding;
		private System.Windows.Forms.CheckBox chkPrincipalCornice;
		private System.Windows.Forms.CheckBox chkTimberconstruction;
		private System.Windows.Forms.CheckBox chkSchematically;

		private System.Windows.Forms.Button btnDisplace;
		#endregion Fields

		#region Constructor/destructor
		public CommonPage() : this(false) {}

		/// <summary>
		/// With preInitialize true, no controls exist until PostInitialize calls
		/// InitializeComponent. Only the page size and caption are read from resources here, so the
		/// host can use them before the controls are built.
		/// </summary>
		public CommonPage(bool preInitialize) : base()
		{
			if(preInitialize)
			{
				preInitialized = true;

				// Resources
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CommonPage));

				preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}

		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
				if (components != null)
					components.Dispose();

			base.Dispose(disposing);
		}

		public override void PostInitialize()
		{
			base.PostInitialize();

			InitializeComponent();
		}

		#endregion Constructor/destructor

		#region Methods
		/// <summary>
		/// When updateDialogData is false, the checkboxes are loaded from props and the result is
		/// Updated. When it is true, the checkboxes are written back to props and the result is Ok.
		/// A reentrant call returns None, and Data that is not RoofStyleProperties returns Error.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if(updatingDialogData)
				return UpdateDialogDataResult.None;

			RoofStyleProperties props = Data as RoofStyleProperties;
			if(props == null)
				return UpdateDialogDataResult.Error;

			// This is set before the try so the finally clears it even if a control setter throws.
			updatingDialogData = true;
			
			UpdateDialogDataResult ret;

			try
			{
				if(updateDialogData == false)
				{
					// With ten or more sections, schematic display is forced on in props itself,
					// not only in the checkbox. For example, with 12 sections the box loads
					// checked and the three detail boxes are disabled.
					if (props.RoofSections.Count >= 10)
						props.ShowSchematically = true;
					chkRoofCladding.Checked					= props.ShowCladdingDetails;
					chkPrincipalCornice.Checked				= props.ShowPrincipalCornice;
					chkSchematically.Checked				= props.ShowSchematically;
					chkTimberconstruction.Checked			= props.ShowRoofStructure;
					numBaseHeight.Value						= 0.0;
					ret = UpdateDialogDataResult.Updated;
				}
				else
				{
					props.ShowRoofStructure					= chkTimberconstruction.Checked;
					props.ShowPrincipalCornice				= chkPrincipalCornice.Checked;
					props.ShowSchematically					= chkSchematically.Checked;
					props.ShowCladdingDetails				= chkRoofCladding.Checked;
					ret = UpdateDialogDataResult.Ok;
				}
				// This runs in both directions, so the detail options are greyed out whenever
				// schematic display is on.
				chkRoofCladding.Enabled					= !props.ShowSchematically;
				chkPrincipalCornice.Enabled				= !props.ShowSchematically;
				chkTimberconstruction.Enabled			= !props.ShowSchematically;
			}
			finally
			{
				updatingDialogData = false;
			}

			return ret;
		}

		#endregion Methods

		#region Event handlers
		/// <summary>
		/// Does nothing when Data is not that shape type or has no roof buffer.
		/// </summary>
		private void btnTimberPartsList_Click(object sender, System.EventArgs e)
		{
			FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties props = Data as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
			if(props == null || props.TheRoofBuffer == null)
				return;

			props.TheRoofBuffer.ShowTimberPartsList();
		}

		private void btnDisplace_Click(object sender, System.EventArgs e)
		{
			RoofStyleProperties props = Data as RoofStyleProperties;
			if(props == null)
				return;

			double offset = numBaseHeight.Value;
			// Offsets within 0.0001 of zero are ignored, so clicking with an untouched field
			// leaves the roof unchanged.
			if(CyMath.Util.NearZero(offset, 0.0001))
				return;

			// The default section is shifted too, so sections created later start at the raised
			// height; every one of its creases is moved.
			props.DefaultSection.InferiorPurlin.SuppHeight += offset;
			foreach(RoofCrease crease in props.DefaultSection.RoofCreases)
				crease.Height += offset;

			foreach(RoofSection sec in props.RoofSections)
			{
				sec.InferiorPurlin.SuppHeight += offset;
				foreach(RoofCrease crease in sec.RoofCreases)
					crease.Height += offset;
			}

			// The roof comes from the shape's buffer when one exists, otherwise from the data's
			// parent. If neither gives a BaseRoof, the sections have already moved but the dormers
			// are left as they are.
			FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties shapeProps = props as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
			BaseRoof theRoof;
			if(shapeProps != null && shapeProps.TheRoofBuffer != null)
				theRoof = shapeProps.TheRoofBuffer;
			else
				theRoof = (props as CyDialogData).Parent as BaseRoof;

			if(theRoof != null)
			{
				// Actualizo el desplazamiento de los diferentes ventanucos...
				foreach(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape dormerShape in theRoof.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape), true))
				{
					DormerBaseProperties dProps = dormerShape.DormerProperties;
					if(dProps != null)
						dProps.OnDisplaceRoof(offset);
				}
			}

			// Without this reset, another click would apply the same offset a second time.
			numBaseHeight.Value = 0.0;

			// Disparador para actualizar el diálogo
			props.StartFireUpdateDialog();

			// Forzamos la actualización del diálogo
			OnDialogPageChanged(null, null);
		}
		#endregion Event handlers

		#region Diseñador

		/// <summary>
		/// The checkboxes start checked here, and those defaults are replaced when UpdateDialogData
		/// loads from props. The base-height editor is limited to the range -10 to 10.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CommonPage));
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.btnDisplace = new System.Windows.Forms.Button();
			this.btnTimberPartsList = new System.Windows.Forms.Button();
			this.numBaseHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblBaseHeight = new System.Windows.Forms.Label();
			this.grpPreview = new System.Windows.Forms.GroupBox();
			this.chkTimberconstruction = new System.Windows.Forms.CheckBox();
			this.chkPrincipalCornice = new System.Windows.Forms.CheckBox();
			this.chkRoofCladding = new System.Windows.Forms.CheckBox();
			this.chkSchematically = new System.Windows.Forms.CheckBox();
			this.grpCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numBaseHeight)).BeginInit();
			this.grpPreview.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.btnDisplace);
			this.grpCommon.Controls.Add(this.btnTimberPartsList);
			this.grpCommon.Controls.Add(this.numBaseHeight);
			this.grpCommon.Controls.Add(this.lblBaseHeight);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// btnDisplace
			// 
			resources.ApplyResources(this.btnDisplace, "btnDisplace");
			this.btnDisplace.Name = "btnDisplace";
			this.btnDisplace.Click += new System.EventHandler(this.btnDisplace_Click);
			// 
			// btnTimberPartsList
			// 
			resources.ApplyResources(this.btnTimberPartsList, "btnTimberPartsList");
			this.btnTimberPartsList.Name = "btnTimberPartsList";
			this.btnTimberPartsList.Click += new System.EventHandler(this.btnTimberPartsList_Click);
			// 
			// numBaseHeight
			// 
			this.numBaseHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numBaseHeight, "numBaseHeight");
			this.numBaseHeight.MaxValue = 10D;
			this.numBaseHeight.MinValue = -10D;
			this.numBaseHeight.Name = "numBaseHeight";
			this.numBaseHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Dimension;
			// 
			// lblBaseHeight
			// 
			resources.ApplyResources(this.lblBaseHeight, "lblBaseHeight");
			this.lblBaseHeight.Name = "lblBaseHeight";
			// 
			// grpPreview
			// 
			this.grpPreview.Controls.Add(this.chkTimberconstruction);
			this.grpPreview.Controls.Add(this.chkPrincipalCornice);
			this.grpPreview.Controls.Add(this.chkRoofCladding);
			this.grpPreview.Controls.Add(this.chkSchematically);
			resources.ApplyResources(this.grpPreview, "grpPreview");
			this.grpPreview.Name = "grpPreview";
			this.grpPreview.TabStop = false;
			// 
			// chkTimberconstruction
			// 
			this.chkTimberconstruction.Checked = true;
			this.chkTimberconstruction.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkTimberconstruction, "chkTimberconstruction");
			this.chkTimberconstruction.Name = "chkTimberconstruction";
			// 
			// chkPrincipalCornice
			// 
			this.chkPrincipalCornice.Checked = true;
			this.chkPrincipalCornice.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkPrincipalCornice, "chkPrincipalCornice");
			this.chkPrincipalCornice.Name = "chkPrincipalCornice";
			// 
			// chkRoofCladding
			// 
			this.chkRoofCladding.Checked = true;
			this.chkRoofCladding.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkRoofCladding, "chkRoofCladding");
			this.chkRoofCladding.Name = "chkRoofCladding";
			// 
			// chkSchematically
			// 
			this.chkSchematically.Checked = true;
			this.chkSchematically.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkSchematically, "chkSchematically");
			this.chkSchematically.Name = "chkSchematically";
			// 
			// CommonPage
			// 
			this.Controls.Add(this.grpPreview);
			this.Controls.Add(this.grpCommon);
			this.Name = "CommonPage";
			resources.ApplyResources(this, "$this");
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numBaseHeight)).EndInit();
			this.grpPreview.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion Diseñador
	}
}
