/*
 * Shows a terrain plateau's height, segment count, slope and combine mode on a dialog page, and
 * moves these values between the page's controls and a TerrainFormPlateauProperties object held in
 * Data. The constructor builds four label-and-editor rows and routes every editor's change event
 * to OnParamChanged, which reports the edit through OnDialogPageChanged. UpdateDialogData moves
 * the values in one direction per call: false copies the properties into the controls, and true
 * copies the controls into the properties.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.Plugins.Terrain
{
    /// <summary>
    /// Edits the height, the number of segments, the slope and the combine mode (how the plateau is
    /// combined with the terrain) of a terrain plateau.
    /// </summary>
    public class TerrainFormPlateauPropertiesPage : CyUserDialogPage
    {
        private Label lblHeight;
        private NumericEditor numHeight;
        private Label lblSegments;
        private NumericEditor numSegments;
        private Label lblSlope;
        private NumericEditor numSlope;
        private Label lblCombineMode;
        private ComboBox cmbCombineMode;

        public TerrainFormPlateauPropertiesPage()
        {
            Text = ResourceHelper.GetString("TerrainFormPlateau");
            // The four rows are 28 pixels apart; the combine-mode row starts at 96 and ends at 96
            // + 20 = 116, and an 8-pixel margin gives the height of 124.
            Size = new Size(264, 124);
            lblHeight = new Label { Text = ResourceHelper.GetString("strHeight"), Location = new Point(8, 12), Size = new Size(120, 20) };
            numHeight = new NumericEditor { ValueType = NumericValueType.Length, Location = new Point(136, 10), Size = new Size(120, 22) };
            numHeight.ValueChanged += OnParamChanged;
            Controls.Add(lblHeight);
            Controls.Add(numHeight);
            lblSegments = new Label { Text = ResourceHelper.GetString("strSegments"), Location = new Point(8, 40), Size = new Size(120, 20) };
            numSegments = new NumericEditor { ValueType = NumericValueType.Common, Location = new Point(136, 38), Size = new Size(120, 22) };
            numSegments.ValueChanged += OnParamChanged;
            Controls.Add(lblSegments);
            Controls.Add(numSegments);
            lblSlope = new Label { Text = ResourceHelper.GetString("strSlope"), Location = new Point(8, 68), Size = new Size(120, 20) };
            // The slope editor is set to the angle value type, while height uses the length type
            // and the segment count the common type.
            numSlope = new NumericEditor { ValueType = NumericValueType.Angle, Location = new Point(136, 66), Size = new Size(120, 22) };
            numSlope.ValueChanged += OnParamChanged;
            Controls.Add(lblSlope);
            Controls.Add(numSlope);
            lblCombineMode = new Label { Text = ResourceHelper.GetString("strCombineMode"), Location = new Point(8, 96), Size = new Size(120, 20) };
            cmbCombineMode = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(136, 94), Size = new Size(120, 22) };
            // The combo holds the enum values themselves, so its selected item can be cast
            // directly back to TerrainOp.
            cmbCombineMode.Items.AddRange(new object[] { BTerrain.TerrainOp.Add, BTerrain.TerrainOp.Replace, BTerrain.TerrainOp.Insert });
            cmbCombineMode.SelectedIndexChanged += OnParamChanged;
            Controls.Add(lblCombineMode);
            Controls.Add(cmbCombineMode);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call that arrives while a transfer is already running returns NoOperation instead
            // of starting over, which keeps change events raised by control writes from
            // re-entering the transfer.
            if (updatingDialogData)
                return UpdateDialogDataResult.NoOperation;

            TerrainFormPlateauProperties props = Data as TerrainFormPlateauProperties;
            // Null, or Data of another type, yields DataTypeInvalid without touching the controls
            // or the flag.
            if (props == null)
                return UpdateDialogDataResult.DataTypeInvalid;

            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (!updateDialogData)
            {
                numHeight.Value = props.Height;
                numSegments.Value = props.Segments;
                numSlope.Value = props.Slope;
                cmbCombineMode.SelectedItem = props.CombineMode;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else
            {
                props.Height = numHeight.Value;
                // The cast truncates, so an editor value of 6.9 becomes 6 segments.
                props.Segments = (int)numSegments.Value;
                props.Slope = numSlope.Value;
                // If no combine mode is selected, the property keeps its previous value.
                if (cmbCombineMode.SelectedItem != null)
                    props.CombineMode = (BTerrain.TerrainOp)cmbCombineMode.SelectedItem;
                result = UpdateDialogDataResult.DataValidated;
            }
            updatingDialogData = false;
            return result;
        }

        private void OnParamChanged(object sender, EventArgs e)
        {
            OnDialogPageChanged(sender, e);
        }
    }
}
