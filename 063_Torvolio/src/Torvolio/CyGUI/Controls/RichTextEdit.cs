/*
 * A user control that wraps a rich text box with two toolbars: one for file, clipboard, undo and
 * newline actions plus a variable picker, and one for text formatting data and an angle editor.
 * Toolbar clicks go through toolbarsManager_ToolClick, which acts on the text box by tool key.
 * Edits in the box and changes in the formatting selector are both re-raised as TextValueChanged.
 * The formatting selector's font goes to the whole text or only the selection, depending on
 * PropsForWholeText.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win.UltraWinToolbars;


namespace Torvolio.CyGUI.Controls {

	[DefaultEvent("TextChanged")]
	public class RichTextEdit : UserControl {
		#region Constructors

		public RichTextEdit() {
			InitializeComponent();
			// The keyword colour is used each time updateText re-runs syntax highlighting.
			this.textBox.Settings.KeywordColor = Color.Green;
		}

		#endregion //\ Constructors


		#region Events

		[Description("Occurs if the text has changed.")]
		public event EventHandler TextValueChanged;

		#endregion


		#region Methods (extern)

		/// <summary>
		/// Applies colour and font before the text, then hands the same data to the selector so the
		/// selector shows what the box uses.
		/// </summary>
		public void SetText(string text, TextData textData) {
			this.textBox.ForeColor = textData.Color;
			this.textBox.Font = textData.CreateFont();
			this.textBox.Text = text;
			this.textDataSelector.TextData = textData;
		}

		#endregion //\ Methods (extern)


		#region Methods (private)

		private void toolbarsManager_ToolClick(object sender, ToolClickEventArgs e) {
			switch (e.Tool.Key) {
				case "tbbNew":
					this.textBox.Clear();
					break;
				case "tbbOpen":
					// If the chosen loader is not an ITextLoader, only a warning is logged and the
					// box keeps its text.
					CyOpenFileDialog ofd = new CyOpenFileDialog(CyFileType.TextFile);
					if (ofd.ShowDialog(this) == DialogResult.OK) {
						ITextLoader loader = ofd.ChosenLoader as ITextLoader;
						if (loader != null) {
							loader.Load(this.textBox, ofd.ChosenFile);
						}
						else {
							Logging.Log(this, "No text loader available!", LoggingType.Warning);
						}
					}
					break;
				case "tbbSave":
					CySaveFileDialog sfd = new CySaveFileDialog(CyFileType.TextFile);
					if (sfd.ShowDialog(this) == DialogResult.OK) {
						ITextWriter writer = sfd.ChosenWriter as ITextWriter;
						if (writer != null) {
							writer.Write(this.textBox, sfd.ChosenFile);
						}
						else {
							Logging.Log(this, "No text writer available!", LoggingType.Warning);
						}
					}
					break;
				case "tbbUndo":
					// Undo and redo check availability first; cut, copy and paste are called
					// without a check.
					if (this.textBox.CanUndo) {
						this.textBox.Undo();
					}
					break;
				case "tbbRedo":
					if (this.textBox.CanRedo) {
						this.textBox.Redo();
					}
					break;
				case "tbbCut":
					this.textBox.Cut();
					break;
				case "tbbCopy":
					this.textBox.Copy();
					break;
				case "tbbPaste":
					this.textBox.Paste();
					break;
				case "tbbNewLine":
					insertNewline();
					break;
			}
		}

		/// <summary>
		/// Forwards the text box as sender, not this control.
		/// </summary>
		private void textBox_TextChanged(object sender, EventArgs e) {
			if (this.TextValueChanged != null) {
				this.TextValueChanged(sender, e);
			}
		}

		/// <summary>
		/// Formatting is re-applied before listeners are told, so they see the new font already in
		/// the box.
		/// </summary>
		private void textData_TextDataChanged(object sender, TextDataChangedEventArgs e) {
			updateText();
			if (this.TextValueChanged != null) {
				this.TextValueChanged(sender, e);
			}
		}

		/// <summary>
		/// Replaces the selection with the variable's key, collapses the selection to its end and
		/// gives focus back to the box so typing can continue.
		/// </summary>
		private void textVariableSelector_TextVariableInsert(object sender, TextVariableInsertEventArgs e) {
			this.textBox.SelectedText = e.TextVariable.Key;
			this.textBox.SelectionStart = this.textBox.SelectionStart + this.textBox.SelectionLength;
			this.textBox.SelectionLength = 0;
			this.textBox.Focus();
		}

		/// <summary>
		/// At the very end AppendText is enough; otherwise the whole Text is rebuilt. For example,
		/// "abcd" with the caret at 2 becomes "ab\ncd" and the caret is put back at 3, after the
		/// new line.
		/// </summary>
		private void insertNewline() {
			if (this.textBox.SelectionStart == this.textBox.Text.Length) {
				//just append a new line
				this.textBox.AppendText("\n");
			}
			else {
				//insert new line at current position
				int pos = this.textBox.SelectionStart;
				string textBeforeCaret = this.textBox.Text.Substring(0, pos);
				string textAfterCaret = this.textBox.Text.Substring(pos, this.textBox.Text.Length - pos);
				this.textBox.Text = textBeforeCaret + "\n" + textAfterCaret;
				this.textBox.SelectionStart = pos + 1;
			}
		}

		/// <summary>
		/// For the whole text the selection is cleared and Font is set on the box; otherwise only
		/// SelectionFont changes. Highlighting runs last so keyword colours are applied again over
		/// the new font.
		/// </summary>
		private void updateText() {
			if (this.PropsForWholeText) {
				this.textBox.SelectionLength = 0;
				this.textBox.Font = this.textDataSelector.TextData.CreateFont();
			}
			else {
				this.textBox.SelectionFont = this.textDataSelector.TextData.CreateFont();
			}
			this.textBox.UpdateSyntaxHighlighting();
		}

		#endregion //\ Methods (private)


		#region Getter/Setter

		[Browsable(false)]
		public TextVariableRichTextBox TextBox {
			get {
				return this.textBox;
			}
		}

		[Browsable(false)]
		public double TextAngle {
			get {
				return this.edtAngle.Value;
			}
			set {
				this.edtAngle.Value = value;
			}
		}

		/// <summary>
		/// The background follows the state, so read-only looks like a disabled control.
		/// </summary>
		[Browsable(false)]
		public bool TextBoxReadOnly {
			get {
				return this.textBox.ReadOnly;
			}
			set {
				this.textBox.ReadOnly = value;
				this.textBox.BackColor = value ? SystemColors.Control : SystemColors.Window;
			}
		}

		/// <summary>
		/// Changes reach the angle editor and the selector only when the value really differs; both
		/// start enabled.
		/// </summary>
		[Browsable(false)]
		public bool TextPositionControlsEnabled {
			get {
				return this.textPositionControlsEnabled;
			}
			set {
				if (this.textPositionControlsEnabled != value) {
					this.textPositionControlsEnabled = value;
					this.edtAngle.Enabled = this.textPositionControlsEnabled;
					this.textDataSelector.TextPositionControlsEnabled = this.textPositionControlsEnabled;
				}
			}
		}

		[Category("TextEditor")]
		[DefaultValue(true)]
		[Description("Indicating whether the text properties apply to the whole text.")]
		public bool PropsForWholeText {
			get {
				return this.propsForWholeText;
			}
			// Setting this does not re-apply formatting; it takes effect on the next change from
			// the selector.
			set {
				this.propsForWholeText = value;
			}
		}

		#endregion


		#region Handles

		protected override void Dispose(bool disposing) {
			if (disposing && (this.components != null)) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion


		#region Designer

		private TextVariableRichTextBox textBox;
		private UltraToolbarsManager toolbarsManager;
		private UltraToolbarsDockArea _RichTextEdit_Toolbars_Dock_Area_Left;
		private UltraToolbarsDockArea _RichTextEdit_Toolbars_Dock_Area_Right;
		private UltraToolbarsDockArea _RichTextEdit_Toolbars_Dock_Area_Top;
		private UltraToolbarsDockArea _RichTextEdit_Toolbars_Dock_Area_Bottom;
		private ImageList imageList;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Set up for angles with a maximum of 2π.
		/// </summary>
		private NumericEditor edtAngle;
		private TextVariableSelector textVariableSelector;
		private TextDataSelector textDataSelector;
		private bool textPositionControlsEnabled = true;
		private bool propsForWholeText = true;

		/// <summary>
		/// Toolbar container tools find their hosted controls by the Name strings set here, so
		/// renaming a control means changing its ControlName too.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RichTextEdit));
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("RichTextEditToolbar");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbNew");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbOpen");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbSave");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbCut");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbCopy");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbPaste");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbNewLine");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbUndo");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbRedo");
			Infragistics.Win.UltraWinToolbars.LabelTool labelTool1 = new Infragistics.Win.UltraWinToolbars.LabelTool("lblAutotext");
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool2 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("TextVariables");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar2 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Format");
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool3 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("tbbTextData");
			Infragistics.Win.UltraWinToolbars.LabelTool labelTool2 = new Infragistics.Win.UltraWinToolbars.LabelTool("lblAngle");
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool1 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("tbbAngle");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool66 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbNew");
			Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool67 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbOpen");
			Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool68 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbSave");
			Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool69 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbUndo");
			Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool70 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbRedo");
			Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool71 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbCut");
			Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool72 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbCopy");
			Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool73 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbPaste");
			Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool74 = new Infragistics.Win.UltraWinToolbars.ButtonTool("tbbNewLine");
			Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool4 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("tbbAngle");
			Infragistics.Win.UltraWinToolbars.LabelTool labelTool3 = new Infragistics.Win.UltraWinToolbars.LabelTool("lblAngle");
			Infragistics.Win.Appearance appearance44 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool5 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("tbbTextData");
			Infragistics.Win.UltraWinToolbars.LabelTool labelTool4 = new Infragistics.Win.UltraWinToolbars.LabelTool("lblAutotext");
			Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ControlContainerTool controlContainerTool6 = new Infragistics.Win.UltraWinToolbars.ControlContainerTool("TextVariables");
			this.textVariableSelector = new Torvolio.CyGUI.Controls.TextVariableSelector();
			this.textDataSelector = new Torvolio.CyGUI.Controls.TextDataSelector();
			this.edtAngle = new Torvolio.CyGUI.Controls.NumericEditor();
			this.textBox = new Torvolio.CyGUI.Controls.TextVariableRichTextBox();
			this.toolbarsManager = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this._RichTextEdit_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._RichTextEdit_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._RichTextEdit_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._RichTextEdit_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			((System.ComponentModel.ISupportInitialize)(this.edtAngle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).BeginInit();
			this.SuspendLayout();
			// 
			// textVariableSelector
			// 
			resources.ApplyResources(this.textVariableSelector, "textVariableSelector");
			this.textVariableSelector.Name = "textVariableSelector";
			this.textVariableSelector.TextVariableInsert += new Torvolio.CyGUI.Controls.TextVariableInsertEventHandler(this.textVariableSelector_TextVariableInsert);
			// 
			// textDataSelector
			// 
			resources.ApplyResources(this.textDataSelector, "textDataSelector");
			this.textDataSelector.Name = "textDataSelector";
			this.textDataSelector.TextPositionControlsEnabled = true;
			this.textDataSelector.TextDataChanged += new Torvolio.CyGUI.Controls.TextDataChangedEventHandler(this.textData_TextDataChanged);

			// 
			// edtAngle
			// 
			this.edtAngle.BackColor = System.Drawing.Color.Transparent;
			this.edtAngle.LabelWidth = 24;
			resources.ApplyResources(this.edtAngle, "edtAngle");
			this.edtAngle.MaxValue = 6.283185307179586D;
			this.edtAngle.Name = "edtAngle";
			this.edtAngle.ValueType = NumericValueType.Angle;
			// 
			// textBox
			// 
			this.textBox.AutoWordSelection = true;
			this.textBox.CausesValidation = false;
			resources.ApplyResources(this.textBox, "textBox");
			this.textBox.Name = "textBox";
			this.textBox.TextChanged += new System.EventHandler(this.textBox_TextChanged);
			// 
			// toolbarsManager
			// 
			this.toolbarsManager.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.True;
			this.toolbarsManager.DesignerFlags = 1;
			this.toolbarsManager.DockWithinContainer = this;
			this.toolbarsManager.ImageListSmall = this.imageList;
			this.toolbarsManager.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None;
			this.toolbarsManager.ShowFullMenusDelay = 500;
			this.toolbarsManager.ShowQuickCustomizeButton = false;
			ultraToolbar1.DockedColumn = 0;
			ultraToolbar1.DockedRow = 0;
			ultraToolbar1.IsMainMenuBar = true;
			buttonTool10.InstanceProps.IsFirstInGroup = true;
			buttonTool13.InstanceProps.IsFirstInGroup = true;
			buttonTool20.InstanceProps.IsFirstInGroup = true;
			labelTool1.InstanceProps.IsFirstInGroup = true;
			controlContainerTool2.ControlName = "textVariableSelector";
			ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool8,
            buttonTool9,
            buttonTool19,
            buttonTool10,
            buttonTool11,
            buttonTool12,
            buttonTool13,
            buttonTool20,
            buttonTool14,
            labelTool1,
            controlContainerTool2});
			resources.ApplyResources(ultraToolbar1, "ultraToolbar1");
			ultraToolbar2.DockedColumn = 0;
			ultraToolbar2.DockedRow = 1;
			controlContainerTool3.ControlName = "textDataSelector";
			controlContainerTool3.InstanceProps.IsFirstInGroup = true;
			labelTool2.InstanceProps.IsFirstInGroup = true;
			controlContainerTool1.ControlName = "edtAngle";
			controlContainerTool1.InstanceProps.Width = 98;
			ultraToolbar2.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            controlContainerTool3,
            labelTool2,
            controlContainerTool1});
			resources.ApplyResources(ultraToolbar2, "ultraToolbar2");
			this.toolbarsManager.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1,
            ultraToolbar2});
			this.toolbarsManager.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			appearance21.Image = 0;
			buttonTool66.SharedPropsInternal.AppearancesSmall.Appearance = appearance21;
			resources.ApplyResources(buttonTool66.SharedPropsInternal, "buttonTool10.SharedPropsInternal");
			buttonTool66.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			buttonTool66.ForceApplyResources = "SharedPropsInternal";
			appearance34.Image = 1;
			buttonTool67.SharedPropsInternal.AppearancesSmall.Appearance = appearance34;
			resources.ApplyResources(buttonTool67.SharedPropsInternal, "buttonTool11.SharedPropsInternal");
			buttonTool67.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			buttonTool67.ForceApplyResources = "SharedPropsInternal";
			appearance36.Image = 2;
			buttonTool68.SharedPropsInternal.AppearancesSmall.Appearance = appearance36;
			resources.ApplyResources(buttonTool68.SharedPropsInternal, "buttonTool12.SharedPropsInternal");
			buttonTool68.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			buttonTool68.ForceApplyResources = "SharedPropsInternal";
			appearance37.Image = 6;
			buttonTool69.SharedPropsInternal.AppearancesSmall.Appearance = appearance37;
			resources.ApplyResources(buttonTool69.SharedPropsInternal, "buttonTool13.SharedPropsInternal");
			buttonTool69.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
			buttonTool69.ForceApplyResources = "SharedPropsInternal";
			appearance38.Image = 7;
			buttonTool70.SharedPropsInternal.AppearancesSmall.Appearance = appearance38;
			resources.ApplyResources(buttonTool70.SharedPropsInternal, "buttonTool14.SharedPropsInternal");
			buttonTool70.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlY;
			buttonTool70.ForceApplyResources = "SharedPropsInternal";
			appearance39.Image = 8;
			buttonTool71.SharedPropsInternal.AppearancesSmall.Appearance = appearance39;
			resources.ApplyResources(buttonTool71.SharedPropsInternal, "buttonTool15.SharedPropsInternal");
			buttonTool71.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
			buttonTool71.ForceApplyResources = "SharedPropsInternal";
			appearance40.Image = 9;
			buttonTool72.SharedPropsInternal.AppearancesSmall.Appearance = appearance40;
			resources.ApplyResources(buttonTool72.SharedPropsInternal, "buttonTool16.SharedPropsInternal");
			buttonTool72.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
			buttonTool72.ForceApplyResources = "SharedPropsInternal";
			appearance41.Image = 10;
			buttonTool73.SharedPropsInternal.AppearancesSmall.Appearance = appearance41;
			resources.ApplyResources(buttonTool73.SharedPropsInternal, "buttonTool17.SharedPropsInternal");
			buttonTool73.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlV;
			buttonTool73.ForceApplyResources = "SharedPropsInternal";
			appearance42.Image = 11;
			buttonTool74.SharedPropsInternal.AppearancesSmall.Appearance = appearance42;
			resources.ApplyResources(buttonTool74.SharedPropsInternal, "buttonTool18.SharedPropsInternal");
			buttonTool74.ForceApplyResources = "SharedPropsInternal";
			controlContainerTool4.ControlName = "edtAngle";
			resources.ApplyResources(controlContainerTool4.SharedPropsInternal, "controlContainerTool4.SharedPropsInternal");
			controlContainerTool4.SharedPropsInternal.Width = 98;
			controlContainerTool4.ForceApplyResources = "SharedPropsInternal";
			appearance44.Image = 12;
			labelTool3.SharedPropsInternal.AppearancesSmall.Appearance = appearance44;
			resources.ApplyResources(labelTool3.SharedPropsInternal, "labelTool3.SharedPropsInternal");
			labelTool3.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
			labelTool3.ForceApplyResources = "SharedPropsInternal";
			controlContainerTool5.ControlName = "textDataSelector";
			resources.ApplyResources(controlContainerTool5.SharedPropsInternal, "controlContainerTool5.SharedPropsInternal");
			controlContainerTool5.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources(appearance11, "appearance11");
			labelTool4.SharedPropsInternal.AppearancesSmall.AppearanceOnToolbar = appearance11;
			resources.ApplyResources(labelTool4.SharedPropsInternal, "labelTool4.SharedPropsInternal");
			labelTool4.ForceApplyResources = "SharedPropsInternal";
			controlContainerTool6.ControlName = "textVariableSelector";
			resources.ApplyResources(controlContainerTool6.SharedPropsInternal, "controlContainerTool6.SharedPropsInternal");
			controlContainerTool6.ForceApplyResources = "SharedPropsInternal";
			this.toolbarsManager.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool66,
            buttonTool67,
            buttonTool68,
            buttonTool69,
            buttonTool70,
            buttonTool71,
            buttonTool72,
            buttonTool73,
            buttonTool74,
            controlContainerTool4,
            labelTool3,
            controlContainerTool5,
            labelTool4,
            controlContainerTool6});
			this.toolbarsManager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.toolbarsManager_ToolClick);
			// 
			// imageList
			// 
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Magenta;
			this.imageList.Images.SetKeyName(0, "");
			this.imageList.Images.SetKeyName(1, "");
			this.imageList.Images.SetKeyName(2, "");
			this.imageList.Images.SetKeyName(3, "");
			this.imageList.Images.SetKeyName(4, "");
			this.imageList.Images.SetKeyName(5, "");
			this.imageList.Images.SetKeyName(6, "");
			this.imageList.Images.SetKeyName(7, "");
			this.imageList.Images.SetKeyName(8, "");
			this.imageList.Images.SetKeyName(9, "");
			this.imageList.Images.SetKeyName(10, "");
			this.imageList.Images.SetKeyName(11, "");
			this.imageList.Images.SetKeyName(12, "");
			// 
			// _RichTextEdit_Toolbars_Dock_Area_Left
			// 
			this._RichTextEdit_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._RichTextEdit_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
			this._RichTextEdit_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			this._RichTextEdit_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._RichTextEdit_Toolbars_Dock_Area_Left, "_RichTextEdit_Toolbars_Dock_Area_Left");
			this._RichTextEdit_Toolbars_Dock_Area_Left.Name = "_RichTextEdit_Toolbars_Dock_Area_Left";
			this._RichTextEdit_Toolbars_Dock_Area_Left.ToolbarsManager = this.toolbarsManager;
			// 
			// _RichTextEdit_Toolbars_Dock_Area_Right
			// 
			this._RichTextEdit_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._RichTextEdit_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
			this._RichTextEdit_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			this._RichTextEdit_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._RichTextEdit_Toolbars_Dock_Area_Right, "_RichTextEdit_Toolbars_Dock_Area_Right");
			this._RichTextEdit_Toolbars_Dock_Area_Right.Name = "_RichTextEdit_Toolbars_Dock_Area_Right";
			this._RichTextEdit_Toolbars_Dock_Area_Right.ToolbarsManager = this.toolbarsManager;
			// 
			// _RichTextEdit_Toolbars_Dock_Area_Top
			// 
			this._RichTextEdit_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._RichTextEdit_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
			this._RichTextEdit_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			this._RichTextEdit_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._RichTextEdit_Toolbars_Dock_Area_Top, "_RichTextEdit_Toolbars_Dock_Area_Top");
			this._RichTextEdit_Toolbars_Dock_Area_Top.Name = "_RichTextEdit_Toolbars_Dock_Area_Top";
			this._RichTextEdit_Toolbars_Dock_Area_Top.ToolbarsManager = this.toolbarsManager;
			// 
			// _RichTextEdit_Toolbars_Dock_Area_Bottom
			// 
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._RichTextEdit_Toolbars_Dock_Area_Bottom, "_RichTextEdit_Toolbars_Dock_Area_Bottom");
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.Name = "_RichTextEdit_Toolbars_Dock_Area_Bottom";
			this._RichTextEdit_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.toolbarsManager;
			// 
			// RichTextEdit
			// 
			this.Controls.Add(this.textVariableSelector);
			this.Controls.Add(this.textDataSelector);
			this.Controls.Add(this.edtAngle);
			this.Controls.Add(this.textBox);
			this.Controls.Add(this._RichTextEdit_Toolbars_Dock_Area_Left);
			this.Controls.Add(this._RichTextEdit_Toolbars_Dock_Area_Right);
			this.Controls.Add(this._RichTextEdit_Toolbars_Dock_Area_Bottom);
			this.Controls.Add(this._RichTextEdit_Toolbars_Dock_Area_Top);
			this.Name = "RichTextEdit";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.edtAngle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
