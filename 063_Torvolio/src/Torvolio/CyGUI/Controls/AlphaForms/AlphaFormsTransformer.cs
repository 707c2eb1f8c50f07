using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls.AlphaForms
{
	/// <summary>
	/// A panel that shapes the form it sits on by its background image (the mask: pixels with an alpha
	/// value above zero belong to the form), fades the form in and out and lets the user drag the form
	/// by the panel.
	/// </summary>
	[ToolboxItem(true)]
	public class AlphaFormsTransformer : Panel
	{
		private const int FadeStep = 15;

		private bool canDrag;
		private uint dragSleep;
		private Point dragStart;
		private bool dragging;

		private System.Windows.Forms.Timer fadeTimer;
		private double fadeFrom;
		private double fadeTo;
		private DateTime fadeStartTime;
		private int fadeDuration;
		private bool closeWhenFaded;

		public AlphaFormsTransformer()
		{
			this.BackgroundImageLayout = ImageLayout.None;
		}

		/// <summary>
		/// Whether the form can be moved by dragging the panel with the left mouse button.
		/// </summary>
		[Category("Behavior"), DefaultValue(false)]
		public bool CanDrag
		{
			get { return this.canDrag; }
			set { this.canDrag = value; }
		}

		/// <summary>
		/// Milliseconds to wait after each move while dragging (0: none).
		/// </summary>
		[Category("Behavior"), DefaultValue(typeof(uint), "0")]
		public uint DragSleep
		{
			get { return this.dragSleep; }
			set { this.dragSleep = value; }
		}

		/// <summary>
		/// Shapes the form by the mask and sets its opacity (0 = invisible, 255 = opaque).
		/// </summary>
		public void TransformForm(int opacity)
		{
			Form form = this.FindForm();
			if (form == null)
			{
				return;
			}
			Bitmap mask = this.BackgroundImage as Bitmap;
			if (mask != null)
			{
				form.Region = CreateRegion(mask, this.Left, this.Top);
			}
			form.Opacity = Math.Max(0, Math.Min(255, opacity)) / 255.0;
		}

		/// <summary>
		/// Fades the form in or out within the given milliseconds. With wait the call returns when the
		/// fade is done, otherwise it goes on in the background; closeWhenDone closes the form after a
		/// fade out.
		/// </summary>
		public void Fade(FadeType type, bool wait, bool closeWhenDone, int milliseconds)
		{
			Form form = this.FindForm();
			if (form == null)
			{
				return;
			}
			this.StopFade();
			this.fadeFrom = form.Opacity;
			this.fadeTo = type == FadeType.FadeIn || type == FadeType.In ? 1.0 : 0.0;
			this.fadeDuration = Math.Max(0, milliseconds);
			this.fadeStartTime = DateTime.Now;
			this.closeWhenFaded = closeWhenDone && (type == FadeType.FadeOut || type == FadeType.Out);

			if (wait || this.fadeDuration == 0)
			{
				while (!this.FadeStepDone(form))
				{
					form.Update();
					Thread.Sleep(FadeStep);
				}
				this.FadeFinished(form);
				return;
			}
			this.fadeTimer = new System.Windows.Forms.Timer();
			this.fadeTimer.Interval = FadeStep;
			this.fadeTimer.Tick += this.fadeTimer_Tick;
			this.fadeTimer.Start();
		}

		private void fadeTimer_Tick(object sender, EventArgs e)
		{
			Form form = this.FindForm();
			if (form == null || this.FadeStepDone(form))
			{
				this.StopFade();
				if (form != null)
				{
					this.FadeFinished(form);
				}
			}
		}

		private bool FadeStepDone(Form form)
		{
			double elapsed = (DateTime.Now - this.fadeStartTime).TotalMilliseconds;
			if (this.fadeDuration == 0 || elapsed >= this.fadeDuration)
			{
				form.Opacity = this.fadeTo;
				return true;
			}
			form.Opacity = this.fadeFrom + (this.fadeTo - this.fadeFrom) * elapsed / this.fadeDuration;
			return false;
		}

		private void FadeFinished(Form form)
		{
			if (this.closeWhenFaded)
			{
				this.closeWhenFaded = false;
				form.Close();
			}
		}

		private void StopFade()
		{
			if (this.fadeTimer != null)
			{
				this.fadeTimer.Stop();
				this.fadeTimer.Dispose();
				this.fadeTimer = null;
			}
		}

		/// <summary>
		/// The region of the mask's pixels whose alpha value is above zero, moved by the offset.
		/// </summary>
		private static Region CreateRegion(Bitmap mask, int offsetX, int offsetY)
		{
			GraphicsPath path = new GraphicsPath();
			for (int y = 0; y < mask.Height; y++)
			{
				int start = -1;
				for (int x = 0; x <= mask.Width; x++)
				{
					bool inside = x < mask.Width && mask.GetPixel(x, y).A > 0;
					if (inside && start < 0)
					{
						start = x;
					}
					else if (!inside && start >= 0)
					{
						path.AddRectangle(new Rectangle(offsetX + start, offsetY + y, x - start, 1));
						start = -1;
					}
				}
			}
			return new Region(path);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (this.canDrag && e.Button == MouseButtons.Left)
			{
				this.dragging = true;
				this.dragStart = e.Location;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			Form form = this.FindForm();
			if (this.dragging && form != null)
			{
				form.Location = new Point(form.Left + e.X - this.dragStart.X, form.Top + e.Y - this.dragStart.Y);
				if (this.dragSleep > 0)
				{
					Thread.Sleep((int)this.dragSleep);
				}
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			this.dragging = false;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.StopFade();
			}
			base.Dispose(disposing);
		}
	}
}
