/*
 * Dialog that lists the buildings of the active document's environment as checkboxes, all checked
 * at start. On OK it appends the checked names to the shared QuantitySurvey.ChosenBuildings list.
 * The constructor replaces that list with an empty one, so each dialog instance starts a fresh
 * selection, and callers read the list after the dialog closes. When built with color selection,
 * the color group is shown and starts at gray. On OK its color is copied into
 * QuantitySurvey.PrintSelection.FillColor.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.QuantitySurvey.Dialogs
{
    public partial class BuildingSelection : CyDialog
    {
        #region ctor
        public BuildingSelection(bool isWithColorSelection = false)
        {
            this.InitializeComponent();

            this.gbColorSelection.Visible = isWithColorSelection;

            if (isWithColorSelection)
            {
                this.colorSelector1.Color = System.Drawing.Color.Gray;
            }

            this.FillBuildingsList();

            QuantitySurvey.ChosenBuildings = new List<string>();
        }
        #endregion

        #region protected methods

        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            if (e.Result == DialogResult.OK)
            {
                foreach (var item in this.lvBuildingSelection.CheckedItems.OfType<ListViewItem>())
                {
                    QuantitySurvey.ChosenBuildings.Add(item.Text);
                }

                if(this.gbColorSelection.Visible)
                {
                    QuantitySurvey.PrintSelection.FillColor = colorSelector1.Color;
                }
            }

            base.OnFinishingDialog(sender, e);
        } 
        #endregion

        #region private methods

        private void FillBuildingsList()
        {
            // With no environment for the active document the list stays empty, and OK adds no
            // buildings.
            BEnvironment environment = AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument);

            if (environment != null)
            {
                foreach (var building in environment.Buildings)
                {
                    // Buildings that share an object name get separate entries, and both names are
                    // added on OK.
                    lvBuildingSelection.Items.Add(building.Props.ObjectName);
                }
                foreach(var item in lvBuildingSelection.Items)
                {
                    ((ListViewItem)item).Checked = true;
                }
            }
        }
        #endregion
    }
}
