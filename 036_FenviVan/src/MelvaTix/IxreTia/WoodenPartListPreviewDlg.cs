/*
 * Shows a wooden part list in a details ListView, grouped by story and part. The caller passes the
 * stories to the constructor, and the Load handler fills the view. Each part gets its own group,
 * headed by a row of localized column captions. Under it come one row per beam of each material
 * and a bold sum row per material. Blank rows separate these blocks. Column captions and window
 * layout come from the form's resources.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Summary description for WoodenPartListPreviewDlg.
	/// </summary>
	public class WoodenPartListPreviewDlg : System.Windows.Forms.Form
	{
        /// <summary>
        /// Set by the constructor and read only in the Load handler. A null list makes the loop
        /// throw, which is logged and leaves the view empty.
        /// </summary>
        List<WoodenListStory> mWoodenList;

        /// <summary>
        /// The column order set in InitializeComponent is position, name, count, width, thickness,
        /// length, summed length, surface, volume, comment. The string arrays built in the Load
        /// handler must follow that same order.
        /// </summary>
        private System.Windows.Forms.ListView listView1;
        private System.Windows.Forms.ColumnHeader Pos;
        private System.Windows.Forms.ColumnHeader Anzahl;
        private System.Windows.Forms.ColumnHeader Breite;
        private System.Windows.Forms.ColumnHeader Dicke;
        private System.Windows.Forms.ColumnHeader Laenge;
        private System.Windows.Forms.ColumnHeader columnSurface;
        private System.Windows.Forms.ColumnHeader columnVol;
        private System.Windows.Forms.ColumnHeader columnComment;
        private System.Windows.Forms.ColumnHeader columnName;
        private System.Windows.Forms.ColumnHeader commLen;
    
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public WoodenPartListPreviewDlg(System.Collections.Generic.List<WoodenListStory> woodenList)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            mWoodenList = woodenList;
		}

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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WoodenPartListPreviewDlg));
            this.listView1 = new System.Windows.Forms.ListView();
            this.Pos = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnName = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.Anzahl = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.Breite = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.Dicke = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.Laenge = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.commLen = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnSurface = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnVol = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnComment = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.SuspendLayout();
            // 
            // listView1
            // 
            this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.Pos,
            this.columnName,
            this.Anzahl,
            this.Breite,
            this.Dicke,
            this.Laenge,
            this.commLen,
            this.columnSurface,
            this.columnVol,
            this.columnComment});
            resources.ApplyResources(this.listView1, "listView1");
            this.listView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listView1.Name = "listView1";
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.Details;
            // 
            // Pos
            // 
            resources.ApplyResources(this.Pos, "Pos");
            // 
            // columnName
            // 
            resources.ApplyResources(this.columnName, "colName");
            // 
            // Anzahl
            // 
            resources.ApplyResources(this.Anzahl, "Anzahl");
            // 
            // Breite
            // 
            resources.ApplyResources(this.Breite, "Breite");
            // 
            // Dicke
            // 
            resources.ApplyResources(this.Dicke, "Dicke");
            // 
            // Laenge
            // 
            resources.ApplyResources(this.Laenge, "Laenge");
            // 
            // commLen
            // 
            resources.ApplyResources(this.commLen, "commLen");
            // 
            // columnSurface
            // 
            resources.ApplyResources(this.columnSurface, "columnSurface");
            // 
            // columnVol
            // 
            resources.ApplyResources(this.columnVol, "columnVol");
            // 
            // columnComment
            // 
            resources.ApplyResources(this.columnComment, "columnComment");
            // 
            // WoodenPartListPreviewDlg
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.listView1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "WoodenPartListPreviewDlg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.WoodenPartListPreviewDlg_Load);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Runs when the form loads and fills listView1 from mWoodenList.
		/// </summary>
		private void WoodenPartListPreviewDlg_Load(object sender, System.EventArgs e)
		{
			try
			{
                // Window title is a localized string.
                this.Text = ResourceHelper.GetString("strWoodenPartList");
                foreach (WoodenListStory story in mWoodenList)
                {
                    foreach (WoodenListPart part in story.parts)
                    {
                        // One group per part, titled with its story and name. It is added to
                        // listView1.Groups only after all its rows have been assigned to it.
                        ListViewGroup listGroup = new ListViewGroup(part.story + " - " + part.name);
                        ListViewItem itemx = null;

                        // A caption row is repeated at the top of every group in the same column
                        // order, shaded WhiteSmoke so it stands apart from data rows; -1 means no
                        // image.
                        itemx = new ListViewItem(new string[] {
																   ResourceHelper.GetString("strWoodenListViewPos"),
                                                                   ResourceHelper.GetString("strWoodenListViewDis"),
                                                                   ResourceHelper.GetString("strWoodenListViewCnt"),
																   ResourceHelper.GetString("strWoodenListViewWidth"),
																   ResourceHelper.GetString("strWoodenListViewThickn"),
																   ResourceHelper.GetString("strWoodenListViewLen"),
                                                                   ResourceHelper.GetString("strWoodenListViewLenSum"),
																   ResourceHelper.GetString("strWoodenListViewArea"),
																   ResourceHelper.GetString("strWoodenListViewVol"),
																   ResourceHelper.GetString("strWoodenListViewCom") }, -1);
                        itemx.Group = listGroup;

                        itemx.BackColor = System.Drawing.Color.WhiteSmoke;
                        itemx.ForeColor = System.Drawing.Color.Black;
                        listView1.Items.Add(itemx);

                        // Blank spacer row between the captions and the first beam.
                        itemx = new ListViewItem("");
                        itemx.Group = listGroup;
                        listView1.Items.Add(itemx);

                        foreach (WoodenListMaterial material in part.materials)
                        {
                            foreach (WoodenListBeam beam in material.beams)
                            {
                                // Numbers use the current culture: two decimals for count, sizes,
                                // lengths and surface, three for volume. For example, a volume of
                                // 0.12345 shows as "0.123".
                                itemx = new ListViewItem(new string[] {
                                                                beam.position.ToString(),
                                                                beam.name,
                                                                beam.count.ToString("F2"),
								                                beam.width.ToString("F2"),
								                                beam.thickness.ToString("F2"),
								                                beam.length.ToString("F2"),
                                                                beam.totalLen.ToString("F2"),
								                                beam.surface.ToString("F2"),
								                                beam.volume.ToString("F3"),
								                                beam.comment }, -1);
                                itemx.Group = listGroup;
                                listView1.Items.Add(itemx);
                            }

                            itemx = new ListViewItem("");
                            itemx.Group = listGroup;
                            listView1.Items.Add(itemx);

                            string stabene = ResourceHelper.GetString("strWoodenPartListSum");

                            // The sum row carries only nine values, so the comment column stays
                            // empty. The material totals sit under the summed-length, surface and
                            // volume columns.
                            itemx = new ListViewItem(new string[] {
                                                                    "",
                                                                    stabene + " ( " + material.name + " )",
                                                                    "",
                                                                    "", "", "",
                                                                    material.sumLen.ToString("F2"),
								                                    material.sumSur.ToString("F2"),
								                                    material.sumVol.ToString("F3")}, -1);
                            // The bold font is derived from the item's current font.
                            itemx.Font = new Font(itemx.Font, FontStyle.Bold);
                            itemx.Group = listGroup;
                            listView1.Items.Add(itemx);

                            // A blank row closes each material block.
                            itemx = new ListViewItem("");
                            itemx.Group = listGroup;
                            listView1.Items.Add(itemx);
                        }

                        listView1.Groups.Add(listGroup);
                    }
                }
			}
			catch (Exception ex)
			{
				// Rows added before a failure stay in the view; the error is only logged.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
		}
	}
}
