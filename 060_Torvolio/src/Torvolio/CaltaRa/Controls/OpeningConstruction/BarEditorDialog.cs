/*
 * Edits a bar arrangement held in the dialog's Data as BarArrangementData. The bars can be
 * cleared, imported from a 2D symbol file, loaded from a catalog file, added one at a time,
 * deleted by selection, or rescaled to the area size. UpdateDialogData copies values between the
 * numeric editors and the arrangement, in either direction. The updatingDialogData flag keeps
 * control change events from re-entering that copy. OnInitDialog and OnFinishedDialog act as a
 * pair: they set and clear the static editView and swap the selectable object types in the global
 * selection settings.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Resources;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	public class BarEditorDialog : CyDialog
	{
		#region Private class data

		/// <summary>
		/// Owning construction of the arrangement, three parent levels up. It is set in
		/// OnInitDialog only when the arrangement has a parent and grandparent. While it is null,
		/// the profile group and combo stay disabled.
		/// </summary>
		Construction construction;
		/// <summary>
		/// BarEditPlugin objects selected in the editor control at the last selection change. The
		/// Delete button is enabled only while this list holds at least one entry.
		/// </summary>
		readonly List<BarEditPlugin> barElements = new List<BarEditPlugin>(1);

		#endregion Private class data

		#region Constructor

		/// <summary>
		/// Sets tooltips and the catalog file category, and builds the new-bar context menu with a
		/// horizontal item and a vertical item.
		/// </summary>
		public BarEditorDialog()
			: base(DialogCreateFlags.None)
		{
			InitializeComponent();

			// Create tool tips for all buttons.
			ToolTips.SetToolTip(btnNew, ResourceHelper.GetString("tipBarEditorNew"));
			ToolTips.SetToolTip(btnNewFromSymbol, ResourceHelper.GetString("tipBarEditorNewFromSymbol"));
			ToolTips.SetToolTip(btnSave, ResourceHelper.GetString("tipBarEditorSave"));
			ToolTips.SetToolTip(btnDelete, ResourceHelper.GetString("tipBarEditorDelete"));
			ToolTips.SetToolTip(btnNewBar, ResourceHelper.GetString("tipBarEditorNewBar"));

			// Register only AEC files.
			catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.BarArrangement];

			// Create context menu for new bar button.
			btnNewBar.ContextMenu = new ContextMenu();
			// Menu items are added in this order, so the horizontal item is listed first when
			// MenuItem_NewBarElement_Click pops the menu up.
			btnNewBar.ContextMenu.MenuItems.Add(
				ResourceHelper.GetString("strNewBarHori"),
				new EventHandler(MenuItem_NewhorizonalBar_Click));
			btnNewBar.ContextMenu.MenuItems.Add(
				ResourceHelper.GetString("strNewBarVert"),
				new EventHandler(MenuItem_NewVerticalBar_Click));

			// These handlers are hooked after InitializeComponent, so the initial Value
			// assignments made there raise no OnDialogChanged.
			numProfileWidth.ValueChanged += new System.EventHandler(this.OnDialogChanged);
			numProfileDepth.ValueChanged += new System.EventHandler(this.OnDialogChanged);
		}

		#endregion Constructor

		#region Disposal

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#endregion Disposal

		#region class methods

		/// <summary>
		/// Current arrangement, or null when Data is not a BarArrangementData. OnSaveButtonClicked
		/// writes this value.
		/// </summary>
		private BarArrangement BarArrangement
		{
			get
			{
				BarArrangementData data = Data as BarArrangementData;
				return data == null ? null : data.BarArrangement;
			}
		}

		#endregion class methods

		#region Event handlers

		/// <summary>
		/// Clears the contour points and bars in place: the arrangement object and its reference
		/// size are kept. Then it refreshes the controls from the data.
		/// </summary>
		private void MenuItem_NewBar_Click(object sender, EventArgs e)
		{
			BarArrangementData data = Data as BarArrangementData;
			if (data == null || data.BarArrangement == null)
			{
				return;
			}

			data.BarArrangement.AreaContour.Points.Clear();
			data.BarArrangement.Bars.Clear();
			UpdateDialogData(false);
		}

		/// <summary>
		/// Builds a new arrangement from a 2D symbol file. The first closed rectangular polygon
		/// found becomes the outline. Line objects become bars after being clipped against that
		/// outline.
		/// </summary>
		private void MenuItem_NewBarFromSymbol_Click(object sender, EventArgs e)
		{
			//
			// Open a graphics 2d file.
			//
			CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.Graphics2D);
			if (dlg.ShowDialog(this) != DialogResult.OK)
			{
				return;
			}

			// This assumesthe returned loader supports the IGraphics2DLoader interface.
			IGraphics2DLoader loader = dlg.ChosenLoader as IGraphics2DLoader;
			if (loader == null)
			{
				return;
			}

			V2DObjectList list = loader.Load(dlg.ChosenFile);
			if (list == null)
			{
				return;
			}

			//
			// File is loaded so iterate all objects in the symbol file, checking for
			// lines and polygons.
			//
			Line2List lines = new Line2List();
			Poly2List polys = new Poly2List();
			Poly2 outline = null;

			// Only V2DLine and V2DPolygon objects are used, and for polygons only the first
			// contour is inspected.
			foreach (V2DObject obj in list)
			{
				V2DLine line = obj as V2DLine;
				if (line != null)
				{
					lines.Add(new Line2(line.Line));
					continue;
				}

				V2DPolygon poly = obj as V2DPolygon;
				if (poly != null)
				{
					// Only the first closed rectangle becomes the outline. Later closed contours
					// of any shape are skipped, and open first contours are gathered into polys.
					if (outline == null
						&& poly.Poly.Contours[0].Closed
						&& poly.Poly.Contours[0].IsRectangle)
					{
						// First closed and rectangular contour then the outline.
						outline = new Poly2(poly.Poly.Contours[0]);
					}
					else if (!poly.Poly.Contours[0].Closed)
					{
						polys.Add(new Poly2(poly.Poly.Contours[0]));
					}
				}
			}

			//
			// If no bounding box is found then automatically cancel the rest of the
			// operation.
			//
			if (outline == null)
			{
				MessageBox.Show(ResourceHelper.GetString("msgBadBarsSymbolFile"));
				return;
			}

			//
			// Clip lines to the bounding box
			//
			lines = outline.CreateClippedLines(lines, clipWhatsOutside: true);

			//
			// At this point, we should have a bounding box in outline, polygons in polys
			// and lines in lines, so simply enough, make a bar arrangement out of the 
			// collected lines and the outline
			//
			BarArrangementData data = Data as BarArrangementData;
			if (data != null)
			{
				// The new arrangement replaces the current one through UseNewArrangement, so
				// nothing from the edited arrangement carries over.
				BarArrangement ba = new BarArrangement(null, null);

				// Make the reference bar of the same dimension as the outline.
				BBox2 bb = outline.GetBBox();
				// The reference size is the outline's bounding box. For example, an outline 1000
				// wide and 1500 high gives RefWidth 1000 and RefHeight 1500, and the bars keep
				// their symbol coordinates.
				ba.RefWidth = bb.Width;
				ba.RefHeight = bb.Height;

				// Convert all lines to bars.
				foreach (Line2 l in lines)
				{
					ba.Bars.Add(new BarLine(ba, l));
				}

				ba.ComputeGeometry();

				data.UseNewArrangement(ba);
			}
		}

		/// <summary>
		/// Removes the bar of each selected plugin, recomputes the geometry, and hands the
		/// arrangement back to the control so it redraws. The selection list is then cleared, so
		/// Delete becomes disabled until something is selected again.
		/// </summary>
		private void MenuItem_DeleteBar_Click(object sender, EventArgs e)
		{
			BarArrangementData data = Data as BarArrangementData;
			if (data == null || data.BarArrangement == null)
			{
				return;
			}

			foreach (BarEditPlugin be in barElements)
			{
				if (be != null && be.Bar != null)
				{
					data.BarArrangement.Bars.Remove(be.Bar);
				}
			}

			data.BarArrangement.ComputeGeometry();
			barElementControl.BarArrangement = data.BarArrangement;
			barElements.Clear();
			UpdateButtonStateStuff();
		}

		private void MenuItem_NewBarElement_Click(object sender, EventArgs e)
		{
			// Opens the horizontal/vertical menu at the bottom-left corner of the button.
			btnNewBar.ContextMenu.Show(btnNewBar, new Point(0, btnNewBar.Height));
		}

		/// <summary>
		/// Saves through the writers registered for the custom bar arrangement file type, starting
		/// in that register's default path. It returns quietly when no register exists or the
		/// chosen writer is not an IBarArrangementWriter.
		/// </summary>
		private void OnSaveButtonClicked(object sender, EventArgs e)
		{
			IORegister reg = IOManager.IORegistry[AECManager.CustomBarArrangementFileTypeID];
			if (reg == null)
			{
				return;
			}

			// Create a save-file-dialog for the only registered writer in registery.
			CySaveFileDialog dlg = new CySaveFileDialog(AECManager.CustomBarArrangementFileTypeID, reg.Writers);

			// Set initial folder from register's path.
			dlg.InitialFolder = new FileSystemFolder(reg.DefaultPaths.GetDefaultPath());
			if (DialogResult.OK == dlg.ShowDialog(this))
			{
				IBarArrangementWriter writer = dlg.ChosenWriter as IBarArrangementWriter;
				if (writer == null)
				{
					return;
				}

				// Write to disk.
				writer.Write(BarArrangement, dlg.ChosenFile);
			}
		}

		private void MenuItem_NewhorizonalBar_Click(object sender, EventArgs e)
		{
			AddNewBar(horizontal: true);
		}

		private void MenuItem_NewVerticalBar_Click(object sender, EventArgs e)
		{
			AddNewBar(horizontal: false);
		}

		/// <summary>
		/// Picks a loader by the file's extension. If the register, data or loader is missing, or
		/// the load returns null, the current arrangement stays as it is.
		/// </summary>
		private void OnCatalogFileSelectorFileChanged(object sender, FileChangedEventArgs e)
		{
			IORegister reg = IOManager.IORegistry[AECManager.CustomBarArrangementFileTypeID];
			if (reg == null)
			{
				return;
			}

			BarArrangementData data = Data as BarArrangementData;
			if (data == null)
			{
				return;
			}

			IBarArrangementLoader loader = reg.FindLoaderByExtension(e.FileName) as IBarArrangementLoader;
			if (loader == null)
			{
				return;
			}
			BarArrangement ba = loader.Load(e.FileName);
			if (ba != null)
			{
				data.UseNewArrangement(ba);
			}
		}

		/// <summary>
		/// Ignored while updatingDialogData is set, so the SelectedIndex assignment in
		/// UpdateDialogData does not re-apply a profile. An index of -1, or one outside the
		/// construction's profiles, is skipped as well.
		/// </summary>
		private void OnCboProfileIndexChanged(object sender, EventArgs e)
		{
			if (updatingDialogData)
			{
				return;
			}

			BarArrangementData data = Data as BarArrangementData;
			if (data != null && construction != null && cboProfile.SelectedIndex >= 0 && cboProfile.SelectedIndex < construction.Profiles.Count)
			{
				Profile profile = construction.Profiles[cboProfile.SelectedIndex];
				data.BarArrangement.SetProfile(profile);
				OnDialogChanged(sender, e);
			}
		}

		/// <summary>
		/// The sender is expected to be a Document. With any other sender, ExtractSelectedBars
		/// returns early and barElements keeps its old contents.
		/// </summary>
		private void OnSelectionChanged(object sender, EventArgs e)
		{
			ExtractSelectedBars(sender as Document);
			UpdateButtonStateStuff();
		}

		/// <summary>
		/// Scales every bar from the reference size to the area size. For example, with a reference
		/// of 1000 x 2000 and an area of 800 x 2100, widthScale is 0.8 and heightScale is 1.05;
		/// both are passed to each bar's start and end positions.
		/// </summary>
		private void OnBtnAdjustRefAreaClicked(object sender, EventArgs e)
		{
			BarArrangementData data = Data as BarArrangementData;
			if (data == null || data.BarArrangement == null)
			{
				return;
			}

			// If both sizes already match within tolerance, there is nothing to scale and no
			// confirmation is asked.
			if (Util.NearEqual(data.BarArrangement.AreaHeight, data.BarArrangement.RefHeight) && Util.NearEqual(data.BarArrangement.AreaWidth, data.BarArrangement.RefWidth))
			{
				return; // No changes required
			}

			// A reference width or height near zero would make the scale factors divide by zero,
			// so the method stops.
			if (Util.NearZero(data.BarArrangement.RefWidth) || Util.NearZero(data.BarArrangement.RefHeight))
			{
				return; // No reference size to scale from
			}

			if (MessageBox.Show(ResourceHelper.GetString("msgConfirmAdjustBars"), Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) == DialogResult.Cancel)
			{
				return;
			}

			double widthScale = data.BarArrangement.AreaWidth / data.BarArrangement.RefWidth;
			double heightScale = data.BarArrangement.AreaHeight / data.BarArrangement.RefHeight;
			// The reference is set to the area, so a second click right away returns at the
			// near-equal check.
			data.BarArrangement.RefWidth = data.BarArrangement.AreaWidth;
			data.BarArrangement.RefHeight = data.BarArrangement.AreaHeight;

			// Adjust bars
			foreach (BarBase bar in data.BarArrangement.Bars)
			{
				bar.StartPos.Scale(widthScale, heightScale);
				bar.EndPos.Scale(widthScale, heightScale);
			}

			data.BarArrangement.ComputeGeometry();
			UpdateDialogData(false);
		}

		#endregion Event handlers

		#region Overrides

		/// <summary>
		/// Sets the static editView and makes BarEditPlugin selectable in place of BSymbol;
		/// OnFinishedDialog reverses both. The combo is filled in the construction's profile order,
		/// so its indexes match construction.Profiles.
		/// </summary>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			editView = barElementControl;

			// Register and selectable object for means of selection
			CyCore.Application.Settings.Selection.SelectableObjectsList.Add(selectableObjType);
			CyCore.Application.Settings.Selection.SelectableObjectsList.Remove(selectableObjType2);

			BarArrangementData data = Data as BarArrangementData;
			if (data != null && data.BarArrangement != null)
			{
				if (data.BarArrangement.Parent != null && data.BarArrangement.Parent.Parent != null)
				{
					// Only Parent and Parent.Parent are null-checked before the third level is
					// read.
					construction = data.BarArrangement.Parent.Parent.Parent;
					cboProfile.Items.Clear();
					foreach (Profile p in construction.Profiles)
					{
						cboProfile.Items.Add(p.Name);
					}
				}

				// For each bar in arragement, reconstruct temp reference to barArrangement,
				// used byt attributes.
				foreach (BarBase b in data.BarArrangement.Bars)
				{
					// Each bar's reference back to this arrangement is rebuilt before the base
					// init runs.
					b.ReconstructReferences(data.BarArrangement);
				}
			}

			base.OnInitDialog(sender, e);
		}

		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
		}

		/// <summary>
		/// Clears editView and restores BSymbol as selectable in place of BarEditPlugin, undoing
		/// OnInitDialog.
		/// </summary>
		protected override void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
		{
			editView = null;

			// Remove selectable object from global selection list
			CyCore.Application.Settings.Selection.SelectableObjectsList.Remove(selectableObjType);
			CyCore.Application.Settings.Selection.SelectableObjectsList.Add(selectableObjType2);

			base.OnFinishedDialog(sender, e);
		}

		/// <summary>
		/// With true, it copies the profile width and depth from the editors into the default
		/// profile, recomputes the geometry, and returns DataChanged. With false, it fills the
		/// combo and every editor from the data and returns DialogChanged. A re-entrant call
		/// returns OK at once, and Data of the wrong type returns DataError.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.OK;
			}

			BarArrangementData data = Data as BarArrangementData;
			if (data == null)
			{
				return UpdateDialogDataResult.DataError;
			}

			// Set before any control is touched, so change events raised by the assignments below
			// are ignored. The finally block clears the flag even if an assignment throws.
			updatingDialogData = true;
			UpdateDialogDataResult result;
			try
			{
				if (updateDialogData)
				{
					// Update dialog to data.
					data.BarArrangement.DefaultProfile.Width = numProfileWidth.Value;
					data.BarArrangement.DefaultProfile.Depth = numProfileDepth.Value;
					data.BarArrangement.ComputeGeometry();
					result = UpdateDialogDataResult.DataChanged;
				}
				else
				{
					// The reverse - update dialog data to our dialog
					if (construction != null)
					{
						// IndexOf gives -1 when the profile is not in the construction, which
						// leaves the combo with no selection.
						cboProfile.SelectedIndex = construction.Profiles.IndexOf(data.BarArrangement.Profile);
					}

					numProfileWidth.Value = data.BarArrangement.DefaultProfile.Width;
					numProfileDepth.Value = data.BarArrangement.DefaultProfile.Depth;
					numRefWidth.Value = data.BarArrangement.RefWidth;
					numRefHeight.Value = data.BarArrangement.RefHeight;
					numWidth.Value = data.BarArrangement.AreaWidth;
					numHeight.Value = data.BarArrangement.AreaHeight;
					result = UpdateDialogDataResult.DialogChanged;
				}

				// Both directions hand the arrangement back to the control and refresh the button
				// states.
				barElementControl.BarArrangement = data.BarArrangement;
				UpdateButtonStateStuff();
			}
			finally
			{
				updatingDialogData = false;
			}

			return result;
		}

		#endregion Overrides

		/// <summary>
		/// Rebuilds barElements from the document's selected objects, keeping only BarEditPlugin
		/// instances.
		/// </summary>
		private void ExtractSelectedBars(Document sender)
		{
			if (sender == null)
			{
				return;
			}

			barElements.Clear();
			foreach (IBaseObject obj in sender.SelectedObjects)
			{
				if (obj is BarEditPlugin be)
				{
					barElements.Add(be);
				}
			}
		}

		/// <summary>
		/// The profile group and combo need a construction; Delete needs at least one selected bar.
		/// </summary>
		private void UpdateButtonStateStuff()
		{
			grpProfile.Enabled = construction != null;
			cboProfile.Enabled = construction != null;
			btnDelete.Enabled = barElements.Count > 0;
		}

		/// <summary>
		/// Asks for a position and adds a bar spanning a box centred on the origin with the
		/// reference size. If either reference dimension is near zero, a ±0.1 box is used instead.
		/// For example, with RefWidth 1000, RefHeight 2000 and Value 0.25, a horizontal bar runs at
		/// y = -1000 + 0.25 * 2000 = -500, from x -500 to 500.
		/// </summary>
		private void AddNewBar(bool horizontal)
		{
			BarArrangementData data = Data as BarArrangementData;
			if (data != null && data.BarArrangement != null)
			{
				BBox2 bb;
				if (!Util.NearZero(data.BarArrangement.RefWidth) && !Util.NearZero(data.BarArrangement.RefHeight))
				{
					bb = new BBox2(-0.5 * data.BarArrangement.RefWidth, -0.5 * data.BarArrangement.RefHeight, 0.5 * data.BarArrangement.RefWidth, 0.5 * data.BarArrangement.RefHeight);
				}
				else
				{
					bb = new BBox2(-0.1, -0.1, 0.1, 0.1);
				}

				// The using disposes the position dialog whether or not OK is chosen.
				using (BarPositionDialog dlg = new BarPositionDialog(horizontal))
				if (dlg.ShowDialog(this) == DialogResult.OK)
				{
					BarBase newBar;
					if (horizontal)
					{
						// Add horizontal bar
						newBar = new BarLine(data.BarArrangement, new Line2(bb.min.x, bb.min.y + dlg.Value * bb.Height, bb.max.x, bb.min.y + dlg.Value * bb.Height));
					}
					else
					{
						// Add vertical bar
						newBar = new BarLine(data.BarArrangement, new Line2(bb.min.x + dlg.Value * bb.Width, bb.min.y, bb.min.x + dlg.Value * bb.Width, bb.max.y));
					}

					data.BarArrangement.Bars.Add(newBar);
					data.BarArrangement.ComputeGeometry();
					barElementControl.BarArrangement = data.BarArrangement;
				}
			}
		}

		#region Design

		private Button btnNew;
		private Button btnNewFromSymbol;
		private Button btnDelete;
		private Button btnNewBar;
		private GroupBox grpArea;
		private NumericEditor numRefHeight;
		private NumericEditor numRefWidth;
		private Label lblRefHeight;
		private Label lblRefWidth;
		private Button btnSave;
		private BarEditorControl barElementControl;
		private CatalogFileSelector catalogFileSelector;
		private GroupBox grpDefaultProfile;
		private NumericEditor numProfileDepth;
		private NumericEditor numProfileWidth;
		private Label lblProfileDepth;
		private Label lblProfileWidth;
		private GroupBox grpProfile;
		private ComboBox cboProfile;
		private Label lblCatalogFileSelector;
		private GroupBox grpCasement;
		private Button btnAdjustRefArea;
		private NumericEditor numHeight;
		private NumericEditor numWidth;
		private Label lblHeight;
		private Label lblWidth;

		private readonly IContainer components;

		/// <summary>
		/// Designer layout and event wiring. The reference and area editors are read-only (Editable
		/// = false), so only the profile width and depth can be typed in.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(BarEditorDialog));
			btnNew = new Button();
			btnNewFromSymbol = new Button();
			btnDelete = new Button();
			btnNewBar = new Button();
			grpArea = new GroupBox();
			numRefHeight = new NumericEditor();
			numRefWidth = new NumericEditor();
			lblRefHeight = new Label();
			lblRefWidth = new Label();
			btnSave = new Button();
			barElementControl = new BarEditorControl();
			catalogFileSelector = new CatalogFileSelector();
			grpDefaultProfile = new GroupBox();
			numProfileDepth = new NumericEditor();
			numProfileWidth = new NumericEditor();
			lblProfileDepth = new Label();
			lblProfileWidth = new Label();
			grpProfile = new GroupBox();
			cboProfile = new ComboBox();
			lblCatalogFileSelector = new Label();
			grpCasement = new GroupBox();
			btnAdjustRefArea = new Button();
			numHeight = new NumericEditor();
			numWidth = new NumericEditor();
			lblHeight = new Label();
			lblWidth = new Label();
			grpArea.SuspendLayout();
			((ISupportInitialize)numRefHeight).BeginInit();
			((ISupportInitialize)numRefWidth).BeginInit();
			((ISupportInitialize)barElementControl).BeginInit();
			grpDefaultProfile.SuspendLayout();
			((ISupportInitialize)numProfileDepth).BeginInit();
			((ISupportInitialize)numProfileWidth).BeginInit();
			grpProfile.SuspendLayout();
			grpCasement.SuspendLayout();
			((ISupportInitialize)numHeight).BeginInit();
			((ISupportInitialize)numWidth).BeginInit();
			SuspendLayout();
			// 
			// btnNew
			// 
			resources.ApplyResources(btnNew, "btnNew");
			btnNew.Name = "btnNew";
			btnNew.Click += new System.EventHandler(MenuItem_NewBar_Click);
			// 
			// btnNewFromSymbol
			// 
			resources.ApplyResources(btnNewFromSymbol, "btnNewFromSymbol");
			btnNewFromSymbol.Name = "btnNewFromSymbol";
			btnNewFromSymbol.Click += new System.EventHandler(MenuItem_NewBarFromSymbol_Click);
			// 
			// btnDelete
			// 
			resources.ApplyResources(btnDelete, "btnDelete");
			btnDelete.Name = "btnDelete";
			btnDelete.Click += new System.EventHandler(MenuItem_DeleteBar_Click);
			// 
			// btnNewBar
			// 
			resources.ApplyResources(btnNewBar, "btnNewBar");
			btnNewBar.Name = "btnNewBar";
			btnNewBar.Click += new System.EventHandler(MenuItem_NewBarElement_Click);
			// 
			// grpArea
			// 
			resources.ApplyResources(grpArea, "grpArea");
			grpArea.Controls.Add(numRefHeight);
			grpArea.Controls.Add(numRefWidth);
			grpArea.Controls.Add(lblRefHeight);
			grpArea.Controls.Add(lblRefWidth);
			grpArea.Name = "grpArea";
			grpArea.TabStop = false;
			// 
			// numRefHeight
			// 
			numRefHeight.BackColor = Color.Transparent;
			numRefHeight.Editable = false;
			numRefHeight.LabelWidth = 24;
			resources.ApplyResources(numRefHeight, "numRefHeight");
			numRefHeight.Name = "numRefHeight";
			numRefHeight.Value = 1D;
			numRefHeight.ValueType = NumericValueType.Length;
			// 
			// numRefWidth
			// 
			numRefWidth.BackColor = Color.Transparent;
			numRefWidth.Editable = false;
			numRefWidth.LabelWidth = 24;
			resources.ApplyResources(numRefWidth, "numRefWidth");
			numRefWidth.Name = "numRefWidth";
			numRefWidth.Value = 1D;
			numRefWidth.ValueType = NumericValueType.Length;
			// 
			// lblRefHeight
			// 
			lblRefHeight.BackColor = Color.Transparent;
			resources.ApplyResources(lblRefHeight, "lblRefHeight");
			lblRefHeight.Name = "lblRefHeight";
			// 
			// lblRefWidth
			// 
			lblRefWidth.BackColor = Color.Transparent;
			resources.ApplyResources(lblRefWidth, "lblRefWidth");
			lblRefWidth.Name = "lblRefWidth";
			// 
			// btnSave
			// 
			resources.ApplyResources(btnSave, "btnSave");
			btnSave.Name = "btnSave";
			btnSave.Click += new System.EventHandler(OnSaveButtonClicked);
			// 
			// barElementControl
			// 
			resources.ApplyResources(barElementControl, "barEditorControl");
			barElementControl.BackColor = Color.White;
			barElementControl.BorderStyle = BorderStyle.FixedSingle;
			barElementControl.Name = "barEditorControl";
			barElementControl.UserInteraction = true;
			barElementControl.SelectionChanged += new System.EventHandler(OnSelectionChanged);
			// 
			// catalogFileSelector
			// 
			resources.ApplyResources(catalogFileSelector, "catalogFileSelector");
			catalogFileSelector.Name = "catalogFileSelector";
			catalogFileSelector.SplitButton = false;
			catalogFileSelector.FileChanged += new FileChangedEventHandler(OnCatalogFileSelectorFileChanged);
			// 
			// grpDefaultProfile
			// 
			resources.ApplyResources(grpDefaultProfile, "grpDefaultProfile");
			grpDefaultProfile.Controls.Add(numProfileDepth);
			grpDefaultProfile.Controls.Add(numProfileWidth);
			grpDefaultProfile.Controls.Add(lblProfileDepth);
			grpDefaultProfile.Controls.Add(lblProfileWidth);
			grpDefaultProfile.Name = "grpDefaultProfile";
			grpDefaultProfile.TabStop = false;
			// 
			// numProfileDepth
			// 
			numProfileDepth.BackColor = Color.Transparent;
			numProfileDepth.LabelWidth = 24;
			resources.ApplyResources(numProfileDepth, "numProfileDepth");
			numProfileDepth.Name = "numProfileDepth";
			numProfileDepth.Value = 1D;
			numProfileDepth.ValueType = NumericValueType.Length;
			// 
			// numProfileWidth
			// 
			numProfileWidth.BackColor = Color.Transparent;
			numProfileWidth.LabelWidth = 24;
			resources.ApplyResources(numProfileWidth, "numProfileWidth");
			numProfileWidth.Name = "numProfileWidth";
			numProfileWidth.Value = 1D;
			numProfileWidth.ValueType = NumericValueType.Length;
			// 
			// lblProfileDepth
			// 
			lblProfileDepth.BackColor = Color.Transparent;
			resources.ApplyResources(lblProfileDepth, "lblProfileDepth");
			lblProfileDepth.Name = "lblProfileDepth";
			// 
			// lblProfileWidth
			// 
			lblProfileWidth.BackColor = Color.Transparent;
			resources.ApplyResources(lblProfileWidth, "lblProfileWidth");
			lblProfileWidth.Name = "lblProfileWidth";
			// 
			// grpProfile
			// 
			resources.ApplyResources(grpProfile, "grpProfile");
			grpProfile.Controls.Add(cboProfile);
			grpProfile.Name = "grpProfile";
			grpProfile.TabStop = false;
			// 
			// cboProfile
			// 
			cboProfile.DropDownStyle = ComboBoxStyle.DropDownList;
			cboProfile.FormattingEnabled = true;
			resources.ApplyResources(cboProfile, "cboProfile");
			cboProfile.Name = "cboProfile";
			cboProfile.SelectedIndexChanged += new System.EventHandler(OnCboProfileIndexChanged);
			// 
			// lblCatalogFileSelector
			// 
			resources.ApplyResources(lblCatalogFileSelector, "lblCatalogFileSelector");
			lblCatalogFileSelector.Name = "lblCatalogFileSelector";
			// 
			// grpCasement
			// 
			resources.ApplyResources(grpCasement, "grpCasement");
			grpCasement.Controls.Add(btnAdjustRefArea);
			grpCasement.Controls.Add(numHeight);
			grpCasement.Controls.Add(numWidth);
			grpCasement.Controls.Add(lblHeight);
			grpCasement.Controls.Add(lblWidth);
			grpCasement.Name = "grpCasement";
			grpCasement.TabStop = false;
			// 
			// btnAdjustRefArea
			// 
			resources.ApplyResources(btnAdjustRefArea, "btnAdjustRefArea");
			btnAdjustRefArea.Name = "btnAdjustRefArea";
			btnAdjustRefArea.UseVisualStyleBackColor = true;
			btnAdjustRefArea.Click += new System.EventHandler(OnBtnAdjustRefAreaClicked);
			// 
			// numHeight
			// 
			numHeight.BackColor = Color.Transparent;
			numHeight.Editable = false;
			numHeight.LabelWidth = 24;
			resources.ApplyResources(numHeight, "numHeight");
			numHeight.Name = "numHeight";
			numHeight.Value = 1D;
			numHeight.ValueType = NumericValueType.Length;
			// 
			// numWidth
			// 
			numWidth.BackColor = Color.Transparent;
			numWidth.Editable = false;
			numWidth.LabelWidth = 24;
			resources.ApplyResources(numWidth, "numWidth");
			numWidth.Name = "numWidth";
			numWidth.Value = 1D;
			numWidth.ValueType = NumericValueType.Length;
			// 
			// lblHeight
			// 
			lblHeight.BackColor = Color.Transparent;
			resources.ApplyResources(lblHeight, "lblHeight");
			lblHeight.Name = "lblHeight";
			// 
			// lblWidth
			// 
			lblWidth.BackColor = Color.Transparent;
			resources.ApplyResources(lblWidth, "lblWidth");
			lblWidth.Name = "lblWidth";
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			Controls.Add(grpCasement);
			Controls.Add(lblCatalogFileSelector);
			Controls.Add(grpProfile);
			Controls.Add(grpDefaultProfile);
			Controls.Add(catalogFileSelector);
			Controls.Add(barElementControl);
			Controls.Add(btnSave);
			Controls.Add(grpArea);
			Controls.Add(btnNew);
			Controls.Add(btnNewFromSymbol);
			Controls.Add(btnDelete);
			Controls.Add(btnNewBar);
			FormBorderStyle = FormBorderStyle.Sizable;
			Name = "BarEditorDialog";
			ShowIcon = false;
			Controls.SetChildIndex(btnNewBar, 0);
			Controls.SetChildIndex(btnDelete, 0);
			Controls.SetChildIndex(btnNewFromSymbol, 0);
			Controls.SetChildIndex(btnNew, 0);
			Controls.SetChildIndex(grpArea, 0);
			Controls.SetChildIndex(btnSave, 0);
			Controls.SetChildIndex(barElementControl, 0);
			Controls.SetChildIndex(catalogFileSelector, 0);
			Controls.SetChildIndex(grpDefaultProfile, 0);
			Controls.SetChildIndex(grpProfile, 0);
			Controls.SetChildIndex(lblCatalogFileSelector, 0);
			Controls.SetChildIndex(grpCasement, 0);
			grpArea.ResumeLayout(false);
			((ISupportInitialize)numRefHeight).EndInit();
			((ISupportInitialize)numRefWidth).EndInit();
			((ISupportInitialize)barElementControl).EndInit();
			grpDefaultProfile.ResumeLayout(false);
			((ISupportInitialize)numProfileDepth).EndInit();
			((ISupportInitialize)numProfileWidth).EndInit();
			grpProfile.ResumeLayout(false);
			grpCasement.ResumeLayout(false);
			((ISupportInitialize)numHeight).EndInit();
			((ISupportInitialize)numWidth).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}

		/// <summary>
		/// Static, so it is shared by all instances. It is set in OnInitDialog and cleared in
		/// OnFinishedDialog.
		/// </summary>
		internal static View2DControl editView = null;
		/// <summary>
		/// Swapped into the global selectable objects list while the dialog is open;
		/// selectableObjType2 is taken out for that time.
		/// </summary>
		internal static Type selectableObjType = typeof(BarEditPlugin);
		internal static Type selectableObjType2 = typeof(BSymbol);

		#endregion Design
	}
}
