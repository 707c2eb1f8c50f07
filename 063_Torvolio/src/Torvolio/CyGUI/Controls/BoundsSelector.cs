using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;
using System.ComponentModel.Design.Serialization;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// A selector that drops down a BoundsEditor.
	/// </summary>
	[ToolboxItem(true)]
	public partial class BoundsSelector : DropDownSplitButton
	{
		#region Private Fields

		private BoundsEditor _editor;
		private bool _readOnly;
		/// <summary>
		/// This is an own copy. The Boundaries setter copies values into it, and the editor changes
		/// this instance, never the caller's object.
		/// </summary>
		private readonly IBounds _boundaries = new BoundingBox();

		#endregion

		#region ctor

		/// <summary>
		/// Public ctor.
		/// </summary>
		public BoundsSelector()
		{
			InitializeComponent();
		}

		#endregion

		#region Public Events

		/// <summary>
		/// Triggered when the values of the boundaries has changed.
		/// </summary>
		[Description("Occurs when the user changed the values of the property 'Boundaries'.")]
		public event EventHandler BoundsChanged;

		/// <summary>
		/// Triggered when the drop down part has closed.
		/// </summary>
		[Description("Occurs after the popup control has been closed.")]
		public event EventHandler PopupClosed;

		#endregion

		#region Public Methods

		/// <summary>
		/// Shows the drop down.
		/// </summary>
		protected override void ShowDropDown()
		{
			// The editor is created once, on the first opening. ReadOnly is only read here, so
			// later changes do not reach an existing editor.
			if (ControlContainer == null)
			{
				_editor = new BoundsEditor();
				_editor.ReadOnly = _readOnly;

				_editor.KeyDown += OnKeyDown;
				_editor.BoundsChanged += OnBoundChanged;

				ControlContainer = new DropDownControlContainer(_editor);

				if (ControlContainer != null)
					ControlContainer.Closed += OnPopupClosed;
			}

			// Pushed on every opening, so the fields show values set through Boundaries since the
			// last opening.
			_editor.Boundaries = _boundaries;

			base.ShowDropDown();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the boundaries.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public IBounds Boundaries
		{
			get { return _boundaries; }
			set 
			{
				// A null value keeps the current values but still refreshes the button text.
				if (value != null)
					_boundaries.CopyValuesFrom(value);

				UpdateUI();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the values are editable or not.
		/// </summary>
		[DefaultValue(false)]
		[Browsable(true)]
		[Description("Indicating whether the values are editable or not.")]
		public bool ReadOnly
		{
			get { return _readOnly; }
			set { _readOnly = value; }
		}

		#endregion

		#region Private Helpers

		/// <summary>
		/// Triggered when the value has been changed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnBoundChanged(object sender, EventArgs e)
		{
			UpdateUI();

			if (BoundsChanged != null)
				BoundsChanged(this, null);
		}

		/// <summary>
		/// Triggered when the drop down has closed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnPopupClosed(object sender, EventArgs e)
		{
			if (PopupClosed != null)
				PopupClosed(this, null);
		}

		/// <summary>
		/// Triggered when a key has been hit by the user.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
				ControlContainer.Close();
		}

		/// <summary>
		/// Updates the user interface.
		/// </summary>
		private void UpdateUI()
		{
			// An empty box disables the button and clears its text.
			if (_boundaries.Empty)
			{
				Enabled = false;
				Text = string.Empty;
				return;
			}

			Enabled = true;
			// Width 12.5, depth 3 and height 0.25 show as "B/T/H 12.500 / 3.000 / 0.250". The
			// decimal separator follows the current culture.
			Text = string.Format(
				"B/T/H {0:###0.000} / {1:###0.000} / {2:###0.000}",
				_boundaries.BoxWidth, _boundaries.BoxDepth, _boundaries.BoxHeight);
		}

		#endregion
	}
}
