/*
 * Edits the hall purlin settings of one roof crease in a modal dialog that works on a clone of the
 * chosen roof section. The constructor clones the section, or the default section when roofSide is
 * negative. Load builds the profile preview and the spacing sketch, and UpdateDialogData moves
 * values between the crease's HallPurlins and the editors in either direction. Each change handler
 * writes the editors into the clone and redraws, while mIsUpdating keeps editor updates made from
 * code from feeding back. CallHallPurlinDialog shows the form and, on OK, copies the purlin values
 * from the clone into the live section.
 */
namespace Torvolio.PlugIns.RoofConsEx.RoofProfile
{
    using FenviVan.MelvaTix;
    using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
    using FenviVan.MelvaTix.Elements.Roof;
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    using FenviVan.MelvaTix.IxreTia;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinEditors;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;
    using Torvolio.PrilaZo;
    using Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview;
    using Torvolio.CaltaRa.Elements.Roof;
    using Torvolio.CyGUI.Sketches;

    public partial class HallPurlinsForm : CyBaseDialog
    {
        /// <summary>
        /// Set while editor values are being assigned from code. Every change handler and
        /// UpdateDialogData return early while it is true, so loading the editors does not write
        /// partial values back into the crease.
        /// </summary>
        private bool mIsUpdating;
        private int mRoofSide = -1;
        private int mCreaseIndex;
        /// <summary>
        /// Working clone of the section; edits land here and reach the roof only through
        /// CallHallPurlinDialog.
        /// </summary>
        private Section mTheSection;
        private Section mTheOppoSection;
        private Crease mTheCrease;
        /// <summary>
        /// Assigned only when a real roof side is edited, so it stays null for the default section.
        /// </summary>
        private BaseRoofShape mRoofShape;
        private bool mUseDefault;

        public HallPurlinsForm(RoofShapeProperties roofProps, int roofSide, int creaseIndex = 0)
        {
            // Any exception while reading the roof properties is swallowed, so InitializeComponent
            // still runs and the form can open with mTheSection or mTheCrease left null.
            try
            {
                mCreaseIndex = creaseIndex;
                mRoofSide = roofSide;
                // A negative roofSide selects the default section; mRoofSide is then reset to 0
                // and mUseDefault marks the case.
                if (mRoofSide >= 0)
                {
                    this.mRoofShape = roofProps.TheRoofBuffer;
                    Section section = roofProps.RoofSections[mRoofSide] as Section;
                    // Cloning leaves the live section untouched if the dialog is cancelled.
                    mTheSection = section.Clone() as Section;
                    #region 2023-02-01
                    if (section.OppoSection != null)
                    {
                        mTheOppoSection = section.OppoSection.Clone() as Section;
                    }
                    #endregion
                }
                else
                {
                    mTheSection = roofProps.DefaultSection.Clone() as Section;
                    mRoofSide = 0;
                    mUseDefault = true;
                }
                GetTheCrease();
            }
            catch
            { 
            }
            InitializeComponent();
            // The spacing picture is loaded from resources embedded beside ResourceHelper and
            // becomes the sketch background for the e1, e and e2 editors.
            Bitmap bmp = new Bitmap(typeof(Torvolio.PlugIns.RoofConsEx.ResourceHelper), "Images.HallPurlin.PurlinDist326x132.png");
            sketchStatic1.Image = bmp;
        }

        /// <summary>
        /// Resolves mCreaseIndex in the working section. Returns false when there is no section or
        /// when the lookup throws, for example for an index past the last crease.
        /// </summary>
        private bool GetTheCrease()
        {
            try
            {
                if (mTheSection == null)
                {
                    return false;
                }
                mTheCrease = mTheSection.RoofCreases[mCreaseIndex] as Crease;
                return true;
            }
            catch
            {
                return false;
            }
        }

