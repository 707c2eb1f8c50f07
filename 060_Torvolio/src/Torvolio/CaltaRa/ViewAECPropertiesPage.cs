/*
 * Lets the user edit a ViewAECProperties object, taken from the page's Data, on two tabs: one for
 * roofs and one for stairs. OnInitDialogPage gives the object's line and fill property objects to
 * the preview controls. UpdateDialogData copies check box and numeric editor values in one
 * direction, chosen by its argument, while a flag blocks nested calls, and then recomputes which
 * controls are enabled. Every editing control's change event goes through DataChanged to
 * OnDialogPageChanged. On the roof tab, most special options depend on the replacement-drawing
 * check box and on their own feature check box.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa
{
    /// <summary> 
    /// Eigenschaften von CaltaRa
    /// </summary>
    public class ViewAECPropertiesPage : CyUserDialogPage
    {
        /// <summary>
        /// Builds the controls and wires their change events to DataChanged; every other method
        /// dereferences these fields, so InitializeComponent must run first.
        /// </summary>
        public ViewAECPropertiesPage()
        {
            InitializeComponent();
        }

	    /// <summary>
	    /// Container for the roof options that depend on chkRoofUseReplacementDraw;
	    /// UpdateControlsEnable switches the whole group with that check box.
	    /// </summary>
	    private System.Windows.Forms.GroupBox grpSpecials;
	    private System.Windows.Forms.CheckBox chkWithLinesInRoofPitch;
	    /// <summary>
	    /// Lives in grpCommon with the roof surface line preview; UpdateControlsEnable never
	    /// touches either, so both stay editable.
	    /// </summary>
	    private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fppRoofSurfaceFillProps;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppRoofSurfaceLineProps;
	    private System.Windows.Forms.TabPage pageRoof;
	    private System.Windows.Forms.TabControl tabControl;
	    private Torvolio.CyGUI.Controls.NumericEditor numRoofPitchLineDistance;
        private System.Windows.Forms.Label lblRoofPitchLineDistance;
        private System.Windows.Forms.Label lblRoofSurfaceFillProps;
        private System.Windows.Forms.Label lblRoofSurfaceLineProps;
        private System.Windows.Forms.Label lblRoofPitchLineProps;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppRoofPitchLineProps;
	    private System.Windows.Forms.GroupBox grpCommon;
	    /// <summary>
	    /// Controls the enable state of grpSpecials and is part of every enable condition computed
	    /// for the roof special settings.
	    /// </summary>
	    private System.Windows.Forms.CheckBox chkRoofUseReplacementDraw;
	    private System.Windows.Forms.CheckBox chkRoofCutDraw;
	    private System.Windows.Forms.Label lblRoofCutHeight;
	    private Torvolio.CyGUI.Controls.NumericEditor numRoofCutHeigt;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppWallsUnderRoofLineProps;
	    private System.Windows.Forms.Label lblWallsUnderRoofLineProps;
	    private System.Windows.Forms.Label lblRoofIsobaricHeight2;
	    private Torvolio.CyGUI.Controls.NumericEditor numRoofIsobaricHeight2;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppRoofIsobaricLineProps2;
	    private System.Windows.Forms.Label lblRoofIsobaricLineProps2;
	    private System.Windows.Forms.Label lblRoofIsobaricHeight1;
	    private Torvolio.CyGUI.Controls.NumericEditor numRoofIsobaricHeight1;
        private System.Windows.Forms.CheckBox chkRoofIsobaricDraw;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppRoofIsobaricLineProps1;
        private System.Windows.Forms.Label lblRoofIsobaricLineProps1;
        private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fppWallsUnderRoofFillProps;
	    private System.Windows.Forms.Label lblWallsUnderRoofFillProps;
        private System.Windows.Forms.CheckBox chkRoofEdgesAboutCutDraw;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppRoofEdgesAboutCutLineProps;
	    private System.Windows.Forms.Label lblRoofEdgesAboutCutLineProps;
	    /// <summary>
	    /// Its Checked value is still transferred both ways in UpdateDialogData, even though
	    /// UpdateControlsEnable always disables it.
	    /// </summary>
	    private System.Windows.Forms.CheckBox chkWallsUnderRoofDraw;
	    /// <summary>
	    /// No enable rules apply to the stair tab, so its controls stay editable whatever the roof
	    /// check boxes say.
	    /// </summary>
	    private System.Windows.Forms.TabPage pageStair;
	    private System.Windows.Forms.GroupBox gBoxWalkingline;
	    private System.Windows.Forms.Label lblStairWalkinglineVisible;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppStairWalkinglineVisible;
	    private System.Windows.Forms.Label lblStairCircleRadius;
	    private Torvolio.CyGUI.Controls.NumericEditor numStairCircleRadius;
	    private System.Windows.Forms.GroupBox gBoxStairCut;
	    private System.Windows.Forms.Label lblStairCutAngle;
	    /// <summary>
	    /// Uses an angle editor limited to -360..360; the stair and roof length editors are limited
	    /// to -10000..10000.
	    /// </summary>
	    private Torvolio.CyGUI.Controls.NumericEditor numStairCutAngle;
        private System.Windows.Forms.Label lblStairCutHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numStairCutHeight;
        private System.Windows.Forms.Label lblStairCutDistance;
        private Torvolio.CyGUI.Controls.NumericEditor numStairCutDistance;
        private System.Windows.Forms.GroupBox gBoxStairLines;
        private System.Windows.Forms.Label lblStairInvisibleEdges;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppStairInvisibleEdges;
	    private System.Windows.Forms.Label lblStairVisibleEdges;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview lppStairVisibleEdges;
	    private System.Windows.Forms.Label label1;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview linePropertiesPreview1;
	    private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fillPropertiesPreview1;
	    private System.Windows.Forms.Label label2;
	    private System.Windows.Forms.Label label3;
	    private Torvolio.CyGUI.Drawing.LinePropertiesPreview linePropertiesPreview2;
	    private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fillPropertiesPreview2;
        private System.Windows.Forms.Label label4;
        private Torvolio.CyGUI.Controls.NumericEditor numStairArrowWidth;
        private System.Windows.Forms.Label lblStairArrowWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numStairArrowLength;
        private System.Windows.Forms.Label lblStairArrowLength;
        private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fppStairArrowFilling;
        private System.Windows.Forms.Label lblStairArrowFilling;
        /// <summary>
        /// Stays null unless components are added to it, which is why Dispose checks it before use.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

	    /// <summary>
	    /// Verwendete Ressourcen bereinigen.
	    /// </summary>
	    protected override void Dispose( bool disposing )
	    {
		    // Owned components are released only on an explicit Dispose call, not during
		    // finalization.
		    if( disposing )
		    {
			    if(components != null)
			    {
				    components.Dispose();
                }
            }
		    // The base class is called in both cases so it can release its own resources.
		    base.Dispose( disposing );
	    }

		#region Initialisation

        /// <summary>
        /// Routine zum Initialisieren des Dialog Items
        /// </summary>
        protected override void OnInitDialogPage( object sender, CyInitDialogEventArgs e )
	    {
            // Anzuzeigende Daten vom Typ ViewAECProperties
            ViewAECProperties viewAECProps = Data as ViewAECProperties;

            // If Data is null or not a ViewAECProperties, the previews keep their designer
            // defaults, and the base handler still runs.
            if( viewAECProps != null )
            {
                // Daten des Dialoges initialisieren
                lppRoofSurfaceLineProps.LineProperties = viewAECProps.RoofSurfaceLineProps;
                // The previews are given the property objects themselves. UpdateDialogData never
                // transfers them again; it moves only check box and numeric editor values.
                fppRoofSurfaceFillProps.FillProperties = viewAECProps.RoofSurfaceFillProps;
                lppRoofPitchLineProps.LineProperties = viewAECProps.RoofPitchLineProps;
                lppRoofEdgesAboutCutLineProps.LineProperties = viewAECProps.RoofEdgesAboutCutLineProps;
                lppWallsUnderRoofLineProps.LineProperties = viewAECProps.WallsUnderRoofLineProps;
                fppWallsUnderRoofFillProps.FillProperties = viewAECProps.WallsUnderRoofFillProps;
                lppRoofIsobaricLineProps1.LineProperties = viewAECProps.RoofIsobaricLineProps1;
                lppRoofIsobaricLineProps2.LineProperties = viewAECProps.RoofIsobaricLineProps2;
                lppStairVisibleEdges.LineProperties = viewAECProps.StairVisibleEdgesLineProps;
                lppStairInvisibleEdges.LineProperties = viewAECProps.StairInvisibleEdgesLineProps;
                lppStairWalkinglineVisible.LineProperties = viewAECProps.StairWalkinglineVisibleLineProps;
                fppStairArrowFilling.FillProperties = viewAECProps.StairArrowFillProps;
            }

            // Called last, after the previews have been filled, whether or not Data matched.
            base.OnInitDialogPage( sender, e );
	    }
	
	    /// <summary>
	    /// Übertragung der Daten
	    /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
	    {
		    // Setting Checked or Value in the else branch can raise change events that reach
		    // OnDialogPageChanged. Any call made while the flag is set returns Nothing and
		    // transfers nothing.
		    if( updatingDialogData )
			    return UpdateDialogDataResult.Nothing;

            ViewAECProperties viewAECProps = Data as ViewAECProperties;

            // Returns before the flag is set, so a failed call leaves it false.
            if( viewAECProps == null )
                return UpdateDialogDataResult.Failed;
        
		    updatingDialogData = true;
            UpdateDialogDataResult result;

		    // True copies control values into the data object and returns EnableOK; false copies
		    // data into the controls and returns NotEnableOK.
		    if( updateDialogData )	//vom Control holen
            {
                viewAECProps.RoofUseReplacementDraw = chkRoofUseReplacementDraw.Checked;
                viewAECProps.WithLinesInRoofPitch = chkWithLinesInRoofPitch.Checked;
                // Numeric editors are limited to the MinValue/MaxValue set in InitializeComponent,
                // so a value read here lies in -10000..10000.
                viewAECProps.RoofPitchLineDistance = numRoofPitchLineDistance.Value;
                viewAECProps.RoofsCutDraw = chkRoofCutDraw.Checked;
                viewAECProps.RoofsCutHeight = numRoofCutHeigt.Value;
                viewAECProps.RoofEdgesAboutCutDraw = chkRoofEdgesAboutCutDraw.Checked;
                viewAECProps.WallsUnderRoofDraw = chkWallsUnderRoofDraw.Checked;
                viewAECProps.RoofIsobaricDraw = chkRoofIsobaricDraw.Checked;
                viewAECProps.RoofIsobaricHeight1 = numRoofIsobaricHeight1.Value;
                viewAECProps.RoofIsobaricHeight2 = numRoofIsobaricHeight2.Value;
                viewAECProps.StairCutDistance = numStairCutDistance.Value;
                viewAECProps.StairCutHeight = numStairCutHeight.Value;
                // The angle comes from the -360..360 editor; the other stair values come from the
                // length editors.
                viewAECProps.StairCutAngle = numStairCutAngle.Value;
                viewAECProps.StairArrowWidth = numStairArrowWidth.Value;
                viewAECProps.StairArrowLength = numStairArrowLength.Value;
                viewAECProps.StairCircleRadius = numStairCircleRadius.Value;
                result = UpdateDialogDataResult.EnableOK;
            }
		    else					//ans Control weitergeben
		    {
                // Each assignment that changes a value raises the control's change event and so
                // reaches DataChanged; the flag keeps this from starting a nested transfer.
                chkRoofUseReplacementDraw.Checked = viewAECProps.RoofUseReplacementDraw;
                chkWithLinesInRoofPitch.Checked = viewAECProps.WithLinesInRoofPitch;
                numRoofPitchLineDistance.Value = viewAECProps.RoofPitchLineDistance;
                chkRoofCutDraw.Checked = viewAECProps.RoofsCutDraw;
                numRoofCutHeigt.Value = viewAECProps.RoofsCutHeight;
                chkRoofEdgesAboutCutDraw.Checked = viewAECProps.RoofEdgesAboutCutDraw;
                chkWallsUnderRoofDraw.Checked = viewAECProps.WallsUnderRoofDraw;
                chkRoofIsobaricDraw.Checked = viewAECProps.RoofIsobaricDraw;
                numRoofIsobaricHeight1.Value = viewAECProps.RoofIsobaricHeight1;
                numRoofIsobaricHeight2.Value = viewAECProps.RoofIsobaricHeight2;
				numStairCutDistance.Value = viewAECProps.StairCutDistance;
                numStairCutHeight.Value = viewAECProps.StairCutHeight;
                numStairCutAngle.Value = viewAECProps.StairCutAngle;
                numStairArrowWidth.Value = viewAECProps.StairArrowWidth;
                numStairArrowLength.Value = viewAECProps.StairArrowLength;
                numStairCircleRadius.Value = viewAECProps.StairCircleRadius;
                result = UpdateDialogDataResult.NotEnableOK;
            }

		    // Runs after either direction so the enable states match the check box values just
		    // written or read.
		    UpdateControlsEnable();

		    // Reset on every path that passed the Data check, so later calls transfer again.
		    updatingDialogData = false;

		    return result;
	    }

        /// <summary>
        /// Die Eigenschaftsseite wurde in irgendeiner Weise geändert
        /// </summary>
        private void DataChanged( object sender, PropertiesPreviewEventArgs e )
        {
            // Handles PropertiesChanged from the line and fill previews and forwards sender and
            // args unchanged. Enable states are not recomputed here; they change only when
            // UpdateDialogData runs.
            OnDialogPageChanged( sender, e );
        }
        /// <summary>
        /// Die Eigenschaftsseite wurde in irgendeiner Weise geändert
        /// </summary>
        private void DataChanged( object sender, EventArgs e )
        {
            // Handles CheckedChanged and ValueChanged from the check boxes and numeric editors,
            // again forwarding without any other work.
            OnDialogPageChanged( sender, e );
        }
        /// <summary>
        /// Aktivierung der Controls aktualisieren
        /// </summary>
        private void UpdateControlsEnable()
        {
            // The group follows the master check box. Each child condition below also includes it,
            // so a child is never marked enabled while the master is off. Example: master on and
            // chkWithLinesInRoofPitch off gives an enabled group, while the four pitch-line
            // controls are disabled.
            grpSpecials.Enabled = chkRoofUseReplacementDraw.Checked;

            // lblRoofPitchLineProps, lblRoofPitchLineDistance
            lblRoofPitchLineProps.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkWithLinesInRoofPitch.Checked;
            // The pitch line style and spacing follow chkWithLinesInRoofPitch together with the
            // master check box.
            lppRoofPitchLineProps.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkWithLinesInRoofPitch.Checked;
            lblRoofPitchLineDistance.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkWithLinesInRoofPitch.Checked;
            numRoofPitchLineDistance.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkWithLinesInRoofPitch.Checked;

            // lblRoofCutHeight
            lblRoofCutHeight.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofCutDraw.Checked;
            // The cut height editor is enabled only when both the master and chkRoofCutDraw are
            // checked.
            numRoofCutHeigt.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofCutDraw.Checked;

            // lblRoofEdgesAboutCutLineProps
            lblRoofEdgesAboutCutLineProps.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofEdgesAboutCutDraw.Checked;
            // The line style for edges above the cut follows chkRoofEdgesAboutCutDraw together
            // with the master check box.
            lppRoofEdgesAboutCutLineProps.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofEdgesAboutCutDraw.Checked;
            
            // chkWallsUnderRoofDraw immer disabled!!
            chkWallsUnderRoofDraw.Enabled = false;

            // lblWallsUnderRoofLineProps: immer disabled!!
            lblWallsUnderRoofLineProps.Enabled = false;
            // The line and fill previews for walls under the roof are disabled as well, even
            // though OnInitDialogPage still loads their property objects.
            lppWallsUnderRoofLineProps.Enabled = false;
            // lblWallsUnderRoofFillProps: immer disabled!!
            lblWallsUnderRoofFillProps.Enabled = false;
            fppWallsUnderRoofFillProps.Enabled = false;

            // lblRoofIsobaricHeight2
            lblRoofIsobaricHeight2.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;
            // All four isobaric controls share one condition, chkRoofIsobaricDraw together with
            // the master check box, so both heights and both line styles switch on and off
            // together.
            numRoofIsobaricHeight2.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;

            // lblRoofIsobaricLineProps2
            lblRoofIsobaricLineProps2.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;
            // Same condition as the isobaric height controls.
            lppRoofIsobaricLineProps2.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;

            // lblRoofIsobaricHeight1
            lblRoofIsobaricHeight1.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;
            // Same condition as the other isobaric controls; height 1 is never enabled without
            // height 2.
            numRoofIsobaricHeight1.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;

            // lblRoofIsobaricLineProps1
            lblRoofIsobaricLineProps1.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;
            // Last of the four isobaric pairs, again using the master check box and
            // chkRoofIsobaricDraw.
            lppRoofIsobaricLineProps1.Enabled = chkRoofUseReplacementDraw.Checked 
                && chkRoofIsobaricDraw.Checked;
        }
        #endregion

        #region Designer generated Code
        
        /// <summary>
	    /// Erforderliche Methode für die Designerunterstützung. 
	    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
	    /// </summary>
	    private void InitializeComponent()
	    {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ViewAECPropertiesPage));
            this.chkWithLinesInRoofPitch = new System.Windows.Forms.CheckBox();
            this.fppRoofSurfaceFillProps = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lppRoofSurfaceLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.pageRoof = new System.Windows.Forms.TabPage();
            this.grpSpecials = new System.Windows.Forms.GroupBox();
            this.chkRoofEdgesAboutCutDraw = new System.Windows.Forms.CheckBox();
            this.lppRoofEdgesAboutCutLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblRoofEdgesAboutCutLineProps = new System.Windows.Forms.Label();
            this.lblRoofIsobaricHeight2 = new System.Windows.Forms.Label();
            this.numRoofIsobaricHeight2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lppRoofIsobaricLineProps2 = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblRoofIsobaricLineProps2 = new System.Windows.Forms.Label();
            this.lblRoofIsobaricHeight1 = new System.Windows.Forms.Label();
            this.numRoofIsobaricHeight1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkRoofIsobaricDraw = new System.Windows.Forms.CheckBox();
            this.lppRoofIsobaricLineProps1 = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblRoofIsobaricLineProps1 = new System.Windows.Forms.Label();
            this.fppWallsUnderRoofFillProps = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lblWallsUnderRoofFillProps = new System.Windows.Forms.Label();
            this.chkWallsUnderRoofDraw = new System.Windows.Forms.CheckBox();
            this.chkRoofCutDraw = new System.Windows.Forms.CheckBox();
            this.lblRoofCutHeight = new System.Windows.Forms.Label();
            this.numRoofCutHeigt = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lppWallsUnderRoofLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblWallsUnderRoofLineProps = new System.Windows.Forms.Label();
            this.lblRoofPitchLineDistance = new System.Windows.Forms.Label();
            this.numRoofPitchLineDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lppRoofPitchLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblRoofPitchLineProps = new System.Windows.Forms.Label();
            this.grpCommon = new System.Windows.Forms.GroupBox();
            this.chkRoofUseReplacementDraw = new System.Windows.Forms.CheckBox();
            this.lblRoofSurfaceLineProps = new System.Windows.Forms.Label();
            this.lblRoofSurfaceFillProps = new System.Windows.Forms.Label();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.pageStair = new System.Windows.Forms.TabPage();
            this.gBoxWalkingline = new System.Windows.Forms.GroupBox();
            this.numStairCircleRadius = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairCircleRadius = new System.Windows.Forms.Label();
            this.fppStairArrowFilling = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lblStairArrowFilling = new System.Windows.Forms.Label();
            this.numStairArrowLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairArrowLength = new System.Windows.Forms.Label();
            this.numStairArrowWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairArrowWidth = new System.Windows.Forms.Label();
            this.lblStairWalkinglineVisible = new System.Windows.Forms.Label();
            this.lppStairWalkinglineVisible = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.gBoxStairCut = new System.Windows.Forms.GroupBox();
            this.numStairCutAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairCutAngle = new System.Windows.Forms.Label();
            this.numStairCutHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairCutHeight = new System.Windows.Forms.Label();
            this.numStairCutDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairCutDistance = new System.Windows.Forms.Label();
            this.gBoxStairLines = new System.Windows.Forms.GroupBox();
            this.lblStairInvisibleEdges = new System.Windows.Forms.Label();
            this.lppStairInvisibleEdges = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblStairVisibleEdges = new System.Windows.Forms.Label();
            this.lppStairVisibleEdges = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.label1 = new System.Windows.Forms.Label();
            this.linePropertiesPreview1 = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.fillPropertiesPreview1 = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.linePropertiesPreview2 = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.fillPropertiesPreview2 = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.label4 = new System.Windows.Forms.Label();
            this.pageRoof.SuspendLayout();
            this.grpSpecials.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofIsobaricHeight2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofIsobaricHeight1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofCutHeigt)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofPitchLineDistance)).BeginInit();
            this.grpCommon.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.pageStair.SuspendLayout();
            this.gBoxWalkingline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCircleRadius)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairArrowLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairArrowWidth)).BeginInit();
            this.gBoxStairCut.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutDistance)).BeginInit();
            this.gBoxStairLines.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // chkWithLinesInRoofPitch
            // 
            resources.ApplyResources(this.chkWithLinesInRoofPitch, "chkWithLinesInRoofPitch");
            this.chkWithLinesInRoofPitch.Name = "chkWithLinesInRoofPitch";
            this.chkWithLinesInRoofPitch.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // fppRoofSurfaceFillProps
            // 
            this.fppRoofSurfaceFillProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.fppRoofSurfaceFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fppRoofSurfaceFillProps.FillProperties = null;
            resources.ApplyResources(this.fppRoofSurfaceFillProps, "fppRoofSurfaceFillProps");
            this.fppRoofSurfaceFillProps.Name = "fppRoofSurfaceFillProps";
            this.fppRoofSurfaceFillProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lppRoofSurfaceLineProps
            // 
            this.lppRoofSurfaceLineProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppRoofSurfaceLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppRoofSurfaceLineProps, "lppRoofSurfaceLineProps");
            this.lppRoofSurfaceLineProps.Name = "lppRoofSurfaceLineProps";
            this.lppRoofSurfaceLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // pageRoof
            // 
            this.pageRoof.Controls.Add(this.grpSpecials);
            this.pageRoof.Controls.Add(this.grpCommon);
            resources.ApplyResources(this.pageRoof, "pageRoof");
            this.pageRoof.Name = "pageRoof";
            this.pageRoof.UseVisualStyleBackColor = true;
            // 
            // grpSpecials
            // 
            this.grpSpecials.Controls.Add(this.chkRoofEdgesAboutCutDraw);
            this.grpSpecials.Controls.Add(this.lppRoofEdgesAboutCutLineProps);
            this.grpSpecials.Controls.Add(this.lblRoofEdgesAboutCutLineProps);
            this.grpSpecials.Controls.Add(this.lblRoofIsobaricHeight2);
            this.grpSpecials.Controls.Add(this.numRoofIsobaricHeight2);
            this.grpSpecials.Controls.Add(this.lppRoofIsobaricLineProps2);
            this.grpSpecials.Controls.Add(this.lblRoofIsobaricLineProps2);
            this.grpSpecials.Controls.Add(this.lblRoofIsobaricHeight1);
            this.grpSpecials.Controls.Add(this.numRoofIsobaricHeight1);
            this.grpSpecials.Controls.Add(this.chkRoofIsobaricDraw);
            this.grpSpecials.Controls.Add(this.lppRoofIsobaricLineProps1);
            this.grpSpecials.Controls.Add(this.lblRoofIsobaricLineProps1);
            this.grpSpecials.Controls.Add(this.fppWallsUnderRoofFillProps);
            this.grpSpecials.Controls.Add(this.lblWallsUnderRoofFillProps);
            this.grpSpecials.Controls.Add(this.chkWallsUnderRoofDraw);
            this.grpSpecials.Controls.Add(this.chkRoofCutDraw);
            this.grpSpecials.Controls.Add(this.lblRoofCutHeight);
            this.grpSpecials.Controls.Add(this.numRoofCutHeigt);
            this.grpSpecials.Controls.Add(this.lppWallsUnderRoofLineProps);
            this.grpSpecials.Controls.Add(this.lblWallsUnderRoofLineProps);
            this.grpSpecials.Controls.Add(this.chkWithLinesInRoofPitch);
            this.grpSpecials.Controls.Add(this.lblRoofPitchLineDistance);
            this.grpSpecials.Controls.Add(this.numRoofPitchLineDistance);
            this.grpSpecials.Controls.Add(this.lppRoofPitchLineProps);
            this.grpSpecials.Controls.Add(this.lblRoofPitchLineProps);
            resources.ApplyResources(this.grpSpecials, "grpSpecials");
            this.grpSpecials.Name = "grpSpecials";
            this.grpSpecials.TabStop = false;
            // 
            // chkRoofEdgesAboutCutDraw
            // 
            resources.ApplyResources(this.chkRoofEdgesAboutCutDraw, "chkRoofEdgesAboutCutDraw");
            this.chkRoofEdgesAboutCutDraw.Name = "chkRoofEdgesAboutCutDraw";
            this.chkRoofEdgesAboutCutDraw.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // lppRoofEdgesAboutCutLineProps
            // 
            this.lppRoofEdgesAboutCutLineProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppRoofEdgesAboutCutLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppRoofEdgesAboutCutLineProps, "lppRoofEdgesAboutCutLineProps");
            this.lppRoofEdgesAboutCutLineProps.Name = "lppRoofEdgesAboutCutLineProps";
            this.lppRoofEdgesAboutCutLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblRoofEdgesAboutCutLineProps
            // 
            resources.ApplyResources(this.lblRoofEdgesAboutCutLineProps, "lblRoofEdgesAboutCutLineProps");
            this.lblRoofEdgesAboutCutLineProps.Name = "lblRoofEdgesAboutCutLineProps";
            // 
            // lblRoofIsobaricHeight2
            // 
            resources.ApplyResources(this.lblRoofIsobaricHeight2, "lblRoofIsobaricHeight2");
            this.lblRoofIsobaricHeight2.Name = "lblRoofIsobaricHeight2";
            // 
            // numRoofIsobaricHeight2
            // 
            this.numRoofIsobaricHeight2.BackColor = System.Drawing.Color.Transparent;
            this.numRoofIsobaricHeight2.LabelWidth = 26;
            resources.ApplyResources(this.numRoofIsobaricHeight2, "numRoofIsobaricHeight2");
            this.numRoofIsobaricHeight2.MaxValue = 10000D;
            this.numRoofIsobaricHeight2.MinValue = -10000D;
            this.numRoofIsobaricHeight2.Name = "numRoofIsobaricHeight2";
            this.numRoofIsobaricHeight2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoofIsobaricHeight2.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lppRoofIsobaricLineProps2
            // 
            this.lppRoofIsobaricLineProps2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppRoofIsobaricLineProps2.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppRoofIsobaricLineProps2, "lppRoofIsobaricLineProps2");
            this.lppRoofIsobaricLineProps2.Name = "lppRoofIsobaricLineProps2";
            this.lppRoofIsobaricLineProps2.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblRoofIsobaricLineProps2
            // 
            resources.ApplyResources(this.lblRoofIsobaricLineProps2, "lblRoofIsobaricLineProps2");
            this.lblRoofIsobaricLineProps2.Name = "lblRoofIsobaricLineProps2";
            // 
            // lblRoofIsobaricHeight1
            // 
            resources.ApplyResources(this.lblRoofIsobaricHeight1, "lblRoofIsobaricHeight1");
            this.lblRoofIsobaricHeight1.Name = "lblRoofIsobaricHeight1";
            // 
            // numRoofIsobaricHeight1
            // 
            this.numRoofIsobaricHeight1.BackColor = System.Drawing.Color.Transparent;
            this.numRoofIsobaricHeight1.LabelWidth = 26;
            resources.ApplyResources(this.numRoofIsobaricHeight1, "numRoofIsobaricHeight1");
            this.numRoofIsobaricHeight1.MaxValue = 10000D;
            this.numRoofIsobaricHeight1.MinValue = -10000D;
            this.numRoofIsobaricHeight1.Name = "numRoofIsobaricHeight1";
            this.numRoofIsobaricHeight1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoofIsobaricHeight1.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // chkRoofIsobaricDraw
            // 
            resources.ApplyResources(this.chkRoofIsobaricDraw, "chkRoofIsobaricDraw");
            this.chkRoofIsobaricDraw.Name = "chkRoofIsobaricDraw";
            this.chkRoofIsobaricDraw.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // lppRoofIsobaricLineProps1
            // 
            this.lppRoofIsobaricLineProps1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppRoofIsobaricLineProps1.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppRoofIsobaricLineProps1, "lppRoofIsobaricLineProps1");
            this.lppRoofIsobaricLineProps1.Name = "lppRoofIsobaricLineProps1";
            this.lppRoofIsobaricLineProps1.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblRoofIsobaricLineProps1
            // 
            resources.ApplyResources(this.lblRoofIsobaricLineProps1, "lblRoofIsobaricLineProps1");
            this.lblRoofIsobaricLineProps1.Name = "lblRoofIsobaricLineProps1";
            // 
            // fppWallsUnderRoofFillProps
            // 
            this.fppWallsUnderRoofFillProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.fppWallsUnderRoofFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fppWallsUnderRoofFillProps.FillProperties = null;
            resources.ApplyResources(this.fppWallsUnderRoofFillProps, "fppWallsUnderRoofFillProps");
            this.fppWallsUnderRoofFillProps.Name = "fppWallsUnderRoofFillProps";
            this.fppWallsUnderRoofFillProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblWallsUnderRoofFillProps
            // 
            resources.ApplyResources(this.lblWallsUnderRoofFillProps, "lblWallsUnderRoofFillProps");
            this.lblWallsUnderRoofFillProps.Name = "lblWallsUnderRoofFillProps";
            // 
            // chkWallsUnderRoofDraw
            // 
            resources.ApplyResources(this.chkWallsUnderRoofDraw, "chkWallsUnderRoofDraw");
            this.chkWallsUnderRoofDraw.Name = "chkWallsUnderRoofDraw";
            this.chkWallsUnderRoofDraw.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // chkRoofCutDraw
            // 
            resources.ApplyResources(this.chkRoofCutDraw, "chkRoofCutDraw");
            this.chkRoofCutDraw.Name = "chkRoofCutDraw";
            this.chkRoofCutDraw.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblRoofCutHeight
            // 
            resources.ApplyResources(this.lblRoofCutHeight, "lblRoofCutHeight");
            this.lblRoofCutHeight.Name = "lblRoofCutHeight";
            // 
            // numRoofCutHeight
            // 
            this.numRoofCutHeigt.BackColor = System.Drawing.Color.Transparent;
            this.numRoofCutHeigt.LabelWidth = 26;
            resources.ApplyResources(this.numRoofCutHeigt, "numRoofCutHeight");
            this.numRoofCutHeigt.MaxValue = 10000D;
            this.numRoofCutHeigt.MinValue = -10000D;
            this.numRoofCutHeigt.Name = "numRoofCutHeight";
            this.numRoofCutHeigt.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoofCutHeigt.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lppWallsUnderRoofLineProps
            // 
            this.lppWallsUnderRoofLineProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppWallsUnderRoofLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppWallsUnderRoofLineProps, "lppWallsUnderRoofLineProps");
            this.lppWallsUnderRoofLineProps.Name = "lppWallsUnderRoofLineProps";
            this.lppWallsUnderRoofLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblWallsUnderRoofLineProps
            // 
            resources.ApplyResources(this.lblWallsUnderRoofLineProps, "lblWallsUnderRoofLineProps");
            this.lblWallsUnderRoofLineProps.Name = "lblWallsUnderRoofLineProps";
            // 
            // lblRoofPitchLineDistance
            // 
            resources.ApplyResources(this.lblRoofPitchLineDistance, "lblRoofPitchLineDistance");
            this.lblRoofPitchLineDistance.Name = "lblRoofPitchLineDistance";
            // 
            // numRoofPitchLineDistance
            // 
            this.numRoofPitchLineDistance.BackColor = System.Drawing.Color.Transparent;
            this.numRoofPitchLineDistance.LabelWidth = 26;
            resources.ApplyResources(this.numRoofPitchLineDistance, "numRoofPitchLineDistance");
            this.numRoofPitchLineDistance.MaxValue = 10000D;
            this.numRoofPitchLineDistance.MinValue = -10000D;
            this.numRoofPitchLineDistance.Name = "numRoofPitchLineDistance";
            this.numRoofPitchLineDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoofPitchLineDistance.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lppRoofPitchLineProps
            // 
            this.lppRoofPitchLineProps.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppRoofPitchLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppRoofPitchLineProps, "lppRoofPitchLineProps");
            this.lppRoofPitchLineProps.Name = "lppRoofPitchLineProps";
            this.lppRoofPitchLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblRoofPitchLineProps
            // 
            resources.ApplyResources(this.lblRoofPitchLineProps, "lblRoofPitchLineProps");
            this.lblRoofPitchLineProps.Name = "lblRoofPitchLineProps";
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.chkRoofUseReplacementDraw);
            this.grpCommon.Controls.Add(this.lblRoofSurfaceLineProps);
            this.grpCommon.Controls.Add(this.lppRoofSurfaceLineProps);
            this.grpCommon.Controls.Add(this.fppRoofSurfaceFillProps);
            this.grpCommon.Controls.Add(this.lblRoofSurfaceFillProps);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            this.grpCommon.TabStop = false;
            // 
            // chkRoofUseReplacementDraw
            // 
            resources.ApplyResources(this.chkRoofUseReplacementDraw, "chkRoofUseReplacementDraw");
            this.chkRoofUseReplacementDraw.Name = "chkRoofUseReplacementDraw";
            this.chkRoofUseReplacementDraw.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblRoofSurfaceLineProps
            // 
            resources.ApplyResources(this.lblRoofSurfaceLineProps, "lblRoofSurfaceLineProps");
            this.lblRoofSurfaceLineProps.Name = "lblRoofSurfaceLineProps";
            // 
            // lblRoofSurfaceFillProps
            // 
            resources.ApplyResources(this.lblRoofSurfaceFillProps, "lblRoofSurfaceFillProps");
            this.lblRoofSurfaceFillProps.Name = "lblRoofSurfaceFillProps";
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.pageRoof);
            this.tabControl.Controls.Add(this.pageStair);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            // 
            // pageStair
            // 
            this.pageStair.Controls.Add(this.gBoxWalkingline);
            this.pageStair.Controls.Add(this.gBoxStairCut);
            this.pageStair.Controls.Add(this.gBoxStairLines);
            resources.ApplyResources(this.pageStair, "pageStair");
            this.pageStair.Name = "pageStair";
            this.pageStair.UseVisualStyleBackColor = true;
            // 
            // gBoxWalkingline
            // 
            this.gBoxWalkingline.Controls.Add(this.numStairCircleRadius);
            this.gBoxWalkingline.Controls.Add(this.lblStairCircleRadius);
            this.gBoxWalkingline.Controls.Add(this.fppStairArrowFilling);
            this.gBoxWalkingline.Controls.Add(this.lblStairArrowFilling);
            this.gBoxWalkingline.Controls.Add(this.numStairArrowLength);
            this.gBoxWalkingline.Controls.Add(this.lblStairArrowLength);
            this.gBoxWalkingline.Controls.Add(this.numStairArrowWidth);
            this.gBoxWalkingline.Controls.Add(this.lblStairArrowWidth);
            this.gBoxWalkingline.Controls.Add(this.lblStairWalkinglineVisible);
            this.gBoxWalkingline.Controls.Add(this.lppStairWalkinglineVisible);
            resources.ApplyResources(this.gBoxWalkingline, "gBoxWalkingline");
            this.gBoxWalkingline.Name = "gBoxWalkingline";
            this.gBoxWalkingline.TabStop = false;
            // 
            // numStairCircleRadius
            // 
            this.numStairCircleRadius.BackColor = System.Drawing.Color.Transparent;
            this.numStairCircleRadius.LabelWidth = 26;
            resources.ApplyResources(this.numStairCircleRadius, "numStairCircleRadius");
            this.numStairCircleRadius.MaxValue = 10000D;
            this.numStairCircleRadius.MinValue = -10000D;
            this.numStairCircleRadius.Name = "numStairCircleRadius";
            this.numStairCircleRadius.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairCircleRadius.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairCircleRadius
            // 
            resources.ApplyResources(this.lblStairCircleRadius, "lblStairCircleRadius");
            this.lblStairCircleRadius.Name = "lblStairCircleRadius";
            // 
            // fppStairArrowFilling
            // 
            this.fppStairArrowFilling.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.fppStairArrowFilling.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fppStairArrowFilling.FillProperties = null;
            resources.ApplyResources(this.fppStairArrowFilling, "fppStairArrowFilling");
            this.fppStairArrowFilling.Name = "fppStairArrowFilling";
            this.fppStairArrowFilling.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblStairArrowFilling
            // 
            resources.ApplyResources(this.lblStairArrowFilling, "lblStairArrowFilling");
            this.lblStairArrowFilling.Name = "lblStairArrowFilling";
            // 
            // numStairArrowLength
            // 
            this.numStairArrowLength.BackColor = System.Drawing.Color.Transparent;
            this.numStairArrowLength.LabelWidth = 26;
            resources.ApplyResources(this.numStairArrowLength, "numStairArrowLength");
            this.numStairArrowLength.MaxValue = 10000D;
            this.numStairArrowLength.MinValue = -10000D;
            this.numStairArrowLength.Name = "numStairArrowLength";
            this.numStairArrowLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairArrowLength.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairArrowLength
            // 
            resources.ApplyResources(this.lblStairArrowLength, "lblStairArrowLength");
            this.lblStairArrowLength.Name = "lblStairArrowLength";
            // 
            // numStairArrowWidth
            // 
            this.numStairArrowWidth.BackColor = System.Drawing.Color.Transparent;
            this.numStairArrowWidth.LabelWidth = 26;
            resources.ApplyResources(this.numStairArrowWidth, "numStairArrowWidth");
            this.numStairArrowWidth.MaxValue = 10000D;
            this.numStairArrowWidth.MinValue = -10000D;
            this.numStairArrowWidth.Name = "numStairArrowWidth";
            this.numStairArrowWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairArrowWidth.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairArrowWidth
            // 
            resources.ApplyResources(this.lblStairArrowWidth, "lblStairArrowWidth");
            this.lblStairArrowWidth.Name = "lblStairArrowWidth";
            // 
            // lblStairWalkinglineVisible
            // 
            resources.ApplyResources(this.lblStairWalkinglineVisible, "lblStairWalkinglineVisible");
            this.lblStairWalkinglineVisible.Name = "lblStairWalkinglineVisible";
            // 
            // lppStairWalkinglineVisible
            // 
            this.lppStairWalkinglineVisible.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppStairWalkinglineVisible.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppStairWalkinglineVisible, "lppStairWalkinglineVisible");
            this.lppStairWalkinglineVisible.Name = "lppStairWalkinglineVisible";
            this.lppStairWalkinglineVisible.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // gBoxStairCut
            // 
            this.gBoxStairCut.Controls.Add(this.numStairCutAngle);
            this.gBoxStairCut.Controls.Add(this.lblStairCutAngle);
            this.gBoxStairCut.Controls.Add(this.numStairCutHeight);
            this.gBoxStairCut.Controls.Add(this.lblStairCutHeight);
            this.gBoxStairCut.Controls.Add(this.numStairCutDistance);
            this.gBoxStairCut.Controls.Add(this.lblStairCutDistance);
            resources.ApplyResources(this.gBoxStairCut, "gBoxStairCut");
            this.gBoxStairCut.Name = "gBoxStairCut";
            this.gBoxStairCut.TabStop = false;
            // 
            // numStairCutAngle
            // 
            this.numStairCutAngle.BackColor = System.Drawing.Color.Transparent;
            this.numStairCutAngle.LabelWidth = 26;
            resources.ApplyResources(this.numStairCutAngle, "numStairCutAngle");
            this.numStairCutAngle.MaxValue = 360D;
            this.numStairCutAngle.MinValue = -360D;
            this.numStairCutAngle.Name = "numStairCutAngle";
            this.numStairCutAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
            this.numStairCutAngle.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairCutAngle
            // 
            resources.ApplyResources(this.lblStairCutAngle, "lblStairCutAngle");
            this.lblStairCutAngle.Name = "lblStairCutAngle";
            // 
            // numStairCutHeight
            // 
            this.numStairCutHeight.BackColor = System.Drawing.Color.Transparent;
            this.numStairCutHeight.LabelWidth = 26;
            resources.ApplyResources(this.numStairCutHeight, "numStairCutHeight");
            this.numStairCutHeight.MaxValue = 10000D;
            this.numStairCutHeight.MinValue = -10000D;
            this.numStairCutHeight.Name = "numStairCutHeight";
            this.numStairCutHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairCutHeight.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairCutHeight
            // 
            resources.ApplyResources(this.lblStairCutHeight, "lblStairCutHeight");
            this.lblStairCutHeight.Name = "lblStairCutHeight";
            // 
            // numStairCutDistance
            // 
            this.numStairCutDistance.BackColor = System.Drawing.Color.Transparent;
            this.numStairCutDistance.LabelWidth = 26;
            resources.ApplyResources(this.numStairCutDistance, "numStairCutDistance");
            this.numStairCutDistance.MaxValue = 10000D;
            this.numStairCutDistance.MinValue = -10000D;
            this.numStairCutDistance.Name = "numStairCutDistance";
            this.numStairCutDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairCutDistance.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblStairCutDistance
            // 
            resources.ApplyResources(this.lblStairCutDistance, "lblStairCutDistance");
            this.lblStairCutDistance.Name = "lblStairCutDistance";
            // 
            // gBoxStairLines
            // 
            this.gBoxStairLines.Controls.Add(this.lblStairInvisibleEdges);
            this.gBoxStairLines.Controls.Add(this.lppStairInvisibleEdges);
            this.gBoxStairLines.Controls.Add(this.lblStairVisibleEdges);
            this.gBoxStairLines.Controls.Add(this.lppStairVisibleEdges);
            resources.ApplyResources(this.gBoxStairLines, "gBoxStairLines");
            this.gBoxStairLines.Name = "gBoxStairLines";
            this.gBoxStairLines.TabStop = false;
            // 
            // lblStairInvisibleEdges
            // 
            resources.ApplyResources(this.lblStairInvisibleEdges, "lblStairInvisibleEdges");
            this.lblStairInvisibleEdges.Name = "lblStairInvisibleEdges";
            // 
            // lppStairInvisibleEdges
            // 
            this.lppStairInvisibleEdges.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppStairInvisibleEdges.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppStairInvisibleEdges, "lppStairInvisibleEdges");
            this.lppStairInvisibleEdges.Name = "lppStairInvisibleEdges";
            this.lppStairInvisibleEdges.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // lblStairVisibleEdges
            // 
            resources.ApplyResources(this.lblStairVisibleEdges, "lblStairVisibleEdges");
            this.lblStairVisibleEdges.Name = "lblStairVisibleEdges";
            // 
            // lppStairVisibleEdges
            // 
            this.lppStairVisibleEdges.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.lppStairVisibleEdges.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lppStairVisibleEdges, "lppStairVisibleEdges");
            this.lppStairVisibleEdges.Name = "lppStairVisibleEdges";
            this.lppStairVisibleEdges.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.DataChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // linePropertiesPreview1
            // 
            this.linePropertiesPreview1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.linePropertiesPreview1.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.linePropertiesPreview1, "linePropertiesPreview1");
            this.linePropertiesPreview1.Name = "linePropertiesPreview1";
            // 
            // fillPropertiesPreview1
            // 
            this.fillPropertiesPreview1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.fillPropertiesPreview1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fillPropertiesPreview1.FillProperties = null;
            resources.ApplyResources(this.fillPropertiesPreview1, "fillPropertiesPreview1");
            this.fillPropertiesPreview1.Name = "fillPropertiesPreview1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // linePropertiesPreview2
            // 
            this.linePropertiesPreview2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.linePropertiesPreview2.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.linePropertiesPreview2, "linePropertiesPreview2");
            this.linePropertiesPreview2.Name = "linePropertiesPreview2";
            // 
            // fillPropertiesPreview2
            // 
            this.fillPropertiesPreview2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            this.fillPropertiesPreview2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fillPropertiesPreview2.FillProperties = null;
            resources.ApplyResources(this.fillPropertiesPreview2, "fillPropertiesPreview2");
            this.fillPropertiesPreview2.Name = "fillPropertiesPreview2";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // ViewAECPropertiesPage
            // 
            this.Controls.Add(this.tabControl);
            this.Name = "ViewAECPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.pageRoof.ResumeLayout(false);
            this.grpSpecials.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numRoofIsobaricHeight2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofIsobaricHeight1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofCutHeigt)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofPitchLineDistance)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.tabControl.ResumeLayout(false);
            this.pageStair.ResumeLayout(false);
            this.gBoxWalkingline.ResumeLayout(false);
            this.gBoxWalkingline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCircleRadius)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairArrowLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairArrowWidth)).EndInit();
            this.gBoxStairCut.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairCutDistance)).EndInit();
            this.gBoxStairLines.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

	    }
	    #endregion
    }
}
