using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Controls.Design;


namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Default Numeric Editor.
	/// </summary>
	[Designer(typeof(NumericEditorDesigner))]
	[DefaultEvent("ValueChanged")]
	[ToolboxItem(true)]
	public class NumericEditor : UserControl, ISupportInitialize
	{
		#region fields
		/// <summary>
		/// Gap between the text editor and the numeric dropdown.
		/// </summary>
		private const int	skirtWidth					= 2;
		/// <summary>
		/// Gap between the text editor and the unit label.
		/// </summary>
		private const int	numOffset					= 3;
		/// <summary>
		/// indicates, whether the object is currently under editing by the visual or code editor.
		/// </summary>
		bool				isInitializing				= false;
		/// <summary>
		/// Indicates, whether the control is resizing its subcontrols internally.
		/// This could be made public, if needed.
		/// </summary>
		bool				isResizing					= false;
		/// <summary>
		/// Minimum value for the numeric value to be represented.
		/// </summary>
		double				minValue					= 0.0;
		/// <summary>
		/// Maximum value for the numeric value to be represented.
		/// </summary>
		double				maxValue					= 100.0;
		/// <summary>
		/// Number of decimal places.
		/// </summary>
		int				decimalPlaces								= -1;					// A negative value does not affect the display-setting of a unit.
		/// <summary>
		/// The value represented.
		/// </summary>
		double				currentValue				= 1.0;
		/// <summary>
		/// The unit used by this numeric editor.
		/// </summary>
		Unit				unit;
		/// <summary>
		/// Type of the numeric value.
		/// </summary>
		NumericValueType	valueType					= NumericValueType.Length;
		/// <summary>
		/// Indicates, that the editable text is being changed internally.
		/// </summary>
		bool				updatingText				= false;
		/// <summary>
		/// Indicates, whether the value has been changed by the user. This will cause the 
		/// ValueChanged event when the editor loses focus.
		/// </summary>
		protected bool		valueChanged;
		/// <summary>
		/// Indicates, whether the value is rounded to five digits.
		/// </summary>
		private bool		isRounding					= true;
		/// <summary>
		/// Indicates, whether the NumericDropDown has been displayed for the first time.
		/// </summary>
		private bool		suspendNumPropDropDownDispatch;
		/// <summary>
		/// Indicates, whether the numeric dropdown is shown.
		/// </summary>
		private bool		showNumericDropDown			= true;
		/// <summary>
		/// Visibility of the unit label.
		/// </summary>
		private LabelVisibility	labelVisibility;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ToolTip toolTip;
		private System.Windows.Forms.TextBox edtNum;
		private NumericDropDown numDropDown;
		private System.Windows.Forms.Panel panel;
		private System.Windows.Forms.Label lblUnit;
		#endregion
		#region construction & disposal
		/// <summary>
		/// Ctor.
		/// </summary>
		public NumericEditor()
		{
			this.InitializeComponent();
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			// Overrides the field initializer so a new editor starts as Common, which matches the
			// DefaultValue attribute on ValueType.
			this.valueType = NumericValueType.Common;
			// Only the unit is chosen here. Layout, context menu and unit label are first applied
			// by EndInit or by a setter running outside initialization.
			setUnits();
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null)
					this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion
		#region delegates and events
		/// <summary>
		/// Occurs when the <see cref="Value"/>-property is changing.
		/// </summary>
		[Description("Occurs when the property Value is changing.")]
		public event EventHandler ValueChanging;

		/// <summary>
		/// Occurs when the focus leaves the editor control and the property <see cref="Value"/> has changed.
		/// </summary>
		[Description("Occurs when the focus leaves the editor control and the property Value has changed.")]
		public event EventHandler ValueChanged;
		#endregion
		#region public interface
		/// <summary>
		/// The <see cref="double"/> value represented by this control. 
		/// </summary>
		/// <remarks>
		/// The <see cref="double"/> is always the default <see cref="Unit"/>.
		/// </remarks>
		[DefaultValue(1.0), Category("Numeric Value"), Browsable(true)]
		[Description("The numeric value represented by this control. Unit of value is always the default unit.")]
		public double Value
		{
			get
			{
				return this.currentValue;
			}
			set
			{
				// Clamps to [MinValue, MaxValue] but does not round, because rounding only happens
				// when text is parsed. The text is rewritten under the updatingText guard, so
				// assigning Value raises neither ValueChanging nor ValueChanged.
				currentValue = value;
				if (value > maxValue)
					currentValue = maxValue;
				else
				if (value < minValue)
					currentValue = minValue;
				showCurrentValue();
			}
		}


		/// <summary>
		/// Type of the <see cref="Unit"/> presented in this object.
		/// </summary>
		[Browsable(true), DefaultValue(NumericValueType.Common), Category("Numeric Value")]
		[Description("Specifies the type of the numeric value edited by this control.")]
		public NumericValueType ValueType
		{
			get
			{
				return this.valueType;
			}
			set
			{
				if (this.valueType != value)
				{
					// A new type replaces the unit with a fresh one, so a presentation chosen
					// earlier through the context menu is not carried over. During initialization
					// the visual refresh is left to EndInit.
					this.valueType = value;
					this.setUnits();
					if(!isInitializing)
					{
						this.HandleVisualsOnSettingsChanged();
						this.ContextMenu = this.createPrecedenceMenu();
						this.showUnitDescription();
					}
				}
			}
		}


		/// <summary>
		/// Minimum value for this control. Unit is the default unit.
		/// </summary>
		[Browsable(true), DefaultValue(0.0), Category("Numeric Value")]
		[Description("The minimum value allowed for this control. The unit is the default unit.")]
		public double MinValue
		{
			get
			{
				return Convert.ToDouble(minValue);
			}
			set
			{
				// While initializing, only the limit is stored. Value is clamped against it on its
				// next assignment or parse.
				minValue = value;
				if (!this.isInitializing && currentValue < minValue)
				{
					this.currentValue = minValue;
					this.showCurrentValue();
				}
			}
		}


		/// <summary>
		/// Maximum value for this control. Unit is the default unit.
		/// </summary>
		[Browsable(true), DefaultValue(100.0), Category("Numeric Value")]
		[Description("The maximum value allowed for this control. The unit is the default unit.")]
		public double MaxValue
		{
			get
			{
				return Convert.ToDouble(maxValue);
			}
			set
			{
				maxValue = value;
				if (!this.isInitializing && currentValue > maxValue)
				{
					this.currentValue = maxValue;
					this.showCurrentValue();
				}
			}
		}


		/// <summary>
		/// Indicates, whether the value may be changed by the user.
		/// </summary>
		[Browsable(true), DefaultValue(true), Category("Numeric Value")]
		[Description("Indicating whether the numeric value is editable or not.")]
		public bool Editable
		{
			get
			{
				return this.edtNum.Enabled;
			}
			set
			{
				this.edtNum.Enabled = value;
				this.numDropDown.Enabled = value;
				if (!ShowNumericDropDown)
					this.numDropDown.Visible = false;
			}
		}


		/// <summary>
		/// Number of decimal places. A negative value does not affect the display-setting of a unit.
		/// </summary>
		[Description("Number of decimal places that may override the unit's setting when being >= 0.")]
		[Browsable(true), DefaultValue(-1), Category("Numeric Value")]
		public int DecimalPlaces
		{
			get
			{
				return this.decimalPlaces;
			}
			set
			{
				if (decimalPlaces != value)
				{
					decimalPlaces = value;
					if (!this.isInitializing)
						this.showUnitDescription();
				}
			}
		}


		/// <summary>
		/// Indicating whether to round the numeric value to five digits.
		/// </summary>
		/// <remarks>
		/// Lock satellite file function was rounding the waterdepth to five digits to avoid problems, e.g. 1.1e-33, when writing all numbers.
		/// </remarks>
		/// <seealso cref="Value"/>
		[Browsable(true), DefaultValue(true), Category("Numeric Value")]
		[Description("Indicating whether to round the numeric value to five digits.")]
		public bool RoundValue
		{
			get
			{
				return isRounding;
			}
			set
			{
				// Read only by setCurrentValue, so it affects values parsed from the text box
				// (typed, or written by the trackbar), never a direct Value assignment.
				this.isRounding = value;
			}
		}
		/// <summary>
		/// Sets the width of the panel holding the label showing the current unit.
		/// </summary>
		[Browsable(true), DefaultValue(32), Category("Appearance")]
		[Description("The width of the label displaying the unit.")]
		public int LabelWidth 
		{ 
			get
			{
				return this.panel.Width;
			}
			set
			{
				if (this.panel.Width != value)
				{
					// The panel width enters the text box width calculation in
					// HandleVisualsOnSettingsChanged. The panel keeps its right edge.
					this.panel.Left -= value - this.panel.Width;
					this.panel.Width = value;
					if (!this.isInitializing)
						this.HandleVisualsOnSettingsChanged();
				}
			}   
		}


		/// <summary>
		/// Set a <see cref="LabelVisibility"/>.
		/// </summary>
		/// <remarks>
		/// The default behaviour for <see cref="LabelVisibility"/> is to hide the label for <see cref="NumericValueType"/> "<c>Common</c>".
		/// </remarks>
		[Browsable(true), Category("Appearance"), DefaultValue(LabelVisibility.Default)]
		[Description("Defines the label's visibility. Default behaviour will hide the label for 'NumericValueType.Common'.")]
		public LabelVisibility LabelVisibility
		{
			get
			{
				return this.labelVisibility;
			}
			set
			{
				if (this.labelVisibility != value)
				{
					this.labelVisibility = value;
					if (!this.isInitializing)
						this.HandleVisualsOnSettingsChanged();
				}
			}
		}


		/// <summary>
		/// Indicating whether to show a <see cref="NumericDropDown"/>-control to adjust the value using a trackbar.
		/// </summary>
		[Browsable(true), DefaultValue(true), Category("Appearance")]
		[Description("Indicating whether to show a numeric-dropdown-control to adjust the value using a trackbar.")]
		public bool ShowNumericDropDown
		{
			get
			{
				return this.showNumericDropDown;
			}
			set
			{
				showNumericDropDown = value;
				this.numDropDown.Visible = showNumericDropDown;
			}
		}
		#endregion


		/// <summary>
		/// Return the font's height. Returns 16 for no font or font info is missing.
		/// </summary>
		[Browsable(false)]
		internal int TextRowHeight
		{
			get
			{
				if (this.edtNum == null || this.edtNum.Font == null)
					return 16;

				return this.edtNum.Font.FontFamily.GetCellAscent(this.edtNum.Font.Style) + 1 + skirtWidth;
			}
		}


		#region methods
		/// <summary>
		/// Causes the editor to select the numeric part of the shown text.
		/// </summary>
		public void SelectText()
		{
			this.edtNum.SelectAll();
		}


		/// <summary>
		/// Updates the control. Can be public to call it from the outside if global units change.
		/// </summary>
		public void OnUnitSettingsChanged()
		{
			this.setUnits();
			// Need to call this to get the stuff displayed correctly, otherwise
			// a later call to Number will display incorrect values until text box
			// loses focus and the FireValueChanged event gets called which calls this method again.
			showCurrentValue();
			if (!this.isInitializing)
			{
				this.HandleVisualsOnSettingsChanged();
				this.ContextMenu = this.createPrecedenceMenu();
				this.showUnitDescription();
			}
		}


		/// <summary>
		/// Store or alter a <see cref="Torvolio.CyUtil.Unit"/>'s format as default presentation format in <see cref="Torvolio.CyUtil.Unit.PresentationDescription"/>.
		/// </summary>
		public void SetPreferredUnitDescription(byte descriptionId)
		{
			// If the lookup returns null, the presentation stays unchanged.
			UnitDescription ud = this.unit.Descriptions[descriptionId];
			if (ud != null)
			{
				this.unit.SetPresentationDescription(ud.ID);
				if (!this.isInitializing)
					this.showUnitDescription();
			}
		}
		#endregion


		#region properties/methods needed for transparent-background-support
		/// <summary>
		/// Background color of this control.
		/// </summary>
		/// <remarks>
		/// This sets the background color of the edit area: partially standing out of its background.
		/// To get a transparent-looking background, the background has to be set, e.g., to same color as the panel containing this control.
		/// </remarks>
		[Category("Appearance"), Browsable(true), Description("The BackColor of this control.")]
		public override System.Drawing.Color BackColor
		{
			get
			{
				return base.BackColor;
			}
			set
			{
				// The unit label follows the control's back color so the label area matches the
				// edit area.
				lblUnit.BackColor = value;
				base.BackColor = value;
			}
		}
		#endregion
		#region Implementation of ISupportInitialize
		public void BeginInit()
		{
			// While set, setters only store values and OnTextChanged ignores text changes.
			this.isInitializing = true;
		}


		public void EndInit()
		{
			this.isInitializing = false;
			// Applies what the setters deferred. The menu is built before showUnitDescription so
			// that the current entry can be ticked in it.
			this.HandleVisualsOnSettingsChanged();
			this.ContextMenu = this.createPrecedenceMenu();
			this.showUnitDescription();
		}
		#endregion
		#region misc. internal functions
		/// <summary>
		/// Determines the visibility of the two subcontrols, sizes and positions them appropriately.
		/// </summary>
		private void HandleVisualsOnSettingsChanged()
		{
			this.SuspendLayout();

			bool showDescriptionLabel = false;

			// Default shows the label for every value type except Common.
			switch(this.labelVisibility)
			{
				case LabelVisibility.Always:
					showDescriptionLabel = true;
					break;
				case LabelVisibility.Never:
					showDescriptionLabel = false;
					break;
				default:
					showDescriptionLabel = (this.valueType != NumericValueType.Common);
					break;
			}

			this.lblUnit.Visible = showDescriptionLabel;

			if (showDescriptionLabel)
			{
				if (this.showNumericDropDown)
				{
                    // Example: Width 120, dropdown 16 and LabelWidth 32 give 120 - 2 - 16 - 3 - 32
                    // = 67 for the text box.
                    this.edtNum.Width =
                        this.Width - skirtWidth - this.numDropDown.Width - numOffset - this.panel.Width;
				}
				else
				{
                    this.edtNum.Width = this.Width - numOffset - this.panel.Width;
				}
			}
			else
			{
				if (this.showNumericDropDown)
				{
					this.edtNum.Width = this.Width - skirtWidth - this.numDropDown.Width;
				}
				else
				{
					this.edtNum.Width = this.Width;
				}
			}

			// The dropdown sits skirtWidth pixels right of the text box. The unit panel is not
			// moved here.
			if (this.showNumericDropDown)
				this.numDropDown.Left = this.edtNum.Right + skirtWidth;

			this.panel.Visible = showDescriptionLabel;

			// ResumeLayout(false) followed by PerformLayout gives one layout pass after all widths
			// are set.
			this.ResumeLayout(false);
			this.PerformLayout();
		}


		/// <summary>
		/// Displays the valid <see cref="UnitDescription"/>, uom.Token, inside the tiny label control.
		/// </summary>
		private void showUnitDescription()
		{
			// Shows "??" when there is no unit or no presentation description.
			if ((this.unit != null) && (this.unit.PresentationDescription != null))
				this.lblUnit.Text = this.unit.PresentationDescription.Token;
			else
				this.lblUnit.Text = "??";
			// The presentation may have changed, so the menu ticks are resynced and the value is
			// reformatted.
			checkPresident();
			this.showCurrentValue();
		}


		/// <summary>
		/// Display the current <see cref="Value"/> at the specified <see cref="DecimalPlaces"/> at the <see cref="UnitDescription"/>'s value.
		/// </summary>
		private void showCurrentValue()
		{
			// The flag marks the text change as programmatic so OnTextChanged does not count it as
			// a user edit. The finally block clears it even on an exception.
			if (this.updatingText)			// Suppress event processing...
				return;
			this.updatingText = true;
			try
			{
				this.edtNum.Text = this.getCurrentValue();
			}
			finally
			{
				this.updatingText = false;
			}
		}


		/// <summary>
		/// Parse the input string and compute the default <see cref="Value"/>.
		/// </summary>
		private void setCurrentValue()
		{
			// The local shadows the field. The field is only written after conversion and
			// clamping.
			double currentValue;
			try
			{
				// Imperial presentation is parsed by the unit. Any other text goes through
				// TextCalculator.
				if (unit.ShouldBeFormattedImperial)
				{
					currentValue = this.unit.ParseImperialString(this.edtNum.Text);
				}
				else
				{

					TextCalculatorResult parseResult;

					currentValue = TextCalculator.Calculate(this.edtNum.Text, out parseResult);

					if (parseResult != TextCalculatorResult.Success)
					{
						// Set to previous value (presented, as the text is: it is converted below)
						currentValue = this.unit.GetPresentationValue(this.currentValue);
					}
				}
			}
			catch (Exception ex)
			{
				// Any parse exception, including a missing unit, is logged as a warning and the
				// previous value is kept.
				Logging.Log(this, "SetCurrentValue", ex.ToString(), LoggingType.Warning);
				currentValue = this.currentValue;
			}

			// The parsed number is in the presented unit while the limits are in the default unit,
			// so it must be converted before clamping.
			if (unit != null)
				this.currentValue = unit.GetDefaultValue(currentValue);
			else
				this.currentValue = currentValue;

			if (this.currentValue > maxValue)
				this.currentValue = maxValue;
			else
			if (this.currentValue < minValue)
				this.currentValue = minValue;

			// Round the value, because this numeric editor is used to edit water depths and plenty files will be written out...

			if (this.isRounding && this.presidentAllowsRounding())
				this.currentValue = Util.Round(this.currentValue, 5);
		}
		/// <summary>
		/// Returns the current <see cref="Value"/> formatted at the specified <see cref="DecimalPlaces"/> in the <see cref="UnitDescription"/>'s presentation.
		/// </summary>
		private string getCurrentValue()
		{
			try
			{
				// A formatting failure, such as a missing unit, leaves the text box empty instead
				// of throwing.
				return this.unit.FormatValue(this.currentValue, false, this.decimalPlaces);
			}
			catch
			{
				return string.Empty;
			}
		}


		/// <summary>
		/// Returns true, if the president wants us to round the value, e.g. while using decimeters -- which will cause round errors.
		/// </summary>
		private bool presidentAllowsRounding()
		{
			// Rounding is skipped unless the unit presents its default description or a factor it
			// flags as safely divisible.
			return (this.unit.PresentingDefaultDescription || this.unit.PresentingFactorIsSafelyDivisible);
		}


		/// <summary>
		/// Get the <see cref="Unit"/> that we will use and present.
		/// </summary>
		private void setUnits()
		{
			// There are two conditions that we need to cover here: either the Units are simply bad (because 
			// the entry exists, but it is the wrong thing or because it maps to a wrong place) and the case
			// where someone puts in old, pre-release Metadata information that directs us to the wrong place.

			try
			{
				// Units is indexed by the integer value of NumericValueType. A missing table or an
				// index past its end falls back to a dummy unit.
				if ((GlobalConfig.Units != null)
					&& (GlobalConfig.Units.Length > 0)
					&& ((int)valueType < GlobalConfig.Units.Length)
					)
				{
					// e.g. LengthUnits will be the "meter-descending 1,0,-1" unit.
					this.unit = (Unit)GlobalConfig.Units[(int)valueType].Clone();
				}
				else
				{
					this.unit = Unit.CreateDummyUnit();
				}
			}
			catch
			{
				// Any exception while fetching or cloning also yields the dummy unit.
				this.unit = Unit.CreateDummyUnit();
			}
		}


		/// <summary>
		/// Create a context menu from our units -- or null, if no descriptions are possible.
		/// </summary>
		private ContextMenu createPrecedenceMenu()
		{
			// Returning null clears the ContextMenu property of the control.
			if ((unit == null) || (unit.Descriptions.Count <= 0))
				return null;

			ContextMenu menu = new ContextMenu();
			foreach (UnitDescription d in this.unit.Descriptions)
			{
				// Items carry the localized name, and OnPrecedenceMenuClicked and checkPresident
				// look descriptions up by that text, so Descriptions must resolve localized names.
				MenuItem item = menu.MenuItems.Add(d.LocalizedName, new EventHandler(this.OnPrecedenceMenuClicked));
				if (d == unit.PresentationDescription)
				{
					item.Checked = true;
				}
			}
			return menu;
		}


		/// <summary>
		/// Resyncs the menu check marks with the unit's presentation description. Items whose text
		/// matches no description keep their state.
		/// </summary>
		private void checkPresident()
		{
			if ((this.ContextMenu == null) || (this.unit == null) || this.unit.Descriptions.Count <= 0)
				return;

			foreach (MenuItem item in this.ContextMenu.MenuItems)
			{
				if ((item == null) || (item.Text == null))
					continue;

				UnitDescription d = this.unit.Descriptions[item.Text];
				if (d != null)
				{
					if (d == this.unit.PresentationDescription)
					{
						item.Checked = true;
					}
					else
					{
						item.Checked = false;
					}
				}
			}
		}
		#endregion

		#region event occurrence
		/// <summary>
		/// Fires the <see cref="ValueChanging"/> event.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void FireValueChanging(System.EventArgs e)
		{
			// Parses the text first so ValueChanging handlers read the new Value. This runs on
			// every user text change, not only when focus leaves.
			this.setCurrentValue();

			if (ValueChanging != null)
			{
				ValueChanging(this, e);
			}
		}


		/// <summary>
		/// Fires the <see cref="ValueChanged"/> event.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void FireValueChanged(System.EventArgs e)
		{
			// Rewrites the text in the unit's format, so the box shows the clamped and rounded
			// value before handlers run.
			showCurrentValue();
			if (ValueChanged != null)
			{
				ValueChanged(this, e);
			}
		}


		protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
		{
			// isResizing stops OnControlSizeChanged from relaying out subcontrols while the base
			// class scales them.
			this.isResizing = true;

			try
			{
				base.ScaleControl(factor, specified);
			}
			finally
			{
				this.isResizing = false;
			}
		}


		protected override void ScaleCore(float dx, float dy)
		{
			this.isResizing = true;
			try
			{
				base.ScaleCore (dx, dy);
			}
			finally
			{
				this.isResizing = false;
			}
		}
		#endregion

		#region event handling
		private void OnTextEditorEnter(object sender, EventArgs e)
		{
			// Clearing the flag on entry limits ValueChanged to edits made during this focus.
			valueChanged = false;
			edtNum.SelectAll();
		}


		private void OnTextEditorLeave(object sender, EventArgs e)
		{
			if (valueChanged)
			{
				this.FireValueChanged(e);
				valueChanged = false;
			}
		}


		private void OnTextChanged(object sender, System.EventArgs e)
		{
			// Ignores changes during initialization and text written by showCurrentValue.
			if ((isInitializing) || (updatingText))
				return;

			this.valueChanged = true;

			FireValueChanging(e);
		}


		private void OnNumericDropDownPopupOpening(object sender, EventArgs e)
		{
			if (!ShowNumericDropDown)
				return;

			// The flag keeps Scroll subscribed once per popup. The closing handler unsubscribes
			// and clears it.
			if (!suspendNumPropDropDownDispatch)
			{
				numDropDown.TrackBar.Scroll += this.OnValueChangedUsingTrackbar;
				suspendNumPropDropDownDispatch = true;
			}
			// Maps Value to the trackbar's 0..100 as a percentage of the range. Example: min 0,
			// max 50 and value 12.5 give 25.
			numDropDown.TrackBar.Value = Util.RoundToInt(((currentValue - minValue) / (maxValue - minValue)) * 100);
		}


		private void OnNumericDropDownPopupClosed(object sender, EventArgs e)
		{
			// Sure, the value changes here, too. But the user might have changed it inside the
			// dropdown part, as well, without scrolling the track bar. 
			if (this.valueChanged)
			{
				this.FireValueChanged(e);
				valueChanged = false;
			}

			// Discard the scroll event
			if (suspendNumPropDropDownDispatch)
			{
				numDropDown.TrackBar.Scroll -= this.OnValueChangedUsingTrackbar;
				suspendNumPropDropDownDispatch = false;
			}
		}


		private void OnValueChangedUsingTrackbar(object sender, EventArgs e)
		{
			// Takes min & max value into account
			currentValue = minValue + (((maxValue - minValue) * numDropDown.TrackBar.Value) / 100.0);
			// Set without the updatingText guard, so OnTextChanged marks the value changed and
			// re-parses this text. The stored value becomes the parsed, clamped and rounded one,
			// and ValueChanged fires when the popup closes.
			edtNum.Text = getCurrentValue();
		}


		/// <summary>
		/// On control resize, refresh the text.
		/// </summary>
		private void OnControlSizeChanged(object sender, EventArgs e)
		{
			// Relayout is skipped while initializing or scaling.
			if (!(isInitializing || isResizing))
				this.HandleVisualsOnSettingsChanged();
		}


		private void OnPrecedenceMenuClicked(object sender, EventArgs e)
		{
			MenuItem m = sender as MenuItem;
			if ((m != null) && (m.Text != null))
			{
				// Switching the presentation changes only how Value is shown, not Value itself.
				UnitDescription ut = this.unit.Descriptions[m.Text];
				if (ut != null)
				{
					this.unit.SetPresentationDescription(ut.ID);
					this.showUnitDescription();
				}
			}
		}
		#endregion

		protected virtual void edtNum_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
		{
			// 13 is the Enter key code. EnterPressed is raised with null event args and does not
			// raise ValueChanged.
			if (e.KeyValue == 13)
			{
				if (this.EnterPressed != null)
					EnterPressed(this, null);
			}
		}

		/// <summary>
		/// Occurs when the Enter key is pressed inside the editor control.
		/// </summary>
		[Description("Occurs when the focus leaves the editor control and the property Value has changed.")]
		public event EventHandler		EnterPressed;

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NumericEditor));
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.lblUnit = new System.Windows.Forms.Label();
			this.edtNum = new System.Windows.Forms.TextBox();
			this.panel = new System.Windows.Forms.Panel();
			this.numDropDown = new NumericDropDown();
			this.panel.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblUnit
			// 
			resources.ApplyResources(this.lblUnit, "lblUnit");
			this.lblUnit.Name = "lblUnit";
			this.toolTip.SetToolTip(this.lblUnit, resources.GetString("lblUnit.ToolTip"));
			// 
			// edtNum
			// 
			resources.ApplyResources(this.edtNum, "edtNum");
			this.edtNum.Name = "edtNum";
			this.edtNum.TextChanged += new System.EventHandler(this.OnTextChanged);
			this.edtNum.Enter += new System.EventHandler(this.OnTextEditorEnter);
			this.edtNum.Leave += new System.EventHandler(this.OnTextEditorLeave);
			this.edtNum.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.edtNum_PreviewKeyDown);
			// 
			// panel
			// 
			this.panel.Controls.Add(this.lblUnit);
			resources.ApplyResources(this.panel, "panel");
			this.panel.Name = "panel";
			// 
			// numDropDown
			// 
			this.numDropDown.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
			this.numDropDown.FlatAppearance.BorderSize = 0;
			this.numDropDown.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control;
			this.numDropDown.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control;
			resources.ApplyResources(this.numDropDown, "numDropDown");
			this.numDropDown.Name = "numDropDown";
			this.numDropDown.ShowArrow = false;
			this.numDropDown.SplitButton = false;
			this.numDropDown.SplitSectionWidth = 12;
			this.numDropDown.TabStop = false;
			this.numDropDown.UseVisualStyleBackColor = true;
			this.numDropDown.PopupOpening += new System.EventHandler(this.OnNumericDropDownPopupOpening);
			this.numDropDown.PopupClosed += new System.EventHandler(this.OnNumericDropDownPopupClosed);
			// 
			// NumericEditor
			// 
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.numDropDown);
			this.Controls.Add(this.panel);
			this.Controls.Add(this.edtNum);
			this.Name = "NumericEditor";
			resources.ApplyResources(this, "$this");
			this.Resize += new System.EventHandler(this.OnControlSizeChanged);
			this.panel.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
