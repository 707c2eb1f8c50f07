/*
 * A drop-down combo box for choosing a pen width, either from a fixed list of millimetre widths or
 * by typing a number. Picking an entry is handled in OnSelectedIndexChanged and typing in
 * OnTextUpdate. Both update the shared _penWidth and raise PenWidthChanged with the old and new
 * width. Setting PenWidth from code selects the matching entry or shows the number as text, and
 * sets _bProgrammaticSetIndex around those changes so they raise no event. OnKeyDown and
 * OnKeyPress filter keystrokes before EvaluateUserInput parses the text.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
	#region Events (PenWidthChangedEventHandler)

	/// <summary>
	/// Method that handles a <see cref="PenWidthComboBox.PenWidthChanged"/> event.
	/// </summary>
	
	#endregion Events (PenWidthChangedEventHandler)

  /// <summary>
	/// This control allows the selection of pen widths.
	/// </summary>
	[ToolboxItem(true), DefaultEvent("PenWidthChanged")]
	public class PenWidthComboBox : ComboBox
	{
		#region Types (1)

		/// <summary>
		/// A list entry that pairs the shown text with its width; ToString supplies what the combo
		/// box displays.
		/// </summary>
		private class ComboItem
		{
			readonly string _text;
			readonly float _size;

			public ComboItem(string text, float size)
			{
				_text = text;
				_size = size;
			}

			public override string ToString()
			{
				return _text;
			}

			public float Size { get { return _size; } }
		}

		#endregion Types (1)

		#region Events (1)

		/// <summary>
		/// Occurs when the user changed the pen width.
		/// </summary>
		[Description("Occurs when the user changed the pen width.")]
    public event PenWidthChangedEventHandler PenWidthChanged;

		#endregion Events (1)

		#region Fields (4)

		private float _penWidth;
		/// <summary>
		/// True only while the PenWidth setter changes the selection or text, so
		/// OnSelectedIndexChanged does not report that change as a user choice.
		/// </summary>
		private bool _bProgrammaticSetIndex = false;
		/// <summary>
		/// Overwritten in the constructor with the culture's separator; typed '.' and ',' are both
		/// rewritten to it before parsing.
		/// </summary>
		readonly string _decimalSeparator = ".";

		#endregion Fields (4)

		#region Constructors (1)

		public PenWidthComboBox()
		{
			DropDownStyle = ComboBoxStyle.DropDown;

			// The first entry's width, 0.01, equals the lower clamp used by PenWidth, so setting
			// PenWidth below 0.01 selects this entry.
			Items.Add(new ComboItem(ResourceHelper.GetString("strHairLine"), 0.01f));
			Items.Add(new ComboItem("0.13 mm", 0.13f));
			Items.Add(new ComboItem("0.18 mm", 0.18f));
			Items.Add(new ComboItem("0.25 mm", 0.25f));
			Items.Add(new ComboItem("0.35 mm", 0.35f));
			Items.Add(new ComboItem("0.50 mm", 0.5f));
			Items.Add(new ComboItem("0.70 mm", 0.7f));
			Items.Add(new ComboItem("1.00 mm", 1.0f));
			Items.Add(new ComboItem("1.40 mm", 1.4f));
			Items.Add(new ComboItem("2.00 mm", 2.0f));

			_decimalSeparator = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator;
		}

		#endregion Constructors (1)

    #region Properties (1)

      /// <summary>
      /// Sets or gets the pen width.
      /// </summary>
      public float PenWidth
      {
        get { return _penWidth; }
        set
        {
          _penWidth = value;

          // Widths below 0.01 are raised to 0.01; for example 0 becomes 0.01 and then matches the
          // first entry.
          if (_penWidth < 0.01F)
          {
            _penWidth = 0.01F;
          }

          for (int i = 0; i < Items.Count; i++)
          {
            ComboItem item = Items[i] as ComboItem;
            if (item != null)
            {
              // Entries match by exact float equality, so 0.25f selects the 0.25 mm entry while a
              // nearby value such as 0.26 selects none.
              if (item.Size == _penWidth)
              {
                _bProgrammaticSetIndex = true;
                SelectedIndex = i;
                _bProgrammaticSetIndex = false;
                return;
              }
            }
          }

          // No entry matched, so the selection is cleared and the width is shown with two decimals
          // in the current culture, e.g. 0.3 appears as 0.30.
          _bProgrammaticSetIndex = true;
          SelectedIndex = -1;
					Text = string.Format("{0:f2}", _penWidth);
          _bProgrammaticSetIndex = false;
        }
      }

    #endregion Properties (1)

    #region Methods (8)

		/// <summary>
		/// Raises the PenWidthChanged event.
		/// </summary>
		/// <param name="e">
		/// Event arguments
		/// </param>
		protected virtual void FirePenWidthChanged(PenWidthChangedEventArgs e)
    {
      if (PenWidthChanged != null)
      {
        PenWidthChanged(this, e);
      }
    }

    /// <summary>
    /// OnSelectedIndexChanged
    /// </summary>
    protected override void OnSelectedIndexChanged(EventArgs e)
    {
      base.OnSelectedIndexChanged (e);

      if (_bProgrammaticSetIndex)
      {
        return;
      }

      if (SelectedIndex >= 0)
      {
        ComboItem wi = Items[SelectedIndex] as ComboItem;
        if (wi != null)
        {
          float oldPenWidth = _penWidth;

          _penWidth = wi.Size;

          FirePenWidthChanged(new PenWidthChangedEventArgs(oldPenWidth, _penWidth));
        }
      }
    }

		/// <summary>
		/// OnTextUpdate
		/// </summary>
		protected override void OnTextUpdate(EventArgs e)
		{
			base.OnTextUpdate (e);

			// The old width is captured first because EvaluateUserInput overwrites _penWidth on
			// success.
			Single oldPenWidth = _penWidth;

			// TextUpdate is raised for edits the user types, not for text set from code; empty or
			// unparsable text raises no event.
			if (EvaluateUserInput())
			{
				FirePenWidthChanged(new PenWidthChangedEventArgs(oldPenWidth, _penWidth));
			}
		}

    /// <summary>
    /// Suppresses keys that are not valid for a pen width input.
    /// </summary>
    protected override void OnKeyDown(KeyEventArgs e)
    {
      base.OnKeyDown (e);

      // KeyCode ignores modifiers, so Shift with a digit key passes here and the resulting symbol
      // is caught by OnKeyPress.
      if (!IsValidKey(e.KeyCode))
      {
        e.SuppressKeyPress = true;
      }
    }

    /// <summary>
    /// Suppresses typed characters other than digits and separators, e.g. a symbol typed with Shift.
    /// </summary>
    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      base.OnKeyPress(e);

      // Only digits, '.', ',' and control characters such as backspace are let through.
      if ((e.KeyChar < '0' || e.KeyChar > '9') && e.KeyChar != '.' && e.KeyChar != ',' && !char.IsControl(e.KeyChar))
      {
        e.Handled = true;
      }
    }

    // This function checks whether an entered key is valid or not (numeric, decimal separator, home, end, left, right, del or backspace).
    private static bool IsValidKey(Keys keyVal)
    {
      // Main-row and numeric-pad digits are accepted, plus comma, period, the numeric-pad decimal
      // key and the listed editing keys; letters and any other key are suppressed.
      if (keyVal == Keys.D0 ||
        keyVal == Keys.D1 ||
        keyVal == Keys.D2 ||
        keyVal == Keys.D3 ||
        keyVal == Keys.D4 ||
        keyVal == Keys.D5 ||
        keyVal == Keys.D6 ||
        keyVal == Keys.D7 ||
        keyVal == Keys.D8 ||
        keyVal == Keys.D9 ||
        keyVal == Keys.NumPad0 ||
        keyVal == Keys.NumPad1 ||
        keyVal == Keys.NumPad2 ||
        keyVal == Keys.NumPad3 ||
        keyVal == Keys.NumPad4 ||
        keyVal == Keys.NumPad5 ||
        keyVal == Keys.NumPad6 ||
        keyVal == Keys.NumPad7 ||
        keyVal == Keys.NumPad8 ||
        keyVal == Keys.NumPad9 ||
        keyVal == Keys.Oemcomma ||
        keyVal == Keys.OemPeriod ||
        keyVal == Keys.Decimal ||
        keyVal == Keys.Delete ||
        keyVal == Keys.Back ||
        keyVal == Keys.Home ||
        keyVal == Keys.End ||
        keyVal == Keys.Left ||
        keyVal == Keys.Right)

      {
        return true;
      }
      return false;
    }

    // Check user input
    private bool EvaluateUserInput()
    {
      string text = Text;
      if (text.Length == 0)
      {
        return false;
      }

      // Both '.' and ',' become the culture separator; with separator ',' the text 1.5 becomes
      // 1,5.
      if (string.Compare(".", _decimalSeparator) != 0)
      {
        text = text.Replace(".", _decimalSeparator);
      }

      if (string.Compare(",", _decimalSeparator) != 0)
      {
        text = text.Replace(",", _decimalSeparator);
      }

      // Everything from the second separator on is cut off: 1.2.3 becomes 1.2, because Remove
      // drops all characters from that index.
      int firstDecSep = text.IndexOf(_decimalSeparator);

      if (firstDecSep >= 0)
      {
        int lastDecSep = 0;
        while ((lastDecSep = text.LastIndexOf(_decimalSeparator)) > firstDecSep)
        {
          text = text.Remove(lastDecSep);
        }
      }

      if (text.Length == 0)
      {
        return false;
      }
      // A trailing separator is dropped and a leading one gets a zero, so 1. becomes 1 and .5
      // becomes 0.5.
      if (text[text.Length - 1] == _decimalSeparator[0])
      {
        text = text.Remove(text.Length - 1);
      }
      if (text.Length == 0)
      {
        return false;
      }
      if (text[0] == _decimalSeparator[0])
      {
        text = text.Insert(0, "0");
      }
      try
      {
        // Results below 0.01 are raised to 0.01, as in the PenWidth setter.
        _penWidth = Convert.ToSingle(text);
        if (_penWidth < 0.01F)
        {
          _penWidth = 0.01F;
        }
      }
      catch (Exception ex)
      {
        // A parse failure is logged and returns false, leaving _penWidth unchanged and raising no
        // event.
        Logging.Log(this, "EvaluateUserInput", ex.Message, LoggingType.Error);
        return false;
      }
      return true;
    }

    #endregion Methods (8)
  }
}
