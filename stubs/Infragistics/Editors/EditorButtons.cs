// Stand-in for the Infragistics editor buttons: a drop-down button at the right of a text editor that shows a control below it.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinEditors
{
    /// <summary>
    /// Imitates editor buttons. A collection owned by a text editor sets each added button's
    /// EditorControl and clears it when the button is removed. A drop-down button moves its Control
    /// into a ToolStripDropDown shown just below that editor. While the popup is open, the button
    /// stays in a static list so FromControl can find it, and it raises AfterCloseUp when the popup
    /// closes.
    /// </summary>
    public class EditorButtonEventArgs : EventArgs
    {
        public EditorButtonEventArgs(EditorButtonBase button, object context) { Button = button; Context = context; }
        public EditorButtonBase Button { get; }
        public object Context { get; }
    }

    public delegate void EditorButtonEventHandler(object sender, EditorButtonEventArgs e);

    public class BeforeEditorButtonDropDownEventArgs : CancelEventArgs
    {
        public BeforeEditorButtonDropDownEventArgs(DropDownEditorButton button, object context) { Button = button; Context = context; }
        public DropDownEditorButton Button { get; }
        public object Context { get; }
    }

    public delegate void BeforeEditorButtonDropDownEventHandler(object sender, BeforeEditorButtonDropDownEventArgs e);

    public abstract class EditorButtonBase : KeyedSubObjectBase
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;

        /// <summary>The editor of the control the button sits on.</summary>
        public EmbeddableEditorBase Editor { get { return EditorControl == null ? null : new EmbeddableEditorBase(EditorControl); } }

        internal Control EditorControl { get; set; }
    }

    /// <summary>Shows <see cref="Control"/> in a popup below the editor it sits on.</summary>
    public class DropDownEditorButton : EditorButtonBase
    {
        private static readonly List<DropDownEditorButton> open = new List<DropDownEditorButton>();
        private ToolStripDropDown dropDown;

        public DropDownEditorButton() { }
        public DropDownEditorButton(string key) { Key = key; }

        public event EditorButtonEventHandler AfterCloseUp;

        public Control Control { get; set; }

        /// <summary>The open drop-down button whose popup shows <paramref name="control"/>, or null.</summary>
        public static DropDownEditorButton FromControl(Control control)
        {
            foreach (DropDownEditorButton button in open)
                if (ReferenceEquals(button.Control, control)) return button;
            return null;
        }

        public void DropDown()
        {
            if (Control == null || EditorControl == null) return;
            if (Control.Parent != null) Control.Parent.Controls.Remove(Control);
            dropDown = new ToolStripDropDown { Padding = Padding.Empty };
            dropDown.Items.Add(new ToolStripControlHost(Control) { AutoSize = false, Size = Control.Size, Margin = Padding.Empty });
            dropDown.Closed += (s, e) =>
            {
                open.Remove(this);
                AfterCloseUp?.Invoke(this, new EditorButtonEventArgs(this, EditorControl));
            };
            open.Add(this);
            dropDown.Show(EditorControl.PointToScreen(new Point(0, EditorControl.Height)));
        }

        public void CloseUp()
        {
            if (dropDown != null && dropDown.Visible) dropDown.Close();
        }
    }

    public class EditorButtonsCollection : KeyedList<EditorButtonBase>
    {
        private readonly Control editor;

        internal EditorButtonsCollection(Control editor) { this.editor = editor; }

        internal event EventHandler Changed;

        protected override void OnAdded(EditorButtonBase item) { item.EditorControl = editor; }
        protected override void OnRemoved(EditorButtonBase item) { item.EditorControl = null; }
        protected override void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
    }
}
