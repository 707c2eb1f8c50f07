using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Control that lets the user select a <see cref="LinearGradientMode"/>; each entry is drawn as
	/// a swatch of that gradient.
	/// </summary>
	[ToolboxItem(true)]
	public class LinearGradientModeComboBox : ComboBox, ISupportInitialize
	{
		public LinearGradientModeComboBox()
		{
			this.DropDownStyle = ComboBoxStyle.DropDownList;
			this.DrawMode = DrawMode.OwnerDrawFixed;
			foreach (LinearGradientMode mode in Enum.GetValues(typeof(LinearGradientMode)))
				this.Items.Add(mode);
			this.SelectedIndex = 0;
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public LinearGradientMode SelectedLinearGradientMode
		{
			get { return SelectedItem is LinearGradientMode ? (LinearGradientMode)SelectedItem : LinearGradientMode.Horizontal; }
			set { SelectedItem = value; }
		}

		#region ISupportInitialize

		public void BeginInit()
		{
		}

		/// <summary>
		/// The designer code may have cleared the items; the modes are listed again.
		/// </summary>
		public void EndInit()
		{
			if (Items.Count == 0)
			{
				foreach (LinearGradientMode mode in Enum.GetValues(typeof(LinearGradientMode)))
					Items.Add(mode);
				SelectedIndex = 0;
			}
		}

		#endregion

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();
			if (e.Index >= 0 && e.Index < Items.Count)
			{
				LinearGradientMode mode = (LinearGradientMode)Items[e.Index];
				Rectangle swatch = new Rectangle(e.Bounds.Left + 2, e.Bounds.Top + 2, Math.Max(1, Math.Min(40, e.Bounds.Width - 4)), Math.Max(1, e.Bounds.Height - 4));
				using (LinearGradientBrush brush = new LinearGradientBrush(swatch, Color.Black, Color.White, mode))
					e.Graphics.FillRectangle(brush, swatch);
				e.Graphics.DrawRectangle(SystemPens.WindowText, swatch);
				using (Brush textBrush = new SolidBrush(e.ForeColor))
					e.Graphics.DrawString(mode.ToString(), e.Font, textBrush, swatch.Right + 4, e.Bounds.Top + (e.Bounds.Height - e.Font.Height) / 2);
			}
			e.DrawFocusRectangle();
		}
	}
}
