using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Brivelin.PrilaZo;

namespace Brivelin.CyGUI.Controls
{
	/// <summary>
	/// Represents a drop-down combo box that contains <see cref="FractionalPrecision"/> values.
	/// </summary>
	[ToolboxItem(true)]
	public class FractionalPrecisionComboBox : ComboBox, ISupportInitialize
    {
        /// <summary>
        /// Constructs a new <see cref="FractionalPrecisionComboBox"/>.
        /// </summary>
        public FractionalPrecisionComboBox() : base()
        {
			// DropDownList prevents typed text, so SelectedItem is always one of the enum values
			// or null.
			DropDownStyle = ComboBoxStyle.DropDownList;
			DrawMode = DrawMode.OwnerDrawFixed;
		}

		#region ISupportInitialize Members
		/// <summary>
		/// Notifies the control that it has entered the initialization phase.
		/// In meanwhile all updates that would normally be triggered by setting properties
		/// will not execute until <see cref="EndInit"/> is called.
		/// </summary>
		public void BeginInit()
		{
		}

		/// <summary>
		/// Notifies the control that it has left the initialization phase.
		/// In meanwhile all updates that are normally triggered by setting properties will execute.
		/// </summary>
		public void EndInit()
		{
			// Items are filled only on EndInit, so a box created in code without BeginInit and
			// EndInit stays empty.
			DataBind();
		}
		#endregion

		#region Initialization
        
		private void DataBind()
		{
			Items.Clear();
			
			// Every FractionalPrecision value is listed in its declaration order.
			foreach (FractionalPrecision precision in Enum.GetValues(typeof(FractionalPrecision)))
			{
				int i = Items.Add(precision);
			}
		}

		#endregion

		#region Public Control Properties

		/// <summary>
		/// Retrieves the currently selected precision. Defaults to <see cref="FractionalPrecision.SixtyFourth"/>.
		/// </summary>
		[DefaultValue(typeof(FractionalPrecision), "SixtyFourth"), 
		Browsable(true), Description("Retrieves the currently selected precision.")]
		public FractionalPrecision SelectedPrecision
		{ 
			get 
			{ 
				// With nothing selected the reported value is SixtyFourth, matching the declared
				// default.
				return (SelectedItem == null) ? FractionalPrecision.SixtyFourth : (FractionalPrecision) SelectedItem; 
			} 
			set 
			{ 
				// Setting a value that is not in Items leaves the selection unchanged.
				if ((SelectedItem == null) || ((FractionalPrecision) SelectedItem != value)) SelectedItem = value;
			} 
		}
	
		/// <summary>
		/// Returns the collection of items of the combo box. The items need to be of type <see cref="FractionalPrecision"/>.
		/// </summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public new ComboBox.ObjectCollection Items
		{
			get
			{	// just change the visibility
				return base.Items;
			}
		}

		#endregion

		#region Rendering
        
		/// <summary>
		/// Indicates the composition for rendering an item in the combo box. The text drawn
		/// uses the format by <see cref="FractionalPrecision"/>.
		/// </summary>
		/// <param name="e">The <see cref="DrawItemEventArgs"/> that contains event data.</param>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			if (e.Index > -1)
			{ // it should be a valid index

				if ((e.State & DrawItemState.Selected) == DrawItemState.Selected) 
				{ 
					e.Graphics.FillRectangle(Brushes.LightSteelBlue, e.Bounds);
				}
				else 
				{ 
					e.Graphics.FillRectangle(Brushes.White, e.Bounds);
				}

				// The enum's integer value is the denominator, so each item renders as "1/n".
				e.Graphics.DrawString(
					string.Format("1/{0}", (int) (FractionalPrecision) Items[e.Index]), Font, 
					Brushes.Black, e.Bounds);
			}
			// The base call still raises the DrawItem event for any external handlers.
			base.OnDrawItem (e);
		}
		#endregion
	}
}
