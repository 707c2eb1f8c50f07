/*
 * Shows a roof's surfaces as a plan sketch and lets the user copy one roof section's shape onto
 * other sections. The constructor stores the result of CloneWithChildren in mRoof, marks the
 * section at the given index as the source, then builds and draws the surfaces. Clicking the
 * sketch hit-tests a surface, maps it to its section, and adds or removes that section as a copy
 * target. The button applies the source section's data to every target and redraws. Callers read
 * the edited roof and the target indices afterwards.
 */
using System;

// system imports
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

using Infragistics.Win;
using Infragistics.Win.Misc;
using System.Diagnostics;

using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
	/// <summary>
	/// Zusammenfassung für RoofsideCopyDlg.
	/// </summary>
	public class RoofsideCopyDlg : Torvolio.CyGUI.Base.CyDialog 
	{ 
		public bool mSaveShowSchematically = false;
		/// <summary>
		/// Polygons that are both drawn and hit-tested; CreateSurfaces rebuilds them, so DrawSketch
		/// and FindSurface must run after it.
		/// </summary>
		protected Poly3List mSurfaces = new Poly3List();
		private BaseRoofShape mRoof = null;
		/// <summary>
		/// Entry 0 is always the source section set in the constructor; entries from 1 on are the
		/// copy targets picked by clicking.
		/// </summary>
		private BaseObjectCollList mSelectedSections = null;
		/// <summary>
		/// Set once the copy button has been pressed, even if the copy then fails; IsRoofChanged
		/// reports it.
		/// </summary>
		private bool mRoofChanged = false;

		#region Verwendete Steuerelemente
		private Torvolio.CyGUI.Sketches.SketchDynamic sketchDynamic; 
		private UltraButton btnChangeRoofside;
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion //Verwendete Steuerelemente
		/// <summary>
		/// 
		/// </summary>
		/// <param name="secIndex"></param>
		/// <param name="roof"></param>
		public RoofsideCopyDlg(int secIndex, BaseRoofShape roof)
		{  			
			// Windows Form-Designer-UnterstÃ¼tzung ist erforderlich.
			InitializeComponent();

			Text = ResourceHelper.GetString("RoofsideCopyDlg");
			// All later edits go to this object, which RoofBuffer and TheChangedRoof both return.
			mRoof = (roof.CloneWithChildren(null, true, null, true) as BaseRoofShape);
			BaseObjectCollList csc = mRoof.FindChildren(typeof(BaseRoofSection), false);
			mSelectedSections = new BaseObjectCollList();
			// secIndex must be a valid position in the section list, or the indexer fails here.
			mSelectedSections.Add(csc[secIndex]);
			// Dachflächen Skizzieren.
			if (CreateSurfaces())
			{
				DrawSketch();
			}
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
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

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofsideCopyDlg));
			this.sketchDynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
			this.btnChangeRoofside = new Infragistics.Win.Misc.UltraButton();
			this.SuspendLayout();
			// 
			// sketchDynamic
			// 
			resources.ApplyResources(this.sketchDynamic, "sketchDynamic");
			this.sketchDynamic.BackColor = System.Drawing.Color.White;
			this.sketchDynamic.DecimalPlaces = 0;
			this.sketchDynamic.Name = "sketchDynamic";
			this.sketchDynamic.VirtualSize = new System.Drawing.Size(680, 432);
			this.sketchDynamic.WorldHeight = 1D;
			this.sketchDynamic.WorldOrigin = null;
			this.sketchDynamic.WorldWidth = 1D;
			this.sketchDynamic.MouseDown += new System.Windows.Forms.MouseEventHandler(this.sketchDynamic_MouseDown);
			// 
			// btnChangeRoofside
			// 
			this.btnChangeRoofside.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007Button;
			resources.ApplyResources(this.btnChangeRoofside, "btnChangeRoofside");
			this.btnChangeRoofside.Name = "btnChangeRoofside";
			this.btnChangeRoofside.Click += new System.EventHandler(this.btnChangeRoofside_Click);
			// 
			// RoofsideCopyDlg
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.btnChangeRoofside);
			this.Controls.Add(this.sketchDynamic);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.Name = "RoofsideCopyDlg";
			this.Controls.SetChildIndex(this.sketchDynamic, 0);
			this.Controls.SetChildIndex(this.btnChangeRoofside, 0);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Returns the section's position in the selection by comparing section data: 0 means the
		/// source, a positive value a target, -1 not selected.
		/// </summary>
		private int GetSelectionIndex(Section section)
		{
			int i = 0;
			foreach (IBaseObject obj in mSelectedSections)
			{
				if ((obj as BaseRoofSection).SectionProperties.Data.Equals(section))
				{
					return i;
				}
				i++;
			}
			return -1;
		}
		/// <summary>
		/// Rebuilds the surfaces, then adds a marker polygon for each section whose creases are all
		/// verges, so gable sections can still be clicked. Returns false, after logging, on a
		/// missing roof or any exception.
		/// </summary>
		private bool CreateSurfaces()
		{
			try
			{
				if (mRoof == null)
				{
					return false;
				}
				bool frs = mRoof.RoofProps.ShowSchematically;
				// Surfaces are rebuilt in schematic mode and the roof's own flag is restored right
				// after, so the setting it keeps is unchanged.
				mRoof.RoofProps.ShowSchematically = true;
				
                mRoof.RebuildSurfaces(false);

                mRoof.RoofProps.ShowSchematically = frs;
				mSurfaces = mRoof.Roof.GetRoofPolygons();

				// GetHalfGableSurface
				CyRoofSection crs;
				CyRoofCrease crc;
				foreach (CyRoofSection _crs in mRoof.Roof.Sections)
				{
					crs = _crs as CyRoofSection;
					Debug.Assert(crs != null, "crs != null", "");
					// Counts creases that are not verges; a count of zero or less marks the
					// section as a gable.
					int k = crs.RoofCreases.Count;
					foreach (object crsitm in crs.RoofCreases)
					{
						crc = crsitm as CyRoofCrease;
						if ((crc != null) && crc.IsVerge)
						{
							k--;
						}
                    }
					if (k <= 0)
					{
                        // Have gable.
						CyRoofSurface srf = new CyRoofSurface();
						Line2 lne = new Line2(crs.BaseLine).CreateParallel(0.7);
						Vector2 p1 = lne.p1;
						Vector2 p2 = lne.p2;
						double len = p1.GetDistanceTo(p2);
						Matrix34 mat34 = Matrix34.FromTwoPoints(new Vector3(p1), new Vector3(p2));
						double hgt = 100;
						// A base line of 0.6 or more gets an eight-point band across its length;
						// for example, len 2 spans x 0 to 2 with an inner notch from 0.6 to 1.4.
						// Shorter lines get a five-point shape 0.6 wide around len / 2.
						if (len >= 0.6)
						{
							srf.Points.Add(mat34.MultPoint(new Vector3(0.3, 0, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(0, -0.5, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(0, -0.7, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len, -0.7, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len, -0.5, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len - 0.3, 0, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len - 0.6, -0.5, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(0.6, -0.5, hgt)));
						}
						else
						{
							srf.Points.Add(mat34.MultPoint(new Vector3(len / 2, 0, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len / 2 - 0.3, -0.5, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len / 2 - 0.3, -0.7, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len / 2 + 0.3, -0.7, hgt)));
							srf.Points.Add(mat34.MultPoint(new Vector3(len / 2 + 0.3, -0.5, hgt)));
						}
						// Linking the marker to the first crease lets a click on it resolve to
						// this section through CreaseDataReference.
						srf.Crease = crs.RoofCreases[0] as CyRoofCrease;
						srf.Tag = ResourceHelper.GetString("strRoofSideCopyGableToolTip");
						mSurfaces.Add(srf);
					}
				}
				return true;
			}
			catch (Exception ex) 
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return false;
			}
		}
		/// <summary>
		/// Fits the view to the bounding box of every surface point and colors each polygon by its
		/// selection state.
		/// </summary>
		private void DrawSketch()
		{
			sketchDynamic.BaseSketch = null;
			sketchDynamic.Clear(false);

			// Calculate maximum size of the area to be displayed.
			Vector2 MinVector = new Vector2(1e99, 1e99);
			Vector2 MaxVector = new Vector2(-1e99, -1e99);
			double xOrg, yOrg;
			foreach (Poly3 srfItm in mSurfaces)
			{
				foreach (Vector3 pntItm in (srfItm as CyRoofSurface).Points)
				{
					MinVector.x = Util.Min(MinVector.x, pntItm.x);
					MinVector.y = Util.Min(MinVector.y, pntItm.y);
					MaxVector.x = Util.Max(MaxVector.x, pntItm.x);
					MaxVector.y = Util.Max(MaxVector.y, pntItm.y);
				}
			}
			// The view is centered on the box and made 10% larger; points spanning x 0 to 10 give
			// origin 5 and width 11.
			xOrg = (MinVector.x + MaxVector.x) * 0.5;
			yOrg = (MinVector.y + MaxVector.y) * 0.5;
			sketchDynamic.WorldOrigin = new Vector2(xOrg, yOrg);
			sketchDynamic.WorldWidth = (MaxVector.x - MinVector.x) * 1.1;
			sketchDynamic.WorldHeight = (MaxVector.y - MinVector.y) * 1.1;

			// Surfaces
			foreach (Poly3 srfItm in mSurfaces)
			{
				CyRoofSurface srf = srfItm as CyRoofSurface;
				SketchPolygon skp = new SketchPolygon(sketchDynamic, srf);
				if (srf.Tag is string)
				{
					skp.ToolTipText = srf.Tag as string;
				}
				try
				{
					// If resolving the crease's section throws, the log entry is written and this
					// polygon is not added to the sketch.
					RoofCrease rc = srf.Crease.CreaseDataReference as RoofCrease;
					int r = GetSelectionIndex(rc.ParentSection as Section);
					// Gray for unselected, firebrick for the source, lime green for targets.
					if (r < 0)
					{
						sketchDynamic.AddPrimitive(skp);
						skp.Filling.FillColor = Color.LightGray;
						skp.Filling.BackColor = Color.LightGray;
					}
					else if (r == 0)
					{
						sketchDynamic.AddPrimitive(skp);
						skp.Filling.FillColor = Color.Firebrick;
						skp.Filling.BackColor = Color.Firebrick;
					}
					else
					{
						sketchDynamic.AddPrimitive(skp);
						skp.Filling.FillColor = Color.LimeGreen;
						skp.Filling.BackColor = Color.LimeGreen;
					}
				}
				catch (Exception ex) 
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error); 
				}
			}
		}
		/// <summary>
		/// Casts a ray along -z from the clicked point, keeps each surface whose plane it meets and
		/// whose XY outline contains the hit point, and returns the one with the smallest lambda,
		/// or null if none is hit.
		/// </summary>
		private CyRoofSurface FindSurface(Vector3 vec)
		{
			Vector3 hit = new Vector3();
			Vector3 nor = new Vector3(0, 0, -1);
			RayXYZ ray = new RayXYZ(false, vec, nor);
			DoubleCollection dbc = new DoubleCollection();
			Poly3List pol = new Poly3List();
			foreach (Poly3 polItm in mSurfaces)
			{
				CyRoofSurface srf = polItm as CyRoofSurface;
				PlanePN pln = new PlanePN(srf.Points[0], srf.GetPolygonPlane().Normal);
				double lam = ray.GetLambdaInterSection(pln);
				// GetLambdaInterSection signals a miss with a value of 1e100 or more.
				if (lam < 1e100)
				{
					Vector3 v = ray.Org + ray.Dir * lam;
					Poly2 p2d = new Poly2();
					foreach (Vector3 pnt in srf.Points)
					{
						p2d.Points.Add(new Vector2(pnt.x, pnt.y));
					}
					;
					if ((p2d.IsPointInside(new Vector2(v.x, v.y), true, false) != false) && (srf != null))
					{
						dbc.Add(lam);
						pol.Add(srf);
					}
				}
			}
			if (pol.Count == 1)
			{
				Vector3 v = ray.Org + ray.Dir * dbc[0].Value;
				return pol[0] as CyRoofSurface;
			}
			else if (pol.Count > 1)
			{
				CyRoofSurface srfFound = null;
				double lamMin = 1e100;
				for (int i = 0; i < pol.Count; i++)
				{
					if (dbc[i].Value < lamMin)
					{
						lamMin = dbc[i].Value;
						Vector3 v = ray.Org + ray.Dir * lamMin;//v is not used!!!
						srfFound = pol[i] as CyRoofSurface;
					}
				}
				return srfFound;
			}
			return null;
		}
        /// <summary>
        /// Selection index list.
        /// Indexes of sections. Source is Section List of source roof.
        /// Reference is BuildSectionList of source roof.
        /// </summary>
        /// <returns></returns>
		public int[] GetSectionIndexList()
		{
			try
			{
				// The array skips entry 0, the source, so a selection holding only the source
				// yields an empty array.
				int[] n = new int[mSelectedSections.Count - 1];
				// Selektion links. Indexliste Sektionen. Quelle Colo1 Auswahl.
				BaseObjectCollList csc_0 = mRoof.FindChildren(typeof(BaseRoofSection), false); // Quelle is Colo0 supplied from BuildSectionList of AECRoofElement.
				for (int i = 0; i < n.Length; i++)
				{
                    // Each target is given as its index in the section list of mRoof; any
                    // exception makes the method return null.
                    n[i] = csc_0.IndexOf(mSelectedSections[i + 1]);
				}
				return n;
			}
			catch
			{
				return null;
			}
		}
		public bool IsRoofChanged()
		{
			return mRoofChanged;
		}
		#region Funktionen die von Ereignissen aufgerufen werden
		/// <summary>
		/// Builds section data from the source, applies it to each target, then rebuilds and
		/// redraws; errors are logged and the rest of the copy is skipped.
		/// </summary>
		private void btnChangeRoofside_Click(object sender, System.EventArgs e)
		{
			try
			{
				mRoofChanged = true;
				Section sec = null;
				(mSelectedSections[0] as BaseRoofSection).CreateAndFillSectionData(ref sec);
				for (int i = 1; i < mSelectedSections.Count; i++)
				{
					(mSelectedSections[i] as BaseRoofSection).ChangeSectionShapeStructure(sec);
				}
				if (CreateSurfaces())
				{
					DrawSketch();
				}
			}
			catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
			return;
		}

		// Select gable surface from polygon editor sketch.
		private void sketchDynamic_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Converts the mouse position from device to world coordinates before hit-testing.
			Vector2 pnt = sketchDynamic.BaseSketch.Transformation.DCtoViewManC(new System.Drawing.Point(e.X, e.Y));
			if (pnt != null)
			{
				CyRoofSurface srf = this.FindSurface(new Vector3(pnt, 0));
				if (srf != null)
				{
					try
					{
						Section sec = (srf.Crease.CreaseDataReference as RoofCrease).ParentSection as Section;
						// Sections that belong to a dormer cannot be selected.
						if (sec.ParentObject is BaseDormer)
						{
							return; // Ist kein einfügbarer Gaubengiebel.
						}
						int i = this.GetSelectionIndex(sec);
						BaseObjectCollList csc = mRoof.FindChildren(typeof(BaseRoofSection), false);
						// A click on an unselected section adds it as a target, a click on a
						// target removes it, and a click on the source (index 0) does nothing.
						if (i < 0)
						{
							BaseRoofSection drs = mRoof.FindRoofSection(sec.BaseObjectReference);
							if (drs == null)
							{
								throw new Exception("RscDlg-Error01");
							}
							mSelectedSections.Add(drs);
							this.DrawSketch();
						}
						else if (i > 0)
						{
							BaseRoofSection drs = mRoof.FindRoofSection(sec.BaseObjectReference);
							if (drs == null)
							{
								throw new Exception("RscDlg-Error02");
							}
							mSelectedSections.Remove(drs);
							this.DrawSketch();
						}
					}
					catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
				}
			}
		}
		#endregion
    
		#region Eigenschaften
		/// <summary>
        /// The old roof.
        /// </summary>
		public BaseRoofShape RoofBuffer
		{
			get
			{
				return mRoof;
			}
		}
		/// <summary>
		/// Transfers no data; the flag blocks re-entry, and the result only reports which direction
		/// was asked for.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Doppelte Ausføhrung vermeiden
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NoChange;
			}
			updatingDialogData = true;
			UpdateDialogDataResult res;
			if (updateDialogData)
			{
				// Aus Dialog in Werte übertragen
				res = UpdateDialogDataResult.DialogDataTransferred;
			}
			else
			{
				// Von Werten in Dialog übertragen
				res = UpdateDialogDataResult.ValuesTransferred;
			}
			updatingDialogData = false;
			return res;
		}
        /// <summary>
        /// The new roof.
        /// </summary>
		public BaseRoofShape TheChangedRoof
		{
			get
			{
				return mRoof;
			}
		}
		#endregion 
	}
}
