/*
 * Shows and edits one line's settings held in a Line2DProperties object: length, colour, pen
 * width, pen style, an optional symbol loaded from a file, and arrowheads. UpdateDialogData moves
 * values both ways. With false it fills the controls from the data; with true it writes the
 * controls back into the data. Both paths then reset which controls are enabled. The flag
 * updatingDialogData is set whenever code changes controls, so change events raised meanwhile
 * don't start a second update. The pen-type buttons open a dialog or remove a user pattern, reload
 * the combo box and then write back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.Graphics2D;

public class Line2DPropertyPage : CyUserDialogPage
{
	private GroupBox grpDimensions;

	private Label lblLength;

	private GroupBox grpLineProps;

	private NumericEditor numLength;

	private PenWidthComboBox cboPenWidth;

	private ColorSelector colColor;

	private Label lblPenWidth;

	private Label lblPenstyle;

	private Label lblColor;

	private Button btnDelete;

	private UserPenStyleComboBox cboUserPenStyle;

	private Button btnNewLineType;

	private GroupBox grpSymbol;

	private GroupBox grpSymbolDimensions;

	private Label label1;

	private NumericEditor numSymbolHeight;

	private NumericEditor numSymbolWidth;

	private Label label2;

	/// <summary>
	/// Preview of the symbol, rebuilt by UpdateGuiForSymbolPath and SetSymbolColor.
	/// </summary>
	private View2DControl view2DControl;

	private Torvolio.WelneRel.Controls.FilePicker pickSymbol;

	private Label label4;

	private Button btnEditLine;

	private CheckBox chkUseSymbol;

	private Label lblPreview;

	private Label lblLineNameValue;

	private Label lblLineName;

	private GroupBox grpArrows;

	private CheckBox chkArrowAtAllStartPoints;

	/// <summary>
	/// Shows the data's ArrowFillProps and is enabled only while the arrow is closed.
	/// </summary>
	private FillPropertiesPreview prvArrowFillProperties;

	private Label lblArrowFilling;

	private CheckBox chkClosedArrow;

	private Label lblArrowWidth;

	private CheckBox chkArrowAtEnd;

	private NumericEditor numArrowWidth;

	private CheckBox chkArrowAtStart;

	private NumericEditor numArrowHeight;

	private Label lblArrowHeight;

	private IContainer components;

	public Line2DPropertyPage()
	{
		InitializeComponent();
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Sets the flag first so that the control assignments here don't trigger UpdateDialogData, and
	/// clears it before the base call.
	/// </summary>
	protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
	{
		Line2DProperties data = base.Data as Line2DProperties;
		updatingDialogData = true;
		if (data != null)
		{
			// A line whose parent is a BaseLinePath cannot have its length edited here.
			numLength.Enabled = !(data.Parent is BaseLinePath);
			// Only an existing symbol file reaches the picker, and the preview is built, keeping
			// the stored dimensions, only when the symbol is in use.
			if (File.Exists(data.SymbolPath))
			{
				pickSymbol.Path = data.SymbolPath;
				if (data.LineProps.UseSymbol)
				{
					UpdateGuiForSymbolPath(updateDimensions: true);
				}
			}
			// A null path clears the picker; a path to a missing file leaves the picker untouched.
			if (data.SymbolPath == null)
			{
				pickSymbol.Path = string.Empty;
			}
			prvArrowFillProperties.FillProperties = data.ArrowFillProps;
		}
		updatingDialogData = false;
		base.OnInitDialogPage(sender, e);
	}

	/// <summary>
	/// Returns None while another update runs and Error when Data is not a Line2DProperties.
	/// lineData is read before either branch so that the enable rules at the end work for both
	/// directions.
	/// </summary>
	protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
	{
		if (updatingDialogData)
		{
			return UpdateDialogDataResult.None;
		}
		if (!(base.Data is Line2DProperties line2DProperties))
		{
			return UpdateDialogDataResult.Error;
		}
		updatingDialogData = true;
		UpdateDialogDataResult result;
		LineData lineData = cboUserPenStyle.SelectedItem as LineData;
		if (!updateDialogData)
		{
			numLength.Value = line2DProperties.Length;
			colColor.Color = line2DProperties.LineProps.LineColor;
			// A user pattern is shown only if it has more than one entry. A null pattern or a
			// single-entry pattern falls back to the plain PenStyle.
			cboUserPenStyle.SelectedPenStyle = (((line2DProperties.LineProps.UserPenstyle != null) && (line2DProperties.LineProps.UserPenstyle.UserLinePattern?.Length > 1)) ? ((object)line2DProperties.LineProps.UserPenstyle) : ((object)line2DProperties.LineProps.PenStyle));
			lineData = cboUserPenStyle.SelectedPenStyle as LineData;
			cboPenWidth.PenWidth = line2DProperties.LineProps.Width;
			chkUseSymbol.Checked = line2DProperties.LineProps.UseSymbol;
			numSymbolWidth.Value = line2DProperties.SymbolDimensions.x;
			numSymbolHeight.Value = line2DProperties.SymbolDimensions.y;
			numArrowHeight.Value = line2DProperties.ArrowHeight;
			numArrowWidth.Value = line2DProperties.ArrowWidth;
			chkClosedArrow.Checked = line2DProperties.ClosedArrow;
			// ArrowAtBoth ticks both the start and the end box.
			chkArrowAtEnd.Checked = line2DProperties.ArrowType == LineArrowType.ArrowAtBoth || line2DProperties.ArrowType == LineArrowType.ArrowAtEnd;
			chkArrowAtStart.Checked = line2DProperties.ArrowType == LineArrowType.ArrowAtBoth || line2DProperties.ArrowType == LineArrowType.ArrowAtStart;
			chkArrowAtAllStartPoints.Checked = line2DProperties.ArrowAtAllLines;
			result = UpdateDialogDataResult.ValuesValidated;
		}
		else
		{
			line2DProperties.SymbolDimensions.x = numSymbolWidth.Value;
			line2DProperties.SymbolDimensions.y = numSymbolHeight.Value;
			line2DProperties.Length = numLength.Value;
			line2DProperties.LineProps.LineColor = colColor.Color;
			line2DProperties.LineProps.UseSymbol = chkUseSymbol.Checked;
			// Using a symbol forces a solid pen. Otherwise a selected LineData or an empty
			// selection also gives Solid, because only a PenStyle value survives the cast.
			if (line2DProperties.LineProps.UseSymbol)
			{
				line2DProperties.LineProps.PenStyle = PenStyle.Solid;
			}
			else
			{
				line2DProperties.LineProps.PenStyle = cboUserPenStyle.SelectedPenStyle as PenStyle? ?? PenStyle.Solid;
			}
			if ((line2DProperties.LineProps.UserPenstyle == null) && (lineData != null))
			{
				if (line2DProperties.LineProps.UserPenstyle == null)
				{
					line2DProperties.LineProps.UserPenstyle = new LineData(lineData);
				}
				else
				{
					line2DProperties.LineProps.UserPenstyle.CopyValuesFrom(lineData);
				}
			}
			// The final value is the selected LineData object itself, not a copy, and is null
			// whenever a symbol is used.
			line2DProperties.LineProps.UserPenstyle = (((!line2DProperties.LineProps.UseSymbol) && (lineData != null)) ? lineData : null);
			line2DProperties.LineProps.Width = cboPenWidth.PenWidth;
			line2DProperties.ArrowHeight = numArrowHeight.Value;
			line2DProperties.ArrowWidth = numArrowWidth.Value;
			line2DProperties.ClosedArrow = chkClosedArrow.Checked;
			line2DProperties.ArrowAtAllLines = chkArrowAtAllStartPoints.Checked;
			// Start and end ticked give ArrowAtBoth; neither ticked gives NoArrow.
			if (chkArrowAtStart.Checked && chkArrowAtEnd.Checked)
			{
				line2DProperties.ArrowType = LineArrowType.ArrowAtBoth;
			}
			else if (chkArrowAtStart.Checked)
			{
				line2DProperties.ArrowType = LineArrowType.ArrowAtStart;
			}
			else if (chkArrowAtEnd.Checked)
			{
				line2DProperties.ArrowType = LineArrowType.ArrowAtEnd;
			}
			else
			{
				line2DProperties.ArrowType = LineArrowType.NoArrow;
			}
			result = UpdateDialogDataResult.DataChanged;
		}
		// Runs after both branches. Delete is allowed only for a non-predefined line, and the edit
		// button text names predefined lines separately.
		chkClosedArrow.Enabled = line2DProperties.ArrowType != LineArrowType.NoArrow;
		lblArrowFilling.Enabled = line2DProperties.ClosedArrow;
		prvArrowFillProperties.Enabled = line2DProperties.ClosedArrow;
		btnDelete.Enabled = lineData != null && !lineData.IsPreDefined;
		btnEditLine.Enabled = lineData != null;
		btnEditLine.Text = ((lineData != null && lineData.IsPreDefined) ? ResourceHelper.GetString("btnEditPredefinedLine") : ResourceHelper.GetString("btnEditLine"));
		grpSymbol.Enabled = chkUseSymbol.Checked;
		cboUserPenStyle.Enabled = !chkUseSymbol.Checked;
		lblLineNameValue.Text = ((lineData != null) ? lineData.Name : string.Empty);
		updatingDialogData = false;
		return result;
	}

	private void cboPenWidth_PenWidthChanged(object sender, PenWidthChangedEventArgs e)
	{
		OnDialogPageChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.ValueChanged, e));
	}

	private void dialogPageControl_ValueChanged(object sender, EventArgs e)
	{
		OnDialogPageChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.ValueChanged, e));
	}

	/// <summary>
	/// Unlike the two handlers above, this one stays silent while the flag is set.
	/// </summary>
	private void Command_ValueChanged(object sender, EventArgs e)
	{
		if (!updatingDialogData)
		{
			OnDialogPageChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.ValueChanged, e));
		}
	}

	/// <summary>
	/// Index -1 opens the dialog for a new pattern. After OK the combo is reloaded and its last
	/// entry selected, then the data is written back.
	/// </summary>
	private void btnNewLineType_Click(object sender, EventArgs e)
	{
		if (new UserPenTypeDialog(-1, true).ShowDialog(this) != DialogResult.OK)
		{
			return;
		}
		cboUserPenStyle.EndInit();
		cboUserPenStyle.Refresh();
		cboUserPenStyle.SelectedItem = cboUserPenStyle.Items.Count - 1;
		cboUserPenStyle.SelectedPenStyle = cboUserPenStyle.Items[cboUserPenStyle.Items.Count - 1];
		UpdateDialogData(updateDialogData: true);
	}

	private void btnDelete_Click(object sender, EventArgs e)
	{
		if (MessageBox.Show(this, Torvolio.CyGUI.ResourceHelper.GetString("msgDeleteUserLineType"), Torvolio.CyGUI.ResourceHelper.GetString("msgDeleteLineTypeCaption"), MessageBoxButtons.YesNo) == DialogResult.Yes)
		{
			LineProperties.RemoveUserLinePen(cboUserPenStyle.SelectedIndex - cboUserPenStyle.DefaultPenStylesCount);
			cboUserPenStyle.EndInit();
			cboUserPenStyle.Refresh();
			cboUserPenStyle.SelectedItem = cboUserPenStyle.Items.Count - 1;
			cboUserPenStyle.SelectedPenStyle = cboUserPenStyle.Items[cboUserPenStyle.Items.Count - 1];
		}
		UpdateDialogData(updateDialogData: true);
	}

	/// <summary>
	/// Finds the user line by comparing patterns element by element, and the first match wins.
	/// Without a match no dialog opens. After editing, that entry is reselected at its index plus
	/// the predefined count, with the flag set to silence change events.
	/// </summary>
	private void btnEditPenType_Click(object sender, EventArgs e)
	{
		if (!(cboUserPenStyle.SelectedItem is LineData))
		{
			return;
		}
		LineData lineData = (LineData)cboUserPenStyle.SelectedItem;
		int userLineIndex = -1;
		for (int i = 0; i < LineProperties.UserLines.Count; i++)
		{
			if (LineProperties.UserLines[i].UserLinePattern.SequenceEqual(lineData.UserLinePattern))
			{
				userLineIndex = i;
				break;
			}
		}
		if (userLineIndex >= 0 && new UserPenTypeDialog(userLineIndex, true).ShowDialog(this) == DialogResult.OK)
		{
			cboUserPenStyle.EndInit();
			cboUserPenStyle.Refresh();
			updatingDialogData = true;
			cboUserPenStyle.SelectedItem = cboUserPenStyle.Items[userLineIndex + cboUserPenStyle.DefaultPenStylesCount];
			cboUserPenStyle.SelectedPenStyle = cboUserPenStyle.SelectedItem;
			updatingDialogData = false;
			UpdateDialogData(updateDialogData: true);
		}
	}

	/// <summary>
	/// If the picker is cleared while the data still has a path, the old path is put back before
	/// the preview is rebuilt.
	/// </summary>
	private void pickSymbol_PathChanged(object sender, EventArgs e)
	{
		if (!updatingDialogData)
		{
			Line2DProperties line2DProperties = base.Data as Line2DProperties;
			if ((line2DProperties != null) && (line2DProperties.SymbolPath != string.Empty) && (pickSymbol.Path == string.Empty))
			{
				pickSymbol.Path = line2DProperties.SymbolPath;
			}
			if (!updatingDialogData)
			{
				UpdateGuiForSymbolPath(updateDimensions: false);
			}
		}
	}

	/// <summary>
	/// Saves the dimensions before assigning the path, and restores them only when updateDimensions
	/// is true. The editors and preview then show whatever dimensions the data holds.
	/// </summary>
	private void UpdateGuiForSymbolPath(bool updateDimensions)
	{
		if (!(base.Data is Line2DProperties line2DProperties))
		{
			return;
		}
		updatingDialogData = true;
		Vector2 vector = new Vector2(line2DProperties.SymbolDimensions);
		line2DProperties.SymbolPath = pickSymbol.Path;
		if (updateDimensions)
		{
			line2DProperties.SymbolDimensions.CopyValuesFrom(vector);
		}
		numSymbolHeight.Value = line2DProperties.SymbolDimensions.y;
		numSymbolWidth.Value = line2DProperties.SymbolDimensions.x;
		view2DControl.ClearView();
		if (line2DProperties.Symbol != null)
		{
			SetSymbolColor(line2DProperties);
		}
		view2DControl.Add(line2DProperties.Symbol, true, false);
		updatingDialogData = false;
	}

	/// <summary>
	/// Gives every object of the symbol the line colour, then redraws the preview.
	/// </summary>
	private void SetSymbolColor(Line2DProperties props)
	{
		if (props.Symbol == null)
		{
			return;
		}
		foreach (V2DObject item in props.Symbol)
		{
			item.LineProps.LineColor = props.LineProps.LineColor;
		}
		view2DControl.ClearView();
		view2DControl.Add(props.Symbol, true, false);
	}

	/// <summary>
	/// Any sender other than numSymbolHeight makes the height editor the one recalculated; the
	/// result is then written back.
	/// </summary>
	private void UpdateArrowDimensions_ValueChanged(object sender, EventArgs e)
	{
		NumericEditor input;
		if (sender == numSymbolHeight)
		{
			input = numSymbolWidth;
		}
		else
		{
			input = numSymbolHeight;
		}
		UpdateArrowDimensions(sender as NumericEditor, input);
		UpdateDialogData(updateDialogData: true);
	}

	/// <summary>
	/// Keeps the symbol's aspect ratio. If height is edited, width = height × ratio; otherwise
	/// height = width ÷ ratio. For example, ratio 2 and height 3 give width 6. While the flag is
	/// set, UpdateDialogData returns at once.
	/// </summary>
	private void UpdateArrowDimensions(NumericEditor widget, NumericEditor input)
	{
		if (!(base.Data is Line2DProperties line2DProperties))
		{
			return;
		}
		double symbolAspectRatio = line2DProperties.GetSymbolAspectRatio();
		updatingDialogData = true;
		input.Value = ((widget == numSymbolHeight) ? (widget.Value * symbolAspectRatio) : (widget.Value / symbolAspectRatio));
		updatingDialogData = false;
	}

	/// <summary>
	/// Builds the control tree between paired BeginInit/SuspendLayout and EndInit/ResumeLayout
	/// calls. The symbol and arrow size editors are limited to 0.001–10000, and every arrow control
	/// is wired to ArrowControl_ValueChanged.
	/// </summary>
	private void InitializeComponent()
	{
		components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Torvolio.PlugIns.Graphics2D.Line2DPropertyPage));
		grpDimensions = new System.Windows.Forms.GroupBox();
		numLength = new Torvolio.CyGUI.Controls.NumericEditor();
		lblLength = new System.Windows.Forms.Label();
		grpLineProps = new System.Windows.Forms.GroupBox();
		lblLineNameValue = new System.Windows.Forms.Label();
		lblLineName = new System.Windows.Forms.Label();
		chkUseSymbol = new System.Windows.Forms.CheckBox();
		btnEditLine = new System.Windows.Forms.Button();
		btnNewLineType = new System.Windows.Forms.Button();
		btnDelete = new System.Windows.Forms.Button();
		cboUserPenStyle = new Torvolio.CyGUI.Drawing.UserPenStyleComboBox();
		cboPenWidth = new Torvolio.CyGUI.Controls.PenWidthComboBox();
		colColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
		lblPenWidth = new System.Windows.Forms.Label();
		lblPenstyle = new System.Windows.Forms.Label();
		lblColor = new System.Windows.Forms.Label();
		grpSymbol = new System.Windows.Forms.GroupBox();
		lblPreview = new System.Windows.Forms.Label();
		grpSymbolDimensions = new System.Windows.Forms.GroupBox();
		label1 = new System.Windows.Forms.Label();
		numSymbolHeight = new Torvolio.CyGUI.Controls.NumericEditor();
		numSymbolWidth = new Torvolio.CyGUI.Controls.NumericEditor();
		label2 = new System.Windows.Forms.Label();
		view2DControl = new Torvolio.CyCore.V2D.View2DControl();
		pickSymbol = new Torvolio.WelneRel.Controls.FilePicker();
		label4 = new System.Windows.Forms.Label();
		grpArrows = new System.Windows.Forms.GroupBox();
		chkArrowAtAllStartPoints = new System.Windows.Forms.CheckBox();
		prvArrowFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
		lblArrowFilling = new System.Windows.Forms.Label();
		chkClosedArrow = new System.Windows.Forms.CheckBox();
		lblArrowWidth = new System.Windows.Forms.Label();
		chkArrowAtEnd = new System.Windows.Forms.CheckBox();
		numArrowWidth = new Torvolio.CyGUI.Controls.NumericEditor();
		chkArrowAtStart = new System.Windows.Forms.CheckBox();
		numArrowHeight = new Torvolio.CyGUI.Controls.NumericEditor();
		lblArrowHeight = new System.Windows.Forms.Label();
		grpDimensions.SuspendLayout();
		numLength.BeginInit();
		grpLineProps.SuspendLayout();
		cboUserPenStyle.BeginInit();
		grpSymbol.SuspendLayout();
		grpSymbolDimensions.SuspendLayout();
		numSymbolHeight.BeginInit();
		numSymbolWidth.BeginInit();
		view2DControl.BeginInit();
		grpArrows.SuspendLayout();
		numArrowWidth.BeginInit();
		numArrowHeight.BeginInit();
		BeginInit();
		SuspendLayout();
		grpDimensions.Controls.Add(numLength);
		grpDimensions.Controls.Add(lblLength);
		resources.ApplyResources(grpDimensions, "grpDimensions");
		grpDimensions.Name = "grpDimensions";
		grpDimensions.TabStop = false;
		numLength.BackColor = System.Drawing.Color.Transparent;
		resources.ApplyResources(numLength, "numLength");
		numLength.Name = "numLength";
		numLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpaceUnit;
		resources.ApplyResources(lblLength, "lblLength");
		lblLength.Name = "lblLength";
		grpLineProps.Controls.Add(lblLineNameValue);
		grpLineProps.Controls.Add(lblLineName);
		grpLineProps.Controls.Add(chkUseSymbol);
		grpLineProps.Controls.Add(btnEditLine);
		grpLineProps.Controls.Add(btnNewLineType);
		grpLineProps.Controls.Add(btnDelete);
		grpLineProps.Controls.Add(cboUserPenStyle);
		grpLineProps.Controls.Add(cboPenWidth);
		grpLineProps.Controls.Add(colColor);
		grpLineProps.Controls.Add(lblPenWidth);
		grpLineProps.Controls.Add(lblPenstyle);
		grpLineProps.Controls.Add(lblColor);
		resources.ApplyResources(grpLineProps, "grpLineProps");
		grpLineProps.Name = "grpLineProps";
		grpLineProps.TabStop = false;
		resources.ApplyResources(lblLineNameValue, "lblLineNameValue");
		lblLineNameValue.Name = "lblLineNameValue";
		resources.ApplyResources(lblLineName, "lblLineName");
		lblLineName.Name = "lblLineName";
		resources.ApplyResources(chkUseSymbol, "chkUseSymbol");
		chkUseSymbol.Name = "chkUseSymbol";
		chkUseSymbol.UseVisualStyleBackColor = true;
		resources.ApplyResources(btnEditLine, "btnEditLine");
		btnEditLine.Name = "btnEditLine";
		btnEditLine.UseVisualStyleBackColor = true;
		btnEditLine.Click += new System.EventHandler(btnEditPenType_Click);
		resources.ApplyResources(btnNewLineType, "btnNewLineType");
		btnNewLineType.Name = "btnNewLineType";
		btnNewLineType.UseVisualStyleBackColor = true;
		btnNewLineType.Click += new System.EventHandler(btnNewLineType_Click);
		resources.ApplyResources(btnDelete, "btnDeleteLine");
		btnDelete.Name = "btnDeleteLine";
		btnDelete.UseVisualStyleBackColor = true;
		btnDelete.Click += new System.EventHandler(btnDelete_Click);
		cboUserPenStyle.AllowFixedLength = true;
		cboUserPenStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
		cboUserPenStyle.DropDownHeight = 30;
		cboUserPenStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		cboUserPenStyle.FormattingEnabled = true;
		resources.ApplyResources(cboUserPenStyle, "cboUserPenStyle");
		cboUserPenStyle.Name = "cboUserPenStyle";
		cboPenWidth.FormattingEnabled = true;
		resources.ApplyResources(cboPenWidth, "cboPenWidth");
		cboPenWidth.Name = "cboPenWidth";
		cboPenWidth.PenWidth = 0.01f;
		colColor.Color = System.Drawing.Color.White;
		resources.ApplyResources(colColor, "colColor");
		colColor.Name = "colColor";
		resources.ApplyResources(lblPenWidth, "lblPenWidth");
		lblPenWidth.Name = "lblPenWidth";
		resources.ApplyResources(lblPenstyle, "lblPenstyle");
		lblPenstyle.Name = "lblPenstyle";
		resources.ApplyResources(lblColor, "lblColor");
		lblColor.Name = "lblColor";
		grpSymbol.Controls.Add(lblPreview);
		grpSymbol.Controls.Add(grpSymbolDimensions);
		grpSymbol.Controls.Add(view2DControl);
		grpSymbol.Controls.Add(pickSymbol);
		grpSymbol.Controls.Add(label4);
		resources.ApplyResources(grpSymbol, "grpSymbol");
		grpSymbol.Name = "grpSymbol";
		grpSymbol.TabStop = false;
		resources.ApplyResources(lblPreview, "lblPreview");
		lblPreview.Name = "lblPreview";
		grpSymbolDimensions.Controls.Add(label1);
		grpSymbolDimensions.Controls.Add(numSymbolHeight);
		grpSymbolDimensions.Controls.Add(numSymbolWidth);
		grpSymbolDimensions.Controls.Add(label2);
		resources.ApplyResources(grpSymbolDimensions, "grpSymbolDimensions");
		grpSymbolDimensions.Name = "grpSymbolDimensions";
		grpSymbolDimensions.TabStop = false;
		resources.ApplyResources(label1, "label1");
		label1.Name = "label1";
		numSymbolHeight.BackColor = System.Drawing.Color.Transparent;
		resources.ApplyResources(numSymbolHeight, "numSymbolHeight");
		numSymbolHeight.MaxValue = 10000.0;
		numSymbolHeight.MinValue = 0.001;
		numSymbolHeight.Name = "numSymbolHeight";
		numSymbolHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpaceUnit;
		numSymbolWidth.BackColor = System.Drawing.Color.Transparent;
		resources.ApplyResources(numSymbolWidth, "numSymbolWidth");
		numSymbolWidth.MaxValue = 10000.0;
		numSymbolWidth.MinValue = 0.001;
		numSymbolWidth.Name = "numSymbolWidth";
		numSymbolWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpaceUnit;
		resources.ApplyResources(label2, "label2");
		label2.Name = "label2";
		view2DControl.AllowZoom = false;
		view2DControl.BackColor = System.Drawing.Color.White;
		view2DControl.DisablePainting = false;
		view2DControl.DrawGraphics = false;
		view2DControl.HideLineWidth = false;
		resources.ApplyResources(view2DControl, "view2DControl");
		view2DControl.Name = "view2DControl";
		pickSymbol.FileType = CyFileType.BinaryFile;
		resources.ApplyResources(pickSymbol, "pickSymbol");
		pickSymbol.Name = "pickSymbol";
		pickSymbol.Path = "\\*";
		pickSymbol.PathChanged += new System.EventHandler(pickSymbol_PathChanged);
		resources.ApplyResources(label4, "label4");
		label4.Name = "label4";
		grpArrows.Controls.Add(chkArrowAtAllStartPoints);
		grpArrows.Controls.Add(prvArrowFillProperties);
		grpArrows.Controls.Add(lblArrowFilling);
		grpArrows.Controls.Add(chkClosedArrow);
		grpArrows.Controls.Add(lblArrowWidth);
		grpArrows.Controls.Add(chkArrowAtEnd);
		grpArrows.Controls.Add(numArrowWidth);
		grpArrows.Controls.Add(chkArrowAtStart);
		grpArrows.Controls.Add(numArrowHeight);
		grpArrows.Controls.Add(lblArrowHeight);
		resources.ApplyResources(grpArrows, "grpArrows");
		grpArrows.Name = "grpArrows";
		grpArrows.TabStop = false;
		resources.ApplyResources(chkArrowAtAllStartPoints, "chkArrowAtAllStartPoints");
		chkArrowAtAllStartPoints.Name = "chkArrowAtAllStartPoints";
		chkArrowAtAllStartPoints.UseVisualStyleBackColor = true;
		chkArrowAtAllStartPoints.CheckedChanged += new System.EventHandler(ArrowControl_ValueChanged);
		prvArrowFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
		prvArrowFillProperties.FillProperties = null;
		resources.ApplyResources(prvArrowFillProperties, "prvArrowFillProperties");
		prvArrowFillProperties.Name = "prvArrowFillProperties";
		resources.ApplyResources(lblArrowFilling, "lblArrowFilling");
		lblArrowFilling.Name = "lblArrowFilling";
		resources.ApplyResources(chkClosedArrow, "chkClosedArrow");
		chkClosedArrow.Name = "chkClosedArrow";
		chkClosedArrow.UseVisualStyleBackColor = true;
		chkClosedArrow.CheckedChanged += new System.EventHandler(ArrowControl_ValueChanged);
		resources.ApplyResources(lblArrowWidth, "lblArrowWidth");
		lblArrowWidth.Name = "lblArrowWidth";
		resources.ApplyResources(chkArrowAtEnd, "chkArrowAtEnd");
		chkArrowAtEnd.Name = "chkArrowAtEnd";
		chkArrowAtEnd.UseVisualStyleBackColor = true;
		chkArrowAtEnd.CheckedChanged += new System.EventHandler(ArrowControl_ValueChanged);
		numArrowWidth.BackColor = System.Drawing.Color.Transparent;
		resources.ApplyResources(numArrowWidth, "numArrowWidth");
		numArrowWidth.MaxValue = 10000.0;
		numArrowWidth.MinValue = 0.001;
		numArrowWidth.Name = "numArrowWidth";
		numArrowWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpaceUnit;
		numArrowWidth.ValueChanged += new System.EventHandler(ArrowControl_ValueChanged);
		resources.ApplyResources(chkArrowAtStart, "chkArrowAtStart");
		chkArrowAtStart.Name = "chkArrowAtStart";
		chkArrowAtStart.UseVisualStyleBackColor = true;
		chkArrowAtStart.CheckedChanged += new System.EventHandler(ArrowControl_ValueChanged);
		numArrowHeight.BackColor = System.Drawing.Color.Transparent;
		resources.ApplyResources(numArrowHeight, "numArrowHeight");
		numArrowHeight.MaxValue = 10000.0;
		numArrowHeight.MinValue = 0.001;
		numArrowHeight.Name = "numArrowHeight";
		numArrowHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpaceUnit;
		numArrowHeight.ValueChanged += new System.EventHandler(ArrowControl_ValueChanged);
		resources.ApplyResources(lblArrowHeight, "lblArrowHeight");
		lblArrowHeight.Name = "lblArrowHeight";
		base.Controls.Add(grpArrows);
		base.Controls.Add(grpSymbol);
		base.Controls.Add(grpLineProps);
		base.Controls.Add(grpDimensions);
		base.Name = "Line2DPropertyPage";
		resources.ApplyResources(this, "$this");
		grpDimensions.ResumeLayout(false);
		grpDimensions.PerformLayout();
		numLength.EndInit();
		grpLineProps.ResumeLayout(false);
		grpLineProps.PerformLayout();
		cboUserPenStyle.EndInit();
		grpSymbol.ResumeLayout(false);
		grpSymbol.PerformLayout();
		grpSymbolDimensions.ResumeLayout(false);
		grpSymbolDimensions.PerformLayout();
		numSymbolHeight.EndInit();
		numSymbolWidth.EndInit();
		view2DControl.EndInit();
		grpArrows.ResumeLayout(false);
		grpArrows.PerformLayout();
		numArrowWidth.EndInit();
		numArrowHeight.EndInit();
		EndInit();
		ResumeLayout(false);
	}

	/// <summary>
	/// Forwards the original event arguments without checking the flag, so it also fires while
	/// UpdateDialogData sets the arrow controls.
	/// </summary>
	private void ArrowControl_ValueChanged(object sender, EventArgs e)
	{
		OnDialogPageChanged(sender, e);
	}
}
