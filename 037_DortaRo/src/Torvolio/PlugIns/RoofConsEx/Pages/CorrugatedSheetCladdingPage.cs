/*
 * Keeps the default crease's corrugated-sheet cladding settings in step with the page's controls.
 * Each page activation loads the data into the controls through UpdateDialogData(false). A call
 * with true writes the controls back, sets the roof cladding type, switches off trapezoidal and
 * standing-seam cladding when this kind is enabled, and copies the default settings to the creases
 * of every roof section. The updatingDialogData flag, also raised by OnInitDialogPage, turns any
 * overlapping UpdateDialogData call into an immediate Error.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.RoofConsEx.Pages
{
    public partial class CorrugatedSheetCladdingPage : CyUserDialogPage
    {
        public CorrugatedSheetCladdingPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Passes straight through to the base property; sealed so no subclass can change it.
        /// </summary>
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
        /// Every activation reloads the controls from the current data, discarding control values
        /// that were not saved.
        /// </summary>
        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivated(sender, psea);
            this.UpdateDialogData(false);
        }

        /// <summary>
        /// Fills the material and texture selectors from slot 14 of the roof's lists, with the
        /// guard flag raised so overlapping UpdateDialogData calls return Error; exceptions are
        /// swallowed and the base handler still runs afterwards.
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
                        selMatCladding.InitializeSelection(roofProperties.Materials, 14);
                        selTexCladding.TextureTransform = roofProperties.TextureTransformList[14];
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
        /// With false, copies data into the controls and returns Load; with true, copies the
        /// controls into the data and returns Update. Missing crease or cladding data, an active
        /// guard, or any exception yields Error.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            try
            {
                // If Data is another type this is null, the next line throws, and the catch
                // returns Error.
                FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties roofShapeProperties = Data as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
                FenviVan.MelvaTix.IxreTia.Crease defaultCrease = roofShapeProperties.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
                if (defaultCrease == null)
                {
                    return UpdateDialogDataResult.Error;
                }
                FenviVan.MelvaTix.IxreTia.CorrugatedSheetCladdingData corrugatedSheetCladding = defaultCrease.CorrugatedSheetCladding;
                if (corrugatedSheetCladding == null)
                {
                    return UpdateDialogDataResult.Error;
                }
                if (updatingDialogData)
                {
                    return UpdateDialogDataResult.Error;
                }
                // Raised before the controls are assigned, so any UpdateDialogData call triggered
                // while they change returns Error instead of writing partly loaded values back.
                updatingDialogData = true;
                UpdateDialogDataResult result;
                if (!updateDialogData)
                {
                    this.cbWithCorrugatedSheetCladding.Checked = corrugatedSheetCladding.Create;
                    this.txtLettering.Text = corrugatedSheetCladding.Name;
                    this.numCntLedges.Value = (double)corrugatedSheetCladding.CntSegments;
                    // Derived, read-only display of the total width: for example, 10 segments with
                    // a ledge width of 0.2 shows 2.0.
                    this.numWidth.Value = (double)corrugatedSheetCladding.CntSegments * corrugatedSheetCladding.LedgeWidth;
                    this.numHightLedges.Value = corrugatedSheetCladding.LedgeHeight;
                    this.numWidthTop.Value = corrugatedSheetCladding.LedgeWidth;
                    result = UpdateDialogDataResult.Load;
                }
                else
                {
                    corrugatedSheetCladding.Create = this.cbWithCorrugatedSheetCladding.Checked;
                    corrugatedSheetCladding.Name = this.txtLettering.Text;
                    // The cast truncates, so 3.7 becomes 3; the editor itself limits the count to
                    // the range 1 to 50.
                    corrugatedSheetCladding.CntSegments = (int)this.numCntLedges.Value;
                    corrugatedSheetCladding.LedgeHeight = this.numHightLedges.Value;
                    corrugatedSheetCladding.LedgeWidth = this.numWidthTop.Value;
                    FenviVan.MelvaTix.IxreTia.TrapezProfileData trapezCladding = defaultCrease.TrapezCladding;
                    FenviVan.MelvaTix.IxreTia.StandingSeamData standingSeamCladding = defaultCrease.StandingSeamCladding;
                    // Only one cladding kind stays enabled: turning this one on sets
                    // CORRUGATEDSHEET and clears Create on the other two kinds.
                    if (corrugatedSheetCladding.Create)
                    {
                        roofShapeProperties.CladdingProps.CladdingType = RoofCladdingType.CORRUGATEDSHEET;
                        if (trapezCladding != null)
                        {
                            trapezCladding.Create = false;
                        }
                        if (standingSeamCladding != null)
                        {
                            standingSeamCladding.Create = false;
                        }
                    }
                    else if (trapezCladding == null || !trapezCladding.Create)
                    {
                        if (standingSeamCladding == null || !standingSeamCladding.Create)
                        {
                            // The type drops to NONE only when neither other kind is still
                            // enabled; otherwise the current type is kept.
                            roofShapeProperties.CladdingProps.CladdingType = RoofCladdingType.NONE;
                        }
                    }
                    // Each crease that is a Crease receives a copy of the default settings;
                    // creases of other types are skipped.
                    foreach (RoofSection roofSection in roofShapeProperties.RoofSections)
                    {
                        foreach (RoofCrease roofCrease in roofSection.RoofCreases)
                        {
                            FenviVan.MelvaTix.IxreTia.Crease crease = roofCrease as FenviVan.MelvaTix.IxreTia.Crease;
                            if (crease != null)
                            {
                                crease.CorrugatedSheetCladding.CopyValues(defaultCrease.CorrugatedSheetCladding);
                            }
                        }
                    }
                    result = UpdateDialogDataResult.Update;
                }
                // The group box follows Create after both load and save; the enable checkbox lies
                // outside the box, so it stays usable.
                if (this.boxTrapezoidaleElement.Enabled != corrugatedSheetCladding.Create)
                {
                    this.boxTrapezoidaleElement.Enabled = corrugatedSheetCladding.Create;
                }
                updatingDialogData = false;
                return result;
            }
            catch
            {
                // Any exception reports Error. The guard flag is cleared so later calls run
                // normally.
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }
        }


        /// <summary>
        /// Pins the height and ledge width editors onto the sketch at fixed positions, labelled h
        /// and b.
        /// </summary>
        private void Input_Load(object sender, System.EventArgs e)
        {
            this.sketchStatic1.AddControl(this.numHightLedges, new Torvolio.CyMath.Vector2(52.0, 57.0), "h");
            this.sketchStatic1.AddControl(this.numWidthTop, new Torvolio.CyMath.Vector2(152.0, 12.0), "b");
        }
    }
}
