/*
 * Edits one roof section of a RoofStyleBaseProperties object, picked by the zero-based index sIdx,
 * and keeps its 3D preview and dialog state in step. UpdateDialogData moves the selected crease's
 * pitch, height and projection between the model and the editors in either direction. While it
 * runs, the updatingDialogData flag tells most event handlers to ignore the control changes it
 * causes. The section type, height and projection handlers write directly into the section model
 * and then mark the page modified through OnDialogPageChanged. When preInitialize is passed,
 * building the controls waits until PostInitialize.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Design;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Infragistics.Win.UltraWinEditors;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.IxreTia.SectionPair;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// Represents a dialogpage to edit a RoofSection.
	/// </summary>
	public partial class RoofSectionPage : CyUserDialogPage
	{
        /// <summary>
        /// Zero-based index into dat.RoofSections of the section this page edits; the title shows
        /// it plus one, so index 0 is titled with 1.
        /// </summary>
        private int sIdx;
        /// <summary>
        /// Crease whose values the editors show, kept equal to the cboCurrentCrease selection (0 is
        /// the bottom crease); UpdateDialogData and the value handlers all index RoofCreases with
        /// it.
        /// </summary>
        private int creaseIndex;  
        private Label lblHeight;
        private NumericEditor numHeight;
        private UltraGroupBox grpCommon;
        private Label lblPitch;
        private NumericEditor numProjection;
        private Label lblProjection;
        private NumericEditor numPitch;
        private RoofSectionTypeComboBox cboSectionType;
        private Label lblSectionType;
        private ComboBox cboCurrentCrease;
        private Label lblCurrentCrease;
        private UltraButton btnCopyRoof;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Section types offered in cboSectionType; null selects the default list of
        /// RoofSectionTypeComboBox.
        /// </summary>
        private Torvolio.CaltaRa.Elements.Roof.RoofSectionType[] rst;

        /// <summary>
        /// Passes -1 as the section index, so the title is formatted with 0.
        /// </summary>
        public RoofSectionPage() : this(-1)
        {			
        }

        public RoofSectionPage(int sectionIndex, bool preInitialize) :
            this(sectionIndex, null, preInitialize)
        {
        }

        public RoofSectionPage(int sectionIndex) : this(sectionIndex, null)
        {
        }

        public RoofSectionPage(int sectionIndex, Torvolio.CaltaRa.Elements.Roof.RoofSectionType[] RsT):this(sectionIndex, RsT, false)
        {
            
        }

        /// <summary>
        /// Every other constructor chains to this one.
        /// </summary>
        public RoofSectionPage(int sectionIndex, Torvolio.CaltaRa.Elements.Roof.RoofSectionType[] RsT, bool preInitialize)
		{

            rst = RsT;
            sIdx=sectionIndex;
            creaseIndex = 0;

			this.Text = string.Format( ResourceHelper.GetString("strRoofSectionTitle"),sectionIndex+1);

            // InitializeRoofSectionPage is postponed to PostInitialize; until then the page only
            // records the designer size from its resources and the formatted title in the
            // inherited pre-init fields.
            if (preInitialize)
            {
                this.preInitialized = true;
                System.Resources.ResourceManager R = new System.Resources.ResourceManager(typeof(RoofSectionPage));
                this.preInitSize = (System.Drawing.Size) R.GetObject("$this.Size");
                this.preInitText = this.Text;
            }
            else
            {
                InitializeRoofSectionPage();
            }
		}

        /// <summary>
        /// Builds the page's controls and lists the section types the page accepts (rst; all types when none are
        /// given) in its section type box.
        /// </summary>
        private void InitializeRoofSectionPage()
        {
            // the section's title, which the resources' "Roof section" would replace
            string title = Text;
            InitializeComponent();
            Text = title;
            if (rst != null)
                cboSectionType.InitializeContent(rst);
            else
                cboSectionType.InitializeContent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofSectionPage));
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblCurrentCrease = new System.Windows.Forms.Label();
            this.cboCurrentCrease = new System.Windows.Forms.ComboBox();
            this.lblProjection = new System.Windows.Forms.Label();
            this.numProjection = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numPitch = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblPitch = new System.Windows.Forms.Label();
            this.lblSectionType = new System.Windows.Forms.Label();
            this.btnCopyRoof = new Infragistics.Win.Misc.UltraButton();
            this.cboSectionType = new Torvolio.PlugIns.RoofConstruction.RoofSectionTypeComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numProjection)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numPitch)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.lblCurrentCrease);
            this.grpCommon.Controls.Add(this.cboCurrentCrease);
            this.grpCommon.Controls.Add(this.lblProjection);
            this.grpCommon.Controls.Add(this.numProjection);
            this.grpCommon.Controls.Add(this.numHeight);
            this.grpCommon.Controls.Add(this.numPitch);
            this.grpCommon.Controls.Add(this.lblHeight);
            this.grpCommon.Controls.Add(this.lblPitch);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // lblCurrentCrease
            // 
            resources.ApplyResources(this.lblCurrentCrease, "lblCurrentCrease");
            this.lblCurrentCrease.Name = "lblCurrentCrease";
            // 
            // cboCurrentCrease
            // 
            this.cboCurrentCrease.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboCurrentCrease, "cboCurrentCrease");
            this.cboCurrentCrease.Name = "cboCurrentCrease";
            this.cboCurrentCrease.SelectedIndexChanged += new System.EventHandler(this.RoofSectionPage_SelectedCrease);
            // 
            // lblProjection
            // 
            resources.ApplyResources(this.lblProjection, "lblProjection");
            this.lblProjection.Name = "lblProjection";
            // 
            // numProjection
            // 
            this.numProjection.BackColor = System.Drawing.Color.Transparent;
            this.numProjection.DecimalPlaces = -4;
            resources.ApplyResources(this.numProjection, "numProjection");
            this.numProjection.MaxValue = 1000;
            this.numProjection.MinValue = -1000;
            this.numProjection.Name = "numProjection";
            this.numProjection.Value = 1;
            this.numProjection.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numProjection.ValueChanged += new System.EventHandler(this.numProjection_ValueChanged);
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.DecimalPlaces = -4;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 1000;
            this.numHeight.MinValue = -1000;
            this.numHeight.Name = "numHeight";
            this.numHeight.Value = 1;
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeight.ValueChanged += new System.EventHandler(this.numHeight_ValueChanged);
            // 
            // numPitch
            // 
            this.numPitch.BackColor = System.Drawing.Color.Transparent;
            this.numPitch.DecimalPlaces = -4;
            resources.ApplyResources(this.numPitch, "numPitch");
            this.numPitch.MaxValue = 1000;
            this.numPitch.MinValue = -1000;
            this.numPitch.Name = "numPitch";
            this.numPitch.RoundValue = false;
            this.numPitch.Value = 1;
            this.numPitch.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Pitch;
            this.numPitch.ValueChanged += new System.EventHandler(this.OnDialogPageChanged);
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblPitch
            // 
            resources.ApplyResources(this.lblPitch, "lblPitch");
            this.lblPitch.Name = "lblPitch";
            // 
            // lblSectionType
            // 
            resources.ApplyResources(this.lblSectionType, "lblSectionType");
            this.lblSectionType.Name = "lblSectionType";
            // 
            // btnCopyRoof
            // 
            this.btnCopyRoof.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            resources.ApplyResources(this.btnCopyRoof, "btnCopyRoof");
            this.btnCopyRoof.Name = "btnCopyRoof";
            this.btnCopyRoof.Click += new System.EventHandler(this.btnCopyRoof_Click);
            // 
            // cboSectionType
            // 
            this.cboSectionType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cboSectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboSectionType, "cboSectionType");
            this.cboSectionType.Name = "cboSectionType";
            this.cboSectionType.SelectedIndexChanged += new System.EventHandler(this.cboSectionType_SelectedIndexChanged);
            // 
            // RoofSectionPage
            // 
            this.Controls.Add(this.btnCopyRoof);
            this.Controls.Add(this.lblSectionType);
            this.Controls.Add(this.cboSectionType);
            this.Controls.Add(this.grpCommon);
            this.Name = "RoofSectionPage";
            resources.ApplyResources(this, "$this");
            this.Layout += new System.Windows.Forms.LayoutEventHandler(this.RoofSectionPage_Layout);
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numProjection)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numPitch)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region UpdateDialogData and all events

        /// <summary>
        /// With updateDialogData false, the selected crease is loaded into the editors (result
        /// Loaded); with true, the editor values are saved into it and the section is recalculated
        /// (Saved). A nested call returns None, and Data that is not RoofStyleBaseProperties gives
        /// Returned without touching anything.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (this.updatingDialogData)
                return UpdateDialogDataResult.None;

            // Set before any control is changed, so the SelectedIndexChanged and ValueChanged
            // events raised by the assignments below are skipped by the handlers that check it.
            this.updatingDialogData = true;
            RoofStyleBaseProperties dat = this.Data as RoofStyleBaseProperties;
            if ( dat == null )
            {
                this.updatingDialogData = false;
                return UpdateDialogDataResult.Returned;
            }

            //Enable Panel
            this.numPitch.Enabled = true;
            this.numHeight.Enabled = true;
            // MonoPitchReverse sections lock pitch and height; every other type gets them
            // re-enabled by the two lines above.
            if(dat.RoofSections[sIdx].Type == RoofSectionType.MonoPitchReverse)
            {
                this.numPitch.Enabled = false;
                this.numHeight.Enabled = false;
            }

            this.btnCopyRoof.Enabled = true;
            // Dormer data never offers the roof copy.
            if(this.Data is DormerBaseProperties)
            {
                this.btnCopyRoof.Enabled = false;
            }

            UpdateDialogDataResult result;
            RoofSection rs = dat.RoofSections[sIdx];
            if ( ! updateDialogData )
            {
                // FindIndex returns 0 for a type missing from the list, so a type outside rst
                // shows the first entry.
                this.cboSectionType.SelectedIndex = cboSectionType.FindIndex(rs.Type);
                // The crease list is only built when its item count differs from the crease count.
                // Rebuilding resets the selection to 0, so creaseIndex goes back to 0 as well.
                if ( cboCurrentCrease.Items.Count != rs.RoofCreases.Count )
                {
                    CreateCreaseList(rs.RoofCreases.Count);
                    this.creaseIndex = 0;
                }
                // This assumes creaseIndex is still within rs.RoofCreases. It is reset through
                // the combo box selection or when the list is rebuilt.
                this.cboCurrentCrease.SelectedIndex = this.creaseIndex;
                // All three editors are filled from the same crease, the one at creaseIndex.
                this.numPitch.Value = rs.RoofCreases[this.creaseIndex].Pitch;
                this.numHeight.Value = rs.RoofCreases[this.creaseIndex].Height;
                this.numProjection.Value = rs.RoofCreases[this.creaseIndex].Projection;

                result = UpdateDialogDataResult.Loaded;
            }
            else
            {
                // Only the selected crease receives the editor values; the other creases keep what
                // they had before the section is recalculated below.
                rs.RoofCreases[this.creaseIndex].Pitch = this.numPitch.Value;
                rs.RoofCreases[this.creaseIndex].Height = this.numHeight.Value;
                rs.RoofCreases[this.creaseIndex].Projection = this.numProjection.Value;

                // After every save these three section calls run in this order.
                rs.InitCreasesOfSection();
                rs.SetParents();
                rs.CalcCreases();
                result = UpdateDialogDataResult.Saved;
            }
            this.updatingDialogData = false;
            return result;
        }

        private void cboSectionType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                // Ignores the selection made by UpdateDialogData while loading, so loading never
                // changes the type.
                if (this.updatingDialogData)
                    return;

                RoofStyleBaseProperties dat = this.Data as RoofStyleBaseProperties;
                if (dat == null)
                    return;

                // The entry chosen carries its section type (the list is not in enum order).
                RoofSectionType chosen = (RoofSectionType)((ImageComboBoxItem)cboSectionType.SelectedItem).Tag;
                // Choosing the current type again does nothing, so the heights are not shifted
                // twice.
                if(chosen == dat.RoofSections[sIdx].Type)
                    return;

                RoofSection rs = dat.RoofSections[this.sIdx];
                double oldRidgeHeight = rs.RoofCreases[0].Height;
                rs.Type = chosen;
                // Setting Type may change crease 0's height; e.g. 3.0 before and 3.5 after gives
                // heightDiff 0.5, which is added to the InferiorPurlin support height below.
                double heightDiff = rs.RoofCreases[0].Height - oldRidgeHeight; 

                //adjust height of all supports and top z height
                rs.InferiorPurlin.SuppHeight += heightDiff;

                // Rebuilding resets the crease selection to Bottom, because the section may now
                // have a different number of creases.
                CreateCreaseList(rs.RoofCreases.Count);
                this.OnDialogPageChanged(this, null); //This page is now modified
            }
            catch (Exception ex)
            {
                // The page is still marked changed, since the type may have been set before the
                // failure.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                this.OnDialogPageChanged(this, null);
            }
        }

        /// <summary>
        /// Keeps creaseIndex equal to the chosen crease and reloads the editors from it; ignored
        /// during UpdateDialogData, which sets the selection itself.
        /// </summary>
        private void RoofSectionPage_SelectedCrease(object sender, System.EventArgs e)
        {
            if (this.updatingDialogData)
                return;
            this.creaseIndex = this.cboCurrentCrease.SelectedIndex;
            this.UpdateDialogData(false);
        }

        /// <summary>
        /// On each layout pass, marks this section in the 3D preview: it sets the preview material
        /// for sIdx, makes the section transparent in the roof's visualization and redraws. Nothing
        /// happens unless Preview3D exists and its Tag is a BaseRoof.
        /// </summary>
        private void RoofSectionPage_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
        {
            try
            {
                RoofStyleBaseProperties dat = this.Data as RoofStyleBaseProperties;
                if ((dat == null) ||
                    (dat.Preview3D == null))
                    return;

                BaseRoof roof = dat.Preview3D.Tag as BaseRoof;
                if (roof != null)
                {
                    roof.PreviewSetCurrentMaterial(sIdx);
                    RoofSection rs = dat.RoofSections[this.sIdx];

                    ISceneNode visu = roof.GetVisualizationObject();
                    ((RoofStyleProperties)dat).SetRoofSectionTransparent(visu, rs);

                    dat.Preview3D.Redraw();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Applies the current data to the buffered roof shape and opens RoofsideCopyDlg for this
        /// section. On OK, the buffer is replaced with the dialog's result and the existing dialog
        /// pages are reattached to the new sections.
        /// </summary>
        private void btnCopyRoof_Click(object sender, System.EventArgs e)
        {
            try
            {
                RoofShapeProperties dat = this.Data as RoofShapeProperties;
                if (dat == null)
                    return;

                BaseRoofShape newRoof = dat.TheRoofBuffer;
                newRoof.ApplyDataToRoofShape(dat);

                // Pages are stored in RoofSections order before the replacement, so the same page
                // objects stay bound to the sections afterwards.
                List<CyDialogPage> listOldDialogPages = new List<CyDialogPage>();
                foreach (RoofSection rs in dat.RoofSections)
                    listOldDialogPages.Add(rs.DialogPage);
                
                using (RoofsideCopyDlg frm = new RoofsideCopyDlg(this.sIdx, newRoof))
                if (DialogResult.OK == frm.ShowDialog())
                {
                    newRoof.ReplaceRoof(frm.TheChangedRoof, false);
                    
                    int count = 0;
                    BaseObjectCollList l = newRoof.FindChildren(typeof (BaseRoofSection), false);
                    // Pairing is by position: the n-th section found gets the n-th stored page. If
                    // more sections are found than pages were stored, the list indexer throws and
                    // the catch below logs it.
                    foreach (BaseRoofSection r in l)
                    {
                        // Points the section data at the new section object's Guid.
                        r.SectionProperties.Data.BaseObjectReference = r.ObjectGuid;
                        ((RoofSection)r.SectionProperties.Data).DialogPage = listOldDialogPages[count];
                        count++;
                    }

                    // After a copy the buffer is cleared, a dialog update is started, the preview
                    // object is dropped and the page is marked changed.
                    dat.ClearBuffer();
                    dat.StartFireUpdateDialog();
                    dat.PreviewObject = null;

                    this.OnDialogPageChanged(this, null);
                }
            }
            catch (Exception ex)
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }

        /// <summary>
        /// A new height shifts the InferiorPurlin support height and the crease's eaves height by
        /// the same delta before the height is stored. For example, 4.0 changed to 4.5 gives delta
        /// 0.5, so both rise by 0.5 and Height becomes 4.5.
        /// </summary>
        private void numHeight_ValueChanged(object sender, System.EventArgs e)
        {
            RoofStyleBaseProperties dat = this.Data as RoofStyleBaseProperties;
            if (dat == null)
                return;

            try
            {
                // Ridge Height has changed, so InferiorPurlin and eave height has also changed!

                RoofSection rs = dat.RoofSections[this.sIdx];
                double delta = this.numHeight.Value - rs.RoofCreases[this.creaseIndex].Height;
                rs.InferiorPurlin.SuppHeight += delta;
                rs.RoofCreases[this.creaseIndex].EavesHeight += delta;
                rs.RoofCreases[this.creaseIndex].Height = this.numHeight.Value;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }

            // The page is marked changed even when the update above threw.
            this.OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Each time the page is shown, the editors are reloaded from the data unless a load is
        /// already running.
        /// </summary>
        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivated(sender, psea);
            if ( !this.updatingDialogData )
                this.UpdateDialogData(false);
        }

        /// <summary>
        /// A projection change outside a load is announced through AECEvents as ChangingProjection.
        /// If a listener returns "CANCEL", the editors are reloaded from the data, restoring the
        /// stored projection, and the page is not marked changed. During loads the notification is
        /// skipped but OnDialogPageChanged is still called.
        /// </summary>
        private void numProjection_ValueChanged(object sender, System.EventArgs e)
        {
            try
            {
                if ((!updatingDialogData) && (Data is RoofStyleBaseProperties))
                {
                    RoofStyleBaseProperties rsp = Data as RoofStyleBaseProperties;
                    double oldProjection = rsp.RoofSections[sIdx].RoofCreases[creaseIndex].Projection;
                    // Differences up to 0.0001 raise no notification, e.g. 1.00005 against a
                    // stored 1.0.
                    if (Math.Abs(numProjection.Value - oldProjection) > 0.0001)
                    {
                        AECEventArgs a1 = new AECEventArgs(Data, eAECEventArgsDescription.ChangingProjection);
                        AECEvents.FireOnInsertBaseObject("RoofSectionPage.ProjectionChanged", a1);
                        if ((a1.returnedData is string) && ((string) a1.returnedData == "CANCEL"))
                        {
                            UpdateDialogData(false);
                            return;
                        }
                    }
                }

                OnDialogPageChanged(sender, e);
            }
            catch
            {
            }
        }
        #endregion

        #region private methods
        /// <summary>
        /// Fills the crease list: 2 creases give Bottom and Top, and 3 give Bottom, Center and Top.
        /// Any other count leaves only a disabled Bottom entry. For counts above 3 the item count
        /// then never matches, so UpdateDialogData rebuilds the list on every load.
        /// </summary>
        private void CreateCreaseList(int count)
        {
            this.cboCurrentCrease.Items.Clear();
            this.cboCurrentCrease.Items.Add( ResourceHelper.GetString( "strBottom" ) );

            switch( count )
            {
                case 3:
                    this.lblCurrentCrease.Enabled = true;
                    this.cboCurrentCrease.Enabled = true;
                    this.cboCurrentCrease.Items.Add( ResourceHelper.GetString( "strCenter" ) );
                    this.cboCurrentCrease.Items.Add( ResourceHelper.GetString( "strTop" ) );
                    break;

                case 2:
                    this.lblCurrentCrease.Enabled = true;
                    this.cboCurrentCrease.Enabled = true;
                    this.cboCurrentCrease.Items.Add( ResourceHelper.GetString( "strTop" ) );
                    break;

                // Bottom only! (also default value)
                case 1:
                default:
                    this.lblCurrentCrease.Enabled = false;
                    this.cboCurrentCrease.Enabled = false;
                    break;
            }
            // Always ends with Bottom selected, matching the creaseIndex reset in
            // UpdateDialogData.
            this.cboCurrentCrease.SelectedIndex = 0;
        }
        #endregion

        
        #region Overrides
        /// <summary>
        /// Builds the controls once the base post-initialization has run; this is the pair of the
        /// preInitialize constructor path.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize(); 
            this.InitializeRoofSectionPage();
        }
        #endregion
    }
}
