using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.CyGUI.Controls.Design;

namespace Brivelin.CyGUI.Controls
{
	/// <summary>
	/// The <see cref="NumericEditor"/> control is a UserControl that allows formatted numeric data
	/// to be entered by a user. the editor is able to convert to metric/imperial formats and uses the fractional 
	/// system for imperial values in small scales.
	/// </summary>
	[DefaultEvent("ValueChanged")]
	[ToolboxItem(true)]
	[Designer(typeof(NumericEditorDesigner))]
	public class NumericEditor : System.Windows.Forms.UserControl, ISupportInitialize
	{
		#region Fields
		
		private System.ComponentModel.Container components = null;
		private ToolTip toolTip;
		
		private bool initializing;
		private bool updatingText;
		
		private LabelVisibility labelVisibility = LabelVisibility.Default;
		
		private double minValue = 0;
		private double maxValue = 100;
		private int decimalPlaces = -1;

		private double value = 1;
		private NumericValueType valueType = NumericValueType.Length;
		private UltraTextEditor textEditor;
		private System.Windows.Forms.Label labelUnit;
		private System.Windows.Forms.Panel panelUnitLabel;
		
		private Unit unit;
		
		private bool valueChanged;

		
		private const int VALUE_OFFET = 0;

		private const int UNIT_LABEL_WIDTH = 0;  // width of unit label
		private const int UNIT_LABEL_LEFT = 3;


        private bool roundValue = true;

        private readonly TrackBar m_TrackBarValue;

		#endregion


		/// <summary>
		/// Constructs a new <see cref="NumericEditor"/>.
		/// </summary>
		public NumericEditor()
		{
			// The designer wires the text editor's events here, so the fields and handlers below
			// must exist before any property setter runs.
			InitializeComponent();

			//control supports transparancy
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);

			//trackbar values
            m_TrackBarValue = new TrackBar();
            m_TrackBarValue.Orientation = Orientation.Vertical;
			m_TrackBarValue.Size = new Size(16, 80);
			m_TrackBarValue.Minimum = 0;
			m_TrackBarValue.Maximum = 100;
			m_TrackBarValue.TickFrequency = 5;
			m_TrackBarValue.LargeChange = 5;
            m_TrackBarValue.SmallChange = 1;
            m_TrackBarValue.Scroll += new EventHandler(trackBarValue_Scroll);
            
			valueType = NumericValueType.Common;
			// The unit is cloned so that switching the presentation unit from the context menu
			// changes only this editor and never the shared entry in GlobalConfig.Units.
			unit = (Unit) GlobalConfig.Units[(int) valueType].Clone();
		}


		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion



		#region Events
		
		/// <summary>
		/// Occurs when the property <see cref="Value"/> is changing.
		/// </summary>
		[Description("Occurs when the property Value is changing.")]
		public event EventHandler ValueChanging;
		
		
		/// <summary>
		/// Occurs when the focus leaves the editor control and the property <see cref="Value"/> has changed.
		/// </summary>
		[Description("Occurs when the focus leaves the editor control and the property Value has changed.")]
		public event EventHandler ValueChanged;
		
		#endregion


		#region Control Properties
		
