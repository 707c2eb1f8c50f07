/*
 * Dialog that copies one roof section onto others the user picks. It works on a schematic copy of
 * the roof and draws that copy's surfaces in a plan sketch. The given section is the source and
 * stays first in the selection list. Clicking a surface adds its section as a target or removes
 * it, and the button copies the source onto each target and redraws. The caller can then read
 * IsRoofChanged and GetSectionIndexList.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Infragistics.Win.Misc;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.CyRoof;    
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyGUI.Sketches;

namespace Torvolio.PlugIns.RoofConstruction
{


    public class RoofsideCopyDlg : Torvolio.CyGUI.Base.CyDialog
    {
        /// <summary>
        /// Surfaces of the working roof, filled by CalculateSurfaces and read by the sketch and the
        /// hit test.
        /// </summary>
        protected Poly3List mSurfaces = new Poly3List();
        /// <summary>
        /// Keeps the original ShowSchematically value while the working copy is forced to schematic
        /// display.
        /// </summary>
        public bool mSaveShowSchematically;
        /// <summary>
        /// Working roof built from a clone of the given style; each change goes to this copy.
        /// </summary>
        AECRoofElement cRoofRoof;
        RoofStyleBaseProperties cNewRoofStyle;
        /// <summary>
        /// Selected sections: index 0 is the source, any further entries are copy targets.
        /// </summary>
        RoofSectionList cSelRoofsideList;
        /// <summary>
        /// Set once the copy button is used; returned by IsRoofChanged.
        /// </summary>
        bool mRoofStyleChanged = false;
        Torvolio.CyGUI.Sketches.SketchDynamic m_Sketchdynamic;
        UltraButton ultraButton1;
        private System.ComponentModel.Container components;

        #region ##### Windows Form Designer generated code #####

        public RoofsideCopyDlg()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// If the style's parent is not an AECRoofElement, the dialog stays empty and its lists
        /// remain null.
        /// </summary>
        public RoofsideCopyDlg(int curSectionIndex, RoofStyleBaseProperties roofStyle)
        {
            this.InitializeComponent();
            this.Text = ResourceHelper.GetString("RoofsideCopyDlg");

            AECRoofElement roof = roofStyle.Parent as AECRoofElement;
            if (roof == null)
                return;

            this.cRoofRoof = roof.NewRoof((Torvolio.CaltaRa.Elements.Roof.RoofStyleBaseProperties)(roofStyle.Clone() as Torvolio.CaltaRa.Elements.Roof.RoofStyleProperties), false);

            this.mSaveShowSchematically = roofStyle.ShowSchematically;
            this.cRoofRoof.RoofProps.ShowSchematically = true;

            // The copy is rebuilt without cladding details or roof structure before its surfaces
            // are read.
            this.cRoofRoof.WithCladdingDetails = false;
            this.cRoofRoof.WithRoofStructure = false;
            this.cRoofRoof.RebuildSurfaces(false);

            this.cNewRoofStyle = this.cRoofRoof.RoofProps;
            this.cSelRoofsideList = new RoofSectionList();
            this.cSelRoofsideList.Add((Torvolio.CaltaRa.Elements.Roof.RoofSection)(this.cRoofRoof.RoofProps.RoofSections[curSectionIndex]));
            if (this.CalculateSurfaces())
                this.UpdateSketch();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer setup: connects sketch mouse clicks to OnMouseDown and the button to
        /// CopySelectedRoofsides. The sketch world is 1 by 1 until UpdateSketch sizes it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Torvolio.PlugIns.RoofConstruction.RoofsideCopyDlg));
            this.m_Sketchdynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
            this.ultraButton1 = new Infragistics.Win.Misc.UltraButton();
            this.SuspendLayout();
            //
            // m_sketchdynamic
            // 
            resources.ApplyResources(this.m_Sketchdynamic, "sketchDynamic");
            this.m_Sketchdynamic.BackColor = System.Drawing.Color.White;
            this.m_Sketchdynamic.DecimalPlaces = 0;
            this.m_Sketchdynamic.Name = "sketchDynamic";
            this.m_Sketchdynamic.VirtualSize = new System.Drawing.Size(680, 432);
            this.m_Sketchdynamic.WorldHeight = ((double)(1));
            this.m_Sketchdynamic.WorldOrigin = ((Torvolio.CyMath.Vector2)(null));
            this.m_Sketchdynamic.WorldWidth = ((double)(1));
            this.m_Sketchdynamic.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // ultraButton1
            // 
            this.ultraButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton;
            resources.ApplyResources(this.ultraButton1, "btnChangeRoofside");
            this.ultraButton1.Name = "btnChangeRoofside";
            this.ultraButton1.Click += new System.EventHandler(this.CopySelectedRoofsides);
            // 
            // RoofsideCopyDlg
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.ultraButton1);
            this.Controls.Add(this.m_Sketchdynamic);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Name = "RoofsideCopyDlg";
            this.Controls.SetChildIndex(this.m_Sketchdynamic, 0);
            this.Controls.SetChildIndex(this.ultraButton1, 0);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Returns the position of the section in the selection list found with Equals: 0 for the
        /// source, above 0 for a target, -1 if not selected.
        /// </summary>
        private int SectionIsSelected(RoofSection section)
        {
            int i = 0;
            foreach (RoofSection rs in this.cSelRoofsideList)
            {
                if (rs.Equals(section))
                    return i;
                i++;
            }
            return -1;
        }

        /// <summary>
        /// A failure to read the surfaces is logged and returns false, so callers skip redrawing
        /// and the old surfaces stay.
        /// </summary>
        private bool CalculateSurfaces()
        {
            try
            {
                this.mSurfaces = this.cNewRoofStyle.GetSurfaces();
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Fits the view to the XY bounding box of all surfaces with 10 percent margin: x from 0 to
        /// 10 gives origin x 5 and world width 11. Then it draws each surface: red for the source,
        /// green for targets, light gray for the rest.
        /// </summary>
        private void UpdateSketch()
        {
            m_Sketchdynamic.BaseSketch = null;
            m_Sketchdynamic.Clear(false);

            Vector2 min = new Vector2(1e99, 1e99);
            Vector2 max = new Vector2(-1e99, -1e99);
            foreach (Poly3 poly in this.mSurfaces)
            {
                CyRoofSurface roofpoly = (CyRoofSurface)poly;
                foreach (Vector3 vertex in roofpoly.Points)
                {
                    min.x = Util.Min(min.x, vertex.x);
                    min.y = Util.Min(min.y, vertex.y);
                    max.x = Util.Max(max.x, vertex.x);
                    max.y = Util.Max(max.y, vertex.y);
                }
            }
            double ctrx = (min.x + max.x) * 0.5;
            double ctry = (min.y + max.y) * 0.5;
            m_Sketchdynamic.WorldOrigin = new Vector2(ctrx, ctry);
            m_Sketchdynamic.WorldWidth = (max.x - min.x) * 1.1;
            m_Sketchdynamic.WorldHeight = (max.y - min.y) * 1.1;

            foreach (Poly3 tp in this.mSurfaces)
            {
                CyRoofSurface dp = (CyRoofSurface)tp;
                SketchPolygon sp2 = new SketchPolygon(m_Sketchdynamic, dp);
                // A surface whose crease is not a RoofCrease throws before AddPrimitive and is
                // logged and left out of the sketch.
                try
                {
                    RoofCrease c = dp.Crease.CreaseDataReference as RoofCrease;
                    int index = this.SectionIsSelected(c.ParentSection);
                    if (index < 0)
                    {
                        m_Sketchdynamic.AddPrimitive(sp2);
                        sp2.Filling.FillColor = Color.LightGray;
                        sp2.Filling.BackColor = Color.LightGray;
                    }
                    else if (index == 0)
                    {
                        m_Sketchdynamic.AddPrimitive(sp2);
                        sp2.Filling.FillColor = Color.Red;
                        sp2.Filling.BackColor = Color.Red;
                    }
                    else
                    {
                        m_Sketchdynamic.AddPrimitive(sp2);
                        sp2.Filling.FillColor = Color.Green;
                        sp2.Filling.BackColor = Color.Green;
                    }
                }
                catch (Exception u)
                {
                    Logging.Log(this, u.StackTrace, LoggingType.Error);
                }
            }

        }

        /// <summary>
        /// Casts a ray downward from the cursor point onto each surface plane. A lambda of 1e100 or
        /// more counts as no hit. A hit counts only if its XY lies inside the surface outline, and
        /// the smallest lambda wins: hits at 3.0 and 1.5 choose the second. Returns null when
        /// nothing is hit.
        /// </summary>
        private CyRoofSurface FindSelectedSurface(Vector3 cursorpoint)
        {
            Vector3 dir = new Vector3(0.0, 0.0, -1.0);
            RayXYZ ray = new RayXYZ(false, cursorpoint, dir);
            DoubleCollection lambdas = new DoubleCollection();
            Poly3List surfaces = new Poly3List();
            foreach (Poly3 tp in this.mSurfaces)
            {
                CyRoofSurface dp = (CyRoofSurface)tp;
                PlanePN plane = new PlanePN(dp.Points[0], dp.GetPolygonPlane().Normal);
                double lambda = ray.GetLambdaInterSection(plane);

                if (lambda < 1.0e+100)
                {
                    Vector3 ip = ray.Org + ray.Dir * lambda;

                    // IP innerhalb Dach-Poly?
                    // z-Koordinate entfernen.
                    Poly2 p2 = new Poly2();
                    foreach (Vector3 p3 in dp.Points)
                        p2.Points.Add(new Vector2(p3.x, p3.y));

                    if (p2.IsPointInside(new Vector2(ip.x, ip.y), true, false))
                    {
                        if (dp != null)
                        {
                            lambdas.Add(lambda);
                            surfaces.Add(dp);
                        }
                    }
                }
            }


            if (surfaces.Count == 1)
            {
                return surfaces[0] as CyRoofSurface;
            }
            else if (surfaces.Count > 1)
            {
                CyRoofSurface csp = null;
                double dist = 1.0e+100;
                for (int i = 0; i < surfaces.Count; i++)
                {
                    if (lambdas[i].Value < dist)
                    {
                        dist = lambdas[i].Value;
                        csp = surfaces[i] as CyRoofSurface;
                    }
                }
                return csp;
            }
            return null;
        }

        /// <summary>
        /// Gibt die Liste der ausgewählten Dachseiten zurück.
        /// </summary>
        public int[] GetSectionIndexList()
        {
            try
            {
                // Leaves out the source at index 0, so three selected sections give two indices. A
                // failure, such as an empty or missing list, returns null.
                int[] indexList = new int[this.cSelRoofsideList.Count - 1];
                for (int i = 0; i < indexList.Length; i++)
                    indexList[i] = this.cRoofRoof.RoofProps.RoofSections.IndexOf(this.cSelRoofsideList[i + 1]);
                return indexList;
            }
            catch
            { return null; }
        }

        /// <summary>
        /// True, wenn die ausgewählten Dachseiten kopiert wurden
        /// </summary>
        public bool IsRoofChanged()
        {
            return mRoofStyleChanged;
        }

        /// <summary>
        /// EventHandler, kopiert die ausgewählten dachseiten.
        /// </summary>
        private void CopySelectedRoofsides(object sender, EventArgs e)
        {
            // The changed flag is set before the loop, so it reads true even if a copy throws.
            try
            {
                this.mRoofStyleChanged = true;
                // Calls ChangeRoofSection with each target and then the source, in selection
                // order, before one rebuild and redraw.
                for (int i = 1; i < cSelRoofsideList.Count; i++)
                    this.cRoofRoof.ChangeRoofSection(cSelRoofsideList[i], cSelRoofsideList[0]);
                this.cRoofRoof.RebuildSurfaces(false);
                if (this.CalculateSurfaces())
                    this.UpdateSketch();
            }
            catch (Exception err)
            {
                Logging.Log(this, err.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// EventHandler, wählt eine Surface aus
        /// </summary>
        private void OnMouseDown(object sender, MouseEventArgs e)
        {
            // Converts the click from device to sketch world coordinates and searches at z 0.
            Vector2 worldpos = this.m_Sketchdynamic.BaseSketch.Transformation.DCtoViewManC(new Point(e.X, e.Y));
            if (worldpos != null)
            {

                CyRoofSurface selSurface = FindSelectedSurface(new Vector3(worldpos, 0));
                if (selSurface != null)
                {
                    try
                    {
                        RoofSection selSection = (selSurface.Crease.CreaseDataReference as RoofCrease).ParentSection;
                        int index = this.SectionIsSelected(selSection);
                        // Clicking an unselected section adds it as a target; clicking a target
                        // removes it. Clicking the source at index 0 changes nothing, so the
                        // source cannot be deselected.
                        if (index < 0)
                        {
                            cSelRoofsideList.Add(selSection);
                            this.UpdateSketch();
                        }
                        else if (index > 0)
                        {
                            cSelRoofsideList.Remove(selSection);
                            this.UpdateSketch();
                        }
                    }
                    catch (Exception err)
                    {
                        Logging.Log(this, err.StackTrace, LoggingType.Error);
                    }
                }
            }
        }
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against reentry through the inherited updatingDialogData flag.
            if (this.updatingDialogData)
                return UpdateDialogDataResult.NothingToDo;
            this.updatingDialogData = true;

            UpdateDialogDataResult result;
            // No control is read or written here: a request to update data answers
            // ValidationError, any other call answers UpdateDialog.
            if (updateDialogData)
                result = UpdateDialogDataResult.ValidationError;
            else
                result = UpdateDialogDataResult.UpdateDialog;

            this.updatingDialogData = false;

            return result;

        }
    }
}
