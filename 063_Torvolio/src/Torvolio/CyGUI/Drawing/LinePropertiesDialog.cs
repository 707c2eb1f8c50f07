/*
 * Edits the LineProperties object held in the dialog's Data. A three-way option set chooses the
 * line style, and that style decides which of the color, pen style, width and fill preview
 * controls are enabled. UpdateDialogData copies values in both directions, and the
 * updatingDialogData flag makes nested calls return NoOperation while a transfer is running. Every
 * control change is routed to OnDialogChanged. The new, edit and delete buttons either open
 * UserPenTypeDialog or call the static LineProperties user-pen members, then reload the pen style
 * combo through EndInit and write the new selection back with UpdateDialogData(true).
 */
namespace Torvolio.CyGUI.Drawing;

#region Using

using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Resources;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
#endregion

/// <summary>
/// Dialog, in which line patterns and properties are visualized and edited.
/// </summary>
public class LinePropertiesDialog : CyDialog
{
  #region UI Controls

  private GroupBox grpOptions;
  private GroupBox grpFillStyle;
  private UltraOptionSet optLineStyle;
  private Label lblWidth;
  private Label lblFillProperties;
  private SimpleFillPropertiesPreview prvFillProperties;
  private Label lblLineColor;
  private UserPenStyleComboBox cboPenStyle;
  private Label lblPenStyle;
  private ColorSelector colLineColor;
  private PenWidthComboBox cboPenWidth;
  private Label lblLineName;
  private Label lblLineNameValue;
  private Button btnEditLine;
  private Button btnNewLineType;
  private Button btnDeleteLine;
  private IContainer components;

  #endregion

  #region Constructors

  /// <summary>
  /// Default Constructor.
  /// </summary>
  public LinePropertiesDialog()
    : base(DialogCreateFlags.HelpButton)
  {
    InitializeComponent();

    btnDeleteLine.Visible = true;
    btnEditLine.Visible = true;
    btnNewLineType.Visible = true;

    lblLineNameValue.Visible = true;
    lblLineName.Visible = true;

    colLineColor.ColorChanged += OnDialogChanged;
    cboPenStyle.SelectedIndexChanged += OnDialogChanged;
    // The pen width combo raises its own event-args type, so pw_PenWidthChanged wraps it in a
    // CyDialogChangeEventArgs before forwarding it.
    cboPenWidth.PenWidthChanged += pw_PenWidthChanged;
    optLineStyle.ValueChanged += OnDialogChanged;
  }

  #endregion

  /// <summary>
  /// Raises the <see cref="CyDialog.InitDialog"/> event.
  /// </summary>
  /// <param name="sender">Source of the event.</param>
  /// <param name="e">A <see cref="CyInitDialogEventArgs"/> that contains the event data.</param>
  protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
  {
    // This runs before the base call. If Data is not LineProperties, the preview keeps the null
    // fill set in InitializeComponent.
    if (Data is LineProperties properties)
      prvFillProperties.FillProperties = properties.FillProperties;

    base.OnInitDialog(sender, e);
  }

