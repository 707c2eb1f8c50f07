using System;
using System.Windows.Forms;

namespace MelviZa.Core
{
    /// <summary>
    /// A tool of the viewer window (MainForm): the window starts it (Init) as its ongoing action, hands it the
    /// model's clicks and keys, and ends it (Dispose) when another takes its place. Written from the tools that
    /// derive from it (SectionPickTool, EntitySelectionTool).
    /// </summary>
    abstract class ToolAction : IDisposable
    {
        /// <summary>The window the tool runs in.</summary>
        protected MainForm owner;

        protected ToolAction(MainForm owner)
        {
            this.owner = owner;
        }

        public virtual void Init()
        {
        }

        public virtual void Dispose()
        {
        }

        public virtual void MouseClick(object sender, MouseEventArgs e)
        {
        }

        public virtual void DoubleClick(object sender, MouseEventArgs e)
        {
        }

        /// <summary>A click with the right mouse button.</summary>
        public virtual void InvertedClick(object sender, MouseEventArgs e)
        {
        }

        public virtual void MouseKeyDown(object sender, KeyEventArgs e)
        {
        }

        public virtual void MouseKeyUp(object sender, KeyEventArgs e)
        {
        }
    }
}
