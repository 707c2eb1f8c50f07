using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Section-view page of the window display settings; Data must be a
	/// WindowRepresentationProperties. The page edits the line style windows are drawn with in
	/// sections.
	/// </summary>
	public class WindowRepSectionPage : CyUserDialogPage
	{
		private LinePropertiesPreview prvSectionLineProps;
		private Label lblSectionLineProps;

		public WindowRepSectionPage()
			: this(false)
		{
		}

		/// <summary>
		/// With preInitialize only the size and text are set; the controls are made in
		/// PostInitialize, when the dialog first shows the page.
		/// </summary>
		public WindowRepSectionPage(bool preInitialize)
		{
			if (preInitialize)
			{
				this.preInitialized = true;
				this.preInitSize = new Size(360, 120);
				this.preInitText = ResourceHelper.GetString("strWindowRepSectionPage");
			}
			else
			{
				InitializeComponent();
			}
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			WindowRepresentationProperties repProps = Data as WindowRepresentationProperties;
			if (repProps != null && prvSectionLineProps != null)
			{
				// The preview edits the line style in place and reports through PropertiesChanged,
				// as on the door section page.
				prvSectionLineProps.LineProperties = repProps.SectionLineProps;
			}
			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (!(Data is WindowRepresentationProperties))
			{
				return UpdateDialogDataResult.DataInvalid;
			}
			return updateDialogData ? UpdateDialogDataResult.DataValidated : UpdateDialogDataResult.DialogUpdated;
		}

		private void prvSectionLineProps_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			OnNonVisualParamChanged(sender, e);
		}

		private void InitializeComponent()
		{
			prvSectionLineProps = new LinePropertiesPreview();
			lblSectionLineProps = new Label();
			SuspendLayout();

			lblSectionLineProps.Location = new Point(8, 12);
			lblSectionLineProps.Size = new Size(160, 20);
			lblSectionLineProps.Name = "lblSectionLineProps";
			lblSectionLineProps.Text = ResourceHelper.GetString("strSectionLineProps");

			prvSectionLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			prvSectionLineProps.Location = new Point(172, 8);
			prvSectionLineProps.Size = new Size(170, 24);
			prvSectionLineProps.Name = "prvSectionLineProps";
			prvSectionLineProps.PropertiesChanged += new PropertiesChangedEventHandler(prvSectionLineProps_PropertiesChanged);

			Controls.Add(lblSectionLineProps);
			Controls.Add(prvSectionLineProps);
			Name = "WindowRepSectionPage";
			Size = new Size(360, 120);
			Text = ResourceHelper.GetString("strWindowRepSectionPage");
			ResumeLayout(false);
		}
	}
}
