/*
 * Hosts a 2D preview view and has a roof-profile draw manager fill it with a section pair for a
 * chosen left and right crease index. A caller first hands over the manager, with or without the
 * indices, through SetDrawManager. It then calls CreateDrawing, which makes every view type
 * visible, attaches the view to the manager, builds the section pair and then zooms to fit,
 * refreshes or zooms to a given rectangle. Until a manager is set, both CreateDrawing overloads do
 * nothing.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.DortaRo.V2D;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview
{
	/// <summary>
	/// Control zur Vorschau auf das Sketchup-Symbol.
	/// </summary>
	public class ProfilePreviewCrtl : System.Windows.Forms.UserControl
	{
		private ProfileDrawManager m_drawMan = null;	// Manager zum Zeichnen der Dachform
		/// <summary>
		/// Crease indices passed to CreateSectionPair; they start as left 0 and right -1 and change
		/// only through the three-argument SetDrawManager.
		/// </summary>
		private int m_crtIndexLeft = 0;
		private int m_crtIndexRight = -1;
		private System.ComponentModel.IContainer components;
		private FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl view2DPreviewCrtl1;

		#region Constructors, public methods
		public ProfilePreviewCrtl()
		{
			//
			// Windows Form-Designer Unterstützung
			//
			this.InitializeComponent();
		}

		/// <summary>
		/// Replaces only the manager and keeps whatever crease indices were stored before.
		/// </summary>
		public void SetDrawManager(ProfileDrawManager drawMan)
		{
			m_drawMan = drawMan;
		}

		public void SetDrawManager(ProfileDrawManager drawMan, int currentCreaseIndexLeft, int currentCreaseIndexRight)
		{
			m_drawMan = drawMan;
			m_crtIndexLeft = currentCreaseIndexLeft;
			m_crtIndexRight = currentCreaseIndexRight;
		}

		public void CreateDrawing(bool zoomAll)
		{
			if (m_drawMan == null)
				return;
			
			view2DPreviewCrtl1.ViewMan.ViewVisibilities.SetAllTypesVisible();
			// The view is given to the manager before CreateSectionPair runs with the stored
			// indices.
			m_drawMan.PreView = this.view2DPreviewCrtl1;
			m_drawMan.CreateSectionPair(m_crtIndexLeft, m_crtIndexRight);

			// Either fits the whole drawing into the view or keeps the current zoom and just
			// repaints.
			if (zoomAll)
				view2DPreviewCrtl1.ZoomAll();
			else
				this.Refresh();
		}

		public void CreateDrawing(BBox2 zoomRect)
		{
			if (m_drawMan == null)
				return;

			view2DPreviewCrtl1.ViewMan.ViewVisibilities.SetAllTypesVisible();
			m_drawMan.PreView = this.view2DPreviewCrtl1;
			m_drawMan.CreateSectionPair(m_crtIndexLeft, m_crtIndexRight);

			// Same steps as the other overload, but the view ends on the given rectangle instead
			// of fitting all or repainting.
			view2DPreviewCrtl1.ZoomRect(zoomRect);
		}
		#endregion
		#region Properties
		public View2DPreviewCrtl PreviewCrtl { get => view2DPreviewCrtl1; }
		#endregion
		#region Private Methods

		/// <summary>
		/// Wired to the view's OnInitDrawing event in InitializeComponent; it does nothing.
		/// </summary>
		private void view2DPreviewCrtl1_OnInitDrawing(Visibility visibility, object viewMan)
		{
		}
		#endregion

		///<summary> 
		///Verwendete Ressourcen bereinigen.
		///</summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code
		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof (ProfilePreviewCrtl));
            this.view2DPreviewCrtl1 = new FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl();
            this.SuspendLayout();
            // 
            // view2DPreviewCrtl1
            // 
            this.view2DPreviewCrtl1.BackColor = System.Drawing.Color.White;
            this.view2DPreviewCrtl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.view2DPreviewCrtl1, "view2DPreviewCrtl1");
            this.view2DPreviewCrtl1.Name = "view2DPreviewCrtl1";
            this.view2DPreviewCrtl1.OnInitDrawing += new FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl.OnInitDrawingEventHandler(this.view2DPreviewCrtl1_OnInitDrawing);

            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.view2DPreviewCrtl1);
            this.Name = "ProfilePreviewCrtl";

            this.ResumeLayout(false);

		}
		#endregion
	}
}
