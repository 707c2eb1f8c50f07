using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Translators;

using MelviZa.Ifc;

namespace MelviZa.Controls
{
    /// <summary>
    /// The section modeler control that the thermal bridge IFC import hosts in its dialog: it reads the
    /// IFC file the user works on (chosen here or handed in as the default file name) into its model view
    /// (IfcModel) and hands the section cut by a section element of the model (IfcSectionalModeler) to its
    /// host through OnExportSectional ("create"; "back" once the host has taken it).
    /// Written from its callers.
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
        private Label lblStatus;
        private IfcModel model;
        private IfcSectionalModeler modeler;

        public IfcSectionModelerCrtl()
        {
            tbFilename = new TextBox { Name = "tbFilename", ReadOnly = true, Dock = DockStyle.Fill };
            btnOpen = new Button { Name = "btnOpen", Text = "...", Width = 30, Dock = DockStyle.Right };
            btnExport = new Button { Name = "btnExport", Text = "Export", Width = 80, Dock = DockStyle.Right, Enabled = false };
            var top = new Panel { Name = "pnlFile", Height = 26, Dock = DockStyle.Top };
            top.Controls.Add(tbFilename);
            top.Controls.Add(btnOpen);
            top.Controls.Add(btnExport);
            lblStatus = new Label { Name = "lblStatus", Dock = DockStyle.Bottom, Height = 20 };
            model = new IfcModel { Name = "model", Dock = DockStyle.Fill, BorderStyle = BorderStyle.Fixed3D };
            modeler = new IfcSectionalModeler(model);
            Controls.Add(model);
            Controls.Add(lblStatus);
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
                LoadModel();
            }
        }

        /// <summary>The model view.</summary>
        public IfcModel Model
        {
            get { return model; }
        }

        /// <summary>What the last reading of the file gave: empty, or why it could not be read.</summary>
        public string Status
        {
            get { return lblStatus.Text; }
        }

        /// <summary>
        /// Reads the file into the model and prepares the modeler's solids and thermal materials; a file that
        /// cannot be read leaves the model empty and says why in the status line.
        /// </summary>
        private void LoadModel()
        {
            model.Clear();
            CurrentSection = null;
            lblStatus.Text = string.Empty;
            if (!File.Exists(defaultFilename))
                return;
            try
            {
                ReadIFC reader = new ReadIFC(defaultFilename);
                reader.DoWork();
                reader.AddTo(model);
                model.CalcUnitFactor();
                modeler.CreateMaterials();
                modeler.createSectionalHelperList();
                model.Invalidate();
            }
            catch (Exception exc)
            {
                model.Clear();
                lblStatus.Text = exc.Message;
            }
        }

        /// <summary>
        /// Cuts the model with a section element of it and makes that the section to export (false: the model
        /// has no section element, or the cut gave nothing).
        /// </summary>
        public bool SelectSection(Entity sectionElement)
        {
            IfcModel.SectionEntityHelper helper = model.FindSectionData(sectionElement);
            IfcSectional.Results results = helper == null ? null : modeler.createSectionalLines(helper);
            CurrentSection = results == null ? null : new IfcSectional { TheResults = results };
            return CurrentSection != null;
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
        /// Saves the model with its sections and thermal material table under the given name. False when no
        /// model was read (nothing to save) or when it cannot be written: the Eyeshot stand-in has no file writer.
        /// </summary>
        public bool SaveModel(string filename)
        {
            if (model.Entities.Count == 0)
                return false;
            modeler.SaveThermalMaterialTable();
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
