using Torvolio.CyCore;
using devDept.Eyeshot.Translators;
using System.ComponentModel;
using System.Drawing;
using System.Runtime;
using System.Windows.Forms;
using A;

namespace MelviZa.Dxf.Forms
{
    /// <summary>
    /// Dialog box to display dxf import
    /// </summary>
    public class DxfImportDlg : Form
    {
        /// <summary> Reader of the DXF file </summary>
        private ReadFileAsync reader;

        /// <summary> Drawing of the DXF file </summary>
        private DxfDrawing drawing;

        /// <summary> Second drawing of the DXF file </summary>
        private DxfDrawing secondDrawing;

        /// <summary> View the import is shown in </summary>
        private IView view;

        /// <summary> Scale of the import </summary>
        private double scale = 1.0;

        /// <summary> File name of DXF file</summary>
        private string fileName = string.Empty;

        /// <summary> Designer components </summary>
        private IContainer components;

        /// <summary>
        /// Constructor
        /// </summary>
        public DxfImportDlg()
        {
            // Designer setup must run first so the parameterised constructor works on a built
            // form.
            InitializeComponent();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="view"></param>
        /// <param name="filename"></param>
        public DxfImportDlg(ReadFileAsync reader, IView view, string filename)
            : this()
        {
            // Only stored here; the dialog itself does not read or import the file.
            this.reader = reader;
            this.view = view;
            fileName = filename;
        }

        /// <summary>
        /// Dispose of the dialog box
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit dispose, not from the finaliser
            // path.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            base.AutoScaleDimensions = new SizeF(9f, 20f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(941, 672);
            base.Name = FX.L(8961);
            Text = FX.L(8961);
            ResumeLayout(false);
        }

        #endregion
    }
}
