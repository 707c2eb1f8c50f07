using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.PrilaZo;
using Torvolio.CyPlugIn;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Settings page for how a cut-out looks in top view. Its three preview controls are bound to
	/// the CutOutRepresentationProperties held in Data.
	/// </summary>
	public class CutOutRepTopViewPage : CyUserDialogPage
	{
		#region Member-Variablen

		private FillPropertiesPreview	prvTopViewFillProps;	// FillProperties.
		private Label					lblTopViewFillProps;
		private LinePropertiesPreview	prvTopViewLineProps;	// TopViewLineProps.
		private Label					lblTopViewLineProps;
		private LinePropertiesPreview	prvEdgeLineProps;		// EdgeLineProps.
		private Label					lblEdgeLineProps;

		// Windows Forms-Designer
		private IContainer components;

		#endregion

		#region Konstruktion und Destruktion

		/// <summary>
		/// Initializes a new instance of the CutOutRepTopViewPage Class.
		/// </summary>
		public CutOutRepTopViewPage() : base()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		/// <param name="disposing">true wenn verwaltete Ressourcen gelöscht werden müssen; andernfalls false.</param>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Event-Handlers

		/// <summary>
		/// OnInitDialogPage.
		/// </summary>
		/// <param name="sender">Sender.</param>
		/// <param name="e">Mit dem Ereignis gelieferte Daten.</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// Konvertieren.
			CutOutRepresentationProperties props = Data as CutOutRepresentationProperties;
			// If Data is not CutOutRepresentationProperties, the previews keep their designer
			// state, and the fill preview stays null.
			if ( props != null )
			{
				// LinePropertiesPreview.
				prvTopViewLineProps.LineProperties	= props.TopViewLineProps;
				prvTopViewFillProps.FillProperties	= props.TopViewFillProps;
				prvEdgeLineProps.LineProperties		= props.InnerEdgeLineProps;
			}

			// The base call comes after the previews are loaded from the properties.
			base.OnInitDialogPage(sender,e);
		}

		/// <summary>
		/// UpdateDialogData.
		/// Aktualisiert Klasse von den Daten, die der Benutzer in der CyUserDialogPage eingegeben hat.
		/// </summary>
		/// <param name="updateDialogData">Das Flag steuert, ob die Daten auf dem Dialog im selben Zug aktualisiert werden sollen.</param>
		/// <returns>Bitterkodiertes Flag von Ergebnissen der Aktializierung.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Wichtig, weil sonst ein Deadlock entstehen kann.
			if ( updatingDialogData )
			{
				// A re-entrant call returns no result flags while an update is already running.
				return 0;
			}

			// Sind die Daten von dem richtigen Typ.
			CutOutRepresentationProperties props = Data as CutOutRepresentationProperties;
			if ( props == null )
			{
				// Data of the wrong type reports Initial, not NoChange.
				return UpdateDialogDataResult.Initial;
			}

			// The flag is set before the result is built, so nested calls return early. It must be
			// cleared again before every return below.
			updatingDialogData = true;

			// Initialisieren des Ergebnisses.
			UpdateDialogDataResult res = UpdateDialogDataResult.NoChange;

			// Wenn neue Daten übertragen werden sollen.
			if ( updateDialogData )
			{
				// Update is reported only when the caller asks for the dialog to be refreshed.
				// Otherwise the result stays NoChange.
				res = UpdateDialogDataResult.Update;
			}

			updatingDialogData = false;

			return res;
		}

		/// <summary>
		/// PropertiesChanged.
		/// </summary>
		/// <param name="sender">Sender.</param>
		/// <param name="e">Mit dem Ereignis gelieferte Daten.</param>
		private void pForProperty_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			// All three previews share this handler. Any change in line, fill or edge style is
			// passed on as a non-visual parameter change.
			OnNonVisualParamChanged(sender,e);
		}

		#endregion

		#region Windows Forms-Designer

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CutOutRepTopViewPage));
            this.prvEdgeLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblEdgeLineProps = new System.Windows.Forms.Label();
            this.prvTopViewFillProps = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lblTopViewFillProps = new System.Windows.Forms.Label();
            this.prvTopViewLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblTopViewLineProps = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // prvEdgeLineProps
            // 
            this.prvEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvEdgeLineProps, "prvEdgeLineProps");
            this.prvEdgeLineProps.Name = "prvEdgeLineProps";
            this.prvEdgeLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.pForProperty_PropertiesChanged);
            // 
            // lblEdgeLineProps
            // 
            resources.ApplyResources(this.lblEdgeLineProps, "lblEdgeLineProps");
            this.lblEdgeLineProps.Name = "lblEdgeLineProps";
            // 
            // prvTopViewFillProps
            // 
            this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvTopViewFillProps.FillProperties = null;
            resources.ApplyResources(this.prvTopViewFillProps, "prvTopViewFillProps");
            this.prvTopViewFillProps.Name = "prvTopViewFillProps";
            this.prvTopViewFillProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.pForProperty_PropertiesChanged);
            // 
            // lblTopViewFillProps
            // 
            resources.ApplyResources(this.lblTopViewFillProps, "lblTopViewFillProps");
            this.lblTopViewFillProps.Name = "lblTopViewFillProps";
            // 
            // prvTopViewLineProps
            // 
            this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
            this.prvTopViewLineProps.Name = "prvTopViewLineProps";
            this.prvTopViewLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.pForProperty_PropertiesChanged);
            // 
            // lblTopViewLineProps
            // 
            resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
            this.lblTopViewLineProps.Name = "lblTopViewLineProps";
            // 
            // CutOutRepTopViewPage
            // 
            this.Controls.Add(this.lblTopViewLineProps);
            this.Controls.Add(this.prvTopViewLineProps);
            this.Controls.Add(this.lblTopViewFillProps);
            this.Controls.Add(this.prvTopViewFillProps);
            this.Controls.Add(this.prvEdgeLineProps);
            this.Controls.Add(this.lblEdgeLineProps);
            this.Name = "CutOutRepTopViewPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion
	}
}
