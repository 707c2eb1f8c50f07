/*
 * Presents a checkable list box inside a group box, with buttons to check all, uncheck all or
 * invert. Constructed with preInitialize true, the page loads only its size and caption from
 * resources and leaves the controls unbuilt until PostInitialize runs InitializeComponent;
 * otherwise it builds them at once. OnInitDialogPage hands the ToolsWithOptionsControl value of a
 * ToolSettings data object to the list's TypeSelection before the base handler runs.
 * UpdateDialogData guards itself with the inherited updatingDialogData flag and reports which
 * direction was requested.
 */
using System;
using System.ComponentModel;
using Torvolio.CyGUI.Base;
using System.Resources;
using Torvolio.CyMath;
using Infragistics.Win.Misc;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// Summary description for ToolSettingsPage.
	/// </summary>
	public partial class ToolSettingsPage : CyUserDialogPage
	{
		private UltraGroupBox groupBoxAllowedTools;
		private System.Windows.Forms.Button buttonDeselectAll;
		private System.Windows.Forms.Button buttonSelectAll;
		private System.Windows.Forms.Button buttonInvert;
		private Torvolio.PrilaZo.Windows.Forms.CheckableTypeListBox checkableTypeListBoxPlacementTools;
		private System.Windows.Forms.Label labelChooseTools;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private readonly IContainer components = null;

		/// <summary>
		/// The parameterless form builds the controls immediately.
		/// </summary>
		public ToolSettingsPage() : this(false)
		{
		}

		public ToolSettingsPage(bool preInitialize)
		{
			// Only the size and caption are read here and stored in inherited fields. The control
			// fields stay null until PostInitialize runs, so the buttons and list cannot be used
			// before then.
			if (preInitialize)
			{
				this.preInitialized = true;

				ResourceManager resources = new ResourceManager(typeof(ToolSettingsPage));
				this.preInitSize = (System.Drawing.Size)resources.GetObject(A.PP.L(16277));
				this.preInitText = resources.GetString(A.PP.L(16298));
			}
			else
				this.InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region post initialization
		/// <summary>
		/// The base step runs first and then the controls are created, which completes a page
		/// constructed with preInitialize true.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize ();

			InitializeComponent();
		}
		#endregion
		#region Button	: Select all
		/// <summary>
		/// Each of the three button handlers only forwards to the list box, which does the actual
		/// checking.
		/// </summary>
		private void buttonSelectAll_Click(object sender, System.EventArgs e)
		{
			this.checkableTypeListBoxPlacementTools.SelectAll();
		}
		#endregion
		#region Button	: Deselect all
		private void buttonDeselectAll_Click(object sender, System.EventArgs e)
		{
			this.checkableTypeListBoxPlacementTools.SelectNone();
		}
		#endregion
		#region Button	: Invert
		private void buttonInvert_Click(object sender, System.EventArgs e)
		{
			this.checkableTypeListBoxPlacementTools.SelectionInvert();
		}
		#endregion

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
				return UpdateDialogDataResult.nothing;

			ToolSettings toolSettings = this.Data as ToolSettings;

			// This is checked before the flag is raised, so this exit leaves the flag false.
			if (toolSettings == null)
				return UpdateDialogDataResult.unknownData;

			this.updatingDialogData = true;
			
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				result =  UpdateDialogDataResult.getDone;
			}
			else
			{
				result = UpdateDialogDataResult.setDone;
			}

			this.updatingDialogData = false;

			return result;
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			ToolSettings toolSettings = this.Data as ToolSettings;

			// When Data is not a ToolSettings object the list keeps whatever it held, but the base
			// handler still runs.
			if (toolSettings != null)
			{
				this.checkableTypeListBoxPlacementTools.TypeSelection = toolSettings.ToolsWithOptionsControl;
			}

			base.OnInitDialogPage (sender, e);
		}

		#region Code auto generate
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolSettingsPage));
			this.groupBoxAllowedTools = new UltraGroupBox();
			this.checkableTypeListBoxPlacementTools = new Torvolio.PrilaZo.Windows.Forms.CheckableTypeListBox();
			this.buttonDeselectAll = new System.Windows.Forms.Button();
			this.buttonInvert = new System.Windows.Forms.Button();
			this.buttonSelectAll = new System.Windows.Forms.Button();
			this.labelChooseTools = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.groupBoxAllowedTools)).BeginInit();
			this.groupBoxAllowedTools.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// groupBoxAllowedTools
			// 
			this.groupBoxAllowedTools.Controls.Add(this.labelChooseTools);
			this.groupBoxAllowedTools.Controls.Add(this.checkableTypeListBoxPlacementTools);
			this.groupBoxAllowedTools.Controls.Add(this.buttonDeselectAll);
			this.groupBoxAllowedTools.Controls.Add(this.buttonInvert);
			this.groupBoxAllowedTools.Controls.Add(this.buttonSelectAll);
			resources.ApplyResources(this.groupBoxAllowedTools, A.PP.L(44499));
			this.groupBoxAllowedTools.Name = A.PP.L(44499);
			// 
			// checkableTypeListBoxPlacementTools
			// 
			this.checkableTypeListBoxPlacementTools.CheckOnClick = true;
			this.checkableTypeListBoxPlacementTools.FormattingEnabled = true;
			resources.ApplyResources(this.checkableTypeListBoxPlacementTools, A.PP.L(44550));
			this.checkableTypeListBoxPlacementTools.Name = A.PP.L(44550);
			// 
			// buttonDeselectAll
			// 
			resources.ApplyResources(this.buttonDeselectAll, A.PP.L(32053));
			this.buttonDeselectAll.Name = A.PP.L(32053);
			this.buttonDeselectAll.Click += new System.EventHandler(this.buttonDeselectAll_Click);
			// 
			// buttonInvert
			// 
			resources.ApplyResources(this.buttonInvert, A.PP.L(32086));
			this.buttonInvert.Name = A.PP.L(32086);
			this.buttonInvert.Click += new System.EventHandler(this.buttonInvert_Click);
			// 
			// buttonSelectAll
			// 
			resources.ApplyResources(this.buttonSelectAll, A.PP.L(32123));
			this.buttonSelectAll.Name = A.PP.L(32123);
			this.buttonSelectAll.Click += new System.EventHandler(this.buttonSelectAll_Click);
			// 
			// labelChooseTools
			// 
			resources.ApplyResources(this.labelChooseTools, A.PP.L(37240));
			this.labelChooseTools.Name = A.PP.L(37240);
			// 
			// ToolSettingsPage
			// 
			this.Controls.Add(this.groupBoxAllowedTools);
			this.Name = A.PP.L(44589);
			resources.ApplyResources(this, A.PP.L(8086));
			((System.ComponentModel.ISupportInitialize)(this.groupBoxAllowedTools)).EndInit();
			this.groupBoxAllowedTools.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
