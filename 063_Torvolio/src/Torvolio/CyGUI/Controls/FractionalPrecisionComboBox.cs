using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Torvolio.PrilaZo;


namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// A <see cref="ComboBox"/> allowing to select the precision of (inch-) fractions.
	/// </summary>
	[ToolboxItem(true)]
	public class FractionalPrecisionComboBox : ComboBox, System.ComponentModel.ISupportInitialize
	{
		/// <summary>
		/// Ctor.
		/// </summary>
		public FractionalPrecisionComboBox() : base()
		{
			// DropDownList prevents free text. Owner drawing shows each precision as a fraction
			// instead of the enum name.
			this.DropDownStyle = ComboBoxStyle.DropDownList;
			this.DrawMode = DrawMode.OwnerDrawFixed;
		}


		public void BeginInit()
		{
		}


		public void EndInit()
		{
			// Items are filled only here, so a box created without BeginInit/EndInit stays empty.
			fillItems();
		}


		/// <summary>
		/// Fills <see cref="ComboBox.Items">The Combobox's items</see>.
		/// </summary>
		private void fillItems()
		{
			// Clearing first keeps a repeated EndInit from duplicating entries.
			this.Items.Clear();
			foreach (object fp in System.Enum.GetValues(typeof(FractionalPrecision)))
			{
				this.Items.Add(fp);
			}
		}


		/// <summary>
		/// Gets or sets the currently selected <see cref="FractionalPrecision"/>.
		/// </summary>
		/// <remarks>
		///	Actually, this is just a simple wrapper for <see cref="ComboBox.SelectedItem"/> (cast), but covers <c>null</c>-values and renamed the property.
		///	The default value is <see cref="FractionalPrecision.SixtyFourth"/>.
		/// </remarks>
		[Browsable(true), DefaultValue(typeof(Torvolio.PrilaZo.FractionalPrecision), "SixtyFourth")]
		[Description("Retrieves the currently selected precision.")]
		public FractionalPrecision SelectedPrecision
		{
			get
			{
				// With nothing selected this reports SixtyFourth, matching DefaultValue.
				return (this.SelectedItem == null) ? FractionalPrecision.SixtyFourth : (FractionalPrecision)this.SelectedItem;
			}
			set
			{
				if (this.SelectedItem == null || (FractionalPrecision)this.SelectedItem != value)
				{
					this.SelectedItem = value;
				}
			}
		}


		/// <summary>
		/// Items of this <see cref="ComboBox"/>.
		/// </summary>
		/// <remarks>
		/// Hiding the Item Collection...
		/// </remarks>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new ObjectCollection Items
		{
			// Hidden from designer serialization because EndInit rebuilds the list from the enum.
			get
			{
				return base.Items;
			}
		}


		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			// Index is -1 when there is no item to draw. The enum's integer value is the
			// denominator, so an item with value 64 is drawn as "1 / 64".
			if (e.Index > -1)
			{
				if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
				{
					e.Graphics.FillRectangle(Brushes.LightSteelBlue, e.Bounds);
				}
				else
				{
					e.Graphics.FillRectangle(Brushes.White, e.Bounds);
				}

				// Draw the Strings in the Items.
				e.Graphics.DrawString(string.Format("1 / {0}", (int)Items[e.Index]), this.Font, Brushes.Black, e.Bounds);
			}

			base.OnDrawItem(e);
		}
	}
}