  /// <summary>
  /// Transfers data from dialog or values to edit.
  /// </summary>
  /// <param name="updateDialogData"> Flag, if <c>true</c>, dialog data is going to be updated; otherwise not.</param>
  /// <returns>Result of this operation as a value of the <see cref="UpdateDialogDataResult"/> enumeration.</returns>
  protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
  {
    // A call made while a transfer is running does nothing, so events raised by the control writes
    // below cannot start a second transfer.
    if (updatingDialogData)
      return UpdateDialogDataResult.NoOperation;
    if (Data is not LineProperties props)
      return UpdateDialogDataResult.DataTypeInvalid;
    // The flag is set only after both early returns, so neither of those returns leaves it at
    // true.
    updatingDialogData = true;

    LineData? lineData;
    UpdateDialogDataResult result;
    if (updateDialogData)
    {
      // Transfer data from the dialog's controls to the object's data.
      lineData = cboPenStyle.SelectedItem as LineData;
      // The option items carry DataValue 0, 1 and 2, which are cast straight to LineStyle.
      props.LineStyle = (LineStyle)optLineStyle.Value;
      // The preview takes the object's fill only when it has none of its own. An existing preview
      // fill is kept.
      if (prvFillProperties.FillProperties is null && props.FillProperties is not null)
        prvFillProperties.FillProperties = props.FillProperties;

      // A user-defined LineData is stored only when the first option is not checked. Otherwise the
      // user pen is cleared. With the first option checked, the combo is also forced to entry 0,
      // and that entry is stored as a plain PenStyle.
      if (cboPenStyle.SelectedPenStyle is LineData && optLineStyle.CheckedIndex != 0)
        props.UserPenstyle = (LineData)cboPenStyle.SelectedPenStyle;
      else
      {
        props.UserPenstyle = null;
        if (optLineStyle.CheckedIndex == 0)
          cboPenStyle.SelectedIndex = 0;
        props.PenStyle = (PenStyle)cboPenStyle.SelectedPenStyle;
      }

      props.LineColor = colLineColor.Color;
      props.Width = cboPenWidth.PenWidth;
      result = UpdateDialogDataResult.DataValidated;
    }
    else
    {
      // Transfer data from the data object to the controls.
      lineData = props.UserPenstyle;
      optLineStyle.Value = (int)props.LineStyle;
      // A user pen, when present, takes precedence over the plain PenStyle when choosing the combo
      // selection.
      cboPenStyle.SelectedPenStyle = (object?)lineData ?? (object)props.PenStyle;
      colLineColor.Color = props.LineColor;
      cboPenWidth.PenWidth = props.Width;
      result = UpdateDialogDataResult.DialogUpdated;
    }
    // Update controls
    UpdateControlStates();
    // Delete is offered only for user lines that are not predefined. Edit is offered for any
    // LineData, and predefined lines get a different button caption.
    btnDeleteLine.Enabled = lineData is not null && !lineData.IsPreDefined;
    btnEditLine.Enabled = lineData is not null;
    btnEditLine.Text = lineData is not null && lineData.IsPreDefined
      ? Strings.btnEditPreDefindedLineType
      : Strings.btnEditLineType;
    lblLineNameValue.Text = lineData is not null ? lineData.Name : string.Empty;

    updatingDialogData = false;
    return result;
  }

