/*
 * Shows and edits the placement settings of the beam tool found through the page's element
 * properties. UpdateDialogData with false fills the option sets and numeric editors from that
 * tool; with true it writes the chosen indices back to the tool and then calls ProcessKeys(F5) to
 * redraw the cursor. The buttons and the distance editor also go through ProcessKeys, each passing
 * a key for the tool to handle. Static fields keep the last values across every instance of the
 * page. When built with preInitialize true, the constructor reads only size and text, and the
 * controls are created later in PostInitialize.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;

using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.BeamTools;

namespace FenviVan.MelvaTix.Elements.Common
{
    /// <summary>
    /// Element position dialog page.
    /// </summary>
    public partial class ElementPositionPage : CyUserDialogPage
    {

		#region Local Static variables
		/// <summary>
		/// Static, so shared by all pages. ProcessKeys stores the reference plane distance here,
		/// and UpdateDialogData copies it back into numRefPlaneDist, so the value carries over to
		/// the next page shown.
		/// </summary>
		private static double lastZoffset = 0;
		/// <summary>
		/// Set from the three option sets each time control values are applied.
		/// </summary>
		private static ePlacePosHeightTyp lastPosHeight = ePlacePosHeightTyp.bottom;
		private static ePlacePosTyp lastYoffset = ePlacePosTyp.center;
		private static ePlacePosTyp lastXoffset = ePlacePosTyp.center;
		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementPositionPage" />.
		/// </summary>
		public ElementPositionPage()
			: this(false)
		{
		}

		/// <summary>
        /// Initializes a new instance of the <see cref="ElementPositionPage" />.
		/// </summary>
		/// <param name="preInitialize">True to pre-initialize.</param>
        public ElementPositionPage(Boolean preInitialize)
		{
			// The pre-initialize path sets only size and text from resources and returns early,
			// leaving control creation to PostInitialize.
			if(preInitialize)
			{
				base.preInitialized = true;

				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(this.GetType());
				// These are the same "$this" resource entries that ApplyResources(this, "$this")
				// reads when the controls are built.
				base.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
				base.preInitText = resources.GetString("$this.Text");

				return;
			}

			// Initialize user controls and components
            AdditionalInitializeComponent();
		}

		#region Clean up resources
		/// <summary>
		/// Releases unmanaged resources and performs other cleanup operations before the <see cref="ElementPositionPage" />
		/// is reclaimed by garbage collection.
		/// </summary>
		/// <param name="disposing">True to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			// Managed components are released only on an explicit dispose, and the null check
			// covers the case where components was never assigned.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		/// <summary>
		/// Builds the controls after the base step, which completes the pre-initialized path of the
		/// constructor.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();

			// Additionally initialize components GUI components
            this.AdditionalInitializeComponent();
		}

        /// <summary>
        /// Walks from Data, cast as AECNcNodeElementProperties, to its Parent, cast as
        /// AECNcNodeElement, to that parent's multiTool3D. Any failed cast returns null, so every
        /// caller checks for null.
        /// </summary>
        ToolBeamBase activeTool
        {
            get
            {
                AECNcNodeElementProperties properties = this.Data as AECNcNodeElementProperties;

                if (properties == null)
                    return null;

                AECNcNodeElement objParent = properties.Parent as AECNcNodeElement;

                if (objParent == null)
                    return null;

                return objParent.multiTool3D as ToolBeamBase;
            }
        }

        /// <summary>
        /// First pushes the current width, height and reference plane distance into the tool, then
        /// handles the key. F5 always redraws the cursor in all views. Any other key redraws only
        /// if ChangeCursorStyle reports a change.
        /// </summary>
        void ProcessKeys(Keys key)
        {
            ToolBeamBase activeTool = this.activeTool;

            if (activeTool == null)
                return;

            AECNcNodeElementProperties properties = this.Data as AECNcNodeElementProperties;

            if (properties == null)
                return;

            activeTool.CrossSectionWidth = properties.Width;
            activeTool.CrossSectionHeight = properties.Height;

            if (activeTool.Referenceplane != null)
            {
                lastZoffset = numRefPlaneDist.Value;
                activeTool.SuppHeight = numRefPlaneDist.Value;
            }

            if (key == Keys.F5)
            {
                activeTool.ShowCursorInAllViews();
            }
            else
            {
                if (activeTool.ChangeCursorStyle(key))
                {
                    activeTool.ShowCursorInAllViews();
                }
            }
        }

        /// <summary>
        /// The updatingDialogData flag makes a nested call return Busy instead of running while
        /// controls are being filled.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData == true)
            {
                return UpdateDialogDataResult.Busy;
            }

            // Returns before the flag is set, so an unhandled call leaves it untouched.
            if ((this.Data as AECNcNodeElementProperties) == null)
            {
                return UpdateDialogDataResult.Unhandled;
            }

            UpdateDialogDataResult result;

            if (updateDialogData == false)	// *** write data to user controls ***
            {
                updatingDialogData = true;

                // With no tool there is nothing to place, so the placement groups and both buttons
                // are hidden.
                if (activeTool == null)
                {
                    groupBoxPlacePoints.Visible = false;
                    buttonCanting.Visible = false;
                    buttonChangeRefSide.Visible = false;
                }
                else
                {
                    ToolBeamBase tool = activeTool;
                    // The enum is cast straight to CheckedIndex, so item order (left, middle,
                    // right; top, middle, bottom) must match the enum's numeric values.
                    ultraOptionSetBegin.CheckedIndex = (Int32)tool.PlacePosBegin;
                    ultraOptionSetEnd.CheckedIndex = (Int32)tool.PlacePosEnd;
                    ultraOptionSetHeight.CheckedIndex = (Int32)tool.PlacePosHeight;

                    //Update gui on ref plane
                    if (Torvolio.CyCore.Application.ActiveViewMan is ViewManTopView)
                    {
                        // The label wording depends on whether the active view manager is a top
                        // view.
                        lblRefPlaneDist.Text = ResourceHelper.GetString("strRefPlaneDistB");
                    }
                    else
                    {
                        lblRefPlaneDist.Text = ResourceHelper.GetString("strRefPlaneDistA");
                    }

                    double distance = 0;

                    if (tool.Referenceplane == null)
                    {
                        lblRefPlaneDist.Visible = false;
                        numRefPlaneDist.Visible = false;
                    }
                    else
                    {
                        numRefPlaneDist.Value = lastZoffset;
                    }

                    distance = 0;

                    // If the tool reports no distance, the editor and its label are hidden, but
                    // the editor still receives the out value.
                    if (tool.GetDistance(out distance) == false)
                    {
                        numDistance.Visible = false;
                        labelDistance.Visible = false;
                    }

                    numDistance.Value = distance;
                }

                result = UpdateDialogDataResult.Read;
            }
            else	// *** read data from user controls ***
            {
                // A failure while applying is logged with its stack trace, and the call still
                // returns Applied.
                try
                {
                    if (activeTool != null)
                    {
                        ToolBeamBase tool = activeTool;
                        lastXoffset = (ePlacePosTyp)ultraOptionSetBegin.CheckedIndex;
                        lastYoffset = (ePlacePosTyp)ultraOptionSetEnd.CheckedIndex;
                        lastPosHeight = (ePlacePosHeightTyp)ultraOptionSetHeight.CheckedIndex;

                        tool.PlacePosBegin = (ePlacePosTyp)ultraOptionSetBegin.CheckedIndex;
                        tool.PlacePosEnd = (ePlacePosTyp)ultraOptionSetEnd.CheckedIndex;
                        tool.PlacePosHeight = (ePlacePosHeightTyp)ultraOptionSetHeight.CheckedIndex;

                        // F5 pushes the dimensions into the tool and redraws the cursor after the
                        // new placement is applied.
                        this.ProcessKeys(Keys.F5);
                    }
                }
                catch (Exception e)
                {
                    Torvolio.PrilaZo.Logging.Log(this, e.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
                }

                result = UpdateDialogDataResult.Applied;
            }

            // Cleared on both paths. Only the fill branch sets it, so it is already false after
            // the apply branch.
            updatingDialogData = false;

            return result;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void AdditionalInitializeComponent()
        {
            #region ValueListItems
            Infragistics.Win.ValueListItem valueListItem17 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem18 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem19 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem20 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ElementPositionPage));
            Infragistics.Win.ValueListItem valueListItem21 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem22 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem23 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem24 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem25 = new Infragistics.Win.ValueListItem();
            #endregion
            #region UC components
            this.ultraOptionSetBegin = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.ultraOptionSetEnd = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.groupBox_Begin = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupBox_End = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupBoxPlacePoints = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupBoxHeight = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraOptionSetHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.buttonCanting = new Infragistics.Win.Misc.UltraButton();
            this.buttonChangeRefSide = new Infragistics.Win.Misc.UltraButton();
            this.numDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.labelDistance = new System.Windows.Forms.Label();
            this.numRefPlaneDist = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRefPlaneDist = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetBegin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetEnd)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox_Begin)).BeginInit();
            this.groupBox_Begin.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox_End)).BeginInit();
            this.groupBox_End.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupBoxPlacePoints)).BeginInit();
            this.groupBoxPlacePoints.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupBoxHeight)).BeginInit();
            this.groupBoxHeight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRefPlaneDist)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraOptionSetBegin
            // 
            this.ultraOptionSetBegin.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem17.DataValue = "left";
            resources.ApplyResources(valueListItem17, "valueListItem46");
            valueListItem18.DataValue = "middle";
            resources.ApplyResources(valueListItem18, "valueListItem47");
            valueListItem19.DataValue = "right";
            resources.ApplyResources(valueListItem19, "valueListItem48");
            this.ultraOptionSetBegin.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem17,
            valueListItem18,
            valueListItem19});
            this.ultraOptionSetBegin.ItemSpacingVertical = 3;
            resources.ApplyResources(this.ultraOptionSetBegin, "ultraOptionSetBegin");
            this.ultraOptionSetBegin.Name = "ultraOptionSetBegin";
            // 
            // ultraOptionSetEnd
            // 
            this.ultraOptionSetEnd.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem20.DataValue = "left";
            resources.ApplyResources(valueListItem20, "valueListItem49");
            valueListItem21.DataValue = "middle";
            resources.ApplyResources(valueListItem21, "valueListItem50");
            valueListItem22.DataValue = "right";
            resources.ApplyResources(valueListItem22, "valueListItem51");
            this.ultraOptionSetEnd.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem20,
            valueListItem21,
            valueListItem22});
            this.ultraOptionSetEnd.ItemSpacingVertical = 3;
            resources.ApplyResources(this.ultraOptionSetEnd, "ultraOptionSetEnd");
            this.ultraOptionSetEnd.Name = "ultraOptionSetEnd";
            // 
            // groupBox_Begin
            // 
            this.groupBox_Begin.Controls.Add(this.ultraOptionSetBegin);
            resources.ApplyResources(this.groupBox_Begin, "groupBox_Begin");
            this.groupBox_Begin.Name = "groupBox_Begin";
            // 
            // groupBox_End
            // 
            this.groupBox_End.Controls.Add(this.ultraOptionSetEnd);
            resources.ApplyResources(this.groupBox_End, "groupBox_End");
            this.groupBox_End.Name = "groupBox_End";
            // 
            // groupBoxPlacePoints
            // 
            this.groupBoxPlacePoints.Controls.Add(this.groupBox_Begin);
            this.groupBoxPlacePoints.Controls.Add(this.groupBox_End);
            this.groupBoxPlacePoints.Controls.Add(this.groupBoxHeight);
            resources.ApplyResources(this.groupBoxPlacePoints, "groupBoxPlacePoints");
            this.groupBoxPlacePoints.Name = "groupBoxPlacePoints";
            // 
            // groupBoxHeight
            // 
            this.groupBoxHeight.Controls.Add(this.ultraOptionSetHeight);
            resources.ApplyResources(this.groupBoxHeight, "groupBoxHeight");
            this.groupBoxHeight.Name = "groupBoxHeight";
            // 
            // ultraOptionSetHeight
            // 
            this.ultraOptionSetHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem23.DataValue = "top";
            resources.ApplyResources(valueListItem23, "valueListItem52");
            valueListItem24.DataValue = "middle";
            resources.ApplyResources(valueListItem24, "valueListItem53");
            valueListItem25.DataValue = "bottom";
            resources.ApplyResources(valueListItem25, "valueListItem54");
            this.ultraOptionSetHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem23,
            valueListItem24,
            valueListItem25});
            this.ultraOptionSetHeight.ItemSpacingVertical = 3;
            resources.ApplyResources(this.ultraOptionSetHeight, "ultraOptionSetHeight");
            this.ultraOptionSetHeight.Name = "ultraOptionSetHeight";
            // 
            // buttonCanting
            // 
            resources.ApplyResources(this.buttonCanting, "buttonCanting");
            this.buttonCanting.Name = "buttonCanting";
            this.buttonCanting.Click += new System.EventHandler(this.Button_Canting_Click);
            // 
            // buttonChangeRefSide
            // 
            resources.ApplyResources(this.buttonChangeRefSide, "buttonChangeRefSide");
            this.buttonChangeRefSide.Name = "buttonChangeRefSide";
            this.buttonChangeRefSide.Click += new System.EventHandler(this.Button_ChangeRefSide_Click);
            // 
            // numDistance
            // 
            this.numDistance.BackColor = System.Drawing.Color.Transparent;
            this.numDistance.DecimalPlaces = -4;
            resources.ApplyResources(this.numDistance, "numDistance");
            this.numDistance.MaxValue = 1000D;
            this.numDistance.MinValue = -1000D;
            this.numDistance.Name = "numDistance";
            this.numDistance.Value = ((double)(1D));
            this.numDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MetricLength;
            this.numDistance.ValueChanged += new System.EventHandler(this.numDistance_ValueChanged);
            // 
            // labelDistance
            // 
            resources.ApplyResources(this.labelDistance, "labelDistance");
            this.labelDistance.Name = "labelDistance";
            // 
            // numRefPlaneDist
            // 
            this.numRefPlaneDist.BackColor = System.Drawing.Color.Transparent;
            this.numRefPlaneDist.DecimalPlaces = -4;
            resources.ApplyResources(this.numRefPlaneDist, "numRefPlaneDist");
            this.numRefPlaneDist.MaxValue = 1000D;
            this.numRefPlaneDist.MinValue = -1000D;
            this.numRefPlaneDist.Name = "numRefPlaneDist";
            this.numRefPlaneDist.Value = ((double)(1D));
            this.numRefPlaneDist.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MetricLength;
            // 
            // lblRefPlaneDist
            // 
            resources.ApplyResources(this.lblRefPlaneDist, "lblRefPlaneDist");
            this.lblRefPlaneDist.Name = "lblRefPlaneDist";
            // 
            // ElementPositionPage
            // 
            this.Controls.Add(this.numRefPlaneDist);
            this.Controls.Add(this.lblRefPlaneDist);
            this.Controls.Add(this.numDistance);
            this.Controls.Add(this.labelDistance);
            this.Controls.Add(this.buttonChangeRefSide);
            this.Controls.Add(this.buttonCanting);
            this.Controls.Add(this.groupBoxPlacePoints);
            resources.ApplyResources(this, "$this");
            this.Name = "NodePositionPage";
            this.Load += new System.EventHandler(this.ElementProperties_DialogPage_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetBegin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetEnd)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox_Begin)).EndInit();
            this.groupBox_Begin.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupBox_End)).EndInit();
            this.groupBox_End.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupBoxPlacePoints)).EndInit();
            this.groupBoxPlacePoints.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupBoxHeight)).EndInit();
            this.groupBoxHeight.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRefPlaneDist)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            #endregion
        }
		#endregion

		#region GUI Events
		/// <summary>
		/// Key U is passed to the tool's ChangeCursorStyle, and the cursor is redrawn if it reports
		/// a change.
		/// </summary>
		private void Button_Canting_Click(object sender, System.EventArgs e)
		{
			this.ProcessKeys(Keys.U);
		}

		/// <summary>
		/// Same path as canting, but with key W.
		/// </summary>
		private void Button_ChangeRefSide_Click(object sender, EventArgs e)
		{
			this.ProcessKeys(Keys.W);
		}

		/// <summary>
		/// Redraws only when the tool accepts the new distance from SetDistance.
		/// </summary>
		private void numDistance_ValueChanged(object sender, EventArgs e)
		{
			ToolBeamBase activeTool = this.activeTool;

			if (activeTool != null && activeTool.SetDistance(numDistance.Value))
			{
				this.ProcessKeys(Keys.F5);
			}
		}

		private void ElementProperties_DialogPage_Load(object sender, System.EventArgs e)
		{
			// On load, calls the base UpdateDialogData with true, the flag that the override
			// treats as applying control values.
			base.UpdateDialogData(true);
		}

		/// <summary>
		/// Applies the typed distance once more, then the other control values, before the base
		/// finishes the page.
		/// </summary>
		protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			ToolBeamBase activeTool = this.activeTool;

			if (activeTool != null && activeTool.SetDistance((Double)numDistance.Value))
			{
				this.ProcessKeys(Keys.F5);
			}

			base.UpdateDialogData(true);
			base.OnFinishingDialogPage(sender, e);
		}

		public override void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			base.OnPageActivating(sender, psea);

			// Focuses the distance editor and selects its text, so typing replaces the value.
			this.numDistance.Select();
			numDistance.SelectText();
		}
		#endregion
		#region GUI Controls
		private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSetBegin;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSetEnd;
		private Infragistics.Win.Misc.UltraButton buttonCanting;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSetHeight;
		private Infragistics.Win.Misc.UltraGroupBox groupBox_Begin;
		private Infragistics.Win.Misc.UltraGroupBox groupBox_End;
		private Infragistics.Win.Misc.UltraGroupBox groupBoxPlacePoints;
		private Infragistics.Win.Misc.UltraGroupBox groupBoxHeight;
		private Infragistics.Win.Misc.UltraButton buttonChangeRefSide;
		/// <summary>
		/// Metric length limited to the range −1000 to 1000, with the starting value set to 1.
		/// </summary>
		private NumericEditor numDistance;
		private System.Windows.Forms.Label labelDistance;
        private System.ComponentModel.Container components = null;
		private NumericEditor numRefPlaneDist;
		private System.Windows.Forms.Label lblRefPlaneDist;
        #endregion GUI Controls
    }
}
