/*
 * Keeps the default crease's standing-seam cladding settings in step with the page's controls,
 * following the same load, save and propagate path as the corrugated-sheet page.
 * UpdateDialogData(false) fills the controls on each activation. UpdateDialogData(true) writes
 * them back, sets the cladding type, disables the trapezoidal and corrugated kinds when this one
 * is on, and copies the settings to each crease. The shared updatingDialogData flag blocks
 * overlapping calls.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using System;

namespace Torvolio.PlugIns.RoofConsEx.Pages
{
    public partial class StandingSeamCladdingPage : CyUserDialogPage
    {
        public StandingSeamCladdingPage()
        {
            InitializeComponent();
        }

        public sealed override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        /// <summary>
        /// Reloads the controls from the data each time the page is activated.
        /// </summary>
        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivated(sender, psea);
            this.UpdateDialogData(false);
        }

        /// <summary>
        /// Works as on the corrugated-sheet page but uses slot 15 of the material and texture
        /// transform lists; the guard flag blocks UpdateDialogData meanwhile, and exceptions are
        /// ignored.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            try
            {
                RoofStyleBaseProperties roofProperties = Data as RoofStyleBaseProperties;
                if (roofProperties != null)
                {
                    if (roofProperties.Materials.Count > 0)
                    {
                        updatingDialogData = true;
                        selMatCladding.InitializeSelection(roofProperties.Materials, 15);
                        selTexCladding.TextureTransform = roofProperties.TextureTransformList[15];
                        updatingDialogData = false;
                    }
                }
            }
            catch
            {
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Returns Load after filling the controls, Update after saving, and Error for missing
        /// data, an active guard, or an exception.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Records whether this call raised the guard, so the catch releases only its own flag.
            // For example, if Data has the wrong type while another caller holds the flag, the
            // null access below throws before the guard check, and the flag stays set for that
            // caller.
            bool guardSetHere = false;
            try
            {
                FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties roofShapeProperties = Data as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
                FenviVan.MelvaTix.IxreTia.Crease defaultCrease = roofShapeProperties.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
                if (defaultCrease == null)
                {
                    return UpdateDialogDataResult.Error;
                }
                FenviVan.MelvaTix.IxreTia.StandingSeamData standingSeamData = defaultCrease.StandingSeamCladding;
                if (standingSeamData == null)
                {
                    return UpdateDialogDataResult.Error;
                }
                if (updatingDialogData)
                {
                    return UpdateDialogDataResult.Error;
                }
                // Raised before any control or data is touched, so nested calls caused by control
                // changes return Error.
                updatingDialogData = true;
                guardSetHere = true;
                UpdateDialogDataResult result;
                if (!updateDialogData)
                {
                    this.cbWithStandingSeamCladding.Checked = standingSeamData.Create;
                    this.txtLettering.Text = standingSeamData.Name;
                    this.numHightLedges.Value = standingSeamData.LedgeHeight;
                    this.numSegmentWidth.Value = standingSeamData.SegmentWidth;
                    result = UpdateDialogDataResult.Load;
                }
                else
                {
                    // These writes go to the default crease only; the loop below spreads them to
                    // the roof's creases.
                    standingSeamData.Create = this.cbWithStandingSeamCladding.Checked;
                    standingSeamData.Name = this.txtLettering.Text;
                    standingSeamData.LedgeHeight = this.numHightLedges.Value;
                    standingSeamData.SegmentWidth = this.numSegmentWidth.Value;
                    FenviVan.MelvaTix.IxreTia.TrapezProfileData trapezCladding = defaultCrease.TrapezCladding;
                    FenviVan.MelvaTix.IxreTia.CorrugatedSheetCladdingData corrugatedSheetCladding = defaultCrease.CorrugatedSheetCladding;
                    // Enabling this kind clears Create on the other two kinds and sets
                    // STANDINGSEAM, keeping one cladding kind active.
                    if (standingSeamData.Create)
                    {
                        if (trapezCladding != null)
                        {
                            trapezCladding.Create = false;
                        }
                        if (corrugatedSheetCladding != null)
                        {
                            corrugatedSheetCladding.Create = false;
                        }
                        roofShapeProperties.CladdingProps.CladdingType = RoofCladdingType.STANDINGSEAM;
                    }
                    else if (trapezCladding == null || !trapezCladding.Create)
                    {
                        if (corrugatedSheetCladding == null || !corrugatedSheetCladding.Create)
                        {
                            // NONE is chosen only if neither trapezoidal nor corrugated cladding
                            // is still enabled.
                            roofShapeProperties.CladdingProps.CladdingType = RoofCladdingType.NONE;
                        }
                    }
                    foreach (RoofSection roofSection in roofShapeProperties.RoofSections)
                    {
                        foreach (RoofCrease roofCrease in roofSection.RoofCreases)
                        {
                            FenviVan.MelvaTix.IxreTia.Crease crease = roofCrease as FenviVan.MelvaTix.IxreTia.Crease;
                            // Creases without standing-seam data are skipped rather than copied
                            // into.
                            if (crease != null && crease.StandingSeamCladding != null)
                            {
                                crease.StandingSeamCladding.CopyValues(defaultCrease.StandingSeamCladding);
                            }
                        }
                    }
                    result = UpdateDialogDataResult.Update;
                }
                // Assigned on every path that reaches here, so the group box tracks Create after
                // both load and save.
                this.boxStandingSeamElement.Enabled = standingSeamData.Create;
                updatingDialogData = false;
                return result;
            }
            catch
            {
                // On an exception the guard flag is cleared if this call set it.
                if (guardSetHere)
                {
                    updatingDialogData = false;
                }
                return UpdateDialogDataResult.Error;
            }
        }
        /// <summary>
        /// Places the height and segment width editors on the sketch at fixed positions, labelled h
        /// and b.
        /// </summary>
        private void Input_Load(object sender, EventArgs e)
        {
            this.sketchStatic1.AddControl(this.numHightLedges, new Torvolio.CyMath.Vector2(199.0, 44.0), "h");
            this.sketchStatic1.AddControl(this.numSegmentWidth, new Torvolio.CyMath.Vector2(102.0, 12.0), "b");
        }
    }
}
