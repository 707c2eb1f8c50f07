using System;
using System.IO;
using System.Windows.Forms;

using MelviZa.Ifc;

namespace MelviZa.Controls
{
    /// <summary>
    /// The section modeler control that the thermal bridge IFC import hosts in its dialog: it holds the
    /// IFC file the user works on (chosen here or handed in as the default file name) and hands a cut
    /// section to its host through OnExportSectional ("create"; "back" once the host has taken it).
    /// Written from its callers: the 3D model view and the section tools run on the Eyeshot engine
    /// (IfcModel, IfcSectionalModeler), whose files are not built, so the view area stays empty and
    /// no section can be cut; exporting is offered only for a section that was handed over.
    /// </summary>
    public class IfcSectionModelerCrtl : UserControl
    {
        /// <summary>What the host is asked to do with a section.</summary>
        public enum eExportActions
        {
            create,
            back
        }

        public class EventArgsExportSection : EventArgs
        {
            public EventArgsExportSection(eExportActions action, IfcSectional sectionalResults)
            {
                Action = action;
                SectionalResults = sectionalResults;
            }

            public eExportActions Action { get; private set; }

            public IfcSectional SectionalResults { get; private set; }
        }

        public class EventArgsFilenameChanged : EventArgs
        {
            public EventArgsFilenameChanged(string filename)
            {
                Filename = filename;
            }

            public string Filename { get; private set; }
        }

        public event EventHandler<EventArgsExportSection> OnExportSectional;

        public event EventHandler<EventArgsFilenameChanged> OnFilenameChanged;

        private string defaultFilename = string.Empty;
        private IfcSectional currentSection;

        private TextBox tbFilename;
        private Button btnOpen;
        private Button btnExport;
        private Panel viewport;

        public IfcSectionModelerCrtl()
        {
            tbFilename = new TextBox { Name = "tbFilename", ReadOnly = true, Dock = DockStyle.Fill };
            btnOpen = new Button { Name = "btnOpen", Text = "...", Width = 30, Dock = DockStyle.Right };
            btnExport = new Button { Name = "btnExport", Text = "Export", Width = 80, Dock = DockStyle.Right, Enabled = false };
            var top = new Panel { Name = "pnlFile", Height = 26, Dock = DockStyle.Top };
            top.Controls.Add(tbFilename);
            top.Controls.Add(btnOpen);
            top.Controls.Add(btnExport);
            viewport = new Panel { Name = "viewport", Dock = DockStyle.Fill, BorderStyle = BorderStyle.Fixed3D };
            Controls.Add(viewport);
            Controls.Add(top);
            btnOpen.Click += btnOpen_Click;
            btnExport.Click += btnExport_Click;
        }

        /// <summary>
        /// The IFC file the control works on; setting it (the host's remembered file) shows it without
        /// reporting a change back.
        /// </summary>
        public string DefaultFilename
        {
            get { return defaultFilename; }
            set
            {
                defaultFilename = value ?? string.Empty;
                tbFilename.Text = defaultFilename;
            }
        }

        /// <summary>The section that export hands to the host (null: nothing to export).</summary>
        public IfcSectional CurrentSection
        {
            get { return currentSection; }
            set
            {
                currentSection = value;
                btnExport.Enabled = value != null;
            }
        }

        /// <summary>
        /// Saves the model under the given name; there is no model without the engine, so nothing is
        /// written and false is returned.
        /// </summary>
        public bool SaveModel(string filename)
        {
            return false;
        }

        /// <summary>Asks the host to create a detail of the current section, then tells it the export is back.</summary>
        public void ExportSection()
        {
            if (currentSection == null)
                return;
            OnExportSectional?.Invoke(this, new EventArgsExportSection(eExportActions.create, currentSection));
            OnExportSectional?.Invoke(this, new EventArgsExportSection(eExportActions.back, currentSection));
        }

        private void btnOpen_Click(object sender, EventArgs e)
        {
            using (var dlg = new OpenFileDialog())
            {
                dlg.Filter = "IFC (*.ifc)|*.ifc";
                if (File.Exists(defaultFilename))
                    dlg.FileName = defaultFilename;
                if (dlg.ShowDialog(this) != DialogResult.OK)
                    return;
                DefaultFilename = dlg.FileName;
                OnFilenameChanged?.Invoke(this, new EventArgsFilenameChanged(dlg.FileName));
            }
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            ExportSection();
        }
    }
}
