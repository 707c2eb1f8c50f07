/*
 * Shows roof edge measurements in a details list view grouped by storey, filled once when the
 * form's Load event fires. The constructor only stores the list of StoryWithRoofElements, and the
 * load handler is the one place that reads it. For each storey it builds one ListViewGroup named
 * after the storey, adds a grey localized header row, then one row per roof and, right after each
 * roof, one row per dormer. Any exception during filling is logged, and the rows added before it
 * stay visible.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyGUI.Base;

#endregion

namespace FenviVan.MelvaTix.IxreTia
{
	public class RoofEdgeListPreviewDlg : System.Windows.Forms.Form
	{
		/// <summary>
		/// Stored by reference from the constructor and read only in groupedListPreview_Load; a
		/// null list makes the foreach throw, which is caught and logged.
		/// </summary>
		private List<StoryWithRoofElements> storysWithRoofElements;
		private System.Windows.Forms.ListView GroupedListView;
		internal System.Windows.Forms.ColumnHeader ColumnTitle;
		internal System.Windows.Forms.ColumnHeader ColumnVergeRight;
		internal System.Windows.Forms.ColumnHeader ColumnEaves;
		internal System.Windows.Forms.ColumnHeader ColumnRidge;
		internal System.Windows.Forms.ColumnHeader ColumnHalfRidge;
		internal System.Windows.Forms.ColumnHeader ColumnAngle;
		internal System.Windows.Forms.ColumnHeader ColumnValley;
		internal System.Windows.Forms.ColumnHeader ColumnHole;
		internal System.Windows.Forms.ColumnHeader ColumnVergeLeft;
		private System.ComponentModel.Container components;
	
		/// <summary>
		/// The list is assigned after InitializeComponent, which is still in time because the Load
		/// handler that reads it runs only when the form is shown.
		/// </summary>
		public RoofEdgeListPreviewDlg(List<StoryWithRoofElements> storysWithRoofs)
		{
			InitializeComponent();
			storysWithRoofElements = storysWithRoofs;
		}
		
		/// <summary>
		/// Require by project form.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( null != this.components )
					this.components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support -- do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofEdgeListPreviewDlg));
			this.GroupedListView = new System.Windows.Forms.ListView();
			this.ColumnTitle = new System.Windows.Forms.ColumnHeader();
			this.ColumnVergeLeft = new System.Windows.Forms.ColumnHeader();
			this.ColumnVergeRight = new System.Windows.Forms.ColumnHeader();
			this.ColumnEaves = new System.Windows.Forms.ColumnHeader();
			this.ColumnRidge = new System.Windows.Forms.ColumnHeader();
			this.ColumnHalfRidge = new System.Windows.Forms.ColumnHeader();
			this.ColumnAngle = new System.Windows.Forms.ColumnHeader();
			this.ColumnValley = new System.Windows.Forms.ColumnHeader();
			this.ColumnHole = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.GroupedListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.ColumnTitle,
            this.ColumnVergeLeft,
            this.ColumnVergeRight,
            this.ColumnEaves,
            this.ColumnRidge,
            this.ColumnHalfRidge,
            this.ColumnAngle,
            this.ColumnValley,
            this.ColumnHole});
			resources.ApplyResources(this.GroupedListView, "listView1");
			this.GroupedListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.GroupedListView.Name = "listView1";
			this.GroupedListView.UseCompatibleStateImageBehavior = false;
			this.GroupedListView.View = System.Windows.Forms.View.Details;
			// 
			// title
			// 
			resources.ApplyResources(this.ColumnTitle, "title");
			// 
			// vergeLeft
			// 
			resources.ApplyResources(this.ColumnVergeLeft, "vergeLeft");
			// 
			// vergeRight
			// 
			resources.ApplyResources(this.ColumnVergeRight, "vergeRight");
			// 
			// eaves
			// 
			resources.ApplyResources(this.ColumnEaves, "eaves");
			// 
			// ridge
			// 
			resources.ApplyResources(this.ColumnRidge, "ridge");
			// 
			// halfRidge
			// 
			resources.ApplyResources(this.ColumnHalfRidge, "halfRidge");
			// 
			// angle
			// 
			resources.ApplyResources(this.ColumnAngle, "angle");
			// 
			// valley
			// 
			resources.ApplyResources(this.ColumnValley, "valley");
			// 
			// hole
			// 
			resources.ApplyResources(this.ColumnHole, "hole");
			// 
			// RoofEdgeListPreviewDlg
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.GroupedListView);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RoofEdgeListPreviewDlg";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.groupedListPreview_Load);
			this.ResumeLayout(false);

		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Linear scan comparing each group's Header with == (ordinal, case-sensitive), returning
		/// on the first match; an entry that is not a ListViewGroup throws InvalidCastException.
		/// </summary>
		private bool IsListAlreadyCreated(ArrayList list, string name)
		{
			foreach (object groups in list)
				if(((ListViewGroup)groups).Header == name)
					return true;

			return false;
		}

		/// <summary>
		/// Same scan as IsListAlreadyCreated but returns the first group whose Header matches, or
		/// null when none does or the list is empty.
		/// </summary>
		private ListViewGroup GetGroup(ArrayList list, string name)
		{
			foreach (ListViewGroup groups in list)
				if(groups.Header == name)
					return groups;

			return null;
		}

		private void groupedListPreview_Load(object sender, System.EventArgs e)
		{
			try
			{
				// The window title comes from the project's ResourceHelper at load time, replacing
				// whatever text the designer resources applied.
				this.Text = ResourceHelper.GetString("strRoofEdgeList");
				ListViewItem lvi1 = null;
				foreach (StoryWithRoofElements storysWithRoofs in this.storysWithRoofElements)
				{
					ListViewGroup lvg = new ListViewGroup(storysWithRoofs.name);
					// Header row standing in for the column titles, which the designer hides with
					// HeaderStyle None; -1 means no image.
					lvi1 = new ListViewItem(new string[] {ResourceHelper.GetString("strRoofEdgeListTitle"), 
															 ResourceHelper.GetString("strRoofEdgeListVergeL"),
															 ResourceHelper.GetString("strRoofEdgeListVergeR"),
															 ResourceHelper.GetString("strRoofEdgeListEaves"),
															 ResourceHelper.GetString("strRoofEdgeListRidge"),
															 ResourceHelper.GetString("strRoofEdgeListHalfRidge"),
															 ResourceHelper.GetString("strRoofEdgeListAngle"),
															 ResourceHelper.GetString("strRoofEdgeListValley"),
															 ResourceHelper.GetString("strRoofEdgeListHole")},-1);

					lvi1.Group = lvg;
					// The WhiteSmoke background marks the header row apart from the data rows.
					lvi1.BackColor = Color.WhiteSmoke;
					lvi1.ForeColor = Color.Black;
					this.GroupedListView.Items.Add(lvi1);

					// Each RoofValues becomes a row whose cells follow the column order: name,
					// left verge, right verge, eaves, ridge, half ridge, angle, valley, hole.
					foreach(RoofValues w in storysWithRoofs.objects)
					{					
						// Each value is rounded to two places and formatted with "G" in the
						// current culture, so 3.14159 shows as 3.14 and 2.50 as 2.5.
						lvi1 = new ListViewItem(new string[] {w.name,
																 Torvolio.CyMath.Util.Round(w.vergeLeft, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.vergeRight, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.eaves, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.ridge, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.halfRidge, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.angle, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.valley, 2).ToString("G"), 
																 Torvolio.CyMath.Util.Round(w.hole, 2).ToString("G")}, -1);

						lvi1.Group = lvg;
						this.GroupedListView.Items.Add(lvi1);

						// Dormer rows go into the same storey group right after their roof row,
						// giving the order header, roof 1, its dormers, roof 2, and so on.
						foreach(DormerValues d in w.dormers)
						{
							lvi1 = new ListViewItem(new string[] {d.name,
																	 Torvolio.CyMath.Util.Round(d.vergeLeft, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.vergeRight, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.eaves, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.ridge, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.halfRidge, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.angle, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.valley, 2).ToString("G"), 
																	 Torvolio.CyMath.Util.Round(d.hole, 2).ToString("G")}, -1);

							lvi1.Group = lvg;
							this.GroupedListView.Items.Add(lvi1);
						}
					}
					// The group is added to the list view's Groups only after all of its rows have
					// been assigned to it.
					this.GroupedListView.Groups.Add(lvg);	
				}
			}
			catch(Exception ex)
			{
				// Only the stack trace is logged, not the exception message.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
		#endregion Private Methods
	}
}
