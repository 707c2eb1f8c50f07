using System;
using System.Windows.Forms;

using Infragistics.Win.Misc;

using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix;

namespace Torvolio.PlugIns.RoofConstruction
{
    public class WoodConstructionPage : CyUserDialogPage
    {
        UltraGroupBox grpDimen;
        CheckBox chkCommonPurlin;
        CheckBox chkInferiorPurlin;
        UltraGroupBox grpCollarBlocks;
        CheckBox chkWithCollarBlocks;
        RadioButton optRight;
        UltraGroupBox grpPurlin;
        Label lblMaxDistance;
        Label lblHeightBE;
        Torvolio.CyGUI.Controls.NumericEditor numMaxRafterDistance;
        CheckBox chkRidgePurlin;
        Torvolio.CyGUI.Controls.NumericEditor numCommonPurlinHeightBE;
        RadioButton optBothSides;
        RadioButton optLeft;
        Label lblCollarBlocksHeight;
        Torvolio.CyGUI.Controls.NumericEditor numCollarBlocksHeight;
        RadioButton optCentral;
        CheckBox chkWithRafter;
        CheckBox chkFRafterDist;
        private GroupBox boxManuel;
        private CheckBox chkFreeTimberCons;

        private System.ComponentModel.IContainer components;


        #region Constructor/Destructor

        public WoodConstructionPage()
            : this(false)
        {
        }

