/*
 * Modal form that hosts an IFC section-modeler control inside the designer panel and exposes it to
 * callers. The parameterless constructor first builds the designer layout, then creates the
 * control, docks it to fill the panel and centers the form on its parent. The string constructor
 * chains to it and then hands a default file name to the control. DefaultFilename and SaveModel
 * only forward to the hosted control, so they rely on the constructor having created it.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyCore;

using MelviZa.Controls;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm;

namespace Brivelin.PlugIns.PsiThermIFC
{
    public partial class ImportDialog : Form
    {
        #region Fields
        private IfcSectionModelerCrtl ifcSectionalCtrl;
        #endregion
        #region Constructors
        /// <summary>
        /// default ctor
        /// </summary>
        public ImportDialog()
        {
            InitializeComponent();
            ifcSectionalCtrl = new IfcSectionModelerCrtl();
            
            ifcSectionalCtrl.Dock = DockStyle.Fill;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            // This must follow InitializeComponent, since panel1 only exists once the designer
            // code has run. Because the panel is anchored on all four sides and the control fills
            // it, the control resizes with the form.
            panel1.Controls.Add(ifcSectionalCtrl);
        }
        /// <summary>
        /// Std.Konstruktor
        /// </summary>
        /// <param name="defaultFileName"></param>
        public ImportDialog(string defaultFileName)
            : this()
        {
            if (ifcSectionalCtrl != null)
            {
                ifcSectionalCtrl.DefaultFilename = defaultFileName;
            }

        }
        #endregion
        #region Public propertys
        /// <summary>
        /// Gibt das Steuerelemnt zurück
        /// </summary>
        public IfcSectionModelerCrtl IfcSectionalCtrl 
        { 
            get { return ifcSectionalCtrl; }
            private set { ifcSectionalCtrl = value; }
        }
        /// <summary>
        /// Die Erweiterung der IFC-Daten
        /// </summary>
        public static string FileExtension
        {
            get { return ".ifc"; }
        }

        public string DefaultFilename
        {
            get { return ifcSectionalCtrl.DefaultFilename; }
            set { ifcSectionalCtrl.DefaultFilename = value; }
        }
        #endregion
		#region Public functions
        /// <summary>
        /// Wenn nicht mehr erforderlich, dann löst diese Methode die Ressourcen auf.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Speichert das erzeugte Model in einer exterenen Datei (ifc-Format)
        /// </summary>
        public bool SaveModel(string filename)
        {
            try
            {
                // Any exception thrown by the control's save is swallowed and reported as false,
                // so callers only ever see success or failure and never the cause.
                return ifcSectionalCtrl.SaveModel(filename);
            }
            catch (Exception)
            {
                return false;
            }
        }
		#endregion
		#region Callback - handlers
		private void ImportDialog_Load(object sender, EventArgs e)
        {
        }
        #endregion
    }
}
