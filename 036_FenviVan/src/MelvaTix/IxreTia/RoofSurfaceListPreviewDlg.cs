/*
 * Shows the roof surfaces of each story or roof entry in a modal preview, filling two views in
 * parallel: a plain ListView with text rows and an Infragistics UltraListView whose rows also
 * carry 64x64 thumbnails. The constructor only stores the entry list, and the Load handler turns
 * it into one group per entry, with one row per roof surface and one extra row per hole in that
 * surface. The helpers turn 3D polygons into XY-projected 2D lists, set colors on the Tag of each
 * polygon's first and second points before the lists go to RoofSurfaceListData.DrawIt, and sum
 * polygon areas.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections.Generic;

using Infragistics.Win.UltraWinListView;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;

using Torvolio.CyRoof;
using Torvolio.CyMath;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Summary description for RoofSurfaceListPreviewDlg.
	/// </summary>
	public class RoofSurfaceListPreviewDlg : System.Windows.Forms.Form
	{
		/// <summary>
		/// Each entry must be a StoryWithRoofSurfaces. Its claddings[0] holds the
		/// roof surfaces, and livingAreas and outerAreas are indexed in step with those surfaces.
		/// </summary>
		ArrayList m_roofSurValColl;
		/// <summary>
		/// Text-only view: one grey header row per entry, then one row per surface and per hole.
		/// </summary>
		private System.Windows.Forms.ListView listView1;
		internal System.Windows.Forms.ColumnHeader title;
		internal System.Windows.Forms.ColumnHeader roofArea;
		internal System.Windows.Forms.ColumnHeader externalArea;
		internal System.Windows.Forms.ColumnHeader internalArea;
		private System.Windows.Forms.ColumnHeader comment;
		/// <summary>
		/// Picture view whose seven sub-item columns come from the designer code; each row fills
		/// all seven in the same order.
		/// </summary>
		private Infragistics.Win.UltraWinListView.UltraListView ultraListView;
		System.ComponentModel.IContainer components;

		/// <summary>
		/// ctor
		/// </summary>
		public RoofSurfaceListPreviewDlg(ArrayList roofSurValColl)
		{
			InitializeComponent();

			// Only stored here; nothing is read from it until the Load handler runs.
			m_roofSurValColl = roofSurValColl;
		}

		/// <summary>
		/// Disposes the form
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Designer generated method, DO NOT MODIFY
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofSurfaceListPreviewDlg));
			Infragistics.Win.UltraWinListView.UltraListViewItem ultraListViewItem1 = new Infragistics.Win.UltraWinListView.UltraListViewItem("asd", new Infragistics.Win.UltraWinListView.UltraListViewSubItem[] {
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem(null, null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem("asd", null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem(null, null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem("asd", null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem(null, null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem("asd", null),
            new Infragistics.Win.UltraWinListView.UltraListViewSubItem("asd", null)}, null);
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn1 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 0");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn2 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 1");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn3 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 2");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn4 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 3");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn5 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 4");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn6 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 5");
			Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn ultraListViewSubItemColumn7 = new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 6");
			this.listView1 = new System.Windows.Forms.ListView();
			this.title = new System.Windows.Forms.ColumnHeader();
			this.internalArea = new System.Windows.Forms.ColumnHeader();
			this.roofArea = new System.Windows.Forms.ColumnHeader();
			this.externalArea = new System.Windows.Forms.ColumnHeader();
			this.comment = new System.Windows.Forms.ColumnHeader();
			this.ultraListView = new Infragistics.Win.UltraWinListView.UltraListView();
			((System.ComponentModel.ISupportInitialize)(this.ultraListView)).BeginInit();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.listView1.BackColor = System.Drawing.SystemColors.Window;
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.title,
            this.internalArea,
            this.roofArea,
            this.externalArea,
            this.comment});
			resources.ApplyResources(this.listView1, "listView1");
			this.listView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.listView1.Name = "listView1";
			this.listView1.UseCompatibleStateImageBehavior = false;
			this.listView1.View = System.Windows.Forms.View.Details;
			// 
			// title
			// 
			resources.ApplyResources(this.title, "title");
			// 
			// internalArea
			// 
			resources.ApplyResources(this.internalArea, "roofCladding");
			// 
			// roofArea
			// 
			resources.ApplyResources(this.roofArea, "externalSurface");
			// 
			// externalArea
			// 
			resources.ApplyResources(this.externalArea, "livingArea");
			// 
			// comment
			// 
			resources.ApplyResources(this.comment, "comment");
			// 
			// ultraListView
			// 
			resources.ApplyResources(this.ultraListView, "ultraListView");
			this.ultraListView.Items.AddRange(new Infragistics.Win.UltraWinListView.UltraListViewItem[] {
            ultraListViewItem1});
			this.ultraListView.MainColumn.Text = "Bezeichnung";
			this.ultraListView.MainColumn.Width = 150;
			this.ultraListView.Name = "ultraListView";
			ultraListViewSubItemColumn1.Key = "SubItemColumn 0";
			ultraListViewSubItemColumn1.Text = "Eindeck.";
			ultraListViewSubItemColumn1.Width = 65;
			ultraListViewSubItemColumn2.Key = "SubItemColumn 1";
			ultraListViewSubItemColumn2.Text = "Eindeckung[m²]";
			ultraListViewSubItemColumn2.Width = 105;
			ultraListViewSubItemColumn3.Key = "SubItemColumn 2";
			ultraListViewSubItemColumn3.Text = "Außenfl.";
			ultraListViewSubItemColumn3.Width = 65;
			ultraListViewSubItemColumn4.Key = "SubItemColumn 3";
			ultraListViewSubItemColumn4.Text = "Außenflächen[m²]";
			ultraListViewSubItemColumn4.Width = 105;
			ultraListViewSubItemColumn5.Key = "SubItemColumn 4";
			ultraListViewSubItemColumn5.Text = "Wohnber.";
			ultraListViewSubItemColumn5.Width = 65;
			ultraListViewSubItemColumn6.Key = "SubItemColumn 5";
			ultraListViewSubItemColumn6.Text = "Wohnbereiche[m²]";
			ultraListViewSubItemColumn6.Width = 105;
			ultraListViewSubItemColumn7.Key = "SubItemColumn 6";
			ultraListViewSubItemColumn7.Text = "Bemerkung";
			ultraListViewSubItemColumn7.Width = 200;
			this.ultraListView.SubItemColumns.AddRange(new Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn[] {
            ultraListViewSubItemColumn1,
            ultraListViewSubItemColumn2,
            ultraListViewSubItemColumn3,
            ultraListViewSubItemColumn4,
            ultraListViewSubItemColumn5,
            ultraListViewSubItemColumn6,
            ultraListViewSubItemColumn7});
			this.ultraListView.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details;
			this.ultraListView.ViewSettingsDetails.ImageSize = new System.Drawing.Size(64, 64);
			// 
			// RoofSurfaceListPreviewDlg
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.ultraListView);
			this.Controls.Add(this.listView1);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RoofSurfaceListPreviewDlg";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.RoofSurfaceListPreviewDlg_Load);
			((System.ComponentModel.ISupportInitialize)(this.ultraListView)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Builds every row when the form loads. For each entry, surface k of claddings[0] is
		/// paired with livingAreas[k] and outerAreas[k].
		/// </summary>
		private void RoofSurfaceListPreviewDlg_Load(object sender, System.EventArgs e)
		{
			try
			{
				this.Text = ResourceHelper.GetString("strRoofSurfaceList");
				ArrayList roofSurItemColl = new ArrayList();
				// Removes the placeholder item that InitializeComponent adds to the picture view.
				this.ultraListView.Items.Clear();

				int i = 1;

				foreach (StoryWithRoofSurfaces roofSurVal in m_roofSurValColl)
				{
					Infragistics.Win.UltraWinListView.UltraListViewGroup g = new Infragistics.Win.UltraWinListView.UltraListViewGroup();
					g.Key = roofSurVal.storyName + " - " + roofSurVal.roofName;

					ListViewGroup projectGroup = new ListViewGroup(roofSurVal.storyName + " - " + roofSurVal.roofName);

					// Dormer entries get the parent's name appended, in the same way, to both the
					// picture group key and the text group header.
					if(roofSurVal.isDormer == true)
					{
						projectGroup.Header += " ( " + ResourceHelper.GetString("strFrom") + " " + roofSurVal.parentName + " )";
						g.Key += " ( " + ResourceHelper.GetString("strFrom") + " " + roofSurVal.parentName + " )";
					}

					this.ultraListView.Groups.Add(g);

					ListViewItem gridItem = null;
					Infragistics.Win.UltraWinListView.UltraListViewItem listViewItem = null;

					// Header row with localized column titles; it opens each entry's group in the
					// text view.
					gridItem = new ListViewItem(new string[]{
																ResourceHelper.GetString("strRoofSurfaceListTitle"),
																ResourceHelper.GetString("strRoofSurfaceListCladding"),
																ResourceHelper.GetString("strRoofSurfaceListExternal"),
																ResourceHelper.GetString("strRoofSurfaceListInternal"),
																ResourceHelper.GetString("strRoofSurfaceListComment")
															}, -1);

					gridItem.Group = projectGroup;
					gridItem.BackColor = Color.WhiteSmoke;
					gridItem.ForeColor = Color.Black;

					listView1.Items.Add(gridItem);

					// Index of the current surface, which also selects the matching entry in
					// livingAreas and outerAreas.
					int k = 0;

					foreach (CyRoofSurface roofSur in (Poly3List)roofSurVal.claddings[0])
					{
						Poly2List lsRoofArea = new Poly2List();
						lsRoofArea.Add(new Poly2(roofSur, AxisType.XY));

						// Roof thumbnail: all claddings of the entry in light grey and grey, with
						// the current surface added last and tagged red.
						Poly2List roofValClr = OffsetAndColor(Poly3List2Poly2List((Poly3List)roofSurVal.claddings[0]), Color.LightGray, Color.Gray);
						Poly2 PolyClr = new Poly2(roofSur, AxisType.XY);
						PolyClr.Points[0].Tag = Color.Red;
						roofValClr.Add(PolyClr);

						Bitmap imgBitRoof = RoofSurfaceListData.DrawIt(roofValClr, Color.Transparent, 64, 64);
						Bitmap imgBitArea = RoofSurfaceListData.DrawIt(lsRoofArea, Color.Red, 64, 64);

						Poly2List liva = Poly3List2Poly2List((Poly3List)roofSurVal.livingAreas[k]);
						Poly2List oua = Poly3List2Poly2List((Poly3List)roofSurVal.outerAreas[k]);

						// Outer-area thumbnail: living areas in white and dark grey, with the
						// outer areas drawn over them in light sky blue. The next image swaps the
						// roles, and there the living areas stand out in chartreuse.
						Poly2List clrt = OffsetAndColor(liva, Color.White, Color.DarkGray);
						clrt.AddRange(OffsetAndColor(oua, Color.LightSkyBlue));

						Bitmap imgBitAreas1 = RoofSurfaceListData.DrawIt(clrt, Color.Transparent, 64, 64);

						Poly2List clrt1 = OffsetAndColor(oua, Color.White, Color.DarkGray);
						clrt1.AddRange(OffsetAndColor(liva, Color.Chartreuse));

						Bitmap imgBitAreas2 = RoofSurfaceListData.DrawIt(clrt1, Color.Transparent, 64, 64);

						// Totals for this surface only: the living-area and outer-area polygons at
						// index k.
						double roofAreal = OuterAreaSum((Poly3List)roofSurVal.livingAreas[k]);
						double roofOuter = OuterAreaSum((Poly3List)roofSurVal.outerAreas[k]);

						// The pairs (image, rounded value) fill the cladding, outer and living
						// columns in that order, and the seventh, comment column stays empty.
						UltraListViewSubItem ultraSubItem1 = new UltraListViewSubItem("", null);
						ultraSubItem1.Appearance.Image = imgBitArea;
						UltraListViewSubItem ultraSubItem2 = new UltraListViewSubItem(Util.Round(roofSur.Area, 2).ToString(), null);
						UltraListViewSubItem ultraSubItem3 = new UltraListViewSubItem("", null);
						ultraSubItem3.Appearance.Image = imgBitAreas1;
						UltraListViewSubItem ultraSubItem4 = new UltraListViewSubItem(Util.Round(roofOuter, 2).ToString(), null);
						UltraListViewSubItem ultraSubItem5 = new UltraListViewSubItem("", null);
						ultraSubItem5.Appearance.Image = imgBitAreas2;
						UltraListViewSubItem ultraSubItem6 = new UltraListViewSubItem(Util.Round(roofAreal, 2).ToString(), null);
						UltraListViewSubItem ultraSubItem7 = new UltraListViewSubItem("", null);

						listViewItem = new Infragistics.Win.UltraWinListView.UltraListViewItem(null, new UltraListViewSubItem[] {
                      ultraSubItem1,
                      ultraSubItem2,
                      ultraSubItem3,
                      ultraSubItem4,
                      ultraSubItem5,
                      ultraSubItem6,
                      ultraSubItem7}, null);

						// The label is one-based, so the first surface shows as 1.
						listViewItem.Value = "Dachfläche " + (k + 1);
						listViewItem.Appearance.Image = imgBitRoof;

						this.ultraListView.Items.Add(listViewItem);
						listViewItem.Group = g;

						// Same three rounded values as the picture row, written as text into the
						// entry's group.
						gridItem = new ListViewItem(new string[]{
																	ResourceHelper.GetString("strRoofSurface") + " " + (k + 1),
																	"" + Util.Round(roofSur.Area, 2),
																	"" + Util.Round(roofOuter, 2),
																	"" + Util.Round(roofAreal, 2),
																	""
																}, -1, projectGroup);

						listView1.Items.Add(gridItem);

						// Each hole gets a row of its own, with negated areas so that it reads as
						// a deduction from the surface above it.
						if(roofSur.Holes != null)
						{
							int n = 0;

							foreach (CyRoofSurface roofHole in roofSur.Holes)
							{
								// n is the hole's position; HoleAreaSum uses it to pick out the
								// hole polygons whose first-point Tag matches it.
								double roofHoleAreal = HoleAreaSum((Poly3List)roofSurVal.livingAreas[k], n);
								double roofHoleOuter = HoleAreaSum((Poly3List)roofSurVal.outerAreas[k], n);

								Poly2List roofValClrHole = new Poly2List();
								roofValClrHole.Add(new Poly2(roofHole, AxisType.XY));

								// Roof thumbnail for a hole: claddings in grey, the owning surface
								// in light coral, and the hole added on top in red.
								Poly2List roofAreaClrHole = OffsetAndColor(Poly3List2Poly2List((Poly3List)roofSurVal.claddings[0]), Color.LightGray, Color.Gray);
								PolyClr = new Poly2(roofSur, AxisType.XY);
								PolyClr.Points[0].Tag = Color.LightCoral;
								roofAreaClrHole.Add(PolyClr);

								Poly2List roofValClrBothHole = new Poly2List(roofAreaClrHole);
								roofValClrBothHole.AddRange(OffsetAndColor(roofValClrHole, Color.Red));

								imgBitRoof = RoofSurfaceListData.DrawIt(roofValClrBothHole, Color.Transparent, 64, 64);

								Poly2List imgBitRoofHoleAreaColl = new Poly2List();
								imgBitRoofHoleAreaColl.AddRange(OffsetAndColor(lsRoofArea, Color.LightGray));
								imgBitRoofHoleAreaColl.AddRange(OffsetAndColor(roofValClrHole, Color.Red));

								imgBitArea = RoofSurfaceListData.DrawIt(imgBitRoofHoleAreaColl, Color.Transparent, 64, 64);

								// With no outer areas the image from the surface row, or from the
								// previous hole, is kept.
								if (oua != null && oua.Count > 0)
								{
									// Intersection of the hole with the outer areas, drawn in red
									// over them, shows which outer area the hole cuts.
									Poly2List osua = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(roofValClrHole), oua);

									Poly2List clrtoua = new Poly2List(OffsetAndColor(oua, Color.White, Color.DarkGray));
									clrtoua.AddRange(OffsetAndColor(osua, Color.Red));

									imgBitAreas1 = RoofSurfaceListData.DrawIt(clrtoua, Color.Transparent, 64, 64);
								}

								if (liva != null && liva.Count > 0)
								{
									Poly2List sliva = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(roofValClrHole), liva);

									Poly2List clrtliva = new Poly2List(OffsetAndColor(liva, Color.White, Color.DarkGray));
									clrtliva.AddRange(OffsetAndColor(sliva, Color.Red));

									imgBitAreas2 = RoofSurfaceListData.DrawIt(clrtliva, Color.Transparent, 64, 64);
								}

								ultraSubItem1 = new UltraListViewSubItem("", null);
								ultraSubItem1.Appearance.Image = imgBitArea;
								ultraSubItem2 = new UltraListViewSubItem(Util.Round(-roofHole.Area, 2).ToString(), null);
								ultraSubItem3 = new UltraListViewSubItem("", null);
								ultraSubItem3.Appearance.Image = imgBitAreas1;
								ultraSubItem4 = new UltraListViewSubItem(Util.Round(-roofHoleOuter, 2).ToString(), null);
								ultraSubItem5 = new UltraListViewSubItem("", null);
								ultraSubItem5.Appearance.Image = imgBitAreas2;
								ultraSubItem6 = new UltraListViewSubItem(Util.Round(-roofHoleAreal, 2).ToString(), null);
								ultraSubItem7 = new UltraListViewSubItem("", null);

								listViewItem = new Infragistics.Win.UltraWinListView.UltraListViewItem(null, new UltraListViewSubItem[] {
                          ultraSubItem1,
                          ultraSubItem2,
                          ultraSubItem3,
                          ultraSubItem4,
                          ultraSubItem5,
                          ultraSubItem6,
                          ultraSubItem7}, null);

								listViewItem.Value = ResourceHelper.GetString("strRoofOpening") + " " + (n + 1);
								listViewItem.Appearance.Image = imgBitRoof;

								this.ultraListView.Items.Add(listViewItem);
								listViewItem.Group = g;

								gridItem = new ListViewItem(new string[]{
																			ResourceHelper.GetString("strRoofOpening") + " " + (n + 1),
																			"" + Util.Round(-roofHole.Area, 2),
																			"" + Util.Round(-roofHoleOuter, 2),
																			"" + Util.Round(-roofHoleAreal, 2),
																			""
																		}, -1, projectGroup);

								listView1.Items.Add(gridItem);
								n++;
							}
						}
						k++;
					}
					// The text-view group is registered only after its rows have been added to the
					// list.
					listView1.Groups.Add(projectGroup);

					i++;
				}
			}
			catch(Exception ex)
			{
				// Any exception ends the filling; rows added so far remain on screen and only the
				// stack trace is logged at debug level.
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
			}
		}

		/// <summary>
		/// Passing Black as the shade means no shade tag is set at all.
		/// </summary>
		private Poly2List OffsetAndColor(Poly2List colName, Color cLine)
		{
			return OffsetAndColor(colName, cLine, Color.Black);
		}

		/// <summary>
		/// Sets the first point's Tag to the line color on each polygon, and the second point's Tag
		/// to the shade unless the shade is Black. A null input gives an empty list, and an
		/// exception gives null after logging.
		/// </summary>
		private Poly2List OffsetAndColor(Poly2List colName, Color cLine, Color cShade)
		{
			try
			{
				if (colName == null) return new Poly2List();

				Poly2List poly2L = new Poly2List(colName);

				foreach (Poly2 poly2 in poly2L)
				{
					poly2.Points[0].Tag = cLine;
					if (cShade != Color.Black)
					{
						poly2.Points[1].Tag = cShade;
					}
				}

				return poly2L;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return null;
			}
		}

		/// <summary>
		/// Adds up Area over every polygon in the list; it is used for both the living and the
		/// outer areas. Null or an exception yields 0.
		/// </summary>
		private double OuterAreaSum(Poly3List lsLiving)
		{
			try
			{
				if (lsLiving == null) return 0;

				double lsOuterAreaLiving = 0;

				foreach (Poly3 areaLiving in lsLiving)
				{
					lsOuterAreaLiving += areaLiving.Area;
				}

				return lsOuterAreaLiving;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return 0;
			}
		}

		/// <summary>
		/// colName is a hole index. For each polygon, the Area of every hole whose first-point Tag
		/// reads the same as that index is added, so for n = 1 only holes tagged "1" count. Null
		/// input or any exception yields 0.
		/// </summary>
		private double HoleAreaSum(Poly3List ls, int colName)
		{
			try
			{
				if (ls == null) return 0;

				double lsHoleArea = 0;

				foreach (Poly3 holeOut in ls)
				{
					CyRoofSurface holeOuter = holeOut as CyRoofSurface;

					if(holeOuter.Holes != null)
					{
						foreach (Poly3 hole in holeOuter.Holes)
						{
							CyRoofSurface holeLivingArea = hole as CyRoofSurface;

							if(holeLivingArea[0].Tag.ToString() == colName.ToString())
							{
								lsHoleArea += holeLivingArea.Area;
							}
						}
					}
				}

				return lsHoleArea;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return 0;
			}
		}

		/// <summary>
		/// Projects every polygon onto the XY plane. Null stays null, which OffsetAndColor turns
		/// into an empty list and the Count checks in the Load handler skip.
		/// </summary>
		private Poly2List Poly3List2Poly2List(Poly3List obj)
		{
			if (obj == null) return null;
			Poly2List res = new Poly2List();
			foreach (Poly3 poly in obj) res.Add(new Poly2(poly, AxisType.XY));
			return res;
		}
	}
}
