/*
 * Lets the user edit the handrail settings for one side of a stair (left or right), taken from a
 * BaseStairProperties object held in the page's Data. A page built with preInitialize set reads
 * only its size and caption from resources, and PostInitialize creates its controls later.
 * Otherwise the constructor creates the controls at once. On activation, UpdateDialogData(false)
 * loads that side's HandrailProperties into the controls. UpdateDialogData(true) reads the
 * controls back and stores the object on the same side. InitSelectListItems fills the combo boxes,
 * SetSelections and GetSelections map combo indices to and from the form enums, and EnableControls
 * then enables or disables the size panels for the selected forms.
 */
namespace Torvolio.PlugIns.StairConstruction
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using Torvolio.CaltaRa.Elements.Stair;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinEditors;

	/// <summary>
	/// Manages settings for stair handrails.
	/// </summary>
	public partial class StairHandrailPage : CyUserDialogPage
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private Container components = null;

		#region Member variables 

		/// <summary>
		/// Indicates whether the page edits the handrail on the left side.
		/// </summary>
		private bool leftSide = true;

		/// <summary>
		/// The banister.
		/// </summary>
		private HandrailProperties banister = new HandrailProperties();

		private NumericEditor numComfortableStepRise;
		private Label label1;
		private Label label2;
		private NumericEditor numComfortableStepTread;
		private Label label3;
		private NumericEditor numStepsMaxHeight;
		private UltraGroupBox gBoxGeneral;
		private Label lblHandrailDist;
		private NumericEditor numDisplacement;
		private Label lblFoodrailHeight;
		private NumericEditor numFoodrailHeight;
		private Label lblHandrailHeight;
		private NumericEditor numHandrailHeight;
		/// <summary>
		/// rdoHandrail is bound to CreateHandrail, while the CheckBox rdoHandrailCreate is bound to
		/// Handrail; the two flags are read and written separately in UpdateDialogData.
		/// </summary>
		private UltraCheckEditor rdoHandrail;
		private ImageComboBox cboFoodrailform;
		private UltraGroupBox gBoxFoodrailform;
		private Label lblFoodrailThickness;
		private NumericEditor numFoodrailWidth;
		private Label lblFoodrailWidth;
		private NumericEditor numFoodrailThickness;
		private Label lblFoodRail;
		private ImageComboBox cboHandrailform;
		private UltraGroupBox gBoxHandrailform;
		private Label lblHandrailThickness;
		private NumericEditor numHandrailformWidth;
		private Label lblHandrailWidth;
		private NumericEditor numHandrailformThickness;
		private Label lblHandrail;
		private UltraGroupBox gBoxStaves;
		private Label lblStaveDisplacement;
		private NumericEditor numStavesThickness;
		private Label lblStavesWidth;
		private NumericEditor numStavesWidth;
		private Label lblStavesThickness;
		private NumericEditor numStavesDisplacement;
		private Label lblStavesDistance;
		private NumericEditor numStavesDistance;
		private Label lblStaves;
		private ImageComboBox cboStaves;
		private UltraGroupBox gBoxNewel;
		private Label lblNewelThickness;
		private NumericEditor numNewelThickness;
		private Label lblNewelWidth;
		private NumericEditor numNewelWidth;
		private Label lblNewel;
		private ImageComboBox cboNewel;
		private Panel pnlHandrailform;
		private Panel pnlStaves;
		private Panel pnlNewel;
		private Label label4;
		/// <summary>
		/// These four check boxes are bound to the Foodrail, Staves, Newel and Handrail flags of
		/// the banister.
		/// </summary>
		private CheckBox rdoFoodrailCreate;
		private CheckBox rdoStavesCreate;
		private CheckBox rdoNewelCreate;
		private CheckBox rdoHandrailCreate;
		private Panel pnlFoodrailform;
		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="StairHandrailPage"/> class.
		/// </summary>
		/// <param name="railSideLeft">True, when the public handrail on the left side,
		/// false for handrail on the right side.</param>
		public StairHandrailPage( bool railSideLeft )
			: this( railSideLeft, false )
		{ }

		/// <summary>
		/// Initializes a new instance of the <see cref="StairHandrailPage"/> class.
		/// </summary>
		/// <param name="railSideLeft">True, when the public handrail on the left side,
		/// false for handrail on the right side.</param>
		/// <param name="preInitialize">A <strong>Boolean</strong> determines whether the dialog page should be preinitialized or not.</param>
		public StairHandrailPage( bool railSideLeft, bool preInitialize )
		{
			// leftSide decides whether HandrailLeft or HandrailRight is read and written. It is
			// set first because the preinitialized caption below depends on it.
			this.leftSide = railSideLeft;

			// With preInitialize true, InitializeComponent is not called here, so every control
			// field stays null until PostInitialize runs. PostInitialize must therefore run before
			// UpdateDialogData, which reads and writes those controls.
			if ( preInitialize )
			{
				this.preInitialized = true;

				System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StairHandrailPage));
				// The size comes from the same "$this" resource entry that InitializeComponent
				// applies through ApplyResources(this, "$this"), so the preinitialized size agrees
				// with the built page.
				this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
				// The caption resource is chosen by side: strBanisterLeft for the left side,
				// strBanisterRight for the right side.
				if ( this.leftSide )
					this.preInitText = ResourceHelper.GetString( "strBanisterLeft" );
				else
					this.preInitText = ResourceHelper.GetString( "strBanisterRight" );
			
			}
			else
			{
				//
				// Required for Windows Form Designer support
				//
				this.InitializeComponent();
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Managed components are released only when disposing is true; base.Dispose runs in
			// both cases.
			if (disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Event handlers 

		/// <summary>
		/// Updates the data of the dialog page.
		/// </summary>
		/// <param name="sender">The senser.</param>
		/// <param name="psea">The event arguments.</param>
		public override void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			// Each activation reloads the controls from Data, so the page shows the side's current
			// HandrailProperties, and any control values not yet saved back are replaced.
			this.UpdateDialogData( false );
		}
		#endregion

		#region Control support 
		/// <summary>
		/// Either updates dialog data from dialog controls or dialog controls from dialog data.
		/// </summary>
		/// <param name="updateDialogData">
		/// 	<see langword="true"/> to update dialog data from dialog controls,
		/// <see langword="false"/> to update dialog controls from dialog data.
		/// </param>
		/// <returns>A value indicating what to update in dialog data and dialog controls.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Setting Checked, Value or SelectedIndex below can raise change events. If a handler
			// calls back while an update is running, the nested call returns None instead of
			// starting a second update.
			if ( this.updatingDialogData )
				return UpdateDialogDataResult.None;

			// If Data is null or not a BaseStairProperties, the method returns Failed before the
			// guard flag is set, and neither the controls nor the data change.
			BaseStairProperties railTypes = this.Data as BaseStairProperties;
			if ( railTypes == null )
				// No railTypes data available.
				return UpdateDialogDataResult.Failed;

			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if ( ! updateDialogData )
			{
				// banister holds whatever the side's property returns, and both directions use it.
				if ( this.leftSide )
					this.banister = railTypes.HandrailLeft;
				else
					this.banister = railTypes.HandrailRight;

                // When WoodenHandrail is true, the foot rail group and its combo box are hidden.
                // This happens only in the load direction; saving never changes the visibility.
                this.gBoxFoodrailform.Visible = ! this.banister.WoodenHandrail;
                this.cboFoodrailform.Visible = ! this.banister.WoodenHandrail;

				// Items must exist before SetSelections assigns SelectedIndex. InitSelectListItems
				// clears the lists first, so repeated activations do not add duplicate entries.
				this.InitSelectListItems();
				this.SetSelections();

				this.rdoHandrail.Checked = this.banister.CreateHandrail;
				this.numDisplacement.Value = this.banister.Displacement;

                this.rdoHandrailCreate.Checked = this.banister.Handrail;
				this.numHandrailHeight.Value = this.banister.HandrailHeight;
				this.numHandrailformWidth.Value = this.banister.HandrailWidth;
				this.numHandrailformThickness.Value = this.banister.HandrailThickness;

                this.rdoNewelCreate.Checked = this.banister.Newel;
				// The cylinder form shows its diameter in the width editor. Example: with
				// Newelform eNsCylinder, NewelDiameter 0.1 and NewelWidth 0.2, the editor shows
				// 0.1; with eNsSquare it shows 0.2.
				if ( this.banister.Newelform == eNewelNStaves.eNsCylinder )
					this.numNewelWidth.Value = this.banister.NewelDiameter;
				else
					this.numNewelWidth.Value = this.banister.NewelWidth;
				this.numNewelThickness.Value = this.banister.NewelThickness;

				this.rdoStavesCreate.Checked = this.banister.Staves;
				// Staves follow the same rule: StavesDiameter is shown for eNsCylinder and
				// StavesWidth for any other form.
				if ( this.banister.Stavesform == eNewelNStaves.eNsCylinder )
					this.numStavesWidth.Value = this.banister.StavesDiameter;
				else
					this.numStavesWidth.Value = this.banister.StavesWidth;
				this.numStavesThickness.Value = this.banister.StavesThickness;
                this.numStavesDisplacement.Value = this.banister.StavesDisplacement;
				this.numStavesDistance.Value = this.banister.StavesDistance;

				this.rdoFoodrailCreate.Checked = this.banister.Foodrail;
				this.numFoodrailHeight.Value = this.banister.FoodrailHeight;
				this.numFoodrailWidth.Value = this.banister.FoodrailWidth;
				this.numFoodrailThickness.Value = this.banister.FoodrailThickness;

				// Control tells the caller that the controls were updated from the data.
				result = UpdateDialogDataResult.Control;
			}
			else
			{
				// GetSelections sets Handrail and Foodrail to true. The lines that follow then
				// overwrite both flags from rdoHandrailCreate and rdoFoodrailCreate, so the check
				// boxes decide the final values.
				this.GetSelections();

				this.banister.CreateHandrail = this.rdoHandrail.Checked;
				this.banister.Displacement = this.numDisplacement.Value;

                this.banister.Handrail = this.rdoHandrailCreate.Checked;
				this.banister.HandrailHeight = this.numHandrailHeight.Value;
				this.banister.HandrailWidth = this.numHandrailformWidth.Value;
				this.banister.HandrailThickness = this.numHandrailformThickness.Value;

				this.banister.Newel = this.rdoNewelCreate.Checked;
				// The single width editor is written to both width and diameter, so the field used
				// by the chosen form is current. Example: entering 0.12 sets both NewelWidth and
				// NewelDiameter to 0.12.
				this.banister.NewelWidth = this.numNewelWidth.Value;
				this.banister.NewelDiameter = this.numNewelWidth.Value;
				this.banister.NewelThickness = this.numNewelThickness.Value;

				this.banister.Staves = this.rdoStavesCreate.Checked;
				// Staves store the single editor value in the same way: StavesWidth and
				// StavesDiameter both receive it.
				this.banister.StavesWidth = this.numStavesWidth.Value;
				this.banister.StavesDiameter = this.numStavesWidth.Value;
				this.banister.StavesThickness = this.numStavesThickness.Value;
				this.banister.StavesDisplacement = this.numStavesDisplacement.Value;
				this.banister.StavesDistance = this.numStavesDistance.Value;

				this.banister.Foodrail = this.rdoFoodrailCreate.Checked;
				this.banister.FoodrailHeight = this.numFoodrailHeight.Value;
				this.banister.FoodrailWidth = this.numFoodrailWidth.Value;
				this.banister.FoodrailThickness = this.numFoodrailThickness.Value;

				// The edited banister is assigned back to the property of the side this page
				// edits.
				if ( this.leftSide )
					railTypes.HandrailLeft = this.banister;
				else
					railTypes.HandrailRight = this.banister;

				result = UpdateDialogDataResult.Data;
			}

			// EnableControls runs in both directions, after the combo selections have been set or
			// read.
			this.EnableControls();
			this.updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Initialises the select list items.
		/// </summary>
		private void InitSelectListItems()
		{
			// All four lists are cleared so they can be rebuilt from scratch, keeping item indices
			// at the positions SetSelections and GetSelections expect.
			this.cboHandrailform.Items.Clear();
			this.cboFoodrailform.Items.Clear();
			this.cboNewel.Items.Clear();
			this.cboStaves.Items.Clear();
			
			// One item instance is shared by the handrail and foot rail combos. The handrail combo
			// receives three rail types (indices 0 to 2), and the foot rail combo receives only
			// the first two (indices 0 and 1).
			ImageComboBoxItem item = new ImageComboBoxItem( 
				ResourceHelper.GetString("strRailType01"), 
				ResourceHelper.LoadBitmap("imgRailType01"), 
				"tag" 
				);
			this.cboHandrailform.Items.Add(item);
            this.cboFoodrailform.Items.Add(item);

            
            item = new ImageComboBoxItem( 
				ResourceHelper.GetString("strRailType02"), 
				ResourceHelper.LoadBitmap("imgRailType02"), 
				"tag" 
				);		
			this.cboHandrailform.Items.Add(item);
			this.cboFoodrailform.Items.Add(item);

			item = new ImageComboBoxItem( 
				ResourceHelper.GetString("strRailType03"), 
				ResourceHelper.LoadBitmap("imgHandrailType03"), 
				"tag" 
				);		
			// The third rail type is added only to the handrail combo, at index 2.
			this.cboHandrailform.Items.Add(item);

            // The newel and staves combos each get round, square and freeform at indices 0, 1 and
            // 2, matching eNsCylinder, eNsSquare and eNsFreeForm in the mappings below.
            item = new ImageComboBoxItem(
				ResourceHelper.GetString("strRound"), 
				ResourceHelper.LoadBitmap("imgRound"), 
				"tag" 
				);
		    this.cboNewel.Items.Add( item );
			this.cboStaves.Items.Add(item);

			item = new ImageComboBoxItem( 
				ResourceHelper.GetString("strSquare"), 
				ResourceHelper.LoadBitmap("imgSquare"), 
				"tag" 
				);
			this.cboNewel.Items.Add(item);
            this.cboStaves.Items.Add(item);

			item = new ImageComboBoxItem( 
				ResourceHelper.GetString("strFreeform"), 
				ResourceHelper.LoadBitmap("imgFreeform"), 
				"tag" 
				);
			this.cboNewel.Items.Add(item);
            this.cboStaves.Items.Add(item);
		}

		/// <summary>
		/// Sets the selected controls according to selected settings stored in variable <see cref="banister"/>.
		/// </summary>
		private void SetSelections()
		{
		    // Each enum value maps to the index of its item. Example: Handrailform eRfType2
		    // selects index 1. A value outside the listed cases leaves SelectedIndex unassigned
		    // here.
		    if ( this.banister.Handrailform == eRailform.eRfType1 )
			    this.cboHandrailform.SelectedIndex = 0;
		    else if ( this.banister.Handrailform == eRailform.eRfType2 )
			    this.cboHandrailform.SelectedIndex = 1;
		    else if ( this.banister.Handrailform == eRailform.eRfType3 )
    			this.cboHandrailform.SelectedIndex = 2;

            // Only types 1 and 2 are mapped for the foot rail, matching its two items; eRfType3
            // assigns no selection.
            if (this.banister.Foodrailform == eRailform.eRfType1)
                this.cboFoodrailform.SelectedIndex = 0;
            else if (this.banister.Foodrailform == eRailform.eRfType2)
                this.cboFoodrailform.SelectedIndex = 1;

            if ( this.banister.Newelform == eNewelNStaves.eNsCylinder )
			    this.cboNewel.SelectedIndex = 0;
		    else if ( this.banister.Newelform == eNewelNStaves.eNsSquare )
			    this.cboNewel.SelectedIndex = 1;
		    else if ( this.banister.Newelform == eNewelNStaves.eNsFreeForm )
			    this.cboNewel.SelectedIndex = 2;

            if (this.banister.Stavesform == eNewelNStaves.eNsCylinder)
                this.cboStaves.SelectedIndex = 0;
            else if (this.banister.Stavesform == eNewelNStaves.eNsSquare)
                this.cboStaves.SelectedIndex = 1;
            else if (this.banister.Stavesform == eNewelNStaves.eNsFreeForm)
                this.cboStaves.SelectedIndex = 2;
		}

		/// <summary>
		/// Gets the values from ui and stores them in the variable <see cref="banister"/>.
		/// </summary>
		private void GetSelections()
		{
            // This true is not final; UpdateDialogData replaces it from rdoHandrailCreate right
            // after this method returns.
            this.banister.Handrail = true;
		    // An index outside 0 to 2, such as -1 when nothing is selected, leaves the stored
		    // Handrailform unchanged.
		    if ( this.cboHandrailform.SelectedIndex == 0 )
				this.banister.Handrailform = eRailform.eRfType1;
			else if ( this.cboHandrailform.SelectedIndex == 1 )
				this.banister.Handrailform = eRailform.eRfType2;
			else if ( this.cboHandrailform.SelectedIndex == 2 )
				this.banister.Handrailform = eRailform.eRfType3;

            // Newel and staves map index 0, 1 and 2 back to cylinder, square and freeform, the
            // inverse of SetSelections.
            if (this.cboNewel.SelectedIndex == 0)
			    this.banister.Newelform = eNewelNStaves.eNsCylinder;
		    else if ( this.cboNewel.SelectedIndex == 1 )
			    this.banister.Newelform = eNewelNStaves.eNsSquare;
		    else if ( this.cboNewel.SelectedIndex == 2 )
			    this.banister.Newelform = eNewelNStaves.eNsFreeForm;

            if (this.cboStaves.SelectedIndex == 0)
                this.banister.Stavesform = eNewelNStaves.eNsCylinder;
            else if (this.cboStaves.SelectedIndex == 1)
                this.banister.Stavesform = eNewelNStaves.eNsSquare;
            else if (this.cboStaves.SelectedIndex == 2)
                this.banister.Stavesform = eNewelNStaves.eNsFreeForm;

            // As with Handrail, this value is replaced from rdoFoodrailCreate in UpdateDialogData.
            this.banister.Foodrail = true;
            if (this.cboFoodrailform.SelectedIndex == 0)
                this.banister.Foodrailform = eRailform.eRfType1;
            else if (this.cboFoodrailform.SelectedIndex == 1)
                this.banister.Foodrailform = eRailform.eRfType2;
		}
		
		/// <summary>
		/// Enables/Disables the controls of the dialog-page depending on selected settings.
		/// </summary>
		private void EnableControls()
		{
            // Index 2 disables the width and thickness panel, and index 0 or 1 enables it. Any
            // other index, such as -1, leaves the panel's Enabled state as it was.
            if ( this.cboHandrailform.SelectedIndex == 2 )
                this.pnlHandrailform.Enabled = false;
            else if (this.cboHandrailform.SelectedIndex == 0 ||
                     this.cboHandrailform.SelectedIndex == 1 )
                this.pnlHandrailform.Enabled = true;

            // The foot rail panel follows the same index rule as the handrail panel.
            if (this.cboFoodrailform.SelectedIndex == 2)
                this.pnlFoodrailform.Enabled = false;
            else if (this.cboFoodrailform.SelectedIndex == 0 ||
                     this.cboFoodrailform.SelectedIndex == 1)
                this.pnlFoodrailform.Enabled = true;

            // The panel is re-enabled and the width label reset to strWidth on every call.
            // Freeform (index 2) then disables the whole panel, while round and square enable the
            // width and thickness labels and editors.
            this.pnlNewel.Enabled = true;
            this.lblNewelWidth.Text = ResourceHelper.GetString("strWidth");
            if (this.cboNewel.SelectedIndex == 0)
			{
				this.lblNewelWidth.Enabled = true;
				this.numNewelWidth.Enabled = true;
				this.lblNewelThickness.Enabled = true;
				this.numNewelThickness.Enabled = true;
			}
            else if (this.cboNewel.SelectedIndex == 1)
			{
				this.lblNewelWidth.Enabled = true;
				this.numNewelWidth.Enabled = true;
				this.lblNewelThickness.Enabled = true;
				this.numNewelThickness.Enabled = true;
			}
            else if (this.cboNewel.SelectedIndex == 2)
            {
                this.pnlNewel.Enabled = false;
            }

            // Staves use the same pattern as the newel: panel enabled, label reset, then disabled
            // again for freeform at index 2.
            this.pnlStaves.Enabled = true;
            this.lblStavesWidth.Text = ResourceHelper.GetString("strWidth");
            if (this.cboStaves.SelectedIndex == 0)
            {
                this.lblStavesWidth.Enabled = true;
                this.numStavesWidth.Enabled = true;
                this.lblStavesThickness.Enabled = true;
                this.numStavesThickness.Enabled = true;
            }
            else if (this.cboStaves.SelectedIndex == 1)
            {
                this.lblStavesWidth.Enabled = true;
                this.numStavesWidth.Enabled = true;
                this.lblStavesThickness.Enabled = true;
                this.numStavesThickness.Enabled = true;
            }
            else if (this.cboStaves.SelectedIndex == 2)
            {
                this.pnlStaves.Enabled = false;
            }
        }
		#endregion

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StairHandrailPage));
			this.label2 = new System.Windows.Forms.Label();
			this.numComfortableStepRise = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label3 = new System.Windows.Forms.Label();
			this.numComfortableStepTread = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numStepsMaxHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label1 = new System.Windows.Forms.Label();
			this.gBoxGeneral = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblHandrailDist = new System.Windows.Forms.Label();
			this.numDisplacement = new Torvolio.CyGUI.Controls.NumericEditor();
			this.rdoHandrail = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.lblFoodrailHeight = new System.Windows.Forms.Label();
			this.numFoodrailHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHandrailHeight = new System.Windows.Forms.Label();
			this.numHandrailHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.cboFoodrailform = new Torvolio.CyGUI.Controls.ImageComboBox();
			this.gBoxFoodrailform = new Infragistics.Win.Misc.UltraGroupBox();
			this.rdoFoodrailCreate = new System.Windows.Forms.CheckBox();
			this.pnlFoodrailform = new System.Windows.Forms.Panel();
			this.numFoodrailWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblFoodrailThickness = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.lblFoodrailWidth = new System.Windows.Forms.Label();
			this.numFoodrailThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblFoodRail = new System.Windows.Forms.Label();
			this.cboHandrailform = new Torvolio.CyGUI.Controls.ImageComboBox();
			this.gBoxHandrailform = new Infragistics.Win.Misc.UltraGroupBox();
			this.rdoHandrailCreate = new System.Windows.Forms.CheckBox();
			this.lblHandrail = new System.Windows.Forms.Label();
			this.pnlHandrailform = new System.Windows.Forms.Panel();
			this.lblHandrailThickness = new System.Windows.Forms.Label();
			this.numHandrailformWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHandrailWidth = new System.Windows.Forms.Label();
			this.numHandrailformThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.cboStaves = new Torvolio.CyGUI.Controls.ImageComboBox();
			this.gBoxStaves = new Infragistics.Win.Misc.UltraGroupBox();
			this.rdoStavesCreate = new System.Windows.Forms.CheckBox();
			this.lblStaves = new System.Windows.Forms.Label();
			this.pnlStaves = new System.Windows.Forms.Panel();
			this.numStavesThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblStaveDisplacement = new System.Windows.Forms.Label();
			this.numStavesWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numStavesDisplacement = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblStavesWidth = new System.Windows.Forms.Label();
			this.lblStavesThickness = new System.Windows.Forms.Label();
			this.numStavesDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblStavesDistance = new System.Windows.Forms.Label();
			this.cboNewel = new Torvolio.CyGUI.Controls.ImageComboBox();
			this.gBoxNewel = new Infragistics.Win.Misc.UltraGroupBox();
			this.rdoNewelCreate = new System.Windows.Forms.CheckBox();
			this.lblNewel = new System.Windows.Forms.Label();
			this.pnlNewel = new System.Windows.Forms.Panel();
			this.numNewelThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numNewelWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblNewelThickness = new System.Windows.Forms.Label();
			this.lblNewelWidth = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numComfortableStepRise)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numComfortableStepTread)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numStepsMaxHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxGeneral)).BeginInit();
			this.gBoxGeneral.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numDisplacement)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.rdoHandrail)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHandrailHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxFoodrailform)).BeginInit();
			this.gBoxFoodrailform.SuspendLayout();
			this.pnlFoodrailform.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxHandrailform)).BeginInit();
			this.gBoxHandrailform.SuspendLayout();
			this.pnlHandrailform.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHandrailformWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHandrailformThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxStaves)).BeginInit();
			this.gBoxStaves.SuspendLayout();
			this.pnlStaves.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numStavesThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesDisplacement)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesDistance)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxNewel)).BeginInit();
			this.gBoxNewel.SuspendLayout();
			this.pnlNewel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numNewelThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numNewelWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// numComfortableStepRise
			// 
			this.numComfortableStepRise.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numComfortableStepRise, "numericEditor2");
			this.numComfortableStepRise.Name = "numericEditor2";
			this.numComfortableStepRise.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// numComfortableStepTread
			// 
			this.numComfortableStepTread.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numComfortableStepTread, "numericEditor3");
			this.numComfortableStepTread.Name = "numericEditor3";
			this.numComfortableStepTread.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// numStepsMaxHeight
			// 
			this.numStepsMaxHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numStepsMaxHeight, "numericEditor1");
			this.numStepsMaxHeight.Name = "numericEditor1";
			this.numStepsMaxHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// gBoxGeneral
			// 
			this.gBoxGeneral.Controls.Add(this.lblHandrailDist);
			this.gBoxGeneral.Controls.Add(this.numDisplacement);
			this.gBoxGeneral.Controls.Add(this.rdoHandrail);
			this.gBoxGeneral.Controls.Add(this.lblFoodrailHeight);
			this.gBoxGeneral.Controls.Add(this.numFoodrailHeight);
			this.gBoxGeneral.Controls.Add(this.lblHandrailHeight);
			this.gBoxGeneral.Controls.Add(this.numHandrailHeight);
			resources.ApplyResources(this.gBoxGeneral, "gBoxGeneral");
			this.gBoxGeneral.Name = "gBoxGeneral";
			// 
			// lblHandrailDist
			// 
			resources.ApplyResources(this.lblHandrailDist, "lblDisplacement");
			this.lblHandrailDist.Name = "lblDisplacement";
			// 
			// numDisplacement
			// 
			this.numDisplacement.BackColor = System.Drawing.Color.Transparent;
			this.numDisplacement.DecimalPlaces = -4;
			resources.ApplyResources(this.numDisplacement, "numDisplacement");
			this.numDisplacement.MaxValue = 99D;
			this.numDisplacement.Name = "numDisplacement";
			this.numDisplacement.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// rdoHandrail
			// 
			resources.ApplyResources(this.rdoHandrail, "rdoHandrail");
			this.rdoHandrail.Name = "rdoHandrail";
			// 
			// lblFoodrailHeight
			// 
			resources.ApplyResources(this.lblFoodrailHeight, "lblFoodrailHeight");
			this.lblFoodrailHeight.Name = "lblFoodrailHeight";
			// 
			// numFoodrailHeight
			// 
			this.numFoodrailHeight.BackColor = System.Drawing.Color.Transparent;
			this.numFoodrailHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numFoodrailHeight, "numFoodrailHeight");
			this.numFoodrailHeight.MaxValue = 0.5D;
			this.numFoodrailHeight.MinValue = 0.05D;
			this.numFoodrailHeight.Name = "numFoodrailHeight";
			this.numFoodrailHeight.Value = 0.5D;
			this.numFoodrailHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblHandrailHeight
			// 
			resources.ApplyResources(this.lblHandrailHeight, "lblHandrailHeight");
			this.lblHandrailHeight.Name = "lblHandrailHeight";
			// 
			// numHandrailHeight
			// 
			this.numHandrailHeight.BackColor = System.Drawing.Color.Transparent;
			this.numHandrailHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numHandrailHeight, "numHandrailHeight");
			this.numHandrailHeight.MaxValue = 1.5D;
			this.numHandrailHeight.MinValue = 0.8D;
			this.numHandrailHeight.Name = "numHandrailHeight";
			this.numHandrailHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// cboFoodrailform
			// 
			this.cboFoodrailform.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboFoodrailform.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboFoodrailform, "cboFoodrailform");
			this.cboFoodrailform.Name = "cboFoodrailform";
			// 
			// gBoxFoodrailform
			// 
			this.gBoxFoodrailform.Controls.Add(this.rdoFoodrailCreate);
			this.gBoxFoodrailform.Controls.Add(this.pnlFoodrailform);
			this.gBoxFoodrailform.Controls.Add(this.lblFoodRail);
			this.gBoxFoodrailform.Controls.Add(this.cboFoodrailform);
			resources.ApplyResources(this.gBoxFoodrailform, "gBoxFoodrailform");
			this.gBoxFoodrailform.Name = "gBoxFoodrailform";
			// 
			// rdoFoodrailCreate
			// 
			resources.ApplyResources(this.rdoFoodrailCreate, "cbFoodrailCreate");
			this.rdoFoodrailCreate.Name = "cbFoodrailCreate";
			this.rdoFoodrailCreate.UseVisualStyleBackColor = true;
			// 
			// pnlFoodrailform
			// 
			this.pnlFoodrailform.Controls.Add(this.numFoodrailWidth);
			this.pnlFoodrailform.Controls.Add(this.lblFoodrailThickness);
			this.pnlFoodrailform.Controls.Add(this.label4);
			this.pnlFoodrailform.Controls.Add(this.lblFoodrailWidth);
			this.pnlFoodrailform.Controls.Add(this.numFoodrailThickness);
			resources.ApplyResources(this.pnlFoodrailform, "pnlFoodrailform");
			this.pnlFoodrailform.Name = "pnlFoodrailform";
			// 
			// numFoodrailWidth
			// 
			this.numFoodrailWidth.BackColor = System.Drawing.Color.Transparent;
			this.numFoodrailWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numFoodrailWidth, "numFoodrailWidth");
			this.numFoodrailWidth.MaxValue = 0.25D;
			this.numFoodrailWidth.MinValue = 0.01D;
			this.numFoodrailWidth.Name = "numFoodrailWidth";
			this.numFoodrailWidth.Value = 0.25D;
			this.numFoodrailWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblFoodrailThickness
			// 
			resources.ApplyResources(this.lblFoodrailThickness, "lblFoodrailThickness");
			this.lblFoodrailThickness.Name = "lblFoodrailThickness";
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// lblFoodrailWidth
			// 
			resources.ApplyResources(this.lblFoodrailWidth, "lblFoodrailWidth");
			this.lblFoodrailWidth.Name = "lblFoodrailWidth";
			// 
			// numFoodrailThickness
			// 
			this.numFoodrailThickness.BackColor = System.Drawing.Color.Transparent;
			this.numFoodrailThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numFoodrailThickness, "numFoodrailThickness");
			this.numFoodrailThickness.MaxValue = 0.25D;
			this.numFoodrailThickness.MinValue = 0.01D;
			this.numFoodrailThickness.Name = "numFoodrailThickness";
			this.numFoodrailThickness.Value = 0.25D;
			this.numFoodrailThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblFoodRail
			// 
			resources.ApplyResources(this.lblFoodRail, "lblFoodRail");
			this.lblFoodRail.Name = "lblFoodRail";
			// 
			// cboHandrailform
			// 
			this.cboHandrailform.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboHandrailform.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboHandrailform, "cboHandrailform");
			this.cboHandrailform.Name = "cboHandrailform";
			// 
			// gBoxHandrailform
			// 
			this.gBoxHandrailform.Controls.Add(this.rdoHandrailCreate);
			this.gBoxHandrailform.Controls.Add(this.lblHandrail);
			this.gBoxHandrailform.Controls.Add(this.cboHandrailform);
			this.gBoxHandrailform.Controls.Add(this.pnlHandrailform);
			resources.ApplyResources(this.gBoxHandrailform, "gBoxHandrailform");
			this.gBoxHandrailform.Name = "gBoxHandrailform";
			// 
			// rdoHandrailCreate
			// 
			resources.ApplyResources(this.rdoHandrailCreate, "cbHandrailCreate");
			this.rdoHandrailCreate.Name = "cbHandrailCreate";
			this.rdoHandrailCreate.UseVisualStyleBackColor = true;
			// 
			// lblHandrail
			// 
			resources.ApplyResources(this.lblHandrail, "lblHandrail");
			this.lblHandrail.Name = "lblHandrail";
			// 
			// pnlHandrailform
			// 
			this.pnlHandrailform.Controls.Add(this.lblHandrailThickness);
			this.pnlHandrailform.Controls.Add(this.numHandrailformThickness);
			this.pnlHandrailform.Controls.Add(this.lblHandrailWidth);
			this.pnlHandrailform.Controls.Add(this.numHandrailformWidth);
			resources.ApplyResources(this.pnlHandrailform, "pnlHandrailform");
			this.pnlHandrailform.Name = "pnlHandrailform";
			// 
			// lblHandrailThickness
			// 
			resources.ApplyResources(this.lblHandrailThickness, "lblHandrailformThickness");
			this.lblHandrailThickness.Name = "lblHandrailformThickness";
			// 
			// numHandrailformWidth
			// 
			this.numHandrailformWidth.BackColor = System.Drawing.Color.Transparent;
			this.numHandrailformWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numHandrailformWidth, "numHandrailformWidth");
			this.numHandrailformWidth.MaxValue = 0.25D;
			this.numHandrailformWidth.MinValue = 0.01D;
			this.numHandrailformWidth.Name = "numHandrailformWidth";
			this.numHandrailformWidth.Value = 0.25D;
			this.numHandrailformWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblHandrailWidth
			// 
			resources.ApplyResources(this.lblHandrailWidth, "lblHandrailformWidth");
			this.lblHandrailWidth.Name = "lblHandrailformWidth";
			// 
			// numHandrailformThickness
			// 
			this.numHandrailformThickness.BackColor = System.Drawing.Color.Transparent;
			this.numHandrailformThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numHandrailformThickness, "numHandrailformThickness");
			this.numHandrailformThickness.MaxValue = 0.25D;
			this.numHandrailformThickness.MinValue = 0.01D;
			this.numHandrailformThickness.Name = "numHandrailformThickness";
			this.numHandrailformThickness.Value = 0.25D;
			this.numHandrailformThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// cboStaves
			// 
			this.cboStaves.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboStaves.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboStaves, "cboStaves");
			this.cboStaves.Name = "cboStaves";
			// 
			// gBoxStaves
			// 
			this.gBoxStaves.Controls.Add(this.rdoStavesCreate);
			this.gBoxStaves.Controls.Add(this.lblStaves);
			this.gBoxStaves.Controls.Add(this.pnlStaves);
			this.gBoxStaves.Controls.Add(this.cboStaves);
			resources.ApplyResources(this.gBoxStaves, "gBoxStaves");
			this.gBoxStaves.Name = "gBoxStaves";
			// 
			// rdoStavesCreate
			// 
			resources.ApplyResources(this.rdoStavesCreate, "cbStaveCreate");
			this.rdoStavesCreate.Name = "cbStaveCreate";
			this.rdoStavesCreate.UseVisualStyleBackColor = true;
			// 
			// lblStaves
			// 
			resources.ApplyResources(this.lblStaves, "lblStaves");
			this.lblStaves.Name = "lblStaves";
			// 
			// pnlStaves
			// 
			this.pnlStaves.Controls.Add(this.numStavesThickness);
			this.pnlStaves.Controls.Add(this.lblStaveDisplacement);
			this.pnlStaves.Controls.Add(this.numStavesWidth);
			this.pnlStaves.Controls.Add(this.numStavesDisplacement);
			this.pnlStaves.Controls.Add(this.lblStavesWidth);
			this.pnlStaves.Controls.Add(this.lblStavesThickness);
			this.pnlStaves.Controls.Add(this.numStavesDistance);
			this.pnlStaves.Controls.Add(this.lblStavesDistance);
			resources.ApplyResources(this.pnlStaves, "pnlStaves");
			this.pnlStaves.Name = "pnlStaves";
			// 
			// numStavesThickness
			// 
			this.numStavesThickness.BackColor = System.Drawing.Color.Transparent;
			this.numStavesThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numStavesThickness, "numStavesThickness");
			this.numStavesThickness.MaxValue = 0.25D;
			this.numStavesThickness.MinValue = 0.01D;
			this.numStavesThickness.Name = "numStavesThickness";
			this.numStavesThickness.Value = 0.25D;
			this.numStavesThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblStaveDisplacement
			// 
			resources.ApplyResources(this.lblStaveDisplacement, "lblStavesDisplacement");
			this.lblStaveDisplacement.Name = "lblStavesDisplacement";
			// 
			// numStavesWidth
			// 
			this.numStavesWidth.BackColor = System.Drawing.Color.Transparent;
			this.numStavesWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numStavesWidth, "numStavesWidth");
			this.numStavesWidth.MaxValue = 0.25D;
			this.numStavesWidth.MinValue = 0.01D;
			this.numStavesWidth.Name = "numStavesWidth";
			this.numStavesWidth.Value = 0.25D;
			this.numStavesWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// numStavesDisplacement
			// 
			this.numStavesDisplacement.BackColor = System.Drawing.Color.Transparent;
			this.numStavesDisplacement.DecimalPlaces = -4;
			resources.ApplyResources(this.numStavesDisplacement, "numStavesDisplacement");
			this.numStavesDisplacement.MaxValue = 99D;
			this.numStavesDisplacement.MinValue = -99D;
			this.numStavesDisplacement.Name = "numStavesDisplacement";
			this.numStavesDisplacement.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblStavesWidth
			// 
			resources.ApplyResources(this.lblStavesWidth, "lblStavesWidth");
			this.lblStavesWidth.Name = "lblStavesWidth";
			// 
			// lblStavesThickness
			// 
			resources.ApplyResources(this.lblStavesThickness, "lblStavesThickness");
			this.lblStavesThickness.Name = "lblStavesThickness";
			// 
			// numStavesDistance
			// 
			this.numStavesDistance.BackColor = System.Drawing.Color.Transparent;
			this.numStavesDistance.DecimalPlaces = -4;
			resources.ApplyResources(this.numStavesDistance, "numStavesDistance");
			this.numStavesDistance.MaxValue = 99D;
			this.numStavesDistance.Name = "numStavesDistance";
			this.numStavesDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblStavesDistance
			// 
			resources.ApplyResources(this.lblStavesDistance, "lblStaveDistance");
			this.lblStavesDistance.Name = "lblStaveDistance";
			// 
			// cboNewel
			// 
			this.cboNewel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboNewel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboNewel, "cboNewel");
			this.cboNewel.Name = "cboNewel";
			// 
			// gBoxNewel
			// 
			this.gBoxNewel.Controls.Add(this.rdoNewelCreate);
			this.gBoxNewel.Controls.Add(this.pnlNewel);
			this.gBoxNewel.Controls.Add(this.lblNewel);
			this.gBoxNewel.Controls.Add(this.cboNewel);
			resources.ApplyResources(this.gBoxNewel, "gBoxNewel");
			this.gBoxNewel.Name = "gBoxNewel";
			// 
			// rdoNewelCreate
			// 
			resources.ApplyResources(this.rdoNewelCreate, "cbNewelCreate");
			this.rdoNewelCreate.Name = "cbNewelCreate";
			this.rdoNewelCreate.UseVisualStyleBackColor = true;
			// 
			// lblNewel
			// 
			resources.ApplyResources(this.lblNewel, "lblNewel");
			this.lblNewel.Name = "lblNewel";
			// 
			// pnlNewel
			// 
			this.pnlNewel.Controls.Add(this.numNewelThickness);
			this.pnlNewel.Controls.Add(this.numNewelWidth);
			this.pnlNewel.Controls.Add(this.lblNewelThickness);
			this.pnlNewel.Controls.Add(this.lblNewelWidth);
			resources.ApplyResources(this.pnlNewel, "pnlNewel");
			this.pnlNewel.Name = "pnlNewel";
			// 
			// numNewelThickness
			// 
			this.numNewelThickness.BackColor = System.Drawing.Color.Transparent;
			this.numNewelThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numNewelThickness, "numNewelThickness");
			this.numNewelThickness.MaxValue = 0.25D;
			this.numNewelThickness.MinValue = 0.01D;
			this.numNewelThickness.Name = "numNewelThickness";
			this.numNewelThickness.Value = 0.25D;
			this.numNewelThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// numNewelWidth
			// 
			this.numNewelWidth.BackColor = System.Drawing.Color.Transparent;
			this.numNewelWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numNewelWidth, "numNewelWidth");
			this.numNewelWidth.MaxValue = 0.25D;
			this.numNewelWidth.MinValue = 0.01D;
			this.numNewelWidth.Name = "numNewelWidth";
			this.numNewelWidth.Value = 0.25D;
			this.numNewelWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DialogDistance;
			// 
			// lblNewelThickness
			// 
			resources.ApplyResources(this.lblNewelThickness, "lblNewelThickness");
			this.lblNewelThickness.Name = "lblNewelThickness";
			// 
			// lblNewelWidth
			// 
			resources.ApplyResources(this.lblNewelWidth, "lblNewelWidth");
			this.lblNewelWidth.Name = "lblNewelWidth";
			// 
			// StairHandrailPage
			// 
			this.Controls.Add(this.gBoxNewel);
			this.Controls.Add(this.gBoxStaves);
			this.Controls.Add(this.gBoxFoodrailform);
			this.Controls.Add(this.gBoxHandrailform);
			this.Controls.Add(this.gBoxGeneral);
			this.Name = "StairHandrailPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numComfortableStepRise)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numComfortableStepTread)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numStepsMaxHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxGeneral)).EndInit();
			this.gBoxGeneral.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numDisplacement)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.rdoHandrail)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHandrailHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxFoodrailform)).EndInit();
			this.gBoxFoodrailform.ResumeLayout(false);
			this.gBoxFoodrailform.PerformLayout();
			this.pnlFoodrailform.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numFoodrailThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxHandrailform)).EndInit();
			this.gBoxHandrailform.ResumeLayout(false);
			this.gBoxHandrailform.PerformLayout();
			this.pnlHandrailform.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numHandrailformWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHandrailformThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxStaves)).EndInit();
			this.gBoxStaves.ResumeLayout(false);
			this.gBoxStaves.PerformLayout();
			this.pnlStaves.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numStavesThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesDisplacement)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numStavesDistance)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gBoxNewel)).EndInit();
			this.gBoxNewel.ResumeLayout(false);
			this.gBoxNewel.PerformLayout();
			this.pnlNewel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numNewelThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numNewelWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region IDialogPage Member 

		/// <summary>
		/// Should be called by client once initialization has been
		/// completed and controls will be filled with values.
		/// </summary>
		public override void PostInitialize()
		{
			// For a page built with preInitialize, this is where the controls are created, after
			// the base class's own post-initialization.
			base.PostInitialize();
			this.InitializeComponent();
		}
		#endregion
	}
}