        private void HallPurlinsForm_Load(object sender, EventArgs e)
        {
            try
            {
                GetTheCrease();                
                Section sec = mTheSection;
                Section oppoSec = sec.OppoSection;
                ProfileDrawManager drawManager = new ProfileDrawManager(sec, oppoSec, mRoofShape);
                drawManager.WithMeasureEavesHeight = true;
                drawManager.WithGroundMeasureLine = true;
                drawManager.WithProfileMeasureLine = true;
                // SetStandards follows mUseDefault, and the hip width is taken from the surface
                // only when a real roof side is edited.
                drawManager.SetStandards = mUseDefault;
                drawManager.GetHipProfileWidthFromSurface = !drawManager.SetStandards;
                profilePreviewCrtl1.SetDrawManager(drawManager);
                profilePreviewCrtl1.CreateDrawing(true);
                // Each editor is placed six units up and left of its nominal sketch point, for
                // example e1 at (37-6, 15-6) = (31, 9). The single numEcirca editor is added at
                // three points, all labelled e.
                double fdelt = 6;
                sketchStatic1.AddControl(numE1, new Vector2(37 - fdelt, 15 - fdelt), "e1");
                sketchStatic1.AddControl(numEcirca, new Vector2(95 - fdelt, 15 - fdelt), "e");
                sketchStatic1.AddControl(numEcirca, new Vector2(170 - fdelt, 15 - fdelt), "e");
                sketchStatic1.AddControl(numEcirca, new Vector2(245 - fdelt, 15 - fdelt), "e");
                sketchStatic1.AddControl(numE2, new Vector2(297 - fdelt, 15 - fdelt), "e2");
                // The combo is filled before UpdateDialogData, so the stored TypVarValue can
                // select an existing item.
                FillConstructionTypeCombo();
                // numE only displays the crease's PurlinDistance and cannot be edited.
                numE.Enabled = false;
                UpdateDialogData(false);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Exposes the working clone; CallHallPurlinDialog reads it after OK.
        /// </summary>
        public FenviVan.MelvaTix.IxreTia.Section ChangedProfil
        {
            get { return mTheSection; }
            set { mTheSection = value; }
        }

        /// <summary>
        /// With false, the crease's HallPurlins are copied into the editors. With true, every
        /// editor is copied back, so each handler stores all fields, not only the one that changed.
        /// </summary>
        public void UpdateDialogData(bool updateDialogData)
        {
            try
            {
                if (mIsUpdating)
                {
                    return;
                }
                mIsUpdating = true;
                // Nothing is loaded or stored when the crease cannot be found; the finally block
                // still clears the flag.
                if (!GetTheCrease())
                {
                    return;
                }
                if (!updateDialogData)
                {
                    ckWithHallPurlins.Checked = mTheCrease.HallPurlins.CreateHallPurlin;
                    // The index maps onto the combo order built in FillConstructionTypeCombo: 0
                    // double, 1 single, 2 between.
                    comboConsType.SelectedIndex = mTheCrease.HallPurlins.TypVarValue;
                    numRoofDistance.Value = mTheCrease.HallPurlins.RoofDistance;
                    edtWidth.Value = mTheCrease.HallPurlins.PurlinWidth;
                    edtHeight.Value = mTheCrease.HallPurlins.PurlinHeight;
                    numE1.Value = mTheCrease.HallPurlins.FirstPurlinDistance;
                    numE2.Value = mTheCrease.HallPurlins.RidgePurlinDistance;
                    numEcirca.Value = mTheCrease.HallPurlins.CircaPurlinDistance;
                    numE.Value = mTheCrease.HallPurlins.PurlinDistance;
                    numNparts.Value = mTheCrease.HallPurlins.CntDivders;
                    numCoupelingOverlapping.Value = mTheCrease.HallPurlins.CouplingOverlapping;
                    numCoupelingJoinDistance.Value = mTheCrease.HallPurlins.CouplingJoinDistance;
                }
                else
                {
                    mTheCrease.HallPurlins.CreateHallPurlin = ckWithHallPurlins.Checked;
                    mTheCrease.HallPurlins.TypVarValue = comboConsType.SelectedIndex;
                    mTheCrease.HallPurlins.RoofDistance = numRoofDistance.Value;
                    mTheCrease.HallPurlins.PurlinWidth = edtWidth.Value;
                    mTheCrease.HallPurlins.PurlinHeight = edtHeight.Value;
                    mTheCrease.HallPurlins.FirstPurlinDistance = numE1.Value;
                    mTheCrease.HallPurlins.RidgePurlinDistance = numE2.Value;
                    mTheCrease.HallPurlins.CircaPurlinDistance = numEcirca.Value;
                    mTheCrease.HallPurlins.PurlinDistance = numE.Value;
                    // The cast truncates, so an editor value of 3.7 stores 3 dividers.
                    mTheCrease.HallPurlins.CntDivders = (int)numNparts.Value;
                    mTheCrease.HallPurlins.CouplingOverlapping = numCoupelingOverlapping.Value;
                    mTheCrease.HallPurlins.CouplingJoinDistance = numCoupelingJoinDistance.Value;
                }
                mIsUpdating = false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
            finally
            {
                mIsUpdating = false;
            }
        }

        /// <summary>
        /// Rebuilds the three construction type items, whose positions define the TypVarValue
        /// codes. Each item gets a bitmap scaled to the combo's item height.
        /// </summary>
        private void FillConstructionTypeCombo()
        {
            // The flag is cleared afterwards only if it was clear on entry, so a call made during
            // an update does not end that update early.
            bool prevUpdating = mIsUpdating;
            try
            {
                mIsUpdating = true;
                comboConsType.Items.Clear();
                int imgHeight = comboConsType.ItemHeight;
                ImageComboBoxItem item1 = new ImageComboBoxItem(ResourceHelper.GetString("strHallPurlinTypeDouble"),
                    ResourceHelper.LoadBitmap("HallPurlin.vari_double32.png", imgHeight), (object)"tag");
                ImageComboBoxItem item2 = new ImageComboBoxItem(ResourceHelper.GetString("strHallPurlinTypeSingle"),
                    ResourceHelper.LoadBitmap("HallPurlin.vari_single32.png", imgHeight), (object)"tag");
                ImageComboBoxItem item3 = new ImageComboBoxItem(ResourceHelper.GetString("strHallPurlinTypeBetween"),
                    ResourceHelper.LoadBitmap("HallPurlin.vari_between32.png", imgHeight), (object)"tag");

                comboConsType.Items.Add(item1);
                comboConsType.Items.Add(item2);
                comboConsType.Items.Add(item3);

                comboConsType.SelectedIndex = 0;
            }
            finally
            {
                if (!prevUpdating)
                {
                    mIsUpdating = false;
                }
            }
        }

        private void HallPurlinsForm_ResizeEnd(object sender, EventArgs e)
        {

        }

        private void HallPurlinsForm_ClientSizeChanged(object sender, EventArgs e)
        {

        }

        private void HallPurlinsForm_Paint(object sender, PaintEventArgs e)
        {

        }

        /// <summary>
        /// A 0.0001 tolerance means a value that differs only slightly skips the write and the
        /// redraw; for example, 1200.00005 against 1200 does nothing. After storing and redrawing,
        /// the crease is read back into all editors.
        /// </summary>
        private void numE1_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating && sender is NumericEditor)
            {
                if (Math.Abs(numE1.Value - mTheCrease.HallPurlins.FirstPurlinDistance) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                    UpdateDialogData(false);
                }
            }
        }

        /// <summary>
        /// Same write, redraw and read-back sequence as numE1, comparing numE2 with
        /// RidgePurlinDistance.
        /// </summary>
        private void numE2_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating && sender is NumericEditor)
            {
                if (Math.Abs(numE2.Value - mTheCrease.HallPurlins.RidgePurlinDistance) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                    UpdateDialogData(false);
                }
            }
        }

