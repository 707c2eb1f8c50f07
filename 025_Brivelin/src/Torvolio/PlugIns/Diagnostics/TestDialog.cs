/*
 * Diagnostic dialog with four tabs that inspects and repairs the active document and the material
 * library. It lists ceiling areas, checks the first category of a defaults configuration against
 * the material database, scans material files for texture paths, and runs wall, terrain, section,
 * room text and power symbol repairs. Each button's Click handler, wired in InitializeComponent,
 * reads Application.ActiveDocument or Application.ActiveFoil afresh on every click. The one piece
 * of state shared between handlers is wallAngleDeviation, kept in step with the angle editor and
 * passed to the slightly-turned-wall routines. OnAdjustWalls, OnResetExcavation and
 * OnAutoRelocateTexts take each changed object out of the view managers before changing it and
 * insert it again afterwards, while view managers are disabled, and re-enable them in a finally
 * block.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.PlugIns.PowerPlan;
using Application = Torvolio.CyCore.Application;
using Path = System.IO.Path;

namespace Torvolio.PlugIns.Diagnostics
{
    /// <summary>
    /// Sizable CyDialog whose controls are created and laid out from resources in
    /// InitializeComponent. Each handler reports its result either into a read-only text box or in
    /// a message box titled "Test".
    /// </summary>
    public class TestDialog : CyDialog
    {
        #region Private variables

        private TabControl tabControl;
        private TabPage tabPageArea;
        /// <summary>
        /// Read-only output of the ceiling listing, replaced as a whole by OnRefreshAreaDisplays.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraTextEditor txtOutput;
        private Label lblDescription;
        private Button btnRefresh;

        private TabPage tabPageAecDefaults;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor txtSyncOutput;
        private Label lblSyncMaterials;
        private Button btnSyncMaterials;

        private TabPage tabPageMaterials;
        private CheckBox chkAutoCorrect;
        private Button btnCheckMaterials;
        /// <summary>
        /// Read-only log of the material scan, appended to step by step while the scan runs, with
        /// AppendText scrolling it after each step.
        /// </summary>
        private TextBox txtMaterialCheck;
        private Label lblDesc;

        private TabPage tabPageTest;
        private Button btnAdjustSlightlyTurnedWalls;
        private Button btnChangeWallCovering;
        private Button btnSelectSlightlyTurnedWalls;
        private Button btnAdjustWalls;
        private Button btnSelectShortWalls;
        private GroupBox gbMiscellaneousFunctions;
        private GroupBox gbWallFunctions;
        private Button btnRemoveInvalidObjects;
        private Button btnSelectInterlacedWalls;
        private Label label1;
        private NumericEditor numWallAngleDeviation;
        /// <summary>
        /// Angle tolerance in radians used by the slightly-turned-wall buttons. PI/180 is one
        /// degree, about 0.01745, and the designer caps the editor at 0.0349, about two degrees.
        /// </summary>
        private double wallAngleDeviation = Math.PI / 180.0;
        private IContainer components;
        private Button btnTrimWallIntersections;
        private GroupBox grpTerrain;
        private Button btnResetExcavation;
        private GroupBox groupBox1;
        private Button btnDeleteUnusedSections;
        private GroupBox grpRoomTexts;
        private Button btnSetAutomaticRoomTexts;
        private GroupBox groupBox2;
        private Button btnSelectUnreferencedPowerSymbols;

        #endregion

        #region Constructor

        public TestDialog()
        {
            InitializeComponent();
            // InitializeComponent has to run first because it creates numWallAngleDeviation. This
            // line then replaces the designer's rounded 0.01745 with the exact PI/180, so editor
            // and field start out equal.
            numWallAngleDeviation.Value = wallAngleDeviation;
        }

        #endregion

        #region Clean up

        /// <summary>
        /// Disposes the designer's component container, if one exists, before the base dialog
        /// releases its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Event-Handling

        private void OnRefreshAreaDisplays(object sender, EventArgs e)
        {
            txtOutput.Text = string.Empty;

            StringBuilder sb = new StringBuilder(ResourceHelper.GetString("txtQuantities"));
            sb.Append(Environment.NewLine);
            sb.Append(ResourceHelper.GetString("strAllCeiling"));
            sb.Append(Environment.NewLine);

            var document = Application.ActiveDocument;

            if (document == null)
            {
                sb.Append(ResourceHelper.GetString("strNoActiveDocument"));
            }
            else
            {
                // Without an AEC environment nothing beyond the two header lines is written, and
                // no message says so.
                BEnvironment aecEnvironment = AECManager.GetEnvironment(document);
                if (aecEnvironment != null)
                {
                    // Only the current foil of the current story of the current building is
                    // scanned. Ceilings on other stories or foils are not listed.
                    BGroup foils = aecEnvironment.CurrentBuilding.CurrentStory.CurrentFoil;
                    foreach (BaseObject o in foils.BaseObjectList)
                    {
                        if (o is BaseCeiling)
                        {
                            BaseCeiling ceiling = (o as BaseCeiling);

                            // Each resource format string receives the value as {0} and a line
                            // break as {1}, so the resource text decides where lines end.
                            sb.AppendFormat(ResourceHelper.GetString("strCeilingPanel"), ceiling.ObjectGuid, Environment.NewLine);
                            sb.AppendFormat(ResourceHelper.GetString("strArea"), ceiling.GetArea(true), Environment.NewLine);

                            // The formula line is written only when an area result object is
                            // returned. The area line above is written for every ceiling.
                            var aResult = ceiling.GetAreaResult(true);
                            if (aResult != null)
                            {
                                sb.AppendFormat(ResourceHelper.GetString("strFormula"), aResult.Formula, Environment.NewLine);
                            }
                        }
                    }
                }
            }

            txtOutput.Text = sb.ToString();
        }

        /// <summary>
        /// Loads the defaults configuration from add-on option storage. For every string option of
        /// its first category, it reports whether the material database finds a material by that
        /// value.
        /// </summary>
        private void OnSyncMaterials(object sender, EventArgs e)
        {

            txtSyncOutput.Text = string.Empty;
            

            var sb = new StringBuilder("++ aecDefaults.xml ++");
            sb.Append(Environment.NewLine);
            sb.Append(Environment.NewLine);

            CyConfig currCfg;
            // A load failure is caught and shown in the output box instead of leaving the click
            // handler as an exception.
            try
            {
                currCfg = new CyConfig("aecDefaults", false, CyConfigStorageType.AddOnOption);
            }
            catch (Exception ex)
            {
                sb.Append(string.Format("Error reading 'aecDefault.xml' ({0}).", ex.Message));
                txtSyncOutput.Text = sb.ToString();
                return;
            }
            // A configuration without categories is reported like an unreadable file.
            if (currCfg == null || currCfg.Categories.Count < 1)
            {
                sb.Append("Error reading 'aecDefault.xml' (empty file?).");
                txtSyncOutput.Text = sb.ToString();
                return;
            }

            // Only Categories[0] is examined; options in any further categories are ignored.
            foreach (CyConfigOption option in currCfg.Categories[0].Options)
            {
                // Non-string options and options with a null value are skipped and produce no
                // line.
                if (option.ValueType == CyConfigValueType.String && option.Value != null)
                {
                    // Lines starting with 'ok!' mark values that FindMaterial resolves, lines
                    // starting with '???' values it does not. The option name comes first, then
                    // the value in brackets.
                    if (AECManager.MaterialDatabase.FindMaterial(option.Value as string) != null)
                    {
                        sb.Append(string.Format("ok! -> {0} ({1})", option.ItemName, option.Value));
                    }
                    else
                    {
                        sb.Append(string.Format("??? -> {0} ({1})", option.ItemName, option.Value));
                    }
                    sb.Append(Environment.NewLine);
                }
            }
            txtSyncOutput.Text = sb.ToString();
        }

        /// <summary>
        /// Appends nothing itself. It sends the Win32 EM_LINESCROLL message to scroll the box one
        /// line down, then pumps the message queue with DoEvents, so the text box repaints while
        /// the long material scan keeps the UI thread busy.
        /// </summary>
        private static void AppendText(TextBox txt)
        {
            const int EM_LINESCROLL = 0xB6;
            User32Api.SendMessage(txt.Handle, EM_LINESCROLL, 0, 1);
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Walks path depth-first, subdirectories before the directory's own files, adding each
        /// file's path relative to ownerPath to fileList. Files for which GetRelativePath returns
        /// null are left out, and a missing directory ends that branch without error. Entry order
        /// matters because FixMaterialsSingleFile takes the first match.
        /// </summary>
        private void MakeIndex(string path, PathListItem ownerPath, StringCollection fileList)
        {
            if (!Directory.Exists(path)) return;
            foreach (string sDir in Directory.GetDirectories(path))
            {
                MakeIndex(sDir, ownerPath, fileList);
            }
            
            foreach (string sFile in Directory.GetFiles(path))
            {
                string rp = ownerPath.GetRelativePath(sFile);
                if (rp != null)
                {
                    fileList.Add(rp);
                }
            }

        }

        /// <summary>
        /// Recurses through path and all its subdirectories and hands every *.mat file to
        /// FixMaterialsSingleFile. fileList is passed through unchanged; null means report only.
        /// </summary>
        private void FixMaterialsAllDir(string path, StringCollection fileList)
        {
            if (!Directory.Exists(path)) return;
            foreach (string sDir in Directory.GetDirectories(path))
            {
                FixMaterialsAllDir(sDir, fileList);
            }

            foreach (string sFile in Directory.GetFiles(path, "*.mat"))
            {
                FixMaterialsSingleFile(sFile, fileList);
            }
        }

        /// <summary>
        /// Loads one material and classifies its base texture. When an index is given and a
        /// matching file is found, it rewrites the texture name and saves the material back to the
        /// same file. The progress line is written before loading, so the log shows which file is
        /// being processed. Result lines start with '..' for success or skip and with '&gt;&gt;'
        /// for problems.
        /// </summary>
        private void FixMaterialsSingleFile(string file, StringCollection fileList)
        {
            if (!File.Exists(file)) return;
            StringBuilder sb = new StringBuilder("Checking ");
            sb.Append(file);
            sb.Append(" ...");
            sb.Append(Environment.NewLine);
            txtMaterialCheck.AppendText(sb.ToString());
            AppendText(txtMaterialCheck);
            // The builder is emptied and reused for this file's result line.
            sb.Remove(0, sb.Length);

            // if the texture is absolute, change it to relative
            IMaterial mat = SceneManager.LoadMaterial(file);

            if (mat != null)
            {
                if (mat.HasTexture && mat.BaseTexture != null)
                {
                    // Names beginning with '*' are treated as internal textures and left
                    // untouched.
                    if (mat.BaseTexture.Name.StartsWith("*"))
                    {
                        // ignore internal textures
                        sb.AppendLine(".. ok!");
                    }
                    else if (fileList != null)
                    {
                        // check if texture can be found and make relative path
                        string fileName = Path.GetFileName(mat.BaseTexture.Name);
                        // Path.GetFileName returns an empty string for a name ending in a
                        // directory separator and null for a null name. Both cases are reported
                        // instead of searched.
                        if (fileName == null || fileName.Length == 0)
                        {
                            sb.AppendLine(">> found no path at all!?!");
                        }
                        else
                        {
                            bool foundPath = false;
                            // The first index entry whose text ends with the bare file name wins,
                            // in the order MakeIndex produced. For example, texture
                            // 'C:\old\wood.jpg' and index entry 'textures\wood.jpg' make the name
                            // 'textures\wood.jpg'.
                            foreach (string s in fileList)
                            {
                                if (s.EndsWith(fileName))
                                {
                                    mat.BaseTexture.Name = s;
                                    foundPath = true;
                                    break;
                                }
                            }
                            if (foundPath)
                            {
                                // The file is written only after a match was found. A failed write
                                // is reported, and the changed name is then discarded together
                                // with the material.
                                if (SceneManager.WriteMaterial(mat, file))
                                {
                                    sb.AppendLine(".. fixed texture path and wrote material file!  :-)");
                                }
                                else
                                {
                                    sb.Append(">> couldn't write fixed material file (");
                                    sb.Append(file);
                                    sb.Append(") !!!");
                                    sb.Append(Environment.NewLine);
                                }
                            }
                            else
                            {
                                sb.Append(">> couldn't find texture file (");
                                sb.Append(mat.BaseTexture.Name);
                                sb.Append(") !!!");
                                sb.Append(Environment.NewLine);
                            }
                        }
                    }
                    else
                    {
                        // Reached when auto-correct is off (fileList is null). The texture name is
                        // only reported, never changed, whatever form the path has.
                        sb.Append(">> found absolute path ");
                        sb.Append(mat.BaseTexture.Name);
                        sb.Append(" !!!");
                        sb.Append(Environment.NewLine);
                    }
                }
                else
                {
                    sb.AppendLine(".. skipped (has no texture) !");
                }
                // The loaded material is released on every path where loading succeeded, including
                // after a write.
                SceneManager.DisposeMaterial(mat);
            }
            else
            {
                sb.Append(">> couldn't read material file (");
                sb.Append(file);
                sb.Append(") !!!");
                sb.Append(Environment.NewLine);
            }
            txtMaterialCheck.AppendText(sb.ToString());
            AppendText(txtMaterialCheck);
        }

        /// <summary>
        /// Runs the material check. With auto-correct checked, it first indexes every file under
        /// the default map paths and then walks every default material path. Without auto-correct,
        /// files stays null and FixMaterialsSingleFile only reports. The log is reset at the start
        /// and only appended to afterwards.
        /// </summary>
        private void OnSyncMaps(object sender, EventArgs e)
        {
            StringBuilder sb = new StringBuilder("++ Check all material files ++");
            sb.Append(Environment.NewLine);
            sb.Append(Environment.NewLine);
            txtMaterialCheck.Text = sb.ToString();

            bool fix = chkAutoCorrect.Checked;
            StringCollection files = null;

            if (fix)
            {
                txtMaterialCheck.AppendText("Creating texture index for auto-correction...");
                txtMaterialCheck.AppendText(Environment.NewLine);
                AppendText(txtMaterialCheck);
                files = new StringCollection();
                // All default map paths feed one shared index, each entry made relative to the
                // path item it was found under.
                foreach (PathListItem path in IOManager.IORegistry[CyFileType.Map].DefaultPaths)
                {
                    sb.Remove(0, sb.Length);
                    sb.Append("Searching ");
                    sb.Append(path.Path);
                    sb.Append(" ...");
                    sb.Append(Environment.NewLine);
                    txtMaterialCheck.AppendText(sb.ToString());
                    AppendText(txtMaterialCheck);

                    MakeIndex(path.Path, path, files);
                }
            }

            txtMaterialCheck.AppendText("Processing all material files...");
            txtMaterialCheck.AppendText(Environment.NewLine);
            AppendText(txtMaterialCheck);
            // Material paths are processed one after another with the same index, or with null.
            foreach (PathListItem path in IOManager.IORegistry[CyFileType.Material].DefaultPaths)
            {
                sb.Remove(0, sb.Length);
                sb.Append("Searching ");
                sb.Append(path.Path);
                sb.Append(" ...");
                sb.Append(Environment.NewLine);
                txtMaterialCheck.AppendText(sb.ToString());
                AppendText(txtMaterialCheck);

                FixMaterialsAllDir(path.Path, files);
            }
            txtMaterialCheck.AppendText("++ Done. ++");
            AppendText(txtMaterialCheck);
        }

        /// <summary>
        /// Compares the inner polygon of every wall on the active foil with that of every other
        /// wall. It adds wall2 when the two polygons intersect or IsInside holds. Each ordered pair
        /// is tested, so n walls give n·(n−1) checks, and wall2 is added once for every wall it
        /// meets.
        /// </summary>
        private void OnSelectInterlacedWalls(object sender, EventArgs e)
        {
            BFoilAEC foil = Application.ActiveFoil as BFoilAEC;
            if (foil == null)
            {
                MessageBox.Show(ResourceHelper.GetString("strNoActiveLayer"), "Test", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            SelectionList sl = new SelectionList();
            foreach (BaseWall wall in foil.BaseObjectList.OfType<BaseWall>())
            {
                foreach (BaseWall wall2 in foil.BaseObjectList.OfType<BaseWall>())
                {
                    if (!wall2.Equals(wall))
                    {
                        Poly2 poly = wall2.InnerPoly;
                        bool intersects = poly.IsIntersecting(wall.InnerPoly);
                        if (poly.IsInside(wall.InnerPoly,true,true) || intersects)
                        {
                            sl.Add(new Selection(wall2));
                        }
                    }
                }
            }

            string result;

            // With nothing found, the document's selection is left as it was and only a message
            // appears.
            if (sl.Count == 0)
            {
                result = ResourceHelper.GetString("strNoInterlacedWallsFound");
            }
            else
            {
                foil.Document.SelectObjects(sl, true);

                result = string.Format(ResourceHelper.GetString("strWallsSelected"), sl.Count);
            }

            MessageBox.Show(result, "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void OnSelectSlightlyTurnedWalls(object sender, EventArgs e)
        {
            BFoilAEC foil = Application.ActiveFoil as BFoilAEC;
            if (foil == null)
            {
                MessageBox.Show(ResourceHelper.GetString("strNoActiveLayer"), "Test", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Detection is delegated to Diagnostics with the current tolerance. Selecting and
            // reporting then work like the other select handlers.
            SelectionList selection = Diagnostics.GetSlightlyTurnedWalls(foil, wallAngleDeviation);

            string result;

            if (selection.Count == 0)
            {
                result = string.Format(ResourceHelper.GetString("strNoSlightyTurnedWallsFound"));
            }
            else
            {
                foil.Document.SelectObjects(selection, true);

                result = string.Format(ResourceHelper.GetString("strWallsSelected"), selection.Count);
            }

            MessageBox.Show(result, "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void OnAdjustSlightlyTurnedWalls(object sender, EventArgs e)
        {
            // Runs the adjustment with the current tolerance. This handler shows no message of its
            // own.
            Diagnostics.AdjustSlightlyTurnedWalls(wallAngleDeviation, null);
        }

        /// <summary>
        /// Asks for one length, starting at 0, and writes it into every paneling thickness entry of
        /// every wall on every foil of the document group. Cancelling the dialog changes nothing.
        /// count counts walls, not entries, so two walls with three entries each report 2.
        /// </summary>
        private void OnChangeWallCovering(object sender, EventArgs e)
        {
            Document aecDocument = Application.ActiveDocument;
            if (aecDocument == null) return;
            EditValueDialog dialog = new EditValueDialog(0) { ValueType = NumericValueType.Length };
            if (dialog.ShowDialog() != DialogResult.OK) return;
            int count = 0;
            // The foreach casts each element to BFoil, so an element of another type would throw
            // InvalidCastException here.
            foreach (BFoil foil in aecDocument.DocumentGroup.BaseObjectList)
            {
                foreach (BaseObject o in foil.BaseObjectList)
                {
                    if (o is BaseWall)
                    {
                        count++;
                        BaseWall wall = (BaseWall)o;
                        // Every entry gets the same value; an empty PanelingThickness list leaves
                        // the wall unchanged but still counted.
                        for (int i = 0; i < wall.Props.PanelingThickness.Count; i++)
                        {
                            wall.Props.PanelingThickness[i] = dialog.CurrentValue;
                        }
                    }
                }
            }
            MessageBox.Show(string.Format(ResourceHelper.GetString("strWallModified"), count), "Test", MessageBoxButtons.OK,
                            MessageBoxIcon.Information);
        }

        /// <summary>
        /// Looks for broken objects in every foil of the active document and asks before each
        /// deletion. Confirmed objects of one foil are removed together as one undoable step. Foils
        /// without a story are removed whole at the end.
        /// </summary>
        private void OnRemoveInvalidObjects(object sender, EventArgs e)
        {
            Document aecDocument = Application.ActiveDocument;
            if (aecDocument == null) return;
            BaseObjectCollList deleteObjList = null;
            foreach (BFoil foil in aecDocument.DocumentGroup.BaseObjectList)
            {
                BFoilAEC aecFoil = foil as BFoilAEC;
                // An AEC foil that no story claims is queued whole, and its contents are not
                // inspected. Every other foil is scanned object by object.
                if ((aecFoil!=null) && (AECManager.GetStoryFromFoil(aecDocument, aecFoil) == null))
                {
                    if (deleteObjList == null) deleteObjList = new BaseObjectCollList();
                    deleteObjList.Add(foil);
                }
                else
                {
                    BaseObjectCollList removeObjList = null;
                    foreach (BaseObject o in foil.BaseObjectList)
                    {
                        if (o is BaseWall)
                        {
                            BaseWall wall = (BaseWall)o;
                            // A height or length within 1e-4 of zero marks a degenerate wall. Once
                            // a wall is handled in either branch, continue skips the far-away
                            // check below, even when the user answered no.
                            if (Util.NearZero(wall.Height, 1e-4))
                            {
                                if (MessageBox.Show(string.Format(ResourceHelper.GetString("strWallHeightDelete"),
                                                                  Environment.NewLine, wall.CenterLine),
                                                    ResourceHelper.GetString("msgAttention"), MessageBoxButtons.YesNo,
                                                    MessageBoxIcon.Question) != DialogResult.Yes)
                                {
                                    // we don't change a thing
                                    continue;
                                }
                                if (removeObjList == null) removeObjList = new BaseObjectCollList();
                                removeObjList.Add(wall);
                                continue;
                            }
                            else if (Util.NearZero(wall.Length, 1e-4))
                            {
                                if (MessageBox.Show(string.Format(ResourceHelper.GetString("strWallLengthDelete"),
                                                                  Environment.NewLine, wall.CenterLine),
                                                    ResourceHelper.GetString("msgAttention"), MessageBoxButtons.YesNo,
                                                    MessageBoxIcon.Question) != DialogResult.Yes)
                                {
                                    // we don't change a thing
                                    continue;
                                }
                                if (removeObjList == null) removeObjList = new BaseObjectCollList();
                                removeObjList.Add(wall);
                                continue;
                            }
                        }
                        else if ((o is BChildText) && ((BChildText) o).Parent == null)
                        {
                            // Only child texts without a parent reach this branch.
                            BChildText txt = (BChildText) o;
                            if (
                                MessageBox.Show(string.Format(ResourceHelper.GetString("strTextDelete"),
                                                              txt.GetTypeName(TypeNameCase.AsIs), txt.TextProps.Text, Environment.NewLine),
                                                ResourceHelper.GetString("msgAttention"), MessageBoxButtons.YesNo,
                                                MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                if (removeObjList == null) removeObjList = new BaseObjectCollList();
                                removeObjList.Add(txt);
                            }
                        }
                        else if (o is BRoom)
                        {
                            // check the room's texts
                            BaseObjectCollList txtList = new BaseObjectCollList();
                            // For each room, every room text on the same foil whose Parent is that
                            // room is gathered, which rescans the whole foil once per room.
                            foreach (BaseObject childObj in foil.BaseObjectList)
                            {
                                if ((childObj is BRoomText) && ((BRoomText) childObj).Parent == o)
                                {
                                    // this is a text of the room, make a list
                                    txtList.Add((BRoomText) childObj);
                                }
                            }
                            // Each pass drops the leading entry and queues the rest, repeating
                            // while more than one remains. The first room text found for the room
                            // is never queued.
                            while (txtList.Count > 1)
                            {
                                // remove the first element, delete the rest!
                                txtList.RemoveAt(0);
                                if (removeObjList == null) removeObjList = new BaseObjectCollList();
                                removeObjList.AddRange(txtList);
                            }
                        }
                        // Any object whose translation lies more than 500 units from the origin in
                        // x or y is offered for deletion. For example, an object at (620, 10) is
                        // asked about, while one at (480, -490) is not.
                        if (o != null)
                        {
                            Vector3 translate = o.Transformation.ExtractTranslate();
                            if (Util.Abs(translate.x) > 500 || Util.Abs(translate.y) > 500)
                            {
                                if (MessageBox.Show(string.Format(ResourceHelper.GetString("strObjectDelete"),
                                    Environment.NewLine, o.GetToolTipInfoObjectText(), translate),
                                    ResourceHelper.GetString("msgAttention"), MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question) == DialogResult.Yes)
                                {
                                    if (removeObjList == null) removeObjList = new BaseObjectCollList();
                                    removeObjList.Add(o);
                                }
                            }
                        }
                    }

                    // Queued objects are removed per foil, right after that foil's scan, as one
                    // undoable step.
                    if (removeObjList != null)
                    {
                        aecDocument.Remove(removeObjList, Document.UndoMode.Undo);
                    }
                }
            }

            // Foils without a story are removed only after the loop over the document group has
            // finished, so the collection being enumerated does not change during the loop. Each
            // foil is its own undoable removal.
            if (deleteObjList != null)
            {
                foreach (BFoil foil in deleteObjList)
                {
                    aecDocument.Remove(foil, Document.UndoMode.Undo);
                }
            }
        }

        /// <summary>
        /// Moves every wall and floor on AEC foils to story level plus foil level, and every
        /// ceiling so that its top meets the story's top, changing only z. View managers are
        /// re-enabled in finally only if this call disabled them. Any exception is logged with its
        /// stack trace and reported in a message, and objects moved before it stay moved.
        /// </summary>
        private void OnAdjustWalls(object sender, EventArgs e)
        {
            Document doc = Application.ActiveDocument;
            if (doc == null) return;
            // Store parameters for later restore
            bool disViewMans = false;
            try
            {
                disViewMans = doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

                int counter = 0;
                foreach (var foil in doc.DocumentGroup.BaseObjectList)
                {
                    BFoilAEC aecFoil = foil as BFoilAEC;
                    if (aecFoil != null)
                    {
                        // Iterate trough all the walls and move them vertical proportional to the level and elevation
                        foreach (BaseObject obj in aecFoil.BaseObjectList)
                        {
                            BaseWall bwall = obj as BaseWall;
                            if (bwall != null)
                            {
                                // counter counts walls only; moved floors and ceilings are not
                                // included in the message.
                                counter++;
                                doc.ViewManRemove(bwall);
                                double oldZ = bwall.Transformation.Matrix.Origin.z;
                                Vector3 translate = new Vector3();

                                // This sets the foil's working plane point as a side effect, so
                                // after the loop it holds the z of the last wall or floor
                                // processed. Example: story level 3.0, foil level 0.1 and wall
                                // origin z 2.9 give a move of +0.2.
                                aecFoil.WorkingPlane.PlanePoint.z = bwall.ParentStory.Level + aecFoil.Props.Level;
                                translate.z = aecFoil.WorkingPlane.PlanePoint.z - oldZ;

                                bwall.Move(translate, false);

                                doc.ViewManInsert(bwall);
                            }
                            else
                            {
                                BaseFloor floor = obj as BaseFloor;
                                if (floor != null)
                                {
                                    doc.ViewManRemove(floor);
                                    double oldZ = floor.Transformation.Matrix.Origin.z;
                                    Vector3 translate = new Vector3();

                                    // Floors take their story from their room instead of from a
                                    // ParentStory as walls do.
                                    aecFoil.WorkingPlane.PlanePoint.z = floor.Room.Story.Level + aecFoil.Props.Level;
                                    translate.z = aecFoil.WorkingPlane.PlanePoint.z - oldZ;

                                    floor.Move(translate, false);

                                    doc.ViewManInsert(floor);
                                }
                                else
                                {
                                    BaseCeiling ceil = obj as BaseCeiling;
                                    if (ceil != null)
                                    {
                                        doc.ViewManRemove(ceil);
                                        double oldZ = ceil.Transformation.Matrix.Origin.z;
                                        Vector3 translate = new Vector3();

                                        // Ceilings take their story from the foil. Without one,
                                        // the ceiling is reinserted unmoved.
                                        BStory story = AECManager.GetStoryFromFoil(doc, aecFoil);
                                        if (story != null)
                                        {
                                            // Example: level 3.0, height 2.8 and thickness 0.2 put
                                            // the ceiling origin at 5.6, so its top sits at 5.8.
                                            double newZ = story.Level + story.Height - ceil.Thickness;
                                            translate.z = newZ - oldZ;
                                            ceil.Move(translate, false);
                                        }

                                        doc.ViewManInsert(ceil);
                                    }
                                }
                            }
                        }
                    }
                }

                MessageBox.Show(string.Format(ResourceHelper.GetString("strWallChanged"), counter), "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace);
                MessageBox.Show(string.Format(ResourceHelper.GetString("strWallError")), "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            finally
            {
                if (disViewMans) doc.EnableAllViewMans(true);
            }
        }

        /// <summary>
        /// Selects walls on the active foil whose Length is below 1 in document units; a wall of
        /// exactly 1 is not selected.
        /// </summary>
        private void OnSelectShortWalls(object sender, EventArgs e)
        {
            BFoilAEC foil = Application.ActiveFoil as BFoilAEC;
            if (foil == null)
            {
                MessageBox.Show(ResourceHelper.GetString("strNoActiveLayer"), "Test", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            SelectionList selection = new SelectionList();
            foreach (BaseObject o in foil.BaseObjectList)
            {
                BaseWall bw = o as BaseWall;
                if (bw != null)
                {
                    if (bw.Length < 1)
                    {
                        selection.Add(new Selection(bw));
                    }
                }
            }

            string result;

            if (selection.Count == 0)
            {
                result = string.Format(ResourceHelper.GetString("strNoShortWall"));
            }
            else
            {
                foil.Document.SelectObjects(selection, true);

                result = string.Format(ResourceHelper.GetString("strWallsSelected"), selection.Count);
            }

            MessageBox.Show(result, "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Trims walls on the active foil whose ends overshoot an intersecting wall, and reports
        /// the total number of reshapes.
        /// </summary>
        private void OnResetWallIntersection(object sender, EventArgs e)
        {
            Document document = Application.ActiveDocument;
            BFoilAEC foil = Application.ActiveFoil as BFoilAEC;
            if (foil == null)
            {
                MessageBox.Show(ResourceHelper.GetString("strNoActiveLayer"), "Test", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            int count = 0;

            // Iterate through the wall list
            var wallList = foil.BaseObjectList.OfType<BaseWall>().ToList();

            // The wall list was copied with ToList before any reshape. Each wall goes to
            // ResetIntersection again and again until a call reshapes nothing.
            foreach (var wall in wallList)
            {
                int reshaped;
                do
                {
                    reshaped = ResetIntersection(document, wall);
                    count += reshaped;
                } while (reshaped > 0);

            }

            MessageBox.Show(string.Format(ResourceHelper.GetString("strNumberOfReshapedIntersections"), count),
                "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void OnNumChanged(object sender, EventArgs e)
        {
            // Keeps the field equal to the editor, so later button clicks use the new tolerance.
            wallAngleDeviation = numWallAngleDeviation.Value;
        }

        /// <summary>
        /// Sets HeightBelowGround to 0 on the water, terrace, bed and path terrain elements of
        /// shell foils, and rebuilds the terrain afterwards. Exceptions are swallowed. View
        /// managers are re-enabled in finally whatever DisableAllViewMans returned.
        /// </summary>
        private void OnResetExcavation(object sender, EventArgs e)
        {
            Document aecDocument = Application.ActiveDocument;
            if (aecDocument == null) return;
            try
            {
                aecDocument.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                BaseTerrain baseTerrain = null;

                foreach (var foil in aecDocument.DocumentGroup.BaseObjectList)
                {
                    if (foil is BFoilShell)
                    {
                        foreach (BaseObject baseObject in ((BFoilShell)foil).BaseObjectList)
                        {
                            // baseTerrain is declared outside the foil loop and keeps the last
                            // BaseTerrain met. After a shell foil containing terrain, every later
                            // foil iteration rebuilds that same terrain again.
                            if (baseObject is BaseTerrain)
                            {
                                baseTerrain = (BaseTerrain) baseObject;
                            }
                            else if (baseObject is TerrainElementWater)
                            {
                                TerrainElementWater water = (TerrainElementWater) baseObject;
                                // Elements already near zero are skipped, so they are neither
                                // rebuilt nor touched in the view managers.
                                if (Util.NearEqual(water.Props.HeightBelowGround, 0)) continue;
                                water.Props.HeightBelowGround = 0;
                                // The element is taken out of the view managers while its solid
                                // geometry and visualization object are rebuilt, and inserted
                                // again afterwards.
                                water.Document.ViewManRemove(water);
                                water.ConstructSolidGeometry();
                                water.CreateVisualizationObject();
                                water.Document.ViewManInsert(water);
                            }
                            else if (baseObject is TerrainElementTerrace)
                            {
                                TerrainElementTerrace terrace = (TerrainElementTerrace) baseObject;
                                if (Util.NearEqual(terrace.Props.HeightBelowGround, 0)) continue;
                                terrace.Props.HeightBelowGround = 0;
                                terrace.Document.ViewManRemove(terrace);
                                terrace.ConstructSolidGeometry();
                                terrace.CreateVisualizationObject();
                                terrace.Document.ViewManInsert(terrace);
                            }
                            else if (baseObject is TerrainElementBed)
                            {
                                TerrainElementBed bed = (TerrainElementBed) baseObject;
                                if (Util.NearEqual(bed.Props.HeightBelowGround, 0)) continue;
                                bed.Props.HeightBelowGround = 0;
                                bed.Document.ViewManRemove(bed);
                                bed.ConstructSolidGeometry();
                                bed.CreateVisualizationObject();
                                bed.Document.ViewManInsert(bed);
                            }
                            else if (baseObject is TerrainElementPath)
                            {
                                TerrainElementPath path = (TerrainElementPath) baseObject;
                                if (Util.NearEqual(path.Props.HeightBelowGround, 0)) continue;
                                path.Props.HeightBelowGround = 0;
                                path.Document.ViewManRemove(path);
                                path.ConstructSolidGeometry();
                                path.CreateVisualizationObject();
                                path.Document.ViewManInsert(path);
                            }
                        }
                    }
                    // The rebuild runs with true once per foil iteration whenever a terrain has
                    // been found so far.
                    if (baseTerrain != null) baseTerrain.Rebuild(true);
                }
            }
            catch
            {
                // ignored
            }
            finally
            {
                aecDocument.EnableAllViewMans(true);
            }
        }

        /// <summary>
        /// Removes sections that have no section view, or whose total section line matches that of
        /// a hidden section view manager in any view of the document. The removal is one call
        /// without undo.
        /// </summary>
        private void OnDeleteSections(object sender, EventArgs e)
        {
            if (Application.ActiveDocument == null) return;
            List<BSection> sections = Application.ActiveDocument.FindBaseObjectsByType<BSection>();
            List<BSection> delSections = new List<BSection>();
            for (int i = 0; i < sections.Count; i++)
            {
                BSection section = sections[i];
                
                var section2d = section.FindSectionView();
                if (section2d == null)
                {
                    delSections.Add(section);
                } 
                else
                {
                    foreach (var view in Application.ActiveDocument.Views)
                    {
                        ViewManSection sectionView = view.ViewMap.ViewMan as ViewManSection;
                        // Every matching hidden view adds the section again, so a section can
                        // appear more than once in delSections.
                        if (sectionView != null &&
                            section.SectionData.TotalSectionLine.NearEqual(sectionView.SectionData.TotalSectionLine) &&
                            sectionView.IsHidden)
                        {
                            delSections.Add(section);
                        }
                    }
                }
            }

            if (delSections.Count > 0)
            {
                Application.ActiveDocument.Remove((new BaseObjectCollList(delSections.ToArray())), Document.UndoMode.NoUndo);
            }
        }

        /// <summary>
        /// Switches every room text on every AEC foil to automatic placement and rebuilds its text.
        /// The loop stops at the first exception, which is logged.
        /// </summary>
        private void OnAutoRelocateTexts(object sender, EventArgs e)
        {
            // Store parameters for later restore
            bool disViewMans = false;
            // Counts only texts that were not automatic before; texts already automatic are still
            // rebuilt but not counted.
            int relocatedCounter = 0;
            Document doc = Application.ActiveDocument;
            if (doc == null) return;
            try
            {
                disViewMans = doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                foreach (var foil in doc.DocumentGroup.BaseObjectList.OfType<BFoilAEC>())
                {
                    foreach (BRoomText roomText in foil.BaseObjectList.OfType<BRoomText>())
                    {
                        doc.ViewManRemove(roomText);
                        if (roomText.ChildTextProps != null)
                        {
                            // Texts without ChildTextProps are removed from and reinserted into
                            // the view managers but otherwise left alone.
                            if(!roomText.ChildTextProps.AutoPlace)
                            {
                                roomText.ChildTextProps.AutoPlace = true;
                                relocatedCounter++;
                            }
                            var txt = roomText as BChildText;
                            if (txt != null) txt.RebuildText();
                        }
                        doc.ViewManInsert(roomText);
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace);
            }
            finally
            {
                // The summary message sits inside this branch, so it appears only when this call
                // disabled the view managers.
                if (disViewMans)
                {
                    doc.EnableAllViewMans(true);
                    MessageBox.Show(string.Format(ResourceHelper.GetString("strRoomTextAutoRelocated"), relocatedCounter), "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
        }

        /// <summary>
        /// Selects power symbols on the active foil that reference nothing, or whose references
        /// include no room, then reports the count.
        /// </summary>
        private void OnSelectUnreferencedPowerSymbols(object sender, EventArgs e)
        {
            BFoilAEC foil = Application.ActiveFoil as BFoilAEC;
            if (foil == null)
            {
                MessageBox.Show(ResourceHelper.GetString("strNoActiveLayer"), "Test", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            SelectionList selection = new SelectionList();
            foreach (var powerSymbol in foil.BaseObjectList.OfType<PowerSymbol>())
            {
                // Because of ||, the room lookup runs only when at least one reference exists.
                if (powerSymbol.ReferencedGuids.Count == 0 || !HasParentRoom(powerSymbol, foil))
                {
                    selection.Add(new Selection(powerSymbol));
                }
            }

            string result;

            if (selection.Count == 0)
            {
                result = string.Format(ResourceHelper.GetString("strNoUnreferencedPowerSymbols"));
            }
            else
            {
                foil.Document.SelectObjects(selection, true);

                result = string.Format(ResourceHelper.GetString("strUnreferencedPowerSymbolsSelected"), selection.Count);
            }

            MessageBox.Show(result, "Test", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }


        #endregion

        #region Private methods

        /// <summary>
        /// Trims one end of wallA back to the crossing point with a wall recorded in its
        /// intersection list. The end is trimmed when the crossing lies more than 0.001 from it but
        /// within half of wallB's thickness plus 0.00001. For example, wallB thickness 0.24 gives a
        /// tolerance of 0.12001, so a start 0.05 from the crossing is cut back, while one 0.3 away
        /// is not. The loop stops after the first reshape, so the result is 0 or 1.
        /// </summary>
        private int ResetIntersection(Document document, BaseWall wallA)
        {
            int reshapeCount = 0;
            foreach (IntersectionWall intersectionWall in wallA.intersectedWalls)
            {
                // Intersections whose wall guid no longer resolves to a BaseWall are skipped.
                var wallB = document.FindBaseObjectByGuid(intersectionWall.WallGuid) as BaseWall;
                if (wallB != null)
                {
                    if (intersectionWall.Location == IntersectionLocation.Start)
                    {
                        var inters = wallB.CenterLine.Intersection(wallA.CenterLine);
                        // For Location Start the start point p1 is tested; the Finish branch below
                        // tests p2 the same way.
                        if (inters.IsIntersecting && inters.Intersection3 != null &&
                            !inters.Intersection3.NearEqual(wallA.CenterLine.p1, 0.001)
                            && inters.Intersection3.NearEqual(wallA.CenterLine.p1, wallB.Props.Thickness / 2.0 + 0.00001))
                        {
                            // The reshape data carries the old center line and the new one, which
                            // keeps p2 and replaces p1 with the crossing point.
                            var eventData = new BaseObjectEventDataReshaped(wallA.CenterLine,
                                                                            new Line3(inters.Intersection3,
                                                                                      wallA.CenterLine.p2));
                            document.ReshapeObject(wallA, eventData);
                            reshapeCount++;
                            break;
                        }
                    }
                    else if (intersectionWall.Location == IntersectionLocation.Finish)
                    {
                        var inters = wallB.CenterLine.Intersection(wallA.CenterLine);
                        if (inters.IsIntersecting && inters.Intersection3 != null &&
                            !inters.Intersection3.NearEqual(wallA.CenterLine.p2, 0.001)
                            && inters.Intersection3.NearEqual(wallA.CenterLine.p2, wallB.Props.Thickness / 2.0 + 0.00001))
                        {
                            // Here p1 is kept and p2 is replaced with the crossing point.
                            var eventData = new BaseObjectEventDataReshaped(wallA.CenterLine,
                                                                            new Line3(wallA.CenterLine.p1,
                                                                                      inters.Intersection3));
                            document.ReshapeObject(wallA, eventData);
                            reshapeCount++;
                            break;
                        }
                    }
                }

            }
            return reshapeCount;
        }

        /// <summary>
        /// Returns true at the first referenced guid that resolves to a BRoom in the foil's
        /// document. An empty reference list, or references to other object types only, give false.
        /// </summary>
        private bool HasParentRoom(PowerSymbol powerSymbol, BFoilAEC foil)
        {
            foreach (var guid in powerSymbol.ReferencedGuids)
            {
                if (foil.Document.FindBaseObjectByGuid(guid) is BRoom)
                    return true;
            }
            return false;
        }

        #endregion

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TestDialog));
            this.tabControl = new TabControl();
            this.tabPageArea = new TabPage();
            this.txtOutput = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblDescription = new Label();
            this.btnRefresh = new Button();
            this.tabPageAecDefaults = new TabPage();
            this.txtSyncOutput = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblSyncMaterials = new Label();
            this.btnSyncMaterials = new Button();
            this.tabPageMaterials = new TabPage();
            this.lblDesc = new Label();
            this.chkAutoCorrect = new CheckBox();
            this.btnCheckMaterials = new Button();
            this.txtMaterialCheck = new TextBox();
            this.tabPageTest = new TabPage();
            this.groupBox2 = new GroupBox();
            this.btnSelectUnreferencedPowerSymbols = new Button();
            this.grpRoomTexts = new GroupBox();
            this.btnSetAutomaticRoomTexts = new Button();
            this.groupBox1 = new GroupBox();
            this.btnDeleteUnusedSections = new Button();
            this.grpTerrain = new GroupBox();
            this.btnResetExcavation = new Button();
            this.gbMiscellaneousFunctions = new GroupBox();
            this.btnRemoveInvalidObjects = new Button();
            this.gbWallFunctions = new GroupBox();
            this.btnTrimWallIntersections = new Button();
            this.label1 = new Label();
            this.numWallAngleDeviation = new NumericEditor();
            this.btnSelectInterlacedWalls = new Button();
            this.btnAdjustSlightlyTurnedWalls = new Button();
            this.btnChangeWallCovering = new Button();
            this.btnSelectSlightlyTurnedWalls = new Button();
            this.btnAdjustWalls = new Button();
            this.btnSelectShortWalls = new Button();
            this.tabControl.SuspendLayout();
            this.tabPageArea.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtOutput)).BeginInit();
            this.tabPageAecDefaults.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtSyncOutput)).BeginInit();
            this.tabPageMaterials.SuspendLayout();
            this.tabPageTest.SuspendLayout();
            this.grpRoomTexts.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.grpTerrain.SuspendLayout();
            this.gbMiscellaneousFunctions.SuspendLayout();
            this.gbWallFunctions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWallAngleDeviation)).BeginInit();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.tabPageArea);
            this.tabControl.Controls.Add(this.tabPageAecDefaults);
            this.tabControl.Controls.Add(this.tabPageMaterials);
            this.tabControl.Controls.Add(this.tabPageTest);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            // 
            // tabPageArea
            // 
            this.tabPageArea.Controls.Add(this.txtOutput);
            this.tabPageArea.Controls.Add(this.lblDescription);
            this.tabPageArea.Controls.Add(this.btnRefresh);
            resources.ApplyResources(this.tabPageArea, "tabPageArea");
            this.tabPageArea.Name = "tabPageArea";
            this.tabPageArea.UseVisualStyleBackColor = true;
            // 
            // txtOutput
            // 
            resources.ApplyResources(this.txtOutput, "txtOutput");
            this.txtOutput.Name = "txtOutput";
            this.txtOutput.ReadOnly = true;
            this.txtOutput.Scrollbars = ScrollBars.Both;
            this.txtOutput.WordWrap = false;
            // 
            // lblDescription
            // 
            resources.ApplyResources(this.lblDescription, "lblDescription");
            this.lblDescription.Name = "lblDescription";
            // 
            // btnRefresh
            // 
            resources.ApplyResources(this.btnRefresh, "btnRefresh");
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Click += new EventHandler(OnRefreshAreaDisplays);
            // 
            // tabPageAecDefaults
            // 
            this.tabPageAecDefaults.Controls.Add(this.txtSyncOutput);
            this.tabPageAecDefaults.Controls.Add(this.lblSyncMaterials);
            this.tabPageAecDefaults.Controls.Add(this.btnSyncMaterials);
            resources.ApplyResources(this.tabPageAecDefaults, "tabPageAecDefaults");
            this.tabPageAecDefaults.Name = "tabPageAecDefaults";
            this.tabPageAecDefaults.UseVisualStyleBackColor = true;
            // 
            // txtSyncOutput
            // 
            resources.ApplyResources(this.txtSyncOutput, "txtSyncOutput");
            this.txtSyncOutput.Name = "txtSyncOutput";
            this.txtSyncOutput.ReadOnly = true;
            this.txtSyncOutput.Scrollbars = ScrollBars.Both;
            // 
            // lblSyncMaterials
            // 
            resources.ApplyResources(this.lblSyncMaterials, "lblSyncMaterials");
            this.lblSyncMaterials.Name = "lblSyncMaterials";
            // 
            // btnSyncMaterials
            // 
            resources.ApplyResources(this.btnSyncMaterials, "btnSyncMaterials");
            this.btnSyncMaterials.Name = "btnSyncMaterials";
            this.btnSyncMaterials.Click += new EventHandler(OnSyncMaterials);
            // 
            // tabPageMaterials
            // 
            this.tabPageMaterials.Controls.Add(this.lblDesc);
            this.tabPageMaterials.Controls.Add(this.chkAutoCorrect);
            this.tabPageMaterials.Controls.Add(this.btnCheckMaterials);
            this.tabPageMaterials.Controls.Add(this.txtMaterialCheck);
            resources.ApplyResources(this.tabPageMaterials, "tabPageMaterials");
            this.tabPageMaterials.Name = "tabPageMaterials";
            this.tabPageMaterials.UseVisualStyleBackColor = true;
            // 
            // lblDesc
            // 
            resources.ApplyResources(this.lblDesc, "lblDesc");
            this.lblDesc.Name = "lblDesc";
            // 
            // chkAutoCorrect
            // 
            resources.ApplyResources(this.chkAutoCorrect, "chkAutoCorrect");
            this.chkAutoCorrect.Name = "chkAutoCorrect";
            this.chkAutoCorrect.UseVisualStyleBackColor = true;
            // 
            // btnCheckMaterials
            // 
            resources.ApplyResources(this.btnCheckMaterials, "btnCheckMaterials");
            this.btnCheckMaterials.Name = "btnCheckMaterials";
            this.btnCheckMaterials.UseVisualStyleBackColor = true;
            this.btnCheckMaterials.Click += new EventHandler(OnSyncMaps);
            // 
            // txtMaterialCheck
            // 
            resources.ApplyResources(this.txtMaterialCheck, "txtMaterialCheck");
            this.txtMaterialCheck.Name = "txtMaterialCheck";
            this.txtMaterialCheck.ReadOnly = true;
            // 
            // tabPageTest
            // 
            this.tabPageTest.Controls.Add(this.groupBox2);
            this.tabPageTest.Controls.Add(this.grpRoomTexts);
            this.tabPageTest.Controls.Add(this.groupBox1);
            this.tabPageTest.Controls.Add(this.grpTerrain);
            this.tabPageTest.Controls.Add(this.gbMiscellaneousFunctions);
            this.tabPageTest.Controls.Add(this.gbWallFunctions);
            resources.ApplyResources(this.tabPageTest, "tabPageTest");
            this.tabPageTest.Name = "tabPageTest";
            this.tabPageTest.UseVisualStyleBackColor = true;
            // 
            // grpRoomTexts
            // 
            this.grpRoomTexts.Controls.Add(this.btnSetAutomaticRoomTexts);
            resources.ApplyResources(this.grpRoomTexts, "grpRoomTexts");
            this.grpRoomTexts.Name = "grpRoomTexts";
            this.grpRoomTexts.TabStop = false;
            // 
            // btnSetAutomaticRoomTexts
            // 
            resources.ApplyResources(this.btnSetAutomaticRoomTexts, "btnSetAutomaticRoomTexts");
            this.btnSetAutomaticRoomTexts.Name = "btnSetAutomaticRoomTexts";
            this.btnSetAutomaticRoomTexts.UseVisualStyleBackColor = true;
            this.btnSetAutomaticRoomTexts.Click += new EventHandler(OnAutoRelocateTexts);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnDeleteUnusedSections);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // btnDeleteUnusedSections
            // 
            resources.ApplyResources(this.btnDeleteUnusedSections, "btnDeleteUnusedSections");
            this.btnDeleteUnusedSections.Name = "btnDeleteUnusedSections";
            this.btnDeleteUnusedSections.UseVisualStyleBackColor = true;
            this.btnDeleteUnusedSections.Click += new EventHandler(OnDeleteSections);
            // 
            // grpTerrain
            // 
            this.grpTerrain.Controls.Add(this.btnResetExcavation);
            resources.ApplyResources(this.grpTerrain, "grpTerrain");
            this.grpTerrain.Name = "grpTerrain";
            this.grpTerrain.TabStop = false;
            // 
            // btnResetExcavation
            // 
            resources.ApplyResources(this.btnResetExcavation, "btnResetExcavation");
            this.btnResetExcavation.Name = "btnResetExcavation";
            this.btnResetExcavation.UseVisualStyleBackColor = true;
            this.btnResetExcavation.Click += new EventHandler(OnResetExcavation);
            // 
            // gbMiscellaneousFunctions
            // 
            this.gbMiscellaneousFunctions.Controls.Add(this.btnRemoveInvalidObjects);
            resources.ApplyResources(this.gbMiscellaneousFunctions, "gbMiscellaneousFunctions");
            this.gbMiscellaneousFunctions.Name = "gbMiscellaneousFunctions";
            this.gbMiscellaneousFunctions.TabStop = false;
            // 
            // btnRemoveInvalidObjects
            // 
            resources.ApplyResources(this.btnRemoveInvalidObjects, "btnRemoveInvalidObjects");
            this.btnRemoveInvalidObjects.Name = "btnRemoveInvalidObjects";
            this.btnRemoveInvalidObjects.UseVisualStyleBackColor = true;
            this.btnRemoveInvalidObjects.Click += new EventHandler(OnRemoveInvalidObjects);
            // 
            // gbWallFunctions
            // 
            this.gbWallFunctions.Controls.Add(this.btnTrimWallIntersections);
            this.gbWallFunctions.Controls.Add(this.label1);
            this.gbWallFunctions.Controls.Add(this.numWallAngleDeviation);
            this.gbWallFunctions.Controls.Add(this.btnSelectInterlacedWalls);
            this.gbWallFunctions.Controls.Add(this.btnAdjustSlightlyTurnedWalls);
            this.gbWallFunctions.Controls.Add(this.btnChangeWallCovering);
            this.gbWallFunctions.Controls.Add(this.btnSelectSlightlyTurnedWalls);
            this.gbWallFunctions.Controls.Add(this.btnAdjustWalls);
            this.gbWallFunctions.Controls.Add(this.btnSelectShortWalls);
            resources.ApplyResources(this.gbWallFunctions, "gbWallFunctions");
            this.gbWallFunctions.Name = "gbWallFunctions";
            this.gbWallFunctions.TabStop = false;
            // 
            // btnTrimWallIntersections
            // 
            resources.ApplyResources(this.btnTrimWallIntersections, "btnTrimWallIntersections");
            this.btnTrimWallIntersections.Name = "btnTrimWallIntersections";
            this.btnTrimWallIntersections.UseVisualStyleBackColor = true;
            this.btnTrimWallIntersections.Click += new EventHandler(OnResetWallIntersection);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numWallAngleDeviation
            // 
            this.numWallAngleDeviation.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWallAngleDeviation, "numWallAngleDeviation");
            this.numWallAngleDeviation.MaxValue = 0.0349D;
            this.numWallAngleDeviation.Name = "numWallAngleDeviation";
            this.numWallAngleDeviation.Value = 0.01745D;
            this.numWallAngleDeviation.ValueType = NumericValueType.Angle;
            this.numWallAngleDeviation.ValueChanged += new EventHandler(OnNumChanged);
            // 
            // btnSelectInterlacedWalls
            // 
            resources.ApplyResources(this.btnSelectInterlacedWalls, "btnSelectInterlacedWalls");
            this.btnSelectInterlacedWalls.Name = "btnSelectInterlacedWalls";
            this.btnSelectInterlacedWalls.UseVisualStyleBackColor = true;
            this.btnSelectInterlacedWalls.Click += new EventHandler(OnSelectInterlacedWalls);
            // 
            // btnAdjustSlightlyTurnedWalls
            // 
            resources.ApplyResources(this.btnAdjustSlightlyTurnedWalls, "btnAdjustSlightlyTurnedWalls");
            this.btnAdjustSlightlyTurnedWalls.Name = "btnAdjustSlightlyTurnedWalls";
            this.btnAdjustSlightlyTurnedWalls.UseVisualStyleBackColor = true;
            this.btnAdjustSlightlyTurnedWalls.Click += new EventHandler(OnAdjustSlightlyTurnedWalls);
            // 
            // btnChangeWallCovering
            // 
            resources.ApplyResources(this.btnChangeWallCovering, "btnChangeWallCovering");
            this.btnChangeWallCovering.Name = "btnChangeWallCovering";
            this.btnChangeWallCovering.UseVisualStyleBackColor = true;
            this.btnChangeWallCovering.Click += new EventHandler(OnChangeWallCovering);
            // 
            // btnSelectSlightlyTurnedWalls
            // 
            resources.ApplyResources(this.btnSelectSlightlyTurnedWalls, "btnSelectSlightlyTurnedWalls");
            this.btnSelectSlightlyTurnedWalls.Name = "btnSelectSlightlyTurnedWalls";
            this.btnSelectSlightlyTurnedWalls.UseVisualStyleBackColor = true;
            this.btnSelectSlightlyTurnedWalls.Click += new EventHandler(OnSelectSlightlyTurnedWalls);
            // 
            // btnAdjustWalls
            // 
            resources.ApplyResources(this.btnAdjustWalls, "btnAdjustWalls");
            this.btnAdjustWalls.Name = "btnAdjustWalls";
            this.btnAdjustWalls.UseVisualStyleBackColor = true;
            this.btnAdjustWalls.Click += new EventHandler(OnAdjustWalls);
            // 
            // btnSelectShortWalls
            // 
            resources.ApplyResources(this.btnSelectShortWalls, "btnSelectShortWalls");
            this.btnSelectShortWalls.Name = "btnSelectShortWalls";
            this.btnSelectShortWalls.UseVisualStyleBackColor = true;
            this.btnSelectShortWalls.Click += new EventHandler(OnSelectShortWalls);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.btnSelectUnreferencedPowerSymbols);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // btnSelectUnreferencedPowerSymbols
            // 
            resources.ApplyResources(this.btnSelectUnreferencedPowerSymbols, "btnSelectUnreferencedPowerSymbols");
            this.btnSelectUnreferencedPowerSymbols.Name = "btnSelectUnreferencedPowerSymbols";
            this.btnSelectUnreferencedPowerSymbols.UseVisualStyleBackColor = true;
            this.btnSelectUnreferencedPowerSymbols.Click += new EventHandler(OnSelectUnreferencedPowerSymbols);
            // 
            // TestDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tabControl);
            this.FormBorderStyle = FormBorderStyle.Sizable;
            this.Name = "TestDialog";
            this.Controls.SetChildIndex(this.tabControl, 0);
            this.tabControl.ResumeLayout(false);
            this.tabPageArea.ResumeLayout(false);
            this.tabPageArea.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtOutput)).EndInit();
            this.tabPageAecDefaults.ResumeLayout(false);
            this.tabPageAecDefaults.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtSyncOutput)).EndInit();
            this.tabPageMaterials.ResumeLayout(false);
            this.tabPageMaterials.PerformLayout();
            this.tabPageTest.ResumeLayout(false);
            this.grpRoomTexts.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.grpTerrain.ResumeLayout(false);
            this.gbMiscellaneousFunctions.ResumeLayout(false);
            this.gbWallFunctions.ResumeLayout(false);
            this.gbWallFunctions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWallAngleDeviation)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

    }
}
