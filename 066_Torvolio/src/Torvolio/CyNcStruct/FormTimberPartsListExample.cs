/*
 * Builds a timber parts list for an NcTree. On Load, a TimberList made from the tree produces a
 * TimberPartCollection, and each part becomes one list row. Each row holds position, node name,
 * count, width, thickness, length, total length, surface and volume. A blank row and a totals row
 * follow the parts. The order of the strings in each row must match the column order set in
 * InitializeComponent.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyNcStruct.PartsList;

namespace Torvolio.CyNcStruct
{
	public class FormTimberPartsListExample : System.Windows.Forms.Form
	{
		private readonly NcTree ncTree;
		private System.Windows.Forms.ListView listView1;
		internal System.Windows.Forms.ColumnHeader Pos;
		internal System.Windows.Forms.ColumnHeader Anzahl;
		internal System.Windows.Forms.ColumnHeader Breite;
		private System.Windows.Forms.ColumnHeader Dicke;
		internal System.Windows.Forms.ColumnHeader Laenge;
		private System.Windows.Forms.ColumnHeader commLen;
		private System.Windows.Forms.ColumnHeader columnSurface; //Flächenwert
		private System.Windows.Forms.ColumnHeader columnVol; //Volumenwert
		private System.Windows.Forms.ColumnHeader colName;
		private System.ComponentModel.Container components = null;

		public FormTimberPartsListExample(NcTree tree)
			{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			ncTree = tree;
			}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
			{
			if(disposing)
				{
				if(components != null)
					{
					components.Dispose();
					}
				}
			base.Dispose(disposing);
			}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormTimberPartsListExample));
			this.listView1 = new System.Windows.Forms.ListView();
			this.Pos = new System.Windows.Forms.ColumnHeader();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.Anzahl = new System.Windows.Forms.ColumnHeader();
			this.Breite = new System.Windows.Forms.ColumnHeader();
			this.Dicke = new System.Windows.Forms.ColumnHeader();
			this.Laenge = new System.Windows.Forms.ColumnHeader();
			this.commLen = new System.Windows.Forms.ColumnHeader();
			this.columnSurface = new System.Windows.Forms.ColumnHeader();
			this.columnVol = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.Pos,
            this.colName,
            this.Anzahl,
            this.Breite,
            this.Dicke,
            this.Laenge,
            this.commLen,
            this.columnSurface,
            this.columnVol});
			resources.ApplyResources(this.listView1, "listView1");
			this.listView1.GridLines = true;
			this.listView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listView1.Name = "listView1";
			this.listView1.UseCompatibleStateImageBehavior = false;
			this.listView1.View = System.Windows.Forms.View.Details;
			// 
			// Pos
			// 
			resources.ApplyResources(this.Pos, "Pos");
			// 
			// colName
			// 
			resources.ApplyResources(this.colName, "colName");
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
			// FormTimberPartsListExample
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.listView1);
			this.Name = "FormTimberPartsListExample";
			this.Load += new System.EventHandler(this.FormPartsListExample_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void FormPartsListExample_Load(object sender, System.EventArgs e)
			{
			// The window title comes from the resource strings, not from the designer.
			this.Text = ResourceHelper.GetString("strTimberList");
			TimberList list = new TimberList(ncTree);
			TimberPartCollection l = list.Create();
			// If Create returns null, no rows are added, not even the totals. An empty collection
			// still gives the blank row and a totals row of zeros.
			if(l != null)
				{
				ListViewItem litem;
				double anzTotal = 0;
				double svTotal = 0;
				double volTotal = 0;
				int pos = 1;
				foreach(TimberPart part in l)
					{
					// Width and thickness are scaled by 100 and rounded to one place, while length
					// is only rounded to two places. For example, Size.y 0.1234 gives 12.3.
					double width = Torvolio.CyMath.Util.Round(100.0 * part.Size.y, 1);
					double thick = Torvolio.CyMath.Util.Round(100.0 * part.Size.z, 1);
					double len = Torvolio.CyMath.Util.Round(part.Size.x, 2);
					// Despite its name, surf is the length times the count. For example, length
					// 4.25 with Cnt 3 gives 12.75. It fills the seventh column and adds to
					// anzTotal.
					double surf = Torvolio.CyMath.Util.Round(len * part.Cnt, 2);
					// Surface and volume per part are multiplied by the count and rounded to 2 and
					// 3 places.
					double sv = Torvolio.CyMath.Util.Round(part.SurfaceValue * part.Cnt, 2);
					double vol = Torvolio.CyMath.Util.Round(part.Volume * part.Cnt, 3);
					String sPos = pos.ToString();
					String sAnz = part.Cnt.ToString();
					String sWidth = width.ToString();
					String sThick = thick.ToString();
					String sLen = len.ToString();
					String sLin = surf.ToString();
					String sFlaeche = sv.ToString();
					String sVolume = vol.ToString();
					// Image index -1 means the row shows no image.
					litem = new ListViewItem(new String[] { sPos, part.NodeRef.Name, sAnz, sWidth, sThick, sLen, sLin, sFlaeche, sVolume }, -1);
					listView1.Items.Add(litem);
					// Totals add the already rounded row values and are rounded again below, so
					// they match the sum of the displayed figures.
					anzTotal += surf;
					svTotal += sv;
					volTotal += vol;
					pos++;
					}
				// Leerzeile
				litem = new ListViewItem("");
				listView1.Items.Add(litem);
				// Gesamtsumme
				anzTotal = Torvolio.CyMath.Util.Round(anzTotal, 2);
				svTotal = Torvolio.CyMath.Util.Round(svTotal, 2);
				volTotal = Torvolio.CyMath.Util.Round(volTotal, 3); 
				// The totals row fills only the label column and the last three columns.
				litem = new ListViewItem(new String[] { "", ResourceHelper.GetString("strTotal"), "", "", "", "", anzTotal.ToString(), svTotal.ToString(), volTotal.ToString() }, -1);
				listView1.Items.Add(litem);
				}
			}
		}
}