        /// <summary>
        /// Same sequence for numEcirca; the read-back also refreshes numE from PurlinDistance.
        /// </summary>
        private void numEcirca_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating && sender is NumericEditor)
            {
                if (Math.Abs(numEcirca.Value - mTheCrease.HallPurlins.CircaPurlinDistance) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                    UpdateDialogData(false);
                }
            }
        }
        

        /// <summary>
        /// Adding 0.001 before the cast keeps a value like 2.9996 from truncating to 2; it becomes
        /// 3. SetDividerCount decides whether the count is accepted, and only then are the editors
        /// reloaded and the preview redrawn. A refused count is not reloaded, so the editor still
        /// shows it.
        /// </summary>
        private void numNparts_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if ((int)(numNparts.Value + 0.001) != mTheCrease.HallPurlins.CntDivders)
                {
                    if (mTheCrease.HallPurlins.SetDividerCount((int)(numNparts.Value + 0.001)))
                    {
                        UpdateDialogData(false);
                        profilePreviewCrtl1.CreateDrawing(false);
                    }
                }
            }
        }

        /// <summary>
        /// All editors are stored only when the selected index differs from the stored type, then
        /// the preview is redrawn; there is no read-back afterwards.
        /// </summary>
        private void comboConsType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if (comboConsType.SelectedIndex != (int)mTheCrease.HallPurlins.TypVarValue)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                }
            }
        }

        private void ckWithHallPurlins_CheckedChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if (ckWithHallPurlins.Checked != mTheCrease.HallPurlins.CreateHallPurlin)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                }
            }
        }

        /// <summary>
        /// Uses the same 0.0001 tolerance as the spacing editors but, like the width and height
        /// handlers, does not reload the editors afterwards.
        /// </summary>
        private void numRoofDistance_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if (Math.Abs(numRoofDistance.Value - mTheCrease.HallPurlins.RoofDistance) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                }
            }
        }

        private void edtWidth_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if (Math.Abs(edtWidth.Value - mTheCrease.HallPurlins.PurlinWidth) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                }
            }
        }

        private void edtHeight_ValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                if (Math.Abs(edtHeight.Value - mTheCrease.HallPurlins.PurlinHeight) > 0.0001)
                {
                    UpdateDialogData(true);
                    profilePreviewCrtl1.CreateDrawing(false);
                }
            }
        }

        /// <summary>
        /// Handles both ValueChanging and ValueChanged of the two coupling editors. It stores on
        /// every step with no tolerance check and no redraw.
        /// </summary>
        private void OnCouValueChanged(object sender, EventArgs e)
        {
            if (!mIsUpdating)
            {
                UpdateDialogData(true);
            }
        }

        private void ultraTabPageControl5_Paint(object sender, PaintEventArgs e)
        {

        }

        /// <summary>
        /// Opens the dialog modally and returns true only on OK. Creases of the edited clone are
        /// matched to the target section's creases by index, and only their HallPurlins values are
        /// copied, so every crease of the section is written, not just the one shown. Any exception
        /// returns false.
        /// </summary>
        public static bool CallHallPurlinDialog(RoofShapeProperties roofProps, int roofSide, int creaseIndex = 0)
        {
            try
            {
                using (HallPurlinsForm dlg = new HallPurlinsForm(roofProps, roofSide, creaseIndex))
                {
                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        Section sec = dlg.ChangedProfil;
                        Section sec2Change = null;
                        // A negative roofSide writes into the default section, matching the choice
                        // made in the constructor.
                        if (roofSide < 0)
                        {
                            sec2Change = roofProps.DefaultSection;
                        }
                        else
                        {
                            sec2Change = roofProps.RoofSections[roofSide] as Section;
                        }
                        for (int i = 0; i < sec.RoofCreases.Count; i++)
                        {
                            Crease crease = sec.RoofCreases[i] as Crease;
                            Crease toChangeCreasee = sec2Change.RoofCreases[i] as Crease;
                            toChangeCreasee.HallPurlins.CopyValues(crease.HallPurlins);
                        }
                        return true;
                    }
                    return false;
                }
            }
            catch
            {
                return false;
            }
        }
    }
}
