using System.Windows.Forms;
using devDept.Eyeshot.Entities;
using MelviZa.Forms;
using MelviZa.Ifc;

namespace MelviZa.Core
{
    /// <summary>
    /// The viewer window of an IFC model: it shows the model, runs one tool at a time (the ongoing action), hands
    /// the model's clicks and keys to it and answers a tool's request for an entity's properties with the section
    /// dialog of that section element. Written from its callers, the tools of FormulationExtraction2.
    /// </summary>
    class MainForm : Form
    {
        /// <summary>A tool's request to the window: the entity it is about, the tool, and the window's answer.</summary>
        public class ToolRequest
        {
            public object EntityObject { get; set; }

            public DialogResult Result { get; set; }

            public ToolAction Tool { get; set; }
        }

        private readonly IfcModel model;
        private readonly IfcSectionalModeler modeler;
        private ToolAction ongoingAction;

        public MainForm()
        {
            model = new IfcModel { Name = "model", Dock = DockStyle.Fill };
            modeler = new IfcSectionalModeler(model);
            Controls.Add(model);
            model.MouseClick += OnModelMouseClick;
            model.MouseDoubleClick += OnModelMouseDoubleClick;
            model.KeyDown += OnModelKeyDown;
            model.KeyUp += OnModelKeyUp;
        }

        /// <summary>The model the window shows.</summary>
        public IfcModel Model
        {
            get { return model; }
        }

        /// <summary>The tool that runs (null: none).</summary>
        public ToolAction OngoingAction
        {
            get { return ongoingAction; }
        }

        /// <summary>
        /// Ends the tool that runs and starts the given one (null: none). The new tool is the ongoing action
        /// before its Init runs, so a tool that finds nothing to do can end itself there.
        /// </summary>
        public void SetOngoingAction(ToolAction action)
        {
            ToolAction previous = ongoingAction;
            ongoingAction = action;
            if (previous != null)
            {
                previous.Dispose();
            }
            if (action != null)
            {
                action.Init();
            }
        }

        /// <summary>
        /// Shows the section dialog of the requested entity when it is a section element of the model and
        /// answers with the dialog's result; any other entity has no properties to show (the answer stays).
        /// </summary>
        public void ProcessRequest(ToolRequest request)
        {
            Entity entity = request.EntityObject as Entity;
            IfcModel.SectionEntityHelper data = entity == null ? null : model.FindSectionData(entity);
            if (data == null)
            {
                return;
            }
            using (IfcSectionDialog dialog = new IfcSectionDialog(data, modeler))
            {
                request.Result = dialog.ShowDialog(this);
            }
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            SetOngoingAction(null);
            base.OnFormClosed(e);
        }

        private void OnModelMouseClick(object sender, MouseEventArgs e)
        {
            if (ongoingAction == null)
            {
                return;
            }
            ongoingAction.MouseClick(sender, e);
            if (e.Button == MouseButtons.Right && ongoingAction != null)
            {
                ongoingAction.InvertedClick(sender, e);
            }
        }

        private void OnModelMouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (ongoingAction != null)
            {
                ongoingAction.DoubleClick(sender, e);
            }
        }

        private void OnModelKeyDown(object sender, KeyEventArgs e)
        {
            if (ongoingAction != null)
            {
                ongoingAction.MouseKeyDown(sender, e);
            }
        }

        private void OnModelKeyUp(object sender, KeyEventArgs e)
        {
            if (ongoingAction != null)
            {
                ongoingAction.MouseKeyUp(sender, e);
            }
        }
    }
}