		/// <summary>
		/// The numeric value represented by this control. Unit of value is always the default unit.
		/// </summary>
		[Category("Numeric Value"), DefaultValue(1.0), 
		Description("The numeric value represented by this control. Unit of value is always the default unit."),
		Browsable(true)]
		public double Value
		{
			get 
			{ 
				return this.value; 
			}
			set 
			{ 
                // The value is stored in the default unit and clamped to [MinValue, MaxValue];
                // with min 0 and max 100, setting 250 stores 100.
                this.value = value;

                if (value > maxValue) this.value = maxValue;
                else if (value < minValue) this.value = minValue;
                
                // Writing the text goes through the updatingText guard, so setting Value from code
                // never raises ValueChanging or ValueChanged.
                InternalSetValueText();
            }
		}

		
		/// <summary>
		/// Specifies the type of the numeric value edited by this control.
		/// </summary>
		[Description("Specifies the type of the numeric value edited by this control."), Browsable(true),
		Category("Numeric Value"), DefaultValue(NumericValueType.Common)]
		public NumericValueType ValueType
		{
			get { return valueType; }
			set 
			{ 
				if (valueType != value) 
				{
					valueType = value;
					// The unit is re-cloned for the new type, which resets any presentation unit
					// the user picked from the context menu.
					unit = (Unit) GlobalConfig.Units[(int) valueType].Clone();

					// While initializing, label, menu and text are left alone and EndInit rebuilds
					// all three at once.
					if (!initializing) 
					{   // indicating that we are not in an initialization process
						InternalSetLabelText();
						this.ContextMenu = GetUnitContextMenu();
						DataBind();
					}
				}
			}
		}

		/// <summary>
		/// The minimum value allowed for this control. The unit is the default unit.
		/// </summary>
        [DefaultValue(0.0), Category("Numeric Value"), 
		Description("The minimum value allowed for this control. The unit is the default unit."), Browsable(true)]
		public double MinValue
		{
			get { return System.Convert.ToDouble(minValue); }
			set
			{
				// Changing the bounds does not re-clamp the current value; only the next set or
				// edit applies them.
				minValue = value;
			}
		}


		/// <summary>
		/// The maximum value allowed for this control. The unit is the default unit.
		/// </summary>
		[DefaultValue(100.0), Category("Numeric Value"), Browsable(true), 
		Description("The maximum value allowed for this control. The unit is the default unit.")]
		public double MaxValue
		{
			get { return System.Convert.ToDouble(maxValue); }
			set
			{
				maxValue = value;
			}
		}

        /// <summary>
        /// Indicating whether the numeric value is editable or not.
        /// </summary>
        [Description("Indicating whether the numeric value is editable or not."), Browsable(true),
        Category("Numeric Value"), DefaultValue(true)]
        public bool Editable
        {
            get { return textEditor.Enabled; }
            set { textEditor.Enabled = value; }
        }

		/// <summary>
		/// Number of decimal places that may override the unit's setting when being &gt;= 0.
		/// </summary>
		[DefaultValue(-1), Browsable(true), Category("Numeric Value"),
		Description("Number of decimal places that may override the unit's setting when being >= 0.")]
		public int DecimalPlaces 
		{
			get { return decimalPlaces; }
			set 
			{ 
				if (decimalPlaces != value) 
				{
					decimalPlaces = value;
					if (!initializing) DataBind();
				}
			}
		}

        /// <summary>
        /// Indicating whether to round the numeric value to five digits.
        /// </summary>
        [DefaultValue(true), Browsable(true), Category("Numeric Value"),
        Description("Indicating whether to round the numeric value to five digits.")]
        public bool RoundValue
        {
            get { return roundValue; }
            set
            {
                roundValue = value;
            }
        }

        #endregion

		#region Control Extended Properties

		/// <summary>
		/// The width of the label displaying the unit.
		/// </summary>
		[Browsable(true), DefaultValue(32),
		Category("Appearance"), Description("The width of the label displaying the unit.")]
		public int LabelWidth
		{
			get { return  panelUnitLabel.Width; }
			set
			{
				if (panelUnitLabel.Width != value)
				{
					panelUnitLabel.Width = value;
					if (!initializing) InternalSetLabelText();
				}
			}
		}

		
		/// <summary>
		/// Defines the label's visibility. Default behaviour will hide the label for 'NumericValueType.Common'.
		/// </summary>
		[Browsable(true), DefaultValue(LabelVisibility.Default),
		Category("Appearance"), Description("Defines the label's visibility. Default behaviour will hide the label for 'NumericValueType.Common'.")]
		public LabelVisibility LabelVisibility 
		{
			get { return labelVisibility; }
			set
			{
                if (labelVisibility != value)
				{
                    labelVisibility = value;
					if (!initializing) InternalSetLabelText();
				}
			}
		}
		#endregion

