/*
 * Builds the report's project variables. After the base data, it reads the owner, planner and site
 * address records from the active document and adds each field to ExportVariables under a
 * localized key, then adds the unit tokens. With no active document, only the base data is added.
 * The constructor runs this once, so each writer starts with these variables.
 */
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Microsoft.Win32;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa
{
    public class AECReportWriter : ReportWriter
    {
        public AECReportWriter(ReportData data, bool oldVersion = false)
            : base (data, oldVersion)
        {
            CreateProjectData();
        }

        /// <summary>
        /// Being sealed, derived writers cannot replace what the constructor calls here.
        /// </summary>
        public override sealed void CreateProjectData()
        {
            base.CreateProjectData();

            Document doc = Application.ActiveDocument;
            if (doc == null)
            {
                return;
            }

            // A missing owner record is replaced by an empty new one that is not stored, so every
            // owner key is still added.
            ProjectAdressData projectAdd = doc.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData)) as ProjectOwnerAdressData;
            if (projectAdd == null)
            {
                projectAdd = new ProjectOwnerAdressData();
            }

            ExportVariables.Add(ResourceHelper.GetString("strTitleOwner"), projectAdd.Title);
            ExportVariables.Add(ResourceHelper.GetString("strNameOwner"), projectAdd.Name);
            ExportVariables.Add(ResourceHelper.GetString("strAddress1Owner"), projectAdd.Street1);
            ExportVariables.Add(ResourceHelper.GetString("strAddress2Owner"), projectAdd.Street2);
            ExportVariables.Add(ResourceHelper.GetString("strReportPostalCodeOwner"), projectAdd.PostalCode);
            ExportVariables.Add(ResourceHelper.GetString("strTownOwner"), projectAdd.Town);
            // Discount exists only on the owner record, hence the cast back from the base address
            // type.
            ExportVariables.Add(ResourceHelper.GetString("strDiscount"), ((ProjectOwnerAdressData)projectAdd).Discount);

            projectAdd = doc.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
            if (projectAdd == null)
            {
                projectAdd = new ProjectPlannerAdressData();
            }
            ExportVariables.Add(ResourceHelper.GetString("strTitlePlanner"), projectAdd.Title);
            ExportVariables.Add(ResourceHelper.GetString("strNamePlanner"), projectAdd.Name);
            ExportVariables.Add(ResourceHelper.GetString("strAddress1Planner"), projectAdd.Street1);
            ExportVariables.Add(ResourceHelper.GetString("strAddress2Planner"), projectAdd.Street2);
            ExportVariables.Add(ResourceHelper.GetString("strReportPostalCodePlanner"), projectAdd.PostalCode);
            ExportVariables.Add(ResourceHelper.GetString("strTownPlanner"), projectAdd.Town);


            // Unlike the owner and planner records, a missing site record is created and added to
            // the document, so writing a report can change the document's data objects.
            projectAdd = doc.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;
            if (projectAdd == null)
            {
                projectAdd = new ProjectSiteAdressData();
                doc.DataObjects.Add(projectAdd);
            }

            ExportVariables.Add(ResourceHelper.GetString("strNameSite"), projectAdd.Name);
            ExportVariables.Add(ResourceHelper.GetString("strAddress1Site"), projectAdd.Street1);
            ExportVariables.Add(ResourceHelper.GetString("strAddress2Site"), projectAdd.Street2);
            ExportVariables.Add(ResourceHelper.GetString("strReportPostalCodeSite"), projectAdd.PostalCode);
            ExportVariables.Add(ResourceHelper.GetString("strTownSite"), projectAdd.Town);

            // The unit entries at indices 1, 10 and 11 of GlobalConfig.Units supply the tokens
            // stored under the length, area and volume keys.
            ExportVariables.Add(ResourceHelper.GetString("strLengthUnitToken"), Torvolio.PrilaZo.GlobalConfig.Units[1].PresentationDescription.Token);
            ExportVariables.Add(ResourceHelper.GetString("strAreaUnitToken"), Torvolio.PrilaZo.GlobalConfig.Units[10].PresentationDescription.Token);
            ExportVariables.Add(ResourceHelper.GetString("strVolumeUnitToken"), Torvolio.PrilaZo.GlobalConfig.Units[11].PresentationDescription.Token);


        }
    }
}
