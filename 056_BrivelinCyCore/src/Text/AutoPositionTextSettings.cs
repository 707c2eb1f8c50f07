using System;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The dialog of the automatic position texts: the user chooses the foils and the kinds of
	/// element that get position texts and the font of the texts. After OK the caller labels the
	/// elements of <see cref="AffectedTypes"/> on the <see cref="AffectedFoils"/> with
	/// <see cref="AutoPositionProps"/>.
	/// </summary>
	public class AutoPositionTextSettings : Form
	{
		private readonly TypeList offeredTypes;
		private readonly TypeList affectedTypes = new TypeList();
		private readonly BaseObjectCollList offeredFoils = new BaseObjectCollList();
		private readonly BaseObjectCollList affectedFoils = new BaseObjectCollList();
		private readonly ChildTextPositionProperties autoPositionProps;

		private readonly CheckedListBox lstFoils = new CheckedListBox();
		private readonly CheckedListBox lstTypes = new CheckedListBox();
		private readonly TextDataControl textControl = new TextDataControl();

		/// <param name="types">The kinds of element offered (all checked at the start).</param>
		/// <param name="props">The position text properties the dialog starts from (copied).</param>
		public AutoPositionTextSettings(TypeList types, ChildTextPositionProperties props)
		{
			this.offeredTypes = types ?? new TypeList();
			this.autoPositionProps = new ChildTextPositionProperties(props);
			this.InitializeComponent();

			foreach (Type type in this.offeredTypes)
			{
				string name = Application.GetRegisteredBaseObjectName(type);
				this.lstTypes.Items.Add(string.IsNullOrEmpty(name) ? type.Name : name, true);
			}

			// the foils of the active document, the active one checked
			Document doc = Application.ActiveDocument;
			if (doc != null)
			{
				foreach (IBaseObject foil in doc.GetSelectableFoils())
				{
					BFoil bfoil = foil as BFoil;
					if (bfoil != null)
					{
						this.offeredFoils.Add(bfoil);
						this.lstFoils.Items.Add(bfoil.Name, bfoil == Application.ActiveFoil);
					}
				}
			}
			this.textControl.Data = this.autoPositionProps.TextProps.TextData;
		}

		private void InitializeComponent()
		{
			Label lblFoils = new Label();
			Label lblTypes = new Label();
			Button btnOk = new Button();
			Button btnCancel = new Button();

			lblFoils.Text = ResourceHelper.GetString("AutoPositionText.Foils");
			lblFoils.SetBounds(8, 8, 200, 16);
			this.lstFoils.SetBounds(8, 26, 200, 150);
			this.lstFoils.CheckOnClick = true;
			lblTypes.Text = ResourceHelper.GetString("AutoPositionText.Types");
			lblTypes.SetBounds(216, 8, 200, 16);
			this.lstTypes.SetBounds(216, 26, 200, 150);
			this.lstTypes.CheckOnClick = true;
			this.textControl.Location = new System.Drawing.Point(8, 184);
			this.textControl.Width = 408;

			int buttonsTop = this.textControl.Bottom + 8;
			btnOk.Text = ResourceHelper.GetString("Text.Dialog.OK");
			btnOk.SetBounds(256, buttonsTop, 76, 24);
			btnOk.DialogResult = DialogResult.OK;
			btnOk.Click += new EventHandler(this.OnOkClick);
			btnCancel.Text = ResourceHelper.GetString("Text.Dialog.Cancel");
			btnCancel.SetBounds(340, buttonsTop, 76, 24);
			btnCancel.DialogResult = DialogResult.Cancel;

			this.Text = ResourceHelper.GetString("AutoPositionText.Title");
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ClientSize = new System.Drawing.Size(424, buttonsTop + 32);
			this.AcceptButton = btnOk;
			this.CancelButton = btnCancel;
			this.Controls.AddRange(new Control[] { lblFoils, this.lstFoils, lblTypes, this.lstTypes, this.textControl, btnOk, btnCancel });
		}

		/// <summary>
		/// Takes the checked foils and kinds of element.
		/// </summary>
		private void OnOkClick(object sender, EventArgs e)
		{
			this.affectedFoils.Clear();
			foreach (int index in this.lstFoils.CheckedIndices)
			{
				this.affectedFoils.Add(this.offeredFoils[index]);
			}
			this.affectedTypes.Clear();
			foreach (int index in this.lstTypes.CheckedIndices)
			{
				this.affectedTypes.Add(this.offeredTypes[index]);
			}
		}

		/// <summary>
		/// The position text properties (name, number, font) the dialog edits.
		/// </summary>
		public ChildTextPositionProperties AutoPositionProps
		{
			get { return this.autoPositionProps; }
		}

		/// <summary>
		/// The font of the position texts.
		/// </summary>
		public TextProperties TextProps
		{
			get { return this.autoPositionProps.TextProps; }
		}

		/// <summary>
		/// The foils whose elements get position texts (after OK).
		/// </summary>
		public BaseObjectCollList AffectedFoils
		{
			get { return this.affectedFoils; }
		}

		/// <summary>
		/// The kinds of element that get position texts (after OK).
		/// </summary>
		public TypeList AffectedTypes
		{
			get { return this.affectedTypes; }
		}

		/// <summary>
		/// Reads the stored font of the position texts.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool read = this.autoPositionProps.TextProps.ReadDefaults(eventArgs);
			this.textControl.Data = this.autoPositionProps.TextProps.TextData;
			return read;
		}
	}
}
