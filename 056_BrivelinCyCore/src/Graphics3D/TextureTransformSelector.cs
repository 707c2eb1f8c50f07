using System;
using System.Windows.Forms;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// A button that opens a small popup to shift, scale and turn a texture: each step is applied at
	/// once to the texture transform it is bound to (<see cref="TextureTransform"/>) and reported by
	/// <see cref="TextureTransformed"/>; opening and closing the popup are reported too.
	/// </summary>
	public class TextureTransformSelector : UserControl
	{
		private readonly Button button;
		private readonly ToolStripDropDown popup;
		private readonly NumericUpDown step;
		private Transform3D textureTransform;

		public event EventHandler TextureTransformed;
		public event EventHandler PopupOpening;
		public event EventHandler PopupClosed;

		public TextureTransformSelector()
		{
			button = new Button { Dock = DockStyle.Fill, Text = "..." };
			button.Click += (s, e) => ShowPopup();
			Controls.Add(button);

			FlowLayoutPanel panel = new FlowLayoutPanel { AutoSize = true, FlowDirection = FlowDirection.LeftToRight, Width = 200 };
			step = new NumericUpDown { DecimalPlaces = 2, Minimum = 0.01m, Maximum = 100m, Increment = 0.05m, Value = 0.1m, Width = 60 };
			panel.Controls.Add(step);
			AddStep(panel, "\u2190", t => t.Move(-Step, 0.0));
			AddStep(panel, "\u2192", t => t.Move(Step, 0.0));
			AddStep(panel, "\u2191", t => t.Move(0.0, Step));
			AddStep(panel, "\u2193", t => t.Move(0.0, -Step));
			AddStep(panel, "+", t => t.Scale(1.0 + Step, 1.0 + Step));
			AddStep(panel, "-", t => t.Scale(1.0 / (1.0 + Step), 1.0 / (1.0 + Step)));
			AddStep(panel, "\u21BA", t => t.RotateZ(Math.PI / 2.0));
			AddStep(panel, "0", t => t.Reset());

			popup = new ToolStripDropDown { AutoClose = true };
			popup.Items.Add(new ToolStripControlHost(panel) { AutoSize = true });
			popup.Closed += (s, e) => PopupClosed?.Invoke(this, EventArgs.Empty);
		}

		/// <summary>The texture transform the steps change; null disables the steps.</summary>
		public Transform3D TextureTransform
		{
			get { return textureTransform; }
			set { textureTransform = value; }
		}

		private double Step
		{
			get { return (double)step.Value; }
		}

		private void AddStep(FlowLayoutPanel panel, string text, Action<Transform3D> change)
		{
			Button stepButton = new Button { Text = text, Width = 28 };
			stepButton.Click += (s, e) => ApplyStep(change);
			panel.Controls.Add(stepButton);
		}

		private void ApplyStep(Action<Transform3D> change)
		{
			if (textureTransform == null)
				return;
			change(textureTransform);
			TextureTransformed?.Invoke(this, EventArgs.Empty);
		}

		private void ShowPopup()
		{
			if (textureTransform == null)
				return;
			PopupOpening?.Invoke(this, EventArgs.Empty);
			popup.Show(this, 0, Height);
		}
	}
}
