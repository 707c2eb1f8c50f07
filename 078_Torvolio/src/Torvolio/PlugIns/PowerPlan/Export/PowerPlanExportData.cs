using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.PowerPlan.Properties;

namespace Torvolio.PlugIns.PowerPlan.Export
{
    /// <summary>
    /// The settings of the power plan export (its report dialog): the report template starts with
    /// the power plan's own template.
    /// </summary>
    [Serializable]
    public class PowerPlanExportData : ReportData
    {
        public PowerPlanExportData()
        {
            InitializeTemplateFile(Resources.strExportTemplateName);
        }

        public PowerPlanExportData(PowerPlanExportData source)
            : base(source)
        {
        }

        protected PowerPlanExportData(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public override object Clone()
        {
            return new PowerPlanExportData(this);
        }
    }
}