        public WoodConstructionPage(bool preInitialize)
        {
            if (preInitialize)
            {
                //Hello! This page has a special PreInitialize function set.
                preInitialized = true;

                //Read sizes from resource file.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WoodConstructionPage));
                preInitSize    = (System.Drawing.Size)resources.GetObject("$this.Size");
                preInitText    = resources.GetString("$this.Text");

                return;
            }
            InitializeComponent();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Pre/PostInitilaze & OnInitDialogPage

        /// <summary>
        /// Update DialogData.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.NothingUpdate;
            updatingDialogData = true;

            RoofStyleBaseProperties prop = Data as RoofStyleBaseProperties;
            if (prop == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.Fail;
            }

            UpdateDialogDataResult result;
            if (updateDialogData == false)//Display DialogData in DialogPage
            {
                RoofCrease crease = prop.DefaultCrease;
                //采用构件集
                chkInferiorPurlin.Checked = crease.ParentSection.InferiorPurlin.ToCreate;
                chkCommonPurlin.Checked = crease.IsComponentUsed(RoofComponentType.CommonPurlin);
                chkRidgePurlin.Checked = crease.IsComponentUsed(RoofComponentType.RidgePurlin);
                chkWithCollarBlocks.Checked = crease.IsComponentUsed(RoofComponentType.CollarBlocks);
                chkWithRafter.Checked = crease.IsComponentUsed(RoofComponentType.Rafter);

                chkFRafterDist.Checked = (prop.DefaultRafterDivideType == 1);
                numMaxRafterDistance.Value = crease.Rafter.MaxDistance;
                numCommonPurlinHeightBE.Value = crease.CentrePurlinHeightBE;
                setCollarBlocksPos(crease.CollarBeamOpt);
                numCollarBlocksHeight.Value = crease.CollarBeamHeightBE;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else//Write Controls to DialogData
            {
                RoofCrease crease = prop.DefaultCrease;
                crease.CentrePurlinHeightBE = numCommonPurlinHeightBE.Value;
                crease.CollarBeamHeightBE = numCollarBlocksHeight.Value;
                crease.CollarBeamOpt = getCollarBlocksPos();
                crease.SetComponentUsed(RoofComponentType.CollarBlocks, chkWithCollarBlocks.Checked);
                crease.SetComponentUsed(RoofComponentType.Rafter, chkWithRafter.Checked);
                crease.ParentSection.InferiorPurlin.ToCreate = chkInferiorPurlin.Checked;
                crease.SetComponentUsed(RoofComponentType.CommonPurlin, chkCommonPurlin.Checked);
                crease.SetComponentUsed(RoofComponentType.RidgePurlin, chkRidgePurlin.Checked);
                crease.Rafter.MaxDistance = numMaxRafterDistance.Value;
                prop.DefaultRafterDivideType = chkFRafterDist.Checked ? 1 : 0;

                //采用屋坡集, 对于双坡屋顶, 需调用2遍.
                foreach (RoofSection section in prop.RoofSections)
                {
                    section.InferiorPurlin.ToCreate = chkInferiorPurlin.Checked;
                    section.RidgePurlin.ToCreate    = chkRidgePurlin.Checked ;
                    foreach (RoofCrease cr1 in section.RoofCreases)
                    {
                        cr1.CentrePurlinHeightBE = numCommonPurlinHeightBE.Value;
                        cr1.CollarBeamHeightBE = numCollarBlocksHeight.Value;
                        cr1.CollarBeamOpt = getCollarBlocksPos();

                        cr1.SetComponentUsed(RoofComponentType.CollarBlocks, chkWithCollarBlocks.Checked);
                        cr1.SetComponentUsed(RoofComponentType.Rafter, chkWithRafter.Checked);
                        cr1.ParentSection.InferiorPurlin.ToCreate = chkInferiorPurlin.Checked;
                        cr1.SetComponentUsed(RoofComponentType.CommonPurlin, chkCommonPurlin.Checked);
                        cr1.Rafter.MaxDistance = numMaxRafterDistance.Value; 
                    }
                }

                result = UpdateDialogDataResult.Ok;
            }
            updatingDialogData = false;
            return result;
        }

        private void setCollarBlocksPos(eCollarBeamPos position)
        {
            switch (position)
            {
                default:                            break;
                case eCollarBeamPos.BothSides:      optBothSides.Checked = true; break;
                case eCollarBeamPos.Central:        optCentral.Checked   = true; break;
                case eCollarBeamPos.Left:           optLeft.Checked      = true; break;
                case eCollarBeamPos.Right:          optRight.Checked     = true; break;
            }
        }

        private eCollarBeamPos getCollarBlocksPos()
        {
            if (optBothSides.Checked)
                return eCollarBeamPos.BothSides;
            if (optLeft.Checked)
                return eCollarBeamPos.Left;
            if (optCentral.Checked)
                return eCollarBeamPos.Central;
            if (optRight.Checked)
                return eCollarBeamPos.Right;

            return eCollarBeamPos.Central;
        }

		/// <summary>
		/// Method which initializes the child controls.
		/// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WoodConstructionPage));
            this.grpDimen = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkFRafterDist = new System.Windows.Forms.CheckBox();
            this.chkWithRafter = new System.Windows.Forms.CheckBox();
            this.numMaxRafterDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblMaxDistance = new System.Windows.Forms.Label();
            this.grpCollarBlocks = new Infragistics.Win.Misc.UltraGroupBox();
            this.optRight = new System.Windows.Forms.RadioButton();
            this.lblCollarBlocksHeight = new System.Windows.Forms.Label();
            this.numCollarBlocksHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optLeft = new System.Windows.Forms.RadioButton();
            this.optCentral = new System.Windows.Forms.RadioButton();
            this.optBothSides = new System.Windows.Forms.RadioButton();
            this.chkWithCollarBlocks = new System.Windows.Forms.CheckBox();
            this.grpPurlin = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkRidgePurlin = new System.Windows.Forms.CheckBox();
            this.chkCommonPurlin = new System.Windows.Forms.CheckBox();
            this.chkInferiorPurlin = new System.Windows.Forms.CheckBox();
            this.lblHeightBE = new System.Windows.Forms.Label();
            this.numCommonPurlinHeightBE = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkFreeTimberCons = new System.Windows.Forms.CheckBox();
            this.boxManuel = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.grpDimen)).BeginInit();
            this.grpDimen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxRafterDistance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCollarBlocks)).BeginInit();
            this.grpCollarBlocks.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numCollarBlocksHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpPurlin)).BeginInit();
            this.grpPurlin.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numCommonPurlinHeightBE)).BeginInit();
            this.boxManuel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpDimen
            // 
            this.grpDimen.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolid;
            this.grpDimen.Controls.Add(this.chkFRafterDist);
            this.grpDimen.Controls.Add(this.chkWithRafter);
            this.grpDimen.Controls.Add(this.numMaxRafterDistance);
            this.grpDimen.Controls.Add(this.lblMaxDistance);
            resources.ApplyResources(this.grpDimen, "groupDimensions");
            this.grpDimen.Name = "groupDimensions";
            // 
            // chkFRafterDist
            // 
            resources.ApplyResources(this.chkFRafterDist, "chkWithFixRafterDist");
            this.chkFRafterDist.Name = "chkWithFixRafterDist";
            this.chkFRafterDist.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // chkWithRafter
            // 
            resources.ApplyResources(this.chkWithRafter, "chkWithRafter");
            this.chkWithRafter.Name = "chkWithRafter";
            this.chkWithRafter.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // numMaxRafterDistance
            // 
            this.numMaxRafterDistance.BackColor = System.Drawing.Color.Transparent;
            this.numMaxRafterDistance.DecimalPlaces = -4;
            resources.ApplyResources(this.numMaxRafterDistance, "numMaxRafterDistance");
            this.numMaxRafterDistance.MaxValue = 1000D;
            this.numMaxRafterDistance.MinValue = -1000D;
            this.numMaxRafterDistance.Name = "numMaxRafterDistance";
            this.numMaxRafterDistance.Value = ((double)(2D));
            this.numMaxRafterDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numMaxRafterDistance.ValueChanged += new System.EventHandler(this.numMaxRafterDistance_ValueChanged);
            // 
            // lblMaxDistance
            // 
            resources.ApplyResources(this.lblMaxDistance, "lblMaxDistance");
            this.lblMaxDistance.Name = "lblMaxDistance";
            // 
            // grpCollarBlocks
            // 
            this.grpCollarBlocks.Controls.Add(this.optRight);
            this.grpCollarBlocks.Controls.Add(this.lblCollarBlocksHeight);
            this.grpCollarBlocks.Controls.Add(this.numCollarBlocksHeight);
            this.grpCollarBlocks.Controls.Add(this.optLeft);
            this.grpCollarBlocks.Controls.Add(this.optCentral);
            this.grpCollarBlocks.Controls.Add(this.optBothSides);
            this.grpCollarBlocks.Controls.Add(this.chkWithCollarBlocks);
            resources.ApplyResources(this.grpCollarBlocks, "groupCollarBeams");
            this.grpCollarBlocks.Name = "groupCollarBeams";
            // 
            // optRight
            // 
            resources.ApplyResources(this.optRight, "optRight");
            this.optRight.Name = "optRight";
            this.optRight.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // lblCollarBlocksHeight
            // 
            resources.ApplyResources(this.lblCollarBlocksHeight, "lblCollarHeight");
            this.lblCollarBlocksHeight.Name = "lblCollarHeight";
            // 
            // numCollarBlocksHeight
            // 
            this.numCollarBlocksHeight.BackColor = System.Drawing.Color.Transparent;
            this.numCollarBlocksHeight.DecimalPlaces = -4;
            resources.ApplyResources(this.numCollarBlocksHeight, "numCollarHeight");
            this.numCollarBlocksHeight.MaxValue = 1000D;
            this.numCollarBlocksHeight.MinValue = -1000D;
            this.numCollarBlocksHeight.Name = "numCollarHeight";
            this.numCollarBlocksHeight.Value = ((double)(2D));
            this.numCollarBlocksHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numCollarBlocksHeight.ValueChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // optLeft
            // 
            resources.ApplyResources(this.optLeft, "optLeft");
            this.optLeft.Name = "optLeft";
            this.optLeft.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // optCentral
            // 
            resources.ApplyResources(this.optCentral, "optCentral");
            this.optCentral.Name = "optCentral";
            this.optCentral.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // optBothSides
            // 
            resources.ApplyResources(this.optBothSides, "optBothSides");
            this.optBothSides.Name = "optBothSides";
            this.optBothSides.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // chkWithCollarBlocks
            // 
            resources.ApplyResources(this.chkWithCollarBlocks, "chkWithCollarBeams");
            this.chkWithCollarBlocks.Name = "chkWithCollarBeams";
            this.chkWithCollarBlocks.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // grpPurlin
            // 
            this.grpPurlin.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedRaisedInner;
            this.grpPurlin.Controls.Add(this.chkRidgePurlin);
            this.grpPurlin.Controls.Add(this.chkCommonPurlin);
            this.grpPurlin.Controls.Add(this.chkInferiorPurlin);
            this.grpPurlin.Controls.Add(this.lblHeightBE);
            this.grpPurlin.Controls.Add(this.numCommonPurlinHeightBE);
            resources.ApplyResources(this.grpPurlin, "groupPurlin");
            this.grpPurlin.Name = "groupPurlin";
            // 
            // chkRidgePurlin
            // 
            resources.ApplyResources(this.chkRidgePurlin, "chkWithRidgePurlin");
            this.chkRidgePurlin.Name = "chkWithRidgePurlin";
            this.chkRidgePurlin.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // chkCommonPurlin
            // 
            resources.ApplyResources(this.chkCommonPurlin, "chkWithCommonPurlin");
            this.chkCommonPurlin.Name = "chkWithCommonPurlin";
            this.chkCommonPurlin.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // chkInferiorPurlin
            // 
            resources.ApplyResources(this.chkInferiorPurlin, "chkWithInferiorPurlin");
            this.chkInferiorPurlin.Name = "chkWithInferiorPurlin";
            this.chkInferiorPurlin.CheckedChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // lblHeightBE
            // 
            resources.ApplyResources(this.lblHeightBE, "lblHeightBE");
            this.lblHeightBE.Name = "lblHeightBE";
            // 
            // numCommonPurlinHeightBE
            // 
            this.numCommonPurlinHeightBE.BackColor = System.Drawing.Color.Transparent;
            this.numCommonPurlinHeightBE.DecimalPlaces = -4;
            resources.ApplyResources(this.numCommonPurlinHeightBE, "numCommonPurlinHeightBE");
            this.numCommonPurlinHeightBE.MaxValue = 1000D;
            this.numCommonPurlinHeightBE.MinValue = -1000D;
            this.numCommonPurlinHeightBE.Name = "numCommonPurlinHeightBE";
            this.numCommonPurlinHeightBE.Value = ((double)(2D));
            this.numCommonPurlinHeightBE.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numCommonPurlinHeightBE.ValueChanged += new System.EventHandler(this.UpdateDialogPage);
            // 
            // chkFreeTimberCons
            // 
            resources.ApplyResources(this.chkFreeTimberCons, "chkFreeTimberCons");
            this.chkFreeTimberCons.Name = "chkFreeTimberCons";
            this.chkFreeTimberCons.CheckedChanged += new System.EventHandler(this.chkFreeTimberCons_CheckedChanged);
            // 
            // boxManuel
            // 
            this.boxManuel.Controls.Add(this.chkFreeTimberCons);
            resources.ApplyResources(this.boxManuel, "boxManuel");
            this.boxManuel.Name = "boxManuel";
            this.boxManuel.TabStop = false;
            // 
            // WoodConstructionPage
            // 
            this.Controls.Add(this.boxManuel);
            this.Controls.Add(this.grpDimen);
            this.Controls.Add(this.grpCollarBlocks);
            this.Controls.Add(this.grpPurlin);
            this.Name = "WoodConstructionPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpDimen)).EndInit();
            this.grpDimen.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numMaxRafterDistance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCollarBlocks)).EndInit();
            this.grpCollarBlocks.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numCollarBlocksHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpPurlin)).EndInit();
            this.grpPurlin.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numCommonPurlinHeightBE)).EndInit();
            this.boxManuel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private void UpdateDialogPage()
        {
            bool bLastUpdatingDialogData = updatingDialogData;
			try
			{
				updatingDialogData = true;

                AECEventArgs args = new AECEventArgs(Data, eAECEventArgsDescription.eAECEventArgsDescription_DontUpdateFrame);
                AECEvents.FireOnInsertBaseObject("WoodConstructionPage.ShowChkFreeTimberCons", args);

                if (args.returnedData is string returnStr)
                {
                    switch (returnStr)
                    {
                        case "Checked":
                            boxManuel.Visible = true;
                            chkFreeTimberCons.Visible = true;
                            boxManuel.Enabled = true;
                            chkFreeTimberCons.Enabled = true;
                            chkFreeTimberCons.Checked = true;
                            return;
                        case "UnChecked":
                            boxManuel.Visible = true;
                            chkFreeTimberCons.Visible = true;
                            chkFreeTimberCons.Checked = false;
                            chkFreeTimberCons.Enabled = false;
                            return;
                        default:
                            boxManuel.Visible = false;
                            chkFreeTimberCons.Visible = false;
                            return;
                    }
                }
                else
                {
                    boxManuel.Visible = false;
					chkFreeTimberCons.Visible = false;
                }
            }
            finally
			{
				updatingDialogData = bLastUpdatingDialogData;
			}
        }
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            rafterLbl       = lblMaxDistance.Text.Clone() as string;     //记录默认档距字符串
            rafterFDistStr  = ResourceHelper.GetString("strRafterFixDistance");//记录固定距离字符串

            base.OnInitDialogPage(sender, e);
            UpdateDialogPage();
        }
        void UpdateDialogPage(object sender, EventArgs e)
        {
            if (sender==chkWithCollarBlocks)
            {
                optBothSides.Enabled = chkWithCollarBlocks.Checked;
                optCentral.Enabled   = chkWithCollarBlocks.Checked;
                optLeft.Enabled      = chkWithCollarBlocks.Checked;
                optRight.Enabled     = chkWithCollarBlocks.Checked;
                lblCollarBlocksHeight.Enabled  = chkWithCollarBlocks.Checked;
                numCollarBlocksHeight.Enabled  = chkWithCollarBlocks.Checked;
            }

            if (sender == chkWithRafter)
            {
                lblMaxDistance.Enabled = chkWithRafter.Checked;
                numMaxRafterDistance.Enabled = chkWithRafter.Checked;
                chkFRafterDist.Enabled = chkWithRafter.Checked;
            }

            if (sender == chkFRafterDist)
            {
                if (chkFRafterDist.Checked)
                    lblMaxDistance.Text = rafterFDistStr;
                else
                    lblMaxDistance.Text = rafterLbl;
            }
            if (sender == chkCommonPurlin)
            {
                lblHeightBE.Enabled = chkCommonPurlin.Checked;
                numCommonPurlinHeightBE.Enabled = chkCommonPurlin.Checked; 
            }

            grpCollarBlocks.Enabled = true;
            grpDimen.Enabled = true;
            grpPurlin.Enabled = true;
            if (chkFreeTimberCons.Visible)
            {
                grpCollarBlocks.Enabled = !chkFreeTimberCons.Checked;
                grpDimen.Enabled = !chkFreeTimberCons.Checked;
                grpPurlin.Enabled = !chkFreeTimberCons.Checked;
            }

            base.OnDialogPageChanged(sender, e);
        }
        string rafterLbl = "";
        string rafterFDistStr = "";
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        private void numMaxRafterDistance_ValueChanged(object sender, EventArgs e)
        {
            if (!updatingDialogData)
            {
            if ((Data is RoofStyleBaseProperties rsp) && (Math.Abs(numMaxRafterDistance.Value - rsp.DefaultCrease.Rafter.MaxDistance) > 0.0001))
            {
                AECEventArgs args = new AECEventArgs(Data, eAECEventArgsDescription.eAECEventArgsDescription_DontUpdateFrame);
                AECEvents.FireOnInsertBaseObject("WoodConstructionPage.RafterDistanceChanged", args);
                if (args.returnedData is string result && result == "CANCEL")
                {
                    this.UpdateDialogData(false);
                    return;
                }
            }
        }
            OnDialogPageChanged(sender, e);
        }

        private void chkFreeTimberCons_CheckedChanged(object sender, EventArgs e)
        {
            bool bLastUpdatingDialogData = updatingDialogData;
            try
            {
                if (!updatingDialogData)
                {
                    if (chkFreeTimberCons.Checked)
                    {
                        AECEventArgs argsTrue = new AECEventArgs(Data, eAECEventArgsDescription.eAECEventArgsDescription_DontUpdateFrame);
                        AECEvents.FireOnInsertBaseObject("WoodConstructionPage.chkFreeTimberCons_TRUE", argsTrue);
                    } else {
                        AECEventArgs argsFalse = new AECEventArgs(Data, eAECEventArgsDescription.eAECEventArgsDescription_DontUpdateFrame);
                        AECEvents.FireOnInsertBaseObject("WoodConstructionPage.chkFreeTimberCons_FALSE", argsFalse);
                        if (argsFalse.returnedData is string result && result == "CANCEL")
                        {
                            updatingDialogData = true;
                            chkFreeTimberCons.Checked = true;
                        }
                    }
                }
            }
            finally
            {
                UpdateDialogPage(sender, e);
                updatingDialogData = bLastUpdatingDialogData;
            }
        }
    }
}
