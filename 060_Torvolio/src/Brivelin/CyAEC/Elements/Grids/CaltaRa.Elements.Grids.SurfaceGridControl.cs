/*
 * Binds a BaseGridProperties object to the grid editors: UpdateDialog(true) loads the properties
 * into the controls, and UpdateDialog(false) writes the controls back and raises GridDataChanged.
 * Every control change handler calls UpdateDialog(false). The mUpdatingData flag stops the change
 * events fired while controls are being set from re-entering. Props must be assigned before either
 * direction does anything.
 */
using System;
using System.Windows.Forms;

using Brivelin.PrilaZo.IO;

using Brivelin.CyGUI.Controls;
using CyGUI = Brivelin.CyGUI;

namespace Brivelin.CyAEC.Elements.Grids
{
	/// <summary> 
	/// Control for editing the settings of a surface grid.
	/// </summary>
	public partial class SurfaceGridControl : UserControl
	{
		#region Private Members

		private BaseGridProperties mProps        = null;
		private bool               mUpdatingData = false;

		#endregion

		#region Public Events
		/// <summary>
		/// A public delegate field rather than an event; it is raised only on write-back, with null
		/// event args.
		/// </summary>
		public EventHandler GridDataChanged;
		#endregion

		#region Constructor, Destructor
		public SurfaceGridControl()
		{
			InitializeComponent();
			catalogFileSelectorProfileH.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Profiles];
			catalogFileSelectorProfileV.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Profiles];
        }

		#endregion

		#region Public Properties
		public BaseGridProperties Props
        {
            get { return mProps; }
            set { mProps = value; }
        }
		#endregion

		#region Public Methods
		public void UpdateDialog(bool updateDialog)
		{
			// Guards against re-entry from change events raised while controls are being set.
			if (mUpdatingData) return;
			mUpdatingData = true;
			try
			{
				// The return still runs the finally block, but it skips the enabling of
				// optAlignmentX below.
				if (Props == null) return;

				if (updateDialog)
				{
					// Each distance is shown as the sum of its two halves, e.g. halves 0.05 and
					// 0.1 show 0.15.
					numDistanceX.Value = mProps.ElementDistanceX[0] + Props.ElementDistanceX[1];
					numDistanceY.Value = mProps.ElementDistanceY[0] + Props.ElementDistanceY[1];

					numElementWidth.Value    = mProps.ElementWidth;
					numElementHeight.Value   = mProps.ElementHeight;

					optAlignmentX.CheckedIndex = (Int32)(Props.AlignmentX);
					// Index 1 stands for AverageGridY being true.
					optFieldLayout.CheckedIndex = (mProps.AverageGridY) ? 1 : 0;

					catalogFileSelectorProfileV.File = mProps.ProfileFileV;
					catalogFileSelectorProfileH.File = mProps.ProfileFileH;
					chkUseHorizontalProfiles.Checked  = mProps.UseHorizontalProfiles;
					chkUseVerticalProfiles.Checked    = mProps.UseVerticalProfiles;
				}
				else
				{
					// The shown distance is split evenly, e.g. 0.3 becomes 0.15 on each side, so
					// unequal halves become equal after any edit.
					mProps.ElementDistanceX[0] = numDistanceX.Value / 2;
					mProps.ElementDistanceX[1] = mProps.ElementDistanceX[0];

					mProps.ElementDistanceY[0] = numDistanceY.Value / 2;
					mProps.ElementDistanceY[1] = mProps.ElementDistanceY[0];
					// The change event this raises returns at once because mUpdatingData is still
					// set.
					numDistanceY.Value = mProps.ElementDistanceY[0] + Props.ElementDistanceY[1];

					mProps.ProfileFileV = catalogFileSelectorProfileV.File;
					mProps.ProfileFileH = catalogFileSelectorProfileH.File;

					mProps.ElementWidth  = numElementWidth.Value;
					mProps.ElementHeight = numElementHeight.Value;

					mProps.AverageGridY  = (optFieldLayout.CheckedIndex != 0);
					mProps.AlignmentX    = (GridAlignment)optAlignmentX.CheckedIndex;

					mProps.UseHorizontalProfiles = chkUseHorizontalProfiles.Checked;
					mProps.UseVerticalProfiles   = chkUseVerticalProfiles.Checked;

					if (GridDataChanged != null)
						GridDataChanged(this, null);
				}
			}
			finally
			{
				mUpdatingData = false;
			}

			// Alignment can only be edited while the first field layout option is chosen.
			optAlignmentX.Enabled = (optFieldLayout.CheckedIndex == 0);
		}
		#endregion

		#region Private Methods
		private void OnFieldValueChanged(object sender, EventArgs e)
		{
			UpdateDialog(false);
		}

		private void OnFileChanged(object sender, FileChangedEventArgs e)
		{
			UpdateDialog(false);
		}
		#endregion
    }
}
