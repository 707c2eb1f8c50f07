/*
 * Shows a casement's filling type as the text of a drop-down button and edits it in a
 * CasementFillingControl popup. The popup control is created the first time the popup opens and
 * reused after that, each opening handing it the current casement and construction properties and
 * reloading its controls. Edits in the popup change the casement directly; the control's
 * FillingChanged is relayed by refreshing the button text and raising this editor's own
 * FillingChanged. InitializeContent and Casement may be set before the popup ever opens, so their
 * values are stored and applied on opening.
 */
using System;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTabControl;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Elements.OpeningConstruction;
using Brivelin.CyCore.Collections;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;

namespace Brivelin.CyAEC.Controls.OpeningConstruction
{
	[ToolboxItem(true)]
	[DefaultEvent("FillingChanged")]
	public class CasementFillingEditor : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Kept so each popup opening can reload the material lists, even when InitializeContent
		/// ran before the popup control existed.
		/// </summary>
		private Brivelin.CyAEC.Elements.OpeningConstruction.OpeningConstructionProperties	_constructionProperties	= null;
		private Brivelin.CyAEC.Elements.OpeningConstruction.Casement		_casement		= null;
		/// <summary>
		/// Created lazily in popupContainer_Opening; it is not added to components, so Dispose
		/// releases it separately.
		/// </summary>
		private CasementFillingControl	_fillingControl	= null;
		private Infragistics.Win.Misc.UltraDropDownButton btnFillTypes;
		private Infragistics.Win.Misc.UltraPopupControlContainer		_popupContainer		= null;
		private System.EventHandler						_eventFillingChanged			= null;
		
		public CasementFillingEditor()
		{
			InitializeComponent();

			// _popupContainer exists only after InitializeComponent, so the button is linked to it
			// here.
			btnFillTypes.PopupItem = _popupContainer;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
				if(_fillingControl != null)
				{
					_fillingControl.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Events

		[Description("Occurs when the user changed one of the filling parameters.")]
		public event System.EventHandler FillingChanged
		{
			add { _eventFillingChanged += value; }
			remove { _eventFillingChanged -= value; }
		}

		#endregion

		#region Startup
		/// <summary>
		/// Forwards at once only when the popup control already exists; otherwise the next opening
		/// applies the stored properties.
		/// </summary>
		public void InitializeContent(Brivelin.CyAEC.Elements.OpeningConstruction.OpeningConstructionProperties constructionProperties)
		{
			_constructionProperties = constructionProperties;
			if (null != _fillingControl)
				_fillingControl.InitializeContent(constructionProperties);
		}
		#endregion

		#region Signs

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)]
		public Brivelin.CyAEC.Elements.OpeningConstruction.Casement Casement
		{
			// Refreshes the button caption; the popup control receives the new casement on its
			// next opening.
			set
			{
				_casement = value;
				UpdateLabels();
			}
			get
			{
				return _casement;
			}
		}

		#endregion

		#region Event Handling
		
		private void popupContainer_Opening(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (null == _fillingControl)
			{
				_fillingControl = new Brivelin.CyAEC.Controls.OpeningConstruction.CasementFillingControl();
				_fillingControl.BorderStyle = BorderStyle.FixedSingle;
				_fillingControl.Casement = _casement;
				_fillingControl.KeyDown += new System.Windows.Forms.KeyEventHandler(_fillingControl_KeyDown);
				_fillingControl.FillingChanged +=new EventHandler(_fillingControl_FillingChanged);
				_popupContainer.PopupControl = _fillingControl;
			}
			else
				_fillingControl.Casement = _casement;

			// Material lists are loaded before InitializeUI, because InitializeUI selects material
			// indices only in enabled, non-empty lists.
			_fillingControl.InitializeContent(_constructionProperties);
			_fillingControl.InitializeUI();
		}

		#region Support for using KeyDown with a button (pressing Return in this case results in nothing happening if we don't include this).
		/// <summary>
		/// Moves focus into the popup once it is shown, so key presses such as Escape reach the
		/// filling control.
		/// </summary>
		private void popupContainer_Opened(object sender, System.EventArgs e)
		{
			UltraPopupControlContainer	popupContainer = sender as UltraPopupControlContainer;
			if (null != popupContainer)
			{
				if (null != popupContainer.PopupControl)
				{
					// try to focus the popup control
					if (!popupContainer.PopupControl.ContainsFocus)
						popupContainer.PopupControl.Focus();
				}
			}
		}
		#endregion

		private void _fillingControl_KeyDown(object sender, KeyEventArgs e)
		{
			// Closing with Escape undoes nothing; edits already made stay in the casement.
			if (e.KeyCode == System.Windows.Forms.Keys.Escape)
				_popupContainer.Close();
		}

		/// <summary>
		/// The caption is refreshed before the event is raised, so listeners see a button text that
		/// matches the new filling.
		/// </summary>
		private void _fillingControl_FillingChanged(object sender, EventArgs e)
		{
			// update content
			UpdateLabels();

			// fire change event
			FireFillingChanged();
		}

		#region Firing Events

		protected virtual void FireFillingChanged()
		{
			if (_eventFillingChanged != null)
				_eventFillingChanged(this, System.EventArgs.Empty);
		}

		#endregion

		private void UpdateLabels()
		{
			if (null == _casement)
				return;

			// update button text
			string fillingType;
			// Any non-null filling is labelled Solid; with no casement the method returns early
			// and the button keeps its current text.
			if (null == _casement.Filling)
				fillingType = ResourceHelper.GetString ("WindowFillingEditor.FillingTypeOption.None");
			else if (_casement.Filling is Brivelin.CyAEC.Elements.OpeningConstruction.FillingSolid)
				fillingType = ResourceHelper.GetString ("WindowFillingEditor.FillingTypeOption.Solid");
			else
				fillingType = ResourceHelper.GetString ("WindowFillingEditor.FillingTypeOption.Solid");

			this.btnFillTypes.Text = string.Format ("{0}: {1}", ResourceHelper.GetString ("WindowFillingEditor.Caption"), fillingType);
		}
		#endregion

		#region InitializeComponent

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Brivelin.CyAEC.Controls.OpeningConstruction.CasementFillingEditor));
			this.btnFillTypes = new Infragistics.Win.Misc.UltraDropDownButton();
			this._popupContainer = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
			this.SuspendLayout();
			// 
			// btnFillTypes
			// 
			this.btnFillTypes.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
			resources.ApplyResources(this.btnFillTypes, "btnFillTypes");
			this.btnFillTypes.Name = "btnFillTypes";
			this.btnFillTypes.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly;
			this.btnFillTypes.WrapText = false;
			// 
			// _popupContainer
			// 
			this._popupContainer.Opened += new System.EventHandler(this.popupContainer_Opened);
			this._popupContainer.Opening += new System.ComponentModel.CancelEventHandler(this.popupContainer_Opening);
			// 
			// CasementFillingEditor
			// 
			this.Controls.Add(this.btnFillTypes);
			this.Name = "CasementFillingEditor";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);

		}
		#endregion
	}
}
