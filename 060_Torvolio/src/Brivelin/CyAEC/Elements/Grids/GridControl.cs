/*
 * Edits a BaseGridProperties instance in both directions through UpdateDialog. Passing true pushes
 * property values into the editors. Passing false pulls the editor values back into the properties
 * and raises GridDataChanged. Every editor change reaches UpdateDialog(false) through dataChanged,
 * and the m_Updating flag stops that write-back while the editors are being filled.
 */
using System;
using System.Windows.Forms;
using Brivelin.CyAEC.Properties;
using Brivelin.CyCatalog;
using Brivelin.CyGUI.Controls;
using Brivelin.CyGUI.WinForms;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Infragistics.Win.UltraWinEditors;
using Brivelin.CyCore;

namespace Brivelin.CyAEC.Elements.Grids
{
	public partial class GridControl : UserControl
	{
		#region Constructors / Public
        /// <summary>
        /// Konstruktor.
        /// </summary>
        public GridControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Konstruktor.
		/// </summary>
		public GridControl(BaseGridProperties props)
		{
			// Props is set before InitializeComponent so the initial UpdateDialog(true) has data.
			// The parameterless constructor leaves Props null, and UpdateDialog then does nothing.
			this.Props = props;
			InitializeComponent();
			this.UpdateDialog(true);
		}

		public BaseGridProperties Props
		{
			get { return this.m_Props; }
			set { this.m_Props = value; }
		}

        public void UpdateDialog(bool updateDialog)
        {
            // Re-entrancy guard: filling the editors raises ValueChanged, which calls
            // UpdateDialog(false) and returns here at once. The flag is set before the null check
            // and cleared in finally, so an early return or an exception does not leave it set.
            if (this.m_Updating)
                return;
            this.m_Updating = true;
            try
            {
                if (this.Props == null)
                    return;
                if (updateDialog)
                {
                    // Only slot 1 of each distance array is edited; other slots are left as they
                    // are.
                    this.numDistanceX.Value = this.Props.ElementDistanceX[1];
                    this.numDistanceY.Value = this.Props.ElementDistanceY[1];
                    this.numElementWidth.Value = this.Props.ElementWidth;
                    this.numElementHeight.Value = this.Props.ElementHeight;
                    // AverageGridY true selects the second optFixedHeight item (index 1), false
                    // the first.
                    this.optFixedHeight.CheckedIndex = this.Props.AverageGridY ? 1 : 0;
                    this.optAlignmentX.CheckedIndex = (int)this.Props.AlignmentX;
                }
                else
                {
                    this.Props.ElementDistanceX[1] = this.numDistanceX.Value;
                    this.Props.ElementDistanceY[1] = this.numDistanceY.Value;
                    this.Props.ElementWidth = this.numElementWidth.Value;
                    this.Props.ElementHeight = this.numElementHeight.Value;
                    this.Props.AverageGridY = this.optFixedHeight.CheckedIndex == 1;
                    this.Props.AlignmentX = (GridAlignment)this.optAlignmentX.CheckedIndex;

                    // Raised with null event args, after all values have been written back.
                    if (this.GridDataChanged != null)
                        this.GridDataChanged(this, null);
                }
            }
            finally
            {
                this.m_Updating = false;
            }
        }

        /// <summary>
        /// Wird beim ändern von Werten ausgeführt.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataChanged(object sender, EventArgs e)
        {
            this.UpdateDialog(false);
        }
		#endregion

	    #region fields
	    private BaseGridProperties m_Props;
        private bool m_Updating;

	    /// <summary>
	    /// A public delegate field rather than an event, so code outside the control can also
	    /// invoke or replace it.
	    /// </summary>
	    public EventHandler GridDataChanged;
	    #endregion
	}
}
