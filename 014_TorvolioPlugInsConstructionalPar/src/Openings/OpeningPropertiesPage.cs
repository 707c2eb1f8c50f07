/*
 * Shows and edits the mitre and rabbet settings of an opening object that the page holds in Data
 * as a BaseOpeningProperties. UpdateDialogData copies values between that object and the controls,
 * in either direction. UpdateEnabled then enables controls from the object's flags and picks a
 * sketch image from the selected rabbet type. Every editor's change event goes through
 * OnAnyValueChanged, which forwards to the base change notification and raises
 * OpeningPropertiesChanged only when no update is running; the shared updatingDialogData flag is
 * the guard. Controls are built either in the constructor or, when preinitialization is requested,
 * later in PostInitialize, which must run before any data exchange.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CaltaRa.Elements.Openings;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    //-------------------------------------------------------------------------
    // Methods of OpeningPropertiesPage.
    //-------------------------------------------------------------------------
    public class OpeningPropertiesPage : CyUserDialogPage
    {
        //-----------------------------------------------------
        // Event declarations.
        //-----------------------------------------------------
        public event EventHandler OpeningPropertiesChanged;
		
        /// <summary>
        /// Passes false, so the controls are created and wired at once rather than deferred to
        /// PostInitialize.
        /// </summary>
        public OpeningPropertiesPage() : 
            this(false)
        {
            // no-op
        }
		
        /// <summary>
        /// With preInitialize true, the controls stay null until PostInitialize runs, so
        /// UpdateDialogData and UpdateEnabled must not be called before then.
        /// </summary>
        public OpeningPropertiesPage(bool preInitialize)
        {
            // If true, the caller wants preinitialization.
            // If so, we can skip InitializeComponent because we do not need the component yet
            if (preInitialize)
            {
                // Marks the page as deferred so the base can tell that controls still have to be
                // built.
                preInitialized = true;

                // Get the size and the text created by the Form Designer.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OpeningPropertiesPage));
                // Reads the "$this" size and text entries, the same entries the designer code
                // later applies to the page. The page can then report its dimensions and caption
                // before any control exists.
                preInitSize = (Size)(resources.GetObject("$this.Size"));
                preInitText = resources.GetString("$this.Text");
            }
            else
            {
                // Builds the controls and attaches the change handlers in one step.
                InitializeComponent();
            }

            // Runs on both construction paths, so the pictures exist before UpdateEnabled indexes
            // them. The order matches the option items' data values 0, 1 and 2, because the option
            // set's checked index picks the image.
            rabbetPictures = new Image[3];
            rabbetPictures[0] = ResourceHelper.LoadBitmap("imgRabbetNone");
            rabbetPictures[1] = ResourceHelper.LoadBitmap("imgRabbetInside");
            rabbetPictures[2] = ResourceHelper.LoadBitmap("imgRabbetOutside");
        }
		
		/// <summary>
		/// Finishes the deferred path. The base runs its own step first, and then the controls are
		/// built and their handlers attached.
		/// </summary>
		public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        //-------------------------------------------------------------------------
        // UpdateDialogData
        //
        //-------------------------------------------------------------------------
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against re-entry. Setting the controls below raises their change events, and
            // a nested call would otherwise copy half-loaded values back into the object.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.Unchanged;
            }

            // If Data is missing or is not a BaseOpeningProperties, the method returns Error at
            // once and touches neither the controls nor the flag.
            BaseOpeningProperties openingProperties = Data as BaseOpeningProperties;
            if (openingProperties == null)
            {
                return UpdateDialogDataResult.Error;
            }

            // Set before any control or property is written, so every change event raised while
            // copying sees an update in progress.
            updatingDialogData = true;

            UpdateDialogDataResult updateDialogDataResult;
            // True copies the control values into the object; false loads the controls from the
            // object.
            if (updateDialogData)
            {
                // The result is Modified even when every value already matched, because nothing
                // here compares the old values.
                openingProperties.MitreLeftAllowed = chkMitreLeftAllowed.Checked;
                openingProperties.MitreRightAllowed = chkMitreRightAllowed.Checked;
                // The cast treats the option set's checked index as the enum's numeric value. For
                // example, the second item, index 1, becomes the RabbetType whose value is 1.
                openingProperties.RabbetType = (RabbetType)optRabbetType.CheckedIndex;
                openingProperties.RabbetDepth = numRabbetDepth.Value;
                openingProperties.RabbetLeft = numRabbetLeft.Value;
                openingProperties.RabbetTop = numRabbetTop.Value;
                openingProperties.RabbetRight = numRabbetRight.Value;
                openingProperties.RabbetBottom = numRabbetBottom.Value;
                updateDialogDataResult = UpdateDialogDataResult.Modified;
            }
            else
            {
                // Each assignment can raise a change event into OnAnyValueChanged. The guard flag
                // keeps those events from raising OpeningPropertiesChanged during a load.
                chkMitreLeftAllowed.Checked = openingProperties.MitreLeftAllowed;
                chkMitreRightAllowed.Checked = openingProperties.MitreRightAllowed;
                optRabbetType.CheckedIndex = (int)openingProperties.RabbetType;
                numRabbetDepth.Value = openingProperties.RabbetDepth;
                numRabbetLeft.Value = openingProperties.RabbetLeft;
                numRabbetTop.Value = openingProperties.RabbetTop;
                numRabbetRight.Value = openingProperties.RabbetRight;
                numRabbetBottom.Value = openingProperties.RabbetBottom;
                updateDialogDataResult = UpdateDialogDataResult.UpdatedByData;
            }

            // Runs after either direction, so the enabled states and the sketch follow the values
            // just exchanged.
            UpdateEnabled(openingProperties);

            // Cleared only after UpdateEnabled, so user edits are reported again from here on.
            updatingDialogData = false;
            return updateDialogDataResult;
        }

		
        //-------------------------------------------------------------------------
        // OnAnyValueChanged
        //-------------------------------------------------------------------------
        public void OnAnyValueChanged(object sender, EventArgs e)
        {
            // Called before the guard check, so the base notification fires even for changes made
            // by UpdateDialogData itself.
            OnNonVisualParamChanged(this, e);

            // During a data exchange the change comes from the code, not the user, so the public
            // event is suppressed.
            if (updatingDialogData)
            {
                return;
            }

            // The null check covers the case with no subscribers. The original control is passed
            // on as the sender in place of the page.
            if (OpeningPropertiesChanged != null)
            {
                OpeningPropertiesChanged(sender, e);
            }
        }

	    /// <summary>
	    /// Creates the group boxes, editors, option set and sketch, and lays them out. Texts,
	    /// positions and sizes come from the resource entries named after each control.
	    /// </summary>
	    private void InitializeDesignerComponent()
	    {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OpeningPropertiesPage));
            // The three items become the option set's entries, with data values 0, 1 and 2.
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            this.grpRabbet = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblRabbetBottom = new System.Windows.Forms.Label();
            this.numRabbetBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optRabbetType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.lblRabbetRight = new System.Windows.Forms.Label();
            this.numRabbetRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRabbetTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRabbetLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRabbetDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRabbetTop = new System.Windows.Forms.Label();
            this.lblRabbetLeft = new System.Windows.Forms.Label();
            this.lblRabbetDepth = new System.Windows.Forms.Label();
            this.sketchRabbet = new Torvolio.CyGUI.Sketches.SketchStatic();
            this.grpMitre = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkMitreRightAllowed = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkMitreLeftAllowed = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            ((System.ComponentModel.ISupportInitialize)(this.grpRabbet)).BeginInit();
            // Layout is suspended on each container while children are added and resources
            // applied, and resumed at the end, so each container is laid out once rather than
            // after every change.
            this.grpRabbet.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optRabbetType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchRabbet)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMitre)).BeginInit();
            this.grpMitre.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkMitreRightAllowed)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMitreLeftAllowed)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            // Pairs with the ResumeLayout(false) at the end of this method.
            this.SuspendLayout();
            // 
            // grpRabbet
            // 
            this.grpRabbet.Controls.Add(this.lblRabbetBottom);
            this.grpRabbet.Controls.Add(this.numRabbetBottom);
            this.grpRabbet.Controls.Add(this.optRabbetType);
            this.grpRabbet.Controls.Add(this.lblRabbetRight);
            this.grpRabbet.Controls.Add(this.numRabbetRight);
            this.grpRabbet.Controls.Add(this.numRabbetTop);
            this.grpRabbet.Controls.Add(this.numRabbetLeft);
            this.grpRabbet.Controls.Add(this.numRabbetDepth);
            this.grpRabbet.Controls.Add(this.lblRabbetTop);
            this.grpRabbet.Controls.Add(this.lblRabbetLeft);
            this.grpRabbet.Controls.Add(this.lblRabbetDepth);
            // Applied after the children are added, so the group's resource values are set with
            // its contents in place.
            resources.ApplyResources(this.grpRabbet, "grpRabbet");
            this.grpRabbet.Name = "grpRabbet";
            // 
            // lblRabbetBottom
            // 
            resources.ApplyResources(this.lblRabbetBottom, "lblRabbetBottom");
            this.lblRabbetBottom.Name = "lblRabbetBottom";
            // 
            // numRabbetBottom
            // 
            this.numRabbetBottom.BackColor = System.Drawing.Color.Transparent;
            this.numRabbetBottom.LabelWidth = 24;
            resources.ApplyResources(this.numRabbetBottom, "numRabbetBottom");
            // The four side editors get a MaxValue of 1 and no MinValue here, and all are
            // length-typed editors.
            this.numRabbetBottom.MaxValue = 1D;
            this.numRabbetBottom.Name = "numRabbetBottom";
            this.numRabbetBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // optRabbetType
            // 
            this.optRabbetType.BackColor = System.Drawing.Color.Transparent;
            this.optRabbetType.BackColorInternal = System.Drawing.Color.Transparent;
            this.optRabbetType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            // These data values follow the item order and the picture array order, which the enum
            // cast in UpdateDialogData and the image lookup in UpdateEnabled both rely on.
            valueListItem1.DataValue = 0;
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem1.ForceApplyResources = "";
            valueListItem2.DataValue = 1;
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem2.ForceApplyResources = "";
            valueListItem3.DataValue = 2;
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "";
            // Items are added in index order, so the checked index 0, 1 or 2 matches each item's
            // data value.
            this.optRabbetType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
            this.optRabbetType.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optRabbetType, "optRabbetType");
            this.optRabbetType.Name = "optRabbetType";
            this.optRabbetType.TextIndentation = 2;
            // 
            // lblRabbetRight
            // 
            resources.ApplyResources(this.lblRabbetRight, "lblRabbetRight");
            this.lblRabbetRight.Name = "lblRabbetRight";
            // 
            // numRabbetRight
            // 
            this.numRabbetRight.BackColor = System.Drawing.Color.Transparent;
            this.numRabbetRight.LabelWidth = 24;
            resources.ApplyResources(this.numRabbetRight, "numRabbetRight");
            this.numRabbetRight.MaxValue = 1D;
            this.numRabbetRight.Name = "numRabbetRight";
            this.numRabbetRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numRabbetTop
            // 
            this.numRabbetTop.BackColor = System.Drawing.Color.Transparent;
            this.numRabbetTop.LabelWidth = 24;
            resources.ApplyResources(this.numRabbetTop, "numRabbetTop");
            this.numRabbetTop.MaxValue = 1D;
            this.numRabbetTop.Name = "numRabbetTop";
            this.numRabbetTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numRabbetLeft
            // 
            this.numRabbetLeft.BackColor = System.Drawing.Color.Transparent;
            this.numRabbetLeft.LabelWidth = 24;
            resources.ApplyResources(this.numRabbetLeft, "numRabbetLeft");
            this.numRabbetLeft.MaxValue = 1D;
            this.numRabbetLeft.Name = "numRabbetLeft";
            this.numRabbetLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numRabbetDepth
            // 
            this.numRabbetDepth.BackColor = System.Drawing.Color.Transparent;
            this.numRabbetDepth.LabelWidth = 24;
            resources.ApplyResources(this.numRabbetDepth, "numRabbetDepth");
            this.numRabbetDepth.MaxValue = 1D;
            // Depth is the only editor given a MinValue here, so it alone is set to a range that
            // includes negative values, down to -1.
            this.numRabbetDepth.MinValue = -1D;
            this.numRabbetDepth.Name = "numRabbetDepth";
            this.numRabbetDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblRabbetTop
            // 
            resources.ApplyResources(this.lblRabbetTop, "lblRabbetTop");
            this.lblRabbetTop.Name = "lblRabbetTop";
            // 
            // lblRabbetLeft
            // 
            resources.ApplyResources(this.lblRabbetLeft, "lblRabbetLeft");
            this.lblRabbetLeft.Name = "lblRabbetLeft";
            // 
            // lblRabbetDepth
            // 
            resources.ApplyResources(this.lblRabbetDepth, "lblRabbetDepth");
            this.lblRabbetDepth.Name = "lblRabbetDepth";
            // 
            // sketchRabbet
            // 
            this.sketchRabbet.BackColor = System.Drawing.Color.White;
            this.sketchRabbet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.sketchRabbet, "sketchRabbet");
            this.sketchRabbet.Name = "sketchRabbet";
            // The sketch only shows an image, so it is left out of keyboard tab order.
            this.sketchRabbet.TabStop = false;
            // 
            // grpMitre
            // 
            this.grpMitre.Controls.Add(this.chkMitreRightAllowed);
            this.grpMitre.Controls.Add(this.chkMitreLeftAllowed);
            resources.ApplyResources(this.grpMitre, "grpMitre");
            this.grpMitre.Name = "grpMitre";
            // 
            // chkMitreRightAllowed
            // 
            resources.ApplyResources(this.chkMitreRightAllowed, "chkMitreRightAllowed");
            this.chkMitreRightAllowed.Name = "chkMitreRightAllowed";
            // 
            // chkMitreLeftAllowed
            // 
            resources.ApplyResources(this.chkMitreLeftAllowed, "chkMitreLeftAllowed");
            this.chkMitreLeftAllowed.Name = "chkMitreLeftAllowed";
            // 
            // OpeningPropertiesPage
            // 
            this.Controls.Add(this.grpMitre);
            this.Controls.Add(this.grpRabbet);
            this.Controls.Add(this.sketchRabbet);
            this.Name = "OpeningPropertiesPage";
            // Applies the same "$this" entries the preinitialization path reads, so a deferred
            // page ends with the size and text it reported earlier.
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpRabbet)).EndInit();
            this.grpRabbet.ResumeLayout(false);
            // Only the rabbet group gets an explicit PerformLayout after resuming. The mitre group
            // and the page just resume without forcing a layout pass.
            this.grpRabbet.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optRabbetType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRabbetDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchRabbet)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMitre)).EndInit();
            this.grpMitre.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chkMitreRightAllowed)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMitreLeftAllowed)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            // The false argument resumes layout without forcing an immediate layout pass.
            this.ResumeLayout(false);

	    }

        // Drawing resources.
        private readonly Image[] rabbetPictures;

        // Control declarations.
        private Infragistics.Win.Misc.UltraGroupBox grpRabbet;
        /// <summary>
        /// The mitre check boxes sit in this group. UpdateEnabled enables or disables them together
        /// from MitreDisabled.
        /// </summary>
        private Infragistics.Win.Misc.UltraGroupBox grpMitre;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkMitreLeftAllowed;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkMitreRightAllowed;
        /// <summary>
        /// Its checked index serves both as the RabbetType value and as the index into
        /// rabbetPictures.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optRabbetType;
        private System.Windows.Forms.Label lblRabbetRight;
        private NumericEditor numRabbetRight;
        private NumericEditor numRabbetTop;
        private NumericEditor numRabbetLeft;
        private NumericEditor numRabbetDepth;
        private System.Windows.Forms.Label lblRabbetTop;
        private System.Windows.Forms.Label lblRabbetLeft;
        private System.Windows.Forms.Label lblRabbetDepth;
        private NumericEditor numRabbetBottom;
        private System.Windows.Forms.Label lblRabbetBottom;
        /// <summary>
        /// Displays the picture UpdateEnabled chooses from rabbetPictures.
        /// </summary>
        private SketchStatic sketchRabbet;

        //-------------------------------------------------------------------------
        // UpdateEnabled
        //-------------------------------------------------------------------------
        private void UpdateEnabled(BaseOpeningProperties openingProperties)
        {
            // Both mitre check boxes follow the single MitreDisabled flag, so one cannot be
            // enabled while the other is disabled.
            chkMitreLeftAllowed.Enabled = !openingProperties.MitreDisabled;
            chkMitreRightAllowed.Enabled = !openingProperties.MitreDisabled;
            // RabbetDisabled locks only the type choice. The side editors below depend on the type
            // alone, and depth does not depend on either.
            optRabbetType.Enabled = !openingProperties.RabbetDisabled;
            // Depth stays editable for every rabbet type, including None.
            numRabbetDepth.Enabled = true;
            // For example, with RabbetType.None all four side editors are disabled but keep their
            // values. Choosing another type enables them again with those same values.
            numRabbetLeft.Enabled = openingProperties.RabbetType != RabbetType.None;
            numRabbetTop.Enabled = openingProperties.RabbetType != RabbetType.None;
            numRabbetRight.Enabled = openingProperties.RabbetType != RabbetType.None;
            numRabbetBottom.Enabled = openingProperties.RabbetType != RabbetType.None;
            // The image follows the option set's index rather than the object. After either
            // direction of UpdateDialogData the two agree, because one was just copied from the
            // other.
            sketchRabbet.Image = rabbetPictures[optRabbetType.CheckedIndex];
        }

        //-----------------------------------------------------
        // Creating the controls and attaching event handlers.
        //-----------------------------------------------------
	    private void InitializeComponent()
        {
            InitializeDesignerComponent();
            chkMitreRightAllowed.CheckedChanged += new System.EventHandler(OnAnyValueChanged);
            chkMitreLeftAllowed.CheckedChanged += new System.EventHandler(OnAnyValueChanged);
            optRabbetType.ValueChanged += new System.EventHandler(OnAnyValueChanged);
            numRabbetBottom.ValueChanged += new System.EventHandler(OnAnyValueChanged);
            numRabbetRight.ValueChanged += new System.EventHandler(OnAnyValueChanged);
            numRabbetTop.ValueChanged += new System.EventHandler(OnAnyValueChanged);
            numRabbetLeft.ValueChanged += new System.EventHandler(OnAnyValueChanged);
            numRabbetDepth.ValueChanged += new System.EventHandler(OnAnyValueChanged);
        }
    }
} // Torvolio.PlugIns.ConstructionalParts.Openings