		#region Internal Properties
		[Browsable(false)]
		internal int BestWidth
		{
			get
			{
				// The result is the font's cell ascent in pixels plus three, with 16 when
				// there is no editor or font.
				if ((textEditor == null) || (textEditor.Font == null)) return 16;
				else return textEditor.Font.Height * textEditor.Font.FontFamily.GetCellAscent(textEditor.Font.Style) / textEditor.Font.FontFamily.GetLineSpacing(textEditor.Font.Style) + 1 + 2;
			}
		}

		#endregion

		#region Public Methods
		
		/// <summary>
		/// Selects all the text in the control.
		/// </summary>
		public void SelectText()
		{
			textEditor.SelectAll();
		}

		#endregion


		#region Rendering
		
		/// <summary>
		/// The BackColor of this control.
		/// </summary>
		[Category("Appearance"),Description("The BackColor of this control."), Browsable(true)]
		public override Color BackColor
		{
			get { return base.BackColor; }
			set
			{   // overriding BackColor
				labelUnit.BackColor = value; // transparent
				base.BackColor = value; // outside color is normal background color
			}
		}

		#endregion


		#region ISupportInitialize Members

		/// <summary>
		/// Notifies the control that it has entered the initialization phase.
		/// In meanwhile all updates that would normally be triggered by setting properties
		/// will not execute until <see cref="EndInit"/> is called.
		/// </summary>
		public void BeginInit()
		{
			initializing = true;
		}

		/// <summary>
		/// Notifies the control that it has left the initialization phase.
		/// In meanwhile all updates that are normally triggered by setting properties will
		/// execute.
		/// </summary>
		public void EndInit()
		{
			// The flag is cleared first because InternalSetLabelText, the context menu and
			// DataBind are all skipped or behave differently while it is set.
			initializing = false;
			
			InternalSetLabelText();
			this.ContextMenu = GetUnitContextMenu();
			DataBind();
		}

		#endregion

		
		#region Intializing Methods
		
