using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using A;
using evrilix.ListLabel14;
using Torvolio.CaltaRa;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Items;

namespace Brivelin.PlugIns.PsiTherm.PdfReport
{
	/// <summary>
	/// Sends the calculated detail to the List &amp; Label report engine: the printout of the
	/// detail and the four PDF reports. The data are the PsiThermItem records of the detail and
	/// the address data of the document; the layouts are report templates in the report template
	/// folder. Export options are set, not added, so the shared component of the main control can
	/// make one report after another.
	/// </summary>
	internal class PsiReportSender
	{
		private const string PrintTemplate = "PsiTherm2D.lst";
		private const string ShortTemplate = "PsiTherm2DShort.lst";
		private const string ExtendedTemplate = "PsiTherm2DExtended.lst";
		private const string PsiTemplate = "PsiTherm2DPsi.lst";
		private const string GeMTemplate = "PsiTherm2DGeM.lst";

		private readonly PsiThermMainCrtl mainCtrl;

		/// <param name="mainCtrl">The main control; its List &amp; Label component makes the reports and
		/// its view holds the detail.</param>
		internal PsiReportSender(PsiThermMainCrtl mainCtrl)
		{
			this.mainCtrl = mainCtrl;
		}

		/// <summary>
		/// Prints the active detail when the properties are its own, with preview.
		/// </summary>
		internal static void PrintOut(PsiDetailProperties detailProps)
		{
			PsiDetailElement detail = PsiTherm.GetActivePsithermObject();
			if (detail == null || detail.PsiProps != detailProps)
				return;
			using (ListLabel report = new ListLabel())
			{
				Send(report, detail, PrintTemplate, LlPrintMode.Preview, null);
			}
		}

		internal void Create_ShortPdfReport()
		{
			CreatePdf(ShortTemplate);
		}

		internal void Create_ExtendedPdfReport()
		{
			CreatePdf(ExtendedTemplate);
		}

		internal void Create_PsiReport()
		{
			CreatePdf(PsiTemplate);
		}

		internal void Create_GeMReport()
		{
			CreatePdf(GeMTemplate);
		}

		/// <summary>
		/// Asks for the PDF file (named after the position number) and exports the report there.
		/// </summary>
		private void CreatePdf(string templateName)
		{
			PsiDetailElement detail = mainCtrl.FindPsiDetailElement();
			if (detail == null)
				return;
			using (SaveFileDialog dialog = new SaveFileDialog())
			{
				dialog.Filter = "PDF (*.pdf)|*.pdf";
				dialog.FileName = detail.PsiProps.GenePosNum;
				if (dialog.ShowDialog() != DialogResult.OK)
					return;
				Send(mainCtrl.listLabel1, detail, templateName, LlPrintMode.Export, dialog.FileName);
			}
		}

		/// <summary>
		/// Binds the records of the detail and the address variables and runs the template; with a
		/// PDF file the report is exported there without further questions. A missing template is
		/// reported with its path and nothing is sent.
		/// </summary>
		private static bool Send(ListLabel report, PsiDetailElement detail, string templateName, LlPrintMode mode, string pdfFile)
		{
			string template = Path.Combine(IOManager.IORegistry[CyFileType.ReportTemplate].DefaultPaths[0].Path, templateName);
			if (!File.Exists(template))
			{
				MessageBox.Show(ResourceHelper.GetString("STR_PSITHERM_REPORT_TEMPLATE_MISSING") + " " + template);
				return false;
			}

			List<PsiThermItem> items = PsiThermItemCollector.CollectItems(detail);
			AddAddressVariables(report, detail);
			report.SetDataBinding(items, typeof(PsiThermItem).Name);
			report.AutoMasterMode = LlAutoMasterMode.AsVariables;
			report.AutoDestination = mode;
			if (pdfFile != null)
			{
				report.ExportOptions[LlExportOption.ExportTarget] = "PDF";
				report.ExportOptions[LlExportOption.ExportPath] = Path.GetDirectoryName(pdfFile);
				report.ExportOptions[LlExportOption.ExportFile] = Path.GetFileName(pdfFile);
				report.ExportOptions[LlExportOption.ExportQuiet] = "1";
				report.ExportOptions[LlExportOption.ExportShowResult] = "1";
			}
			report.Print(LlProject.List, template, false, mode);
			return true;
		}

		/// <summary>
		/// The building site and the planner's office line of the document, empty where the
		/// document has no such data.
		/// </summary>
		private static void AddAddressVariables(ListLabel report, PsiDetailElement detail)
		{
			ProjectSiteAdressData site = detail.Document.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;
			ProjectPlannerAdressData planner = detail.Document.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
			report.Variables.Add("Site.Title", site != null ? site.Title : "");
			report.Variables.Add("Site.Name", site != null ? site.Name : "");
			report.Variables.Add("Site.Street1", site != null ? site.Street1 : "");
			report.Variables.Add("Site.Street2", site != null ? site.Street2 : "");
			report.Variables.Add("Site.Town", site != null ? site.Town : "");
			report.Variables.Add("Site.Remarks", site != null ? site.Remarks : "");
			report.Variables.Add("Planner.OfficeLine", planner != null ? planner.OfficeLine : "");
		}
	}
}
