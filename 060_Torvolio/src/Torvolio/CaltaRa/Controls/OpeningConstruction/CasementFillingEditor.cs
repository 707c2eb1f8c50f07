/*
 * Shows a casement's filling as a drop-down button whose text names the filling kind, and opens a
 * CasementFillingControl in a popup to edit it. The popup control is created on the first opening
 * and reused after that. Each opening hands it the current casement and construction properties
 * and reloads its values. Edits made in the popup update the button text and are raised again as
 * this editor's FillingChanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// A class that represents an editor for the <b>Filling</b> property of the
	/// class <see cref="Torvolio.CyAEC.Elements.OpeningConstruction.Casement"/>.
	/// </summary>
	[ToolboxItem(true)]
	[DefaultEvent("FillingChanged")]
	public class CasementFillingEditor : System.Windows.Forms.UserControl
	{
		private Torvolio.CaltaRa.Elements.OpeningConstruction.OpeningConstructionProperties constructionProperties;
		private Torvolio.CaltaRa.Elements.OpeningConstruction.Casement	casement;
		/// <summary>
		/// Created lazily in OnPopupOpening and not added to components, so Dispose releases it
		/// separately.
		/// </summary>
		private CasementFillingControl filling;
		private Infragistics.Win.Misc.UltraDropDownButton dropDownButton;
		private Infragistics.Win.Misc.UltraPopupControlContainer ultraPopupControlContainer;
		private System.ComponentModel.IContainer components;

		public CasementFillingEditor()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Connects the button to the popup container so that pressing the drop-down opens it.
			this.dropDownButton.PopupItem = this.ultraPopupControlContainer;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (this.components != null) 
				{
					this.components.Dispose();
				}
				if (this.filling != null)
				{
					this.filling.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		[Description ("Occurs when the user changed one of the filling parameters.")]
		public event EventHandler FillingChanged;

		public void InitializeContent(
			Torvolio.CaltaRa.Elements.OpeningConstruction.OpeningConstructionProperties constructionProperties)
		{
			// Kept so each later popup opening can reload the material lists; the properties are
			// forwarded now only if the popup control already exists.
			this.constructionProperties = constructionProperties;

			if (this.filling != null)
			{
				this.filling.InitializeContent(constructionProperties);
			}
		}

		/// <summary>
		/// Gets or sets the casement that has to fit/not to fit a filling.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable (false)]
		public Casement Casement
		{
			get { return this.casement; }
			set 
			{ 
				this.casement = value; 
				// The caption follows the new casement at once; a null casement leaves the
				// previous text.
				UpdateButtonText();
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementFillingEditor));
			this.dropDownButton = new Infragistics.Win.Misc.UltraDropDownButton();
			this.ultraPopupControlContainer = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
			this.SuspendLayout();
			// 
			// dropDownButton
			// 
			this.dropDownButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
			resources.ApplyResources(this.dropDownButton, "dropDownButton");
			this.dropDownButton.Name = "dropDownButton";
			this.dropDownButton.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownWithinButton;
			this.dropDownButton.WrapText = false;
			// 
			// ultraPopupControlContainer
			// 
			this.ultraPopupControlContainer.Opened += new System.EventHandler(this.OnPopupOpened);
			this.ultraPopupControlContainer.Opening += new System.ComponentModel.CancelEventHandler(this.OnPopupOpening);
			// 
			// CasementFillingEditor
			// 
			this.Controls.Add(this.dropDownButton);
			this.Name = "CasementFillingEditor";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);

		}
		#endregion

		private void OnPopupOpening(object sender, CancelEventArgs e)
		{
			if (this.filling == null)
			{
				this.filling = new CasementFillingControl();
				this.filling.BorderStyle = BorderStyle.FixedSingle;
				this.filling.Casement = this.casement;
				this.filling.KeyDown += OnFillingKeyDown;
				this.filling.FillingChanged += OnFillingFillingChanged;

				this.ultraPopupControlContainer.PopupControl = this.filling;
			}
			else
				this.filling.Casement = this.casement;

			// Material lists are reloaded before UpdateFromCasement so the filling's stored
			// material indexes can be selected in the combos.
			this.filling.InitializeContent(this.constructionProperties);

            this.filling.UpdateFromCasement();
		}

		private void OnPopupOpened(object sender, EventArgs e)
		{
			Infragistics.Win.Misc.UltraPopupControlContainer container = sender as Infragistics.Win.Misc.UltraPopupControlContainer;

			if (container != null &&
				container.PopupControl != null && !container.PopupControl.ContainsFocus)
			{
				// Focus moves into the popup so key presses, such as the Escape handled in
				// OnFillingKeyDown, go to it.
				container.PopupControl.Focus();
			}
		}

		private void OnFillingKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				this.ultraPopupControlContainer.Close();
			}
		}

		private void OnFillingFillingChanged(object sender, EventArgs e)
		{
			UpdateButtonText();

			FireFillingChanged();
		}

		protected virtual void FireFillingChanged()
		{
			if (FillingChanged != null)
			{
				FillingChanged (this, EventArgs.Empty);
			}
		}

		private void UpdateButtonText()
		{
			if (casement == null)
				return;

			string text;
			// No filling shows the empty text. Any other filling, solid or not, shows the solid
			// text, and the label and kind are joined as "{label}: {kind}".
			if (casement.Filling == null)
			{
				text = ResourceHelper.GetString ("strFillingEmpty");
			}
			else if (casement.Filling is Torvolio.CaltaRa.Elements.OpeningConstruction.FillingSolid)
			{
				text = ResourceHelper.GetString ("strFillingSolid");
			}
			else
			{
				text = ResourceHelper.GetString ("strFillingSolid");
			}
			this.dropDownButton.Text = string.Format (
				"{0}: {1}", 
				ResourceHelper.GetString ("strFilling"), 
				text);
		}
	}
}