		/// <summary>
		/// Updates the controls rendering.
		/// </summary>
		private void InternalSetLabelText()
		{
			bool visible = false;
			// Default hides the unit label only for NumericValueType.Common and shows it for every
			// other type.
			switch (labelVisibility)
			{
				case LabelVisibility.Default:
				{
					if (valueType == NumericValueType.Common) 
					{ 
						visible = false; 
					} 
					else 
					{ 
						visible = true; 
					} 
					break;
				}
				case LabelVisibility.Never: visible = false;
					break;
				case LabelVisibility.Always: visible = true;
					break;
			}
			
			labelUnit.Visible = visible;
			
			if (visible) 
			{
				// When the label shows, the text editor gives up the panel width plus the left
				// gap; with a control 100 wide and a panel 32 wide the editor is 65 wide.
				textEditor.Width = this.Width - UNIT_LABEL_LEFT - panelUnitLabel.Width; // label width
			}
			else 
			{
				textEditor.Width =this.Width;
			}

			panelUnitLabel.Visible = visible;
		}

		
		private void DataBind()
		{
			// update label
			labelUnit.Text = unit.PresentationDescription.Token;
			
			// Menu checks are refreshed before the text is reformatted so both reflect the same
			// presentation unit.
			InternalUpdateContextMenu();
			InternalSetValueText();
		}
		
		
		private void InternalSetValueText()
		{
			// This guard stops the TextChanged raised by the assignment below from reparsing the
			// text it just wrote.
			if (updatingText) return;
			
			updatingText = true;
			textEditor.Text = GetFormattedValue();
			updatingText = false;
		}

		
		/// <summary>
		/// Parses the edited text into the presentation unit, converts it to the default unit,
		/// clamps it and optionally rounds it. Text that fails to parse leaves the last value as it
		/// was.
		/// </summary>
		private void OnValueSet()
		{
			double newValue;
			TextCalculatorResult result = TextCalculatorResult.Success;

			try
			{
				if (unit.ShouldBeFormattedImperial)
				{
					newValue = unit.ParseImperialString(textEditor.Text);
				}
				else
				{
					newValue = TextCalculator.Calculate(textEditor.Text, ref result);
					if (result != TextCalculatorResult.Success)
					{
						// A failed calculation leaves the previous value, converted back to the
						// presentation unit because it still passes through GetDefaultValue below.
						newValue = unit.GetPresentationValue(value);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Failed to evaluate the entered value.", ex.ToString(), LoggingType.Error);
				newValue = unit.GetPresentationValue(value);
			}

			// Clamping happens after conversion because MinValue and MaxValue are in the default
			// unit.
			value = unit.GetDefaultValue(newValue);

			if (value > maxValue) 
			{ 
				value = maxValue;
			} 
			else if (value < minValue) 
			{ 
				value = minValue;
			}

            if (roundValue)
            {
                // Rounding to five places happens only when the presentation unit is the default
                // one or its factor divides safely, so converted values are not rounded.
                if (ShouldValueBeRounded())
                    value = Util.Round(value, 5);
            }
		}

		
		private string GetFormattedValue()
		{
			if (decimalPlaces >= 0)
			{
				// A non-negative DecimalPlaces overrides the unit's own format; 2 gives "F2", so
				// 3.14159 shows as 3.14.
				string format = string.Format("F{0}", decimalPlaces);
				return unit.GetPresentationValue(value).ToString(format);
			}
			else 
			{
				return unit.FormatValue(value, false);
			}
		}
        
		
		private bool ShouldValueBeRounded()
		{
			if (unit.PresentingDefaultDescription) return true;
			return unit.PresentingFactorIsSafelyDivisible;
		}

		
		private ContextMenu GetUnitContextMenu()
		{
			// With one description or none there is nothing to switch, so no context menu is
			// attached.
			if (unit.Descriptions.Count <= 1) return null;
			
			ContextMenu cm = new ContextMenu();
			foreach (UnitDescription description in unit.Descriptions)
			{
				MenuItem item = cm.MenuItems.Add(description.LocalizedName, new EventHandler(OnContextMenuItemClick));
				if (description == unit.PresentationDescription) 
				{ 
					item.Checked = true;  // checking description being used for presentation
				}
			}
			return cm;
		}

		
		private void InternalUpdateContextMenu()
		{
			if (ContextMenu != null)
				foreach (MenuItem item in ContextMenu.MenuItems)
					if (item != null)
						if (item.Text != null)
						{
							// Menu items are matched to descriptions by their displayed localized
							// name.
							UnitDescription description = unit.Descriptions[item.Text];
							if (description != null)
								if (description == unit.PresentationDescription) 
								{	
									item.Checked = true;  // checking description being used for presentation
								}
								else 
								{
									item.Checked = false;// unchecking description
								}
						}
		}
		#endregion


		#region OverWriteables

		/// <summary>
		/// Raises the <see cref="ValueChanging"/> event.
		/// </summary>
		/// <param name="args">The event data.</param>
		protected virtual void FireValueChanging(EventArgs args) 
		{
			// The value is parsed on every keystroke, before subscribers are told, so handlers of
			// ValueChanging already see the new value.
			OnValueSet();
			
			if (ValueChanging != null)
			{
				ValueChanging(this, args);
			}
		}

		/// <summary>
		/// Raises the <see cref="ValueChanged"/> event.
		/// </summary>
		/// <param name="args">The event data.</param>
		protected virtual void FireValueChanged(EventArgs args)
		{
			// The text is rewritten with the clamped and rounded value before ValueChanged is
			// raised.
			InternalSetValueText();	// update display text
			if (ValueChanged != null)
			{
				ValueChanged(this, args);
			}
		}

		#endregion


		#region Event Handlers
		
		private void OnEditorEnter(object sender, EventArgs e)
		{
			// Resetting here limits ValueChanged to edits made since the editor last received
			// focus.
			valueChanged = false;
			textEditor.SelectAll();
		}
		
		private void OnEditorLeave(object sender, EventArgs e)
		{
			if (valueChanged) 
			{ 				
				FireValueChanged(e);
				valueChanged = false;
			}
		}
		
		private void OnEditorTextValueChanged(object sender, EventArgs e)
		{
			// Text written by the control itself, or during initialization, does not count as a
			// user edit.
			if (initializing || updatingText) return;

			valueChanged = true;
			FireValueChanging(e);
		}

		private void trackBarValue_Scroll(object sender, EventArgs e)
		{
			// Track position 0 to 100 maps linearly onto the range; with min 10, max 20 and
			// position 25 the value is 12.5.
			this.value = minValue + (maxValue - minValue) * m_TrackBarValue.Value / 100.0;

            // This assignment is not guarded by updatingText, so it raises TextChanged and the
            // text is parsed back through OnValueSet.
            textEditor.Text = GetFormattedValue();
		}

        private void trackBarValue_Validating(object o, CancelEventArgs e)
        {
            // Reverse of the scroll mapping; when MinValue equals MaxValue the division has a zero
            // denominator.
            m_TrackBarValue.Value = Util.RoundToInt(((value - minValue) /
                (maxValue - minValue) * 100.0));
        }

		private void OnEditorValueChanged(object sender, EventArgs e)
		{
			if (valueChanged) 
			{ 				
				FireValueChanged(e);
				valueChanged = false;
			}
		}

		private void OnNumericEditorSizeChanged(object sender, System.EventArgs e)
		{
			if (!initializing)
				InternalSetLabelText();
		}

		private void OnContextMenuItemClick(object sender, EventArgs e)
		{
			MenuItem item = sender as MenuItem;
			if (item != null)
				if (item.Text != null)
				{
					UnitDescription description = unit.Descriptions[item.Text];
					if (description != null)
					{
						// The presentation unit changes while the stored value stays in the
						// default unit; DataBind then redisplays it in the new unit.
						unit.SetPresentationDescription(description.ID);
						DataBind();
					}
				}
		}


		#endregion


		#region Windows componentgenerated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NumericEditor));
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.labelUnit = new System.Windows.Forms.Label();
			this.textEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.panelUnitLabel = new System.Windows.Forms.Panel();
			((System.ComponentModel.ISupportInitialize)(this.textEditor)).BeginInit();
			this.panelUnitLabel.SuspendLayout();
			this.SuspendLayout();
			// 
			// labelUnit
			// 
			resources.ApplyResources(this.labelUnit, "labelUnit");
			this.labelUnit.Name = "labelUnit";
			this.toolTip.SetToolTip(this.labelUnit, resources.GetString("labelUnit.ToolTip"));
			// 
			// textEditor
			// 
			resources.ApplyResources(this.textEditor, "textEditor");
			this.textEditor.Name = "textEditor";
			this.textEditor.TextChanged += new System.EventHandler(this.OnEditorTextValueChanged);
			this.textEditor.Leave += new System.EventHandler(this.OnEditorLeave);
			this.textEditor.Enter += new System.EventHandler(this.OnEditorEnter);
			// 
			// panelUnitLabel
			// 
			this.panelUnitLabel.Controls.Add(this.labelUnit);
			resources.ApplyResources(this.panelUnitLabel, "panelUnitLabel");
			this.panelUnitLabel.Name = "panelUnitLabel";
			// 
			// NumericEditor
			// 
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.panelUnitLabel);
			this.Controls.Add(this.textEditor);
			this.Name = "NumericEditor";
			resources.ApplyResources(this, "$this");
			this.Resize += new System.EventHandler(this.OnNumericEditorSizeChanged);
			((System.ComponentModel.ISupportInitialize)(this.textEditor)).EndInit();
			this.panelUnitLabel.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion


	}
}
