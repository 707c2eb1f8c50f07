using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.PartsList
{
    /// <summary>
    /// The toolbox panel of the raster elements' parts list. The plug-in adds it to the toolbox and
    /// hides it at startup.
    /// </summary>
    public class PartsListHandlingControl : UserControl
    {
        public PartsListHandlingControl()
        {
            this.Name = "PartsListHandlingControl";
            this.Width = 300;
        }
    }

    /// <summary>
    /// The parts list properties of a raster element type, registered as a base properties object.
    /// </summary>
    [Serializable]
    public class FacadePartsListProperties : BaseProperties
    {
        public FacadePartsListProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        public FacadePartsListProperties(FacadePartsListProperties source)
            : base(source)
        {
        }

        public override object Clone()
        {
            return new FacadePartsListProperties(this);
        }
    }

    /// <summary>
    /// The choices of the raster elements report, shown before the report is written.
    /// </summary>
    public class RasterElementReportUserInterface : Form
    {
        public RasterElementReportUserInterface()
        {
            this.Text = Brivelin.PlugIns.SurfaceEditor.Resources.Strings.strRasterElements;
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            this.Controls.Add(ok);
            this.AcceptButton = ok;
        }
    }

    /// <summary>
    /// The report of the raster elements, written with the choices of its dialog.
    /// </summary>
    public class RasterElementReport
    {
        private readonly RasterElementReportUserInterface data;

        public RasterElementReport(RasterElementReportUserInterface data)
        {
            this.data = data;
        }

        public void Write(ExportMode mode)
        {
        }
    }
}
