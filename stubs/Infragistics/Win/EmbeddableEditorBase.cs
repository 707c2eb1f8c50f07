// Stand-in for Infragistics.Win.EmbeddableEditorBase: the editor inside an editor control (as reached from one of
// its editor buttons); its Value and Tag are those of the control it edits.
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

namespace Infragistics.Win
{
    public class EmbeddableEditorBase
    {
        private readonly Control owner;

        internal EmbeddableEditorBase(Control owner) { this.owner = owner; }

        /// <summary>The value shown by the control: the text editor's Value, else the control's Text.</summary>
        public object Value
        {
            get { return owner is UltraTextEditor editor ? editor.Value : owner.Text; }
            set
            {
                if (owner is UltraTextEditor editor) editor.Value = value;
                else owner.Text = value == null ? "" : value.ToString();
            }
        }

        public object Tag { get { return owner.Tag; } set { owner.Tag = value; } }
    }
}
