/*
 * Offers a small tool window for placing a window module: buttons step through reference points
 * and mirror it, and three spinners set the angle and the X and Y offsets. Every button click and
 * every spinner change goes through Fire, which raises OnTransform at once with the change type
 * and value, so a listener can move the preview while the window is open. Shown raises start
 * first; OK and Cancel only close the dialog with their result.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	/// <summary>
	/// Helps to place a window module: steps through its reference points, mirrors it, turns
	/// (degrees) and moves it. Each change is reported at once through OnTransform, so the cursor
	/// follows; OK places the module.
	/// </summary>
	public class ModulePlaceHelper : Form
	{
		/// <summary>
		/// The kind of change reported.
		/// </summary>
		public enum eTransformType { start, next, prev, mirrowX, mirrowY, rot, moveX, moveY }

		/// <summary>
		/// A change of the placement; Value holds the angle (radians) or the offset.
		/// </summary>
		public class ModuleTransEventArgs : EventArgs
		{
			public ModuleTransEventArgs(eTransformType type, double value)
			{
				Type = type;
				Value = value;
			}

			public eTransformType Type { get; private set; }

			/// <summary>
			/// Zero for the start, step and mirror types; for moveX and moveY it is the spinner
			/// value in its own units.
			/// </summary>
			public double Value { get; private set; }
		}

		public event EventHandler<ModuleTransEventArgs> OnTransform;

		private readonly NumericUpDown numAngle = new NumericUpDown();
		private readonly NumericUpDown numDx = new NumericUpDown();
		private readonly NumericUpDown numDy = new NumericUpDown();

		public ModulePlaceHelper()
		{
			Text = ResourceHelper.GetString("strModulePlaceTitle");
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			ShowInTaskbar = false;
			ClientSize = new Size(260, 190);

			Button btnPrev = NewButton("<", 12, 12, eTransformType.prev);
			Button btnNext = NewButton(">", 93, 12, eTransformType.next);
			Button btnMirrorX = NewButton(ResourceHelper.GetString("strModuleMirrorX"), 12, 43, eTransformType.mirrowX);
			Button btnMirrorY = NewButton(ResourceHelper.GetString("strModuleMirrorY"), 93, 43, eTransformType.mirrowY);

			// The angle spinner has one decimal and the offsets have three, which also decides
			// their step size in InitNumber.
			InitNumber(numAngle, ResourceHelper.GetString("strModuleAngle"), 78, -360m, 360m, 1);
			InitNumber(numDx, ResourceHelper.GetString("strModuleDx"), 104, -1000m, 1000m, 3);
			InitNumber(numDy, ResourceHelper.GetString("strModuleDy"), 130, -1000m, 1000m, 3);
			// Handlers are attached only after InitNumber has set the ranges, so configuring the
			// spinners raises no event. Setting Angle, Dx or Dy from code later does raise one
			// when the value changes.
			numAngle.ValueChanged += delegate { Fire(eTransformType.rot, Angle); };
			numDx.ValueChanged += delegate { Fire(eTransformType.moveX, Dx); };
			numDy.ValueChanged += delegate { Fire(eTransformType.moveY, Dy); };

			Button btnOk = new Button();
			btnOk.Text = ResourceHelper.GetString("strOK");
			btnOk.DialogResult = DialogResult.OK;
			btnOk.SetBounds(93, 158, 75, 25);
			Button btnCancel = new Button();
			btnCancel.Text = ResourceHelper.GetString("strCancel");
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(174, 158, 75, 25);
			AcceptButton = btnOk;
			CancelButton = btnCancel;

			Controls.AddRange(new Control[] { btnPrev, btnNext, btnMirrorX, btnMirrorY, btnOk, btnCancel });
			Shown += delegate { Fire(eTransformType.start, 0.0); };
		}

		/// <summary>
		/// The angle in radians (shown in degrees).
		/// </summary>
		public double Angle
		{
			// For example, 90 in the spinner gives 90 × π / 180 ≈ 1.5708; the setter reverses this
			// and clamps to ±360 degrees.
			get { return (double)numAngle.Value * Math.PI / 180.0; }
			set { numAngle.Value = Clamp(numAngle, value * 180.0 / Math.PI); }
		}

		public double Dx
		{
			get { return (double)numDx.Value; }
			set { numDx.Value = Clamp(numDx, value); }
		}

		public double Dy
		{
			get { return (double)numDy.Value; }
			set { numDy.Value = Clamp(numDy, value); }
		}

		private Button NewButton(string text, int x, int y, eTransformType type)
		{
			Button button = new Button();
			button.Text = text;
			button.SetBounds(x, y, 75, 25);
			button.Click += delegate { Fire(type, 0.0); };
			return button;
		}

		private void InitNumber(NumericUpDown number, string label, int y, decimal min, decimal max, int decimals)
		{
			Label lbl = new Label();
			lbl.Text = label;
			lbl.SetBounds(12, y + 3, 105, 20);
			number.Minimum = min;
			number.Maximum = max;
			number.DecimalPlaces = decimals;
			// Only more than one decimal gives a step of 0.01, so the offset spinners step by 0.01
			// and the angle spinner by 1.
			number.Increment = decimals > 1 ? 0.01m : 1m;
			number.SetBounds(120, y, 128, 20);
			Controls.Add(lbl);
			Controls.Add(number);
		}

		private static decimal Clamp(NumericUpDown number, double value)
		{
			// Limits the value to the spinner range; for example, Dx = 1500 is stored as 1000. The
			// double must be finite and within decimal range, or the cast throws
			// OverflowException.
			return Math.Max(number.Minimum, Math.Min(number.Maximum, (decimal)value));
		}

		private void Fire(eTransformType type, double value)
		{
			// Without subscribers, a change is dropped rather than queued.
			if (OnTransform != null)
				OnTransform(this, new ModuleTransEventArgs(type, value));
		}
	}
}
