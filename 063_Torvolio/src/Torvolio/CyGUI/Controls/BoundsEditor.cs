/*
 * Edits an IBounds box through nine numeric fields: min, extent and max for each axis. Setting
 * Boundaries copies the box into the fields with _toggleExtent raised, so OnTextChanged returns at
 * once if those writes raise change events. A change to a min or max field calls
 * OnTextChanged(true), which moves the box and keeps its extent. A change to an extent field calls
 * OnTextChanged(false), which resizes the box around its centre. Both paths rebuild the bounds
 * with Reset and AddBox and raise BoundsChanged. ValueChanging sets flags for pending edits, and
 * OnDropDownContainerClosing applies them when the drop-down closes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Editor control for editing a 3D-bounding box.
	/// </summary>
	[ToolboxItem(true)]
	public partial class BoundsEditor : UserControl, IDropDownControl
	{
		#region Private Fields

		private IBounds _boundaries;
		/// <summary>
		/// Stays true while code writes the fields, so OnTextChanged and OnDropDownContainerClosing
		/// do nothing during that time.
		/// </summary>
		private bool _toggleExtent;
		/// <summary>
		/// Set by ValueChanging on a min or max field and cleared at the end of OnTextChanged.
		/// </summary>
		private bool _okMin;
		/// <summary>
		/// Set by ValueChanging on an extent field and cleared at the end of OnTextChanged.
		/// </summary>
		private bool _okMax;
		private const Border3DStyle _style = Border3DStyle.Etched;

		#endregion

		/// <summary>
		/// Public ctor.
		/// </summary>
		public BoundsEditor()
		{
			InitializeComponent();
		}

		#region Gui Events

		/// <summary>
		/// Paints the control in an etched way.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			Rectangle rect = new Rectangle(0, 0, Size.Width, Size.Height);
			ControlPaint.DrawBorder3D(e.Graphics, rect, _style);
		}

		/// <summary>
		/// Applies pending value changes when the drop down closes.
		/// </summary>
		/// <param name="e"></param>
		public void OnDropDownContainerClosing(ToolStripDropDownClosingEventArgs e)
		{
			if (_boundaries == null || _toggleExtent == true)
				return;

			// If both flags are set, the first call clears them both, so only the move path runs.
			if (_okMin == true)
				OnTextChanged(true);

			if (_okMax == true)
				OnTextChanged(false);
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the boundaries to work with.
		/// </summary>
		[Browsable(false)]
		public IBounds Boundaries
		{
			get { return _boundaries; }
			set
			{
				_boundaries = value;

				if (value == null)
					return;

				// Blocks OnTextChanged while the fields are filled; a half-filled set of fields
				// would otherwise be written back into the box.
				_toggleExtent = true;
				
				numMinX.Value = _boundaries.BoxMin.x;
				numMinY.Value = _boundaries.BoxMin.y;
				numMinZ.Value = _boundaries.BoxMin.z;
                // Extent X maps to BoxWidth, Y to BoxDepth and Z to BoxHeight; the resize path and
                // BoundsSelector's text use the same order.
                numExtentX.Value = _boundaries.BoxWidth;
                numExtentY.Value = _boundaries.BoxDepth;
                numExtentZ.Value = _boundaries.BoxHeight;
                numMaxX.Value = _boundaries.BoxMax.x;
                numMaxY.Value = _boundaries.BoxMax.y;
                numMaxZ.Value = _boundaries.BoxMax.z;

				_toggleExtent = false;
			}
		}

        /// <summary>
        /// Gets or sets a value whether the value of the editor  
        /// could be edited by the user or not.
        /// </summary>
        [Browsable(false)]
        public bool ReadOnly
        {
            set
            {
                numMinX.Editable = !value;
                numMinY.Editable = !value;
                numMinZ.Editable = !value;
                numExtentX.Editable = !value;
                numExtentY.Editable = !value;
                numExtentZ.Editable = !value;
                numMaxX.Editable = !value;
                numMaxY.Editable = !value;
                numMaxZ.Editable = !value;
            }
        }

		#endregion

		#region Public Events

		/// <summary>
		/// Triggered when the bounds changed.
		/// </summary>
		public event EventHandler BoundsChanged;

		#endregion

		#region Private Helpers

		/// <summary>
		/// Triggered after the user has changed one of the values.
		/// </summary>
		/// <param name="minChanged"></param>
		private void OnTextChanged(bool minChanged)
		{
            if (_boundaries == null || _toggleExtent == true)
				return;

			double mnx = numMinX.Value;
			double mny = numMinY.Value;
			double mnz = numMinZ.Value;
			double mxx = numMaxX.Value;
			double mxy = numMaxY.Value;
			double mxz = numMaxZ.Value;

			try
			{
				// Keeps the field writes below from calling back into this method.
				_toggleExtent = true;

				// Move the boundaries.
				if (minChanged == true)
				{
					// Resolve the movement direction to use the min value or the max value.
					Vector3 org = _boundaries.BoxMin;

					// A mismatch means one side changed. If min still equals the stored BoxMin,
					// max was edited and min follows it. Example: min 0, extent 2, max set to 5
					// gives min 3. Otherwise min was edited and max follows: min 1 gives max 3.
					if (!Util.NearEqual(mxx - mnx, numExtentX.Value))
					{
						if (Util.NearEqual(mnx, org.x))
						{
							mnx = mxx - numExtentX.Value;
							numMinX.Value = mnx;
						}
						else
						{
							mxx = mnx + numExtentX.Value;
							numMaxX.Value = mxx;
						}
					}

					if (!Util.NearEqual(mxy - mny, numExtentY.Value))
					{
						if (Util.NearEqual(mny, org.y))
						{
							mny = mxy - numExtentY.Value;
							numMinY.Value = mny;
						}
						else
						{
							mxy = mny + numExtentY.Value;
							numMaxY.Value = mxy;
						}
					}

					if (!Util.NearEqual(mxz - mnz, numExtentZ.Value))
					{
						if (Util.NearEqual(mnz, org.z))
						{
							mnz = mxz - numExtentZ.Value;
							numMinZ.Value = mnz;
						}
						else
						{
							mxz = mnz + numExtentZ.Value;
							numMaxZ.Value = mxz;
						}
					}
				}
				// Resize the boundaries.
				else
				{
					// Spreads the extent change evenly over both sides. Example: min 0, max 2,
					// extent set to 4 gives diff 2, so min -1 and max 3.
					double diffX = numExtentX.Value - (mxx - mnx);

					if (!Util.NearZero(diffX))
					{
						mnx = mnx - 0.5f * diffX;
						mxx = mxx + 0.5f * diffX;
						numMinX.Value = mnx;
						numMaxX.Value = mxx;
					}

					double diffY = numExtentY.Value - (mxy - mny);

					if (!Util.NearZero(diffY))
					{
						mny = mny - 0.5f * diffY;
						mxy = mxy + 0.5f * diffY;
						numMinY.Value = mny;
						numMaxY.Value = mxy;
					}

					double diffZ = numExtentZ.Value - (mxz - mnz);

					if (!Util.NearZero(diffZ))
					{
						mnz = mnz - 0.5f * diffZ;
						mxz = mxz + 0.5f * diffZ;
						numMinZ.Value = mnz;
						numMaxZ.Value = mxz;
					}
				}
			}
			finally
			{
				_toggleExtent = false;
			}

			// Apply the values.
			_boundaries.Reset();
			// The corners come from the local values, so they include any adjustments made above.
			_boundaries.AddBox(mnx, mny, mnz, mxx, mxy, mxz);

			if (BoundsChanged != null)
				BoundsChanged(this, null);

			// Clearing the flags stops a later drop-down close from applying the same edit again.
			_okMin = false;
			_okMax = false;
		}

        #region Event Handler

        private void OnValueChanging(object sender, EventArgs e)
        {
            _okMin = true;
        }

        private void OnExtentValueChanging(object sender, EventArgs e)
        {
            _okMax = true;
        }

        private void OnMinValueChanged(object sender, EventArgs e)
        {
            OnTextChanged(true);
        }

        private void OnExtentValueChanged(object sender, EventArgs e)
        {
            OnTextChanged(false);
        }

        #endregion

		#endregion
	}
}