  private void pw_PenWidthChanged(object? sender, PenWidthChangedEventArgs e)
  {
    OnDialogChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.Unknown, e));
  }

  private void propertiesPreview_PropertiesChanged(object? sender, PropertiesPreviewEventArgs e)
  {
    OnDialogChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.Unknown, e));
  }

  /// <summary>
  /// Disabling controls can move focus, so the focused control, and for the pen width combo its
  /// text selection, are saved here and restored at the end.
  /// </summary>
  private void UpdateControlStates()
  {
    Control? c = GetFocusedControl(this);
    int selectionStart = 0, selectionlength = 0;
    if (c is PenWidthComboBox cb)
    {
      selectionStart = cb.SelectionStart;
      selectionlength = cb.SelectionLength;
    }

    // Everything is disabled first, and the switch re-enables controls per style. Solid enables
    // all but the fill preview, Filled enables all but the color, and Empty or any other value
    // leaves all disabled.
    lblLineColor.Enabled = false;
    colLineColor.Enabled = false;
    lblPenStyle.Enabled = false;
    cboPenStyle.Enabled = false;
    lblWidth.Enabled = false;
    cboPenWidth.Enabled = false;
    lblFillProperties.Enabled = false;
    prvFillProperties.Enabled = false;

    switch ((LineStyle)optLineStyle.Value)
    {
      case LineStyle.Solid:
        lblLineColor.Enabled = true;
        colLineColor.Enabled = true;
        lblPenStyle.Enabled = true;
        cboPenStyle.Enabled = true;
        lblWidth.Enabled = true;
        cboPenWidth.Enabled = true;
        break;
      case LineStyle.Filled:
        lblPenStyle.Enabled = true;
        cboPenStyle.Enabled = true;
        lblWidth.Enabled = true;
        cboPenWidth.Enabled = true;
        lblFillProperties.Enabled = true;
        prvFillProperties.Enabled = true;
        break;
      case LineStyle.Empty:
        break;
    }
    if (c is not null)
    {
      c.Focus();
      if (c is PenWidthComboBox pcb)
      {
        pcb.SelectionStart = selectionStart;
        pcb.SelectionLength = selectionlength;
      }
    }
  }

  /// <summary>
  /// Initializes the controls.
  /// </summary>
  [SuppressMessage("?", "IDE1006")]
  private void InitializeComponent()
  {
    ComponentResourceManager resources = new(typeof(LinePropertiesDialog));
    ValueListItem valueListItem1 = new();
    ValueListItem valueListItem2 = new();
    ValueListItem valueListItem3 = new();
    grpOptions = new GroupBox();
    lblLineNameValue = new Label();
    lblLineName = new Label();
    btnEditLine = new Button();
    btnNewLineType = new Button();
    btnDeleteLine = new Button();
    cboPenWidth = new PenWidthComboBox();
    colLineColor = new ColorSelector();
    lblPenStyle = new Label();
    cboPenStyle = new UserPenStyleComboBox();
    prvFillProperties = new SimpleFillPropertiesPreview();
    lblFillProperties = new Label();
    lblWidth = new Label();
    lblLineColor = new Label();
    grpFillStyle = new GroupBox();
    optLineStyle = new UltraOptionSet();
    grpOptions.SuspendLayout();
    ((System.ComponentModel.ISupportInitialize)cboPenStyle).BeginInit();
    grpFillStyle.SuspendLayout();
    ((System.ComponentModel.ISupportInitialize)optLineStyle).BeginInit();
    SuspendLayout();
    // 
    // grpOptions
    // 
    grpOptions.Controls.Add(lblLineNameValue);
    grpOptions.Controls.Add(lblLineName);
    grpOptions.Controls.Add(btnEditLine);
    grpOptions.Controls.Add(btnNewLineType);
    grpOptions.Controls.Add(btnDeleteLine);
    grpOptions.Controls.Add(cboPenWidth);
    grpOptions.Controls.Add(colLineColor);
    grpOptions.Controls.Add(lblPenStyle);
    grpOptions.Controls.Add(cboPenStyle);
    grpOptions.Controls.Add(prvFillProperties);
    grpOptions.Controls.Add(lblFillProperties);
    grpOptions.Controls.Add(lblWidth);
    grpOptions.Controls.Add(lblLineColor);
    resources.ApplyResources(grpOptions, "grpOptions");
    grpOptions.Name = "grpOptions";
    grpOptions.TabStop = false;
    // 
    // lblLineNameValue
    // 
    resources.ApplyResources(lblLineNameValue, "lblLineNameValue");
    lblLineNameValue.Name = "lblLineNameValue";
    // 
    // lblLineName
    // 
    resources.ApplyResources(lblLineName, "lblLineName");
    lblLineName.Name = "lblLineName";
    // 
    // btnEditLine
    // 
    resources.ApplyResources(btnEditLine, "btnEditLine");
    btnEditLine.Name = "btnEditLine";
    btnEditLine.UseVisualStyleBackColor = true;
    btnEditLine.Click += btnEditLine_Click;
    // 
    // btnNewLineType
    // 
    resources.ApplyResources(btnNewLineType, "btnNewLineType");
    btnNewLineType.Name = "btnNewLineType";
    btnNewLineType.UseVisualStyleBackColor = true;
    btnNewLineType.Click += btnNewLineType_Click;
    // 
    // btnDeleteLine
    // 
    resources.ApplyResources(btnDeleteLine, "btnDeleteLine");
    btnDeleteLine.Name = "btnDeleteLine";
    btnDeleteLine.UseVisualStyleBackColor = true;
    btnDeleteLine.Click += btnDeleteLine_Click;
    // 
    // cboPenWidth
    // 
    cboPenWidth.FormattingEnabled = true;
    resources.ApplyResources(cboPenWidth, "cboPenWidth");
    cboPenWidth.Name = "cboPenWidth";
    cboPenWidth.PenWidth = 0.01f;
    // 
    // colLineColor
    // 
    colLineColor.Color = Color.White;
    resources.ApplyResources(colLineColor, "colLineColor");
    colLineColor.Name = "colLineColor";
    // 
    // lblPenStyle
    // 
    resources.ApplyResources(lblPenStyle, "lblPenStyle");
    lblPenStyle.Name = "lblPenStyle";
    // 
    // cboPenStyle
    // 
    cboPenStyle.DrawMode = DrawMode.OwnerDrawVariable;
    cboPenStyle.DropDownStyle = ComboBoxStyle.DropDownList;
    resources.ApplyResources(cboPenStyle, "cboPenStyle");
    cboPenStyle.Name = "cboPenStyle";
    // 
    // prvFillProperties
    // 
    prvFillProperties.Cursor = Cursors.Hand;
    prvFillProperties.FillProperties = null;
    resources.ApplyResources(prvFillProperties, "prvFillProperties");
    prvFillProperties.Name = "prvFillProperties";
    prvFillProperties.PropertiesChanged += propertiesPreview_PropertiesChanged;
    // 
    // lblFillProperties
    // 
    resources.ApplyResources(lblFillProperties, "lblFillProperties");
    lblFillProperties.Name = "lblFillProperties";
    // 
    // lblWidth
    // 
    resources.ApplyResources(lblWidth, "lblWidth");
    lblWidth.Name = "lblWidth";
    // 
    // lblLineColor
    // 
    resources.ApplyResources(lblLineColor, "lblLineColor");
    lblLineColor.Name = "lblLineColor";
    // 
    // grpFillStyle
    // 
    grpFillStyle.Controls.Add(optLineStyle);
    resources.ApplyResources(grpFillStyle, "grpFillStyle");
    grpFillStyle.Name = "grpFillStyle";
    grpFillStyle.TabStop = false;
    // 
    // optLineStyle
    // 
    optLineStyle.BackColor = Color.Transparent;
    optLineStyle.BackColorInternal = Color.Transparent;
    optLineStyle.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
    valueListItem1.DataValue = 0;
    resources.ApplyResources(valueListItem1, "valueListItem1");
    valueListItem1.ForceApplyResources = "";
    valueListItem2.DataValue = 1;
    resources.ApplyResources(valueListItem2, "valueListItem2");
    valueListItem2.ForceApplyResources = "";
    valueListItem3.DataValue = 2;
    resources.ApplyResources(valueListItem3, "valueListItem3");
    valueListItem3.ForceApplyResources = "";
    optLineStyle.Items.AddRange(new ValueListItem[] { valueListItem1, valueListItem2, valueListItem3 });
    optLineStyle.ItemSpacingHorizontal = 10;
    resources.ApplyResources(optLineStyle, "optLineStyle");
    optLineStyle.Name = "optLineStyle";
    optLineStyle.TextIndentation = 2;
    // 
    // LinePropertiesDialog
    // 
    resources.ApplyResources(this, "$this");
    Controls.Add(grpOptions);
    Controls.Add(grpFillStyle);
    Name = "LinePropertiesDialog";
    Controls.SetChildIndex(grpFillStyle, 0);
    Controls.SetChildIndex(grpOptions, 0);
    grpOptions.ResumeLayout(false);
    grpOptions.PerformLayout();
    ((System.ComponentModel.ISupportInitialize)cboPenStyle).EndInit();
    grpFillStyle.ResumeLayout(false);
    ((System.ComponentModel.ISupportInitialize)optLineStyle).EndInit();
    ResumeLayout(false);
  }

  /// <summary>
  /// Index -1 opens the type dialog for a new user pen. After OK, the reloaded combo selects its
  /// last entry.
  /// </summary>
  private void btnNewLineType_Click(object? sender, EventArgs e)
  {
    using UserPenTypeDialog dialog = new(-1, false);
    if (dialog.ShowDialog(this) != DialogResult.OK)
      return;

    // EndInit rebuilds the combo items, so the new or changed user pens appear in the list.
    cboPenStyle.EndInit();
    cboPenStyle.Refresh();
    cboPenStyle.SelectedItem = cboPenStyle.Items.Count - 1;
    cboPenStyle.SelectedPenStyle = cboPenStyle.Items[cboPenStyle.Items.Count - 1];
    UpdateDialogData(true);
  }

  private void btnDeleteLine_Click(object? sender, EventArgs e)
  {
    if (MessageBox.Show(this, Strings.msgDeleteUserLineType, Strings.msgDeleteLineTypeCaption,
          MessageBoxButtons.YesNo) == DialogResult.Yes)
    {
      // User pens follow the default styles in the combo. With 5 default styles and selected index
      // 7, user pen 2 is removed.
      LineProperties.RemoveUserLinePen(cboPenStyle.SelectedIndex - cboPenStyle.DefaultPenStylesCount);

      cboPenStyle.EndInit();
      cboPenStyle.Refresh();
      cboPenStyle.SelectedItem = cboPenStyle.Items.Count - 1;
      cboPenStyle.SelectedPenStyle = cboPenStyle.Items[cboPenStyle.Items.Count - 1];
    }

    // This runs even when the answer is No, which refreshes the button states and the name label.
    UpdateDialogData(true);
  }

  /// <summary>
  /// Finds the selected line's position in LineProperties.UserLines by comparing patterns. It then
  /// opens the editor at that position and reselects the edited entry in the combo.
  /// </summary>
  private void btnEditLine_Click(object? sender, EventArgs e)
  {
    if (cboPenStyle.SelectedItem is not LineData lineData)
      return;

    // To be sure to get the real index, we must iterate through the user pen type collection
    int foo = -1, userPenTypeOffset = 0;
    // The loop counts FixedLength entries up to and including the match. For example, a match at
    // index 3 with one FixedLength entry and 5 default styles gives combo index 3 - 1 + 5 = 7.
    for (int index = 0; index < LineProperties.UserLines.Count; index++)
    {
      if (LineProperties.UserLines[index].FixedLength)
        userPenTypeOffset++;
      if (LineProperties.UserLines[index].UserLinePattern.SequenceEqual(lineData.UserLinePattern))
      {
        foo = index;
        break;
      }
    }
    // If no user line has the same pattern, nothing happens.
    if (foo < 0)
      return;
    using UserPenTypeDialog dialog = new(foo, false);
    if (dialog.ShowDialog(this) != DialogResult.OK)
      return;

    cboPenStyle.EndInit();
    cboPenStyle.Refresh();
    // While the selection is reassigned, any UpdateDialogData call triggered by those assignments
    // returns NoOperation. One explicit transfer follows afterwards.
    updatingDialogData = true;
    cboPenStyle.SelectedItem = cboPenStyle.Items[foo - userPenTypeOffset + cboPenStyle.DefaultPenStylesCount];
    cboPenStyle.SelectedPenStyle = cboPenStyle.SelectedItem;
    updatingDialogData = false;
    UpdateDialogData(true);
  }

  #region Dispose

  /// <summary>
  /// Releases all resources used.
  /// </summary>
  /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
  protected override void Dispose(bool disposing)
  {
    // The components container is disposed only on explicit disposal, and only if it was created.
    if (disposing && components is not null)
      components.Dispose();
    base.Dispose(disposing);
  }

  #endregion
}
