/*
 * Sets up the PsiTherm3D plug-in when the host loads it. It keeps the host, finds a data
 * directory, subscribes to application, document and print events, and adds temperature-related
 * text variables. It then checks the license and registers element types, default property
 * objects, a nested tool category, menu entries and a project start entry. Most host events go to
 * the single handler menuTriggered, so its signature has to fit each of those delegate types. A
 * LicenseExpiredException leaves Initialize; any other exception is logged and swallowed, and
 * apart from the separately guarded PsiDetail3DProperties step, registration stops at the
 * statement that failed.
 */
#region Using directives

using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Resources;

using Brivelin.CyCore;
using Brivelin.CyCore.Application;
using Brivelin.CyCore.Drawing;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Printing;
using Brivelin.CyCore.Project;
using Brivelin.CyCore.RegistryHelper;
using Brivelin.CyCore.Serializer;
using Brivelin.CyCore.Text;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.RegistryHelper;
using Brivelin.CyMath;
using Brivelin.BridaRen.PlugIn.Outline;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Win32;
using Brivelin.AECPlus;
using Brivelin.DortaRo.Elements.BarElements;
using Brivelin.CyAEC.PlugIn;

using Brivelin.PlugIns.PsiTherm3D.Elements2D;
using Brivelin.PlugIns.PsiTherm3D.Elements2D.ColorBar;
using Brivelin.PlugIns.PsiTherm3D.Elements2D.MaterialLegend;
using Brivelin.PlugIns.PsiTherm3D.Elements2D.Text;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.ColorBar;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.UValue;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.MaterialLegend;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Text;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm3D.Graphics.Texture;
using Brivelin.PlugIns.PsiTherm3D.Tools;
using Brivelin.PlugIns.PsiTherm3D.Tools.Outlines;
using Brivelin.PlugIns.PsiTherm3D.V2D;
using Brivelin.PlugIns.PsiTherm3D.Views;

using DortaRo.Elements.BarElements;
using Brivelin.PrilaZo.Peg;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.PsiDetailGroupElements;
using DortaRo.Elements.NcHole;
using DortaRo.Elements.MemberElements;
using Brivelin.DortaRo.Elements.NcHole;
using Brivelin.DortaRo.Elements.MemberElements;
using Brivelin.CyGUI.Controls.DialogPages.File;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.UValue.GuideBeamUValues;
using Brivelin.PlugIns.PsiTherm3D.HeatDiffusionMethod.Convection;
using Brivelin.PlugIns.PsiTherm3D.HeatDiffusionMethod;
using Brivelin.PlugIns.PsiTherm3D.HeatDiffusionMethod.Boundarys;

#endregion

namespace Brivelin.PlugIns.PsiTherm3D
{
	/// <summary>
	/// PsiTherm 3D Plugin to run a Heat Transfer Analysis of sections. Based on the FEM method.
	/// </summary>
	public partial class PsiTherm3D : IPlugIn, ILicenseComponent, ILicenseComponentDialog
	{

		#region Initialize & Dispose - Methods

		/// <summary>
		/// Initialize plug in
		/// </summary>
		/// <param name="plugInHost">PlugIn host</param>
		public void Initialize(IPlugInHost plugInHost)
		{
			// Everything below runs in one try block. Host state changed before a failing
			// statement stays in place: subscriptions, text variables and registered types are not
			// undone, and the later steps are skipped. For example, an expired license leaves the
			// event handlers and text variables registered.
			try
			{
				#region Initialize

				// Save host
				this.plugInHost = plugInHost;

				// Get plug in's dir
				this.dataDirectory = Application.PlugInHost.GetPluginDataString(this);
				// When the host has no data string stored for this plug-in, the constant from
				// consts takes its place. Later code can then read dataDirectory without a null
				// check.
				if (this.dataDirectory == null)
					this.dataDirectory = consts.PsiTherm3DRegValue;

				// Init pens
				InitPens();

				// From here on, the handlers are attached with += and are not removed in this
				// method. Calling Initialize a second time would attach them again, and each
				// handler would then run twice per event.
				this.plugInHost.MDIParentTool += new MDIParentToolEventHandler(menuTriggered);
				// Both print hooks, the view preparation before printing and BeginPrint, lead into
				// the same menuTriggered handler as the menu and document events.
				Application.PrintDocument.OnBeforePrintView += menuTriggered;
				Application.PrintDocument.BeginPrint += menuTriggered;
				Application.DocManager.ActiveViewChanged += menuTriggered;
				// Changing the active document is the one document-manager event here that goes to
				// Page_SetVisibleToolbars. It does not go through menuTriggered.
				Application.DocManager.ActiveDocumentChanged += new DocumentEventHandler(this.Page_SetVisibleToolbars);
				// InitPens is called without arguments above. Using it here as a ViewEventHandler
				// means an overload with the view-event signature exists, so the pens are set up
				// again for each newly created view.
				Application.DocManager.ViewCreated += new ViewEventHandler(this.InitPens);
				// CallTransformTool and CompleteContextMenu are raised through the Document type
				// itself, not through a particular document instance. The subscription therefore
				// covers every document, including ones opened later.
				Document.CallTransformTool += menuTriggered;
				Document.CompleteContextMenu += menuTriggered;

                // Writing and loading go to menuTriggered, while the written and closing
                // notifications have their own handlers.
                Application.DocManager.DocumentWriting += menuTriggered;
                Application.DocManager.DocumentLoaded += menuTriggered;
                Application.DocManager.DocumentWritten += DocManager_DocumentWritten;
                Application.DocManager.DocumentClosing += DocManager_DocumentClosing;
                
                //Events

                BaseProperties.AddingDialogPages += menuTriggered;

                // Line-style changes raised by the AEC layer are also routed to menuTriggered.
                AECEvents.OnLineStyleChange += menuTriggered;

				// The global text variable list may be null. In that case none of the eight
				// PsiTherm3D variables are added, and the rest of Initialize continues normally.
				TextVariableList textVariableList = DrawUtil.GlobalTextVariables;
				if (textVariableList != null)
				{
					// The value returned by Add is stored in temp and overwritten on each call.
					// Nothing further is done with it.
					int temp;
					// Each variable pairs a key constant with its display text, which
					// ResourceHelper looks up when the variable is created.
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csTemperatureHot, ResourceHelper
						.GetString(consts.csTemperatureHotText)));
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csHeatTransmissionCoefficient,
						ResourceHelper
						.GetString(consts.csHeatTransmissionCoefficientText)));
					// This Add and the one for the emission coefficient discard their return
					// value. Otherwise they work the same way as the calls that store into temp.
					textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csTemperatureCold, ResourceHelper
						.GetString(consts.csTemperatureColdText)));
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csTemperatureOutside, ResourceHelper
						.GetString(consts.csTemperatureOutsideText)));
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csTemperatureInside, ResourceHelper
						.GetString(consts.csTemperatureInsideText)));
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csSolarRadiation, ResourceHelper
						.GetString(consts.csSolarRadiationText)));
					temp = textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csLongWaveRadiation, ResourceHelper
						.GetString(consts.csLongWaveRadiationText)));
					textVariableList.Add(new PsiTherm3DTextVariable(
						consts.csEmissionCoefficient,
						ResourceHelper
						.GetString(consts.csEmissionCoefficientText)));
				}

				// Only non-demo builds go through the license check. A demo build clamps a
				// negative demoExpirationtime up to zero; for example, -5 becomes 0, and a value
				// of 0 or above is left as it is.
				if (!Application.Version.IsDemo)
				{
					// InitializeAccess is handed the product constant and this instance's
					// sevLockAccessKey. The boolean it returns is not checked; the decision rests
					// on the two calls that follow.
					bool bRet = SevLockHelper.InitializeAccess(consts.csSevLockProduct, this.sevLockAccessKey);
					// The license passes only when IsRegistered returns exactly 1 and HasExpired
					// returns exactly 0. Any other value from either call, such as 2 from
					// IsRegistered, counts as a failure.
					if (SevLockApi.IsRegistered() != 1 || SevLockApi.HasExpired() != 0)
					{
						// This exception is the one kind that the catch blocks at the end let
						// escape Initialize. Everything registered below this point is skipped.
						throw new LicenseExpiredException();
					}
				}
				else if (this.demoExpirationtime < 0L)
					this.demoExpirationtime = 0L;

				// The same localized menu string becomes the category for the registered element
				// types and, further down, the name of the tool category.
				string category = ResourceHelper.GetString(consts.csMenu);

				// Seventeen element types are registered in the one category, each with its own
				// localized display name. The property objects and tool groups below refer back to
				// these same types.
				plugInHost.RegisterBaseObjectType(category, typeof(PsiDetail3DElement), ResourceHelper.GetString(consts.csPsiDetail3D));
				plugInHost.RegisterBaseObjectType(category, typeof(SuperBarElement), ResourceHelper.GetString(consts.csSuperBar3DText));
				plugInHost.RegisterBaseObjectType(category, typeof(SuperSlabElement), ResourceHelper.GetString(consts.cs3DBlock));
				plugInHost.RegisterBaseObjectType(category, typeof(PsiCollisionElement), ResourceHelper.GetString(consts.csCollisionElementText));
				plugInHost.RegisterBaseObjectType(category, typeof(GuideRoofElement), ResourceHelper.GetString(consts.csGuideBeamBlockText));
				plugInHost.RegisterBaseObjectType(category, typeof(BoundarySlabElement), ResourceHelper.GetString(consts.csBoundarySlab3D));
				plugInHost.RegisterBaseObjectType(category, typeof(BoundaryAreaElement), ResourceHelper.GetString(consts.csBoundaryArea));
				plugInHost.RegisterBaseObjectType(category, typeof(UValueAreaElement), ResourceHelper.GetString(consts.csUValueArea3D));
				plugInHost.RegisterBaseObjectType(category, typeof(TemperatureLabel), ResourceHelper.GetString(consts.csTemperatureText));
				plugInHost.RegisterBaseObjectType(category, typeof(PsiPrintBoxElement), ResourceHelper.GetString(consts.csPrintBoxElementText));
                plugInHost.RegisterBaseObjectType(category, typeof(PsiNetElement), ResourceHelper.GetString(consts.csNetContainer3DText));
                plugInHost.RegisterBaseObjectType(category, typeof(PsiColorElement), ResourceHelper.GetString(consts.csColorContainerText));
                plugInHost.RegisterBaseObjectType(category, typeof(PsiIsoElement), ResourceHelper.GetString(consts.csIsoContainer3DText));
                plugInHost.RegisterBaseObjectType(category, typeof(ColorBar3DElement), ResourceHelper.GetString(consts.csColorBar3DText));
                plugInHost.RegisterBaseObjectType(category, typeof(SectionViewElement3D), ResourceHelper.GetString(consts.cs3DVisualization));
                plugInHost.RegisterBaseObjectType(category, typeof(MaterialLegend3DElement), ResourceHelper.GetString(consts.csMaterialLegend3D));
                plugInHost.RegisterBaseObjectType(category, typeof(BoundaryLegend3DElement), ResourceHelper.GetString(consts.csBoundaryLegend3DText));
                #endregion
                #region Properties

                #region PsiTherm3D

                // The PsiDetail3DProperties registration has its own try block. If it fails, only
                // the stack trace is logged and the remaining property objects are still
                // registered.
                try
				{
					PsiDetail3DProperties psiDetail3DProperties = new PsiDetail3DProperties();
					plugInHost.RegisterBasePropertiesObject(psiDetail3DProperties);
				}
				catch (Exception exception)
				{
					Brivelin.PrilaZo.Logging.Log(this, exception.StackTrace, LoggingType.Error);
				}

				#endregion

				#region Superelements

				// The super bar gets two property objects: a SuperElement3DProperties for the
				// SUPER_BAR sub-type and a BarBaseProperties for SUB_BAR. Both are bound to
				// SuperBarElement, and the integer distinguishes them.
				SuperElement3DProperties
					superbarProperties = new SuperElement3DProperties(
					typeof(SuperBarElement),
					(int)eSuperBarType.SUPER_BAR);

				plugInHost.RegisterBasePropertiesObject(superbarProperties);

				BarBaseProperties subBeamProperties = new BarBaseProperties(
					typeof(SuperBarElement), (int)eBarType.SUB_BAR, true);

				plugInHost.RegisterBasePropertiesObject(subBeamProperties);

				// SuperSlabElement is registered three times. The super-element properties cover
				// OUTSIDE, and two SuperSlabProperties objects cover OUTSIDE and INSIDE, each with
				// the flag set to true.
				SuperElement3DProperties superslabProperties = new SuperElement3DProperties(
					typeof(SuperSlabElement),
					(int)eSuperObjectType.OUTSIDE);

				plugInHost.RegisterBasePropertiesObject(superslabProperties);

				SuperSlabProperties subSlabProperties = new SuperSlabProperties(
					typeof(SuperSlabElement), (int)eSuperObjectType.OUTSIDE, true);

				plugInHost.RegisterBasePropertiesObject(subSlabProperties);

				subSlabProperties = new SuperSlabProperties(
					typeof(SuperSlabElement), (int)eSuperObjectType.INSIDE, true);

				plugInHost.RegisterBasePropertiesObject(subSlabProperties);

				#endregion

				#region Boundary

				// posBoundary is the integer sub-type for BoundarySlabElement. The values 0, 1 and
				// 2 are paired with BoundaryType inside, outside and free, and each value gets
				// both a BoundaryPropertries3D and a BoundarySlabProperties.
				int posBoundary = 0;
				BoundaryPropertries3D
					boundarySlabProps =
					new BoundaryPropertries3D(typeof(BoundarySlabElement),
					posBoundary, BoundaryType.inside);

				plugInHost.RegisterBasePropertiesObject(boundarySlabProps);

				BoundarySlabProperties boundaryProps = new BoundarySlabProperties(
					typeof(BoundarySlabElement), posBoundary, true);

				plugInHost.RegisterBasePropertiesObject(boundaryProps);


				// The variables are reused for position 1. This is harmless because the objects
				// built for position 0 were already handed to the host.
				posBoundary = 1;
				boundarySlabProps =
					new BoundaryPropertries3D(typeof(BoundarySlabElement),
					posBoundary, BoundaryType.outside);

				plugInHost.RegisterBasePropertiesObject(boundarySlabProps);

				boundaryProps = new BoundarySlabProperties(
					typeof(BoundarySlabElement), posBoundary, true);

				plugInHost.RegisterBasePropertiesObject(boundaryProps);

				// Position 2 completes the three boundary sub-types. Its BoundarySlabProperties
				// uses the same flag, true, as positions 0 and 1.
				posBoundary = 2;

				boundarySlabProps =
					new BoundaryPropertries3D(typeof(BoundarySlabElement),
					posBoundary, BoundaryType.free);

				plugInHost.RegisterBasePropertiesObject(boundarySlabProps);

				boundaryProps = new BoundarySlabProperties(
					typeof(BoundarySlabElement), posBoundary, true);

				plugInHost.RegisterBasePropertiesObject(boundaryProps);

				#endregion

				#region Boundaries Area

				// Boundary areas follow the same pattern, but their sub-type comes from the
				// eBoundaryType enum (INSIDE, OUTSIDE, FREE) rather than from a local counter.
				BoundaryAreaProperties boundaryAreaProps =
					new BoundaryAreaProperties(typeof(BoundaryAreaElement),
					(int)eBoundaryType.INSIDE, true);

				plugInHost.RegisterBasePropertiesObject(boundaryAreaProps);

				boundaryAreaProps =
					new BoundaryAreaProperties(typeof(BoundaryAreaElement),
					(int)eBoundaryType.OUTSIDE, true);

				plugInHost.RegisterBasePropertiesObject(boundaryAreaProps);

				boundaryAreaProps =
					new BoundaryAreaProperties(typeof(BoundaryAreaElement),
					(int)eBoundaryType.FREE, true);

				plugInHost.RegisterBasePropertiesObject(boundaryAreaProps);

				#endregion

				#region UValueAreaElement

				// Only the equation1 sub-type of UValueAreaElement gets a property object. The
				// U-value tool group below attaches to the same sub-type.
				UValueAreaProperties uValueAreaProps =
					new UValueAreaProperties(typeof(UValueAreaElement),	(int)eUValueAreaType.equation1, true);

				plugInHost.RegisterBasePropertiesObject(uValueAreaProps);

				#endregion

				#region GuideBeams
				// GuideRoofElement gets one property object for each of the GUIDOR, PFETTE and
				// PARAPET sub-types. The variable is reused for each one after the previous object
				// has been registered.
				GuideRoofProperties guideRoofProperties = new GuideRoofProperties(typeof(GuideRoofElement), (int)eGuideBeamType.GUIDOR);

				plugInHost.RegisterBasePropertiesObject(guideRoofProperties);

				guideRoofProperties = new GuideRoofProperties(typeof(GuideRoofElement), (int)eGuideBeamType.PFETTE);

				plugInHost.RegisterBasePropertiesObject(guideRoofProperties);

				guideRoofProperties = new GuideRoofProperties(typeof(GuideRoofElement), (int)eGuideBeamType.PARAPET);

				plugInHost.RegisterBasePropertiesObject(guideRoofProperties);

				#endregion


				#region TemperaturLabel

				// The temperature label gets two property objects: its own
				// TemperatureLabelProperties and a TextProperties bound to TemperatureLabel with
				// sub-type 0.
				TemperatureLabelProperties tempLabel = new TemperatureLabelProperties();
				plugInHost.RegisterBasePropertiesObject(tempLabel);

				TextProperties textp =
					new TextProperties(typeof(TemperatureLabel), 0);

				// The text world height is set before registering, so the object the host receives
				// already carries 2.5 as its default height.
				textp.TextData.WorldHeight = 2.5;

				plugInHost.RegisterBasePropertiesObject(textp);

				#endregion


				#region ColorBar3D
				// The three 3D notation elements (color bar, material legend and boundary legend)
				// each get one property object with sub-type 0.
				ColorBar3DProperties colorBar3DProperty = new ColorBar3DProperties(typeof(ColorBar3DElement), 0);
				plugInHost.RegisterBasePropertiesObject(colorBar3DProperty);
				#endregion

				#region MaterialLegend3D
				MaterialLegend3DProperties materialLegend3DProperty = new MaterialLegend3DProperties(typeof(MaterialLegend3DElement), 0);
				plugInHost.RegisterBasePropertiesObject(materialLegend3DProperty);
				#endregion

				#region BoundaryLegend3D
				BoundaryLegend3DProperties boundaryLegend3DProperty = new BoundaryLegend3DProperties(typeof(BoundaryLegend3DElement), 0);
				plugInHost.RegisterBasePropertiesObject(boundaryLegend3DProperty);
				#endregion

				#region PrintBox
				// The constructor is given Filled2DType.gray, but the type is set to none further
				// down, before registering. The registered object therefore carries none, together
				// with a solid silver fill.
				Filled2DProperties printBoxfilledPro = new Filled2DProperties(typeof(
					PsiPrintBoxElement), 0, Filled2DType.gray);
				printBoxfilledPro.FillProps.FillStyle = FillStyle.SOLID;
				printBoxfilledPro.FillProps.FillColor = Color.Silver;
				printBoxfilledPro.Filled2DType = Filled2DType.none;
				// WithScaling is set to false on the print box defaults before they are handed to
				// the host.
				printBoxfilledPro.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(printBoxfilledPro);
				#endregion

				#endregion
				#region PlugInMenuEntry

				// guid and toolsData are declared without a value. guid is assigned before the
				// category is created, and toolsData is reused for each sub-tool of the
				// calculation, evaluation and report groups.
				Guid guid;
				ToolsData toolsData;

				// Opening the notation form runs MenuEntryPsiTherm3D. The "3D manually" tool below
				// is wired to the same method, so both paths share one handler.
				PlugInMenuEntry entry_0 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryPsiTherm3D), 
					MenuCategories.Notations, SubMenuCategories.NotationsForm,
					new MenuEntryEventHandler(this.MenuEntryPsiTherm3D));
				plugInHost.MenuAddEntry(entry_0);

				guid = new Guid("4F2AC585-AC53-4f15-BEE1-AC923EFD4936");
				// The category object holds the whole tool tree. Top-level groups go into
				// CategoryTools, and their clickable sub-tools go into each group's own
				// SubOrHowTools list.
				this.m_psiTherm3DCategoryToolsData =
					new CategoryToolsData(guid);
				m_psiTherm3DCategoryToolsData.CategoryPlugIn = this;

				// Both image lists are attached here. The ToolImageIndex values assigned below are
				// positions in these lists.
				m_psiTherm3DCategoryToolsData.CategoryAndToolsImageList = imagelist;

				m_psiTherm3DCategoryToolsData.CategoryAndToolsImageListLarge = imagelistLarge;

				m_psiTherm3DCategoryToolsData.CategoryImageIndex = ipsiTherm3D;
				m_psiTherm3DCategoryToolsData.CategoryName = ResourceHelper.GetString(consts.csMenu);
				// The category tooltip is the localized category name itself, so both show the
				// same text.
				m_psiTherm3DCategoryToolsData.CategoryToolTipText = m_psiTherm3DCategoryToolsData.CategoryName;
				this.m_psiTherm3DCategoryToolsData.CategoryTools = new
					ToolsDataList();


				ToolsData toolsDataBlock = new ToolsData(new Guid
					("E414TORVOLIO6-EB89-4502-8ABF-3E5BFAC3CC33"));
				toolsDataBlock.ToolName = ResourceHelper.GetString(consts.cs3Dtip);
				toolsDataBlock.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataBlock.ToolImageIndex = i3DBlock;
				toolsDataBlock.ToolTipText = toolsDataBlock.ToolName;


				// Attaching a group to an element type and sub-type links the group to that kind
				// of element. The block group is linked to SuperSlabElement with the OUTSIDE
				// sub-type, the one registered with properties above.
				toolsDataBlock.AttachToBaseObjectType(typeof(SuperSlabElement), (int)eSuperObjectType.OUTSIDE);

				// A group needs its SubOrHowTools list created before any sub-tool is added to it.
				// Otherwise the Add calls below would have no list to add to.
				toolsDataBlock.SubOrHowTools = new ToolsDataList();
				// The group goes into the category first and is filled afterwards. Its sub-tools
				// then appear under it however late they are added in this method.
				int posBlock = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataBlock);

				ToolsData toolsDataFromFile = new ToolsData(new Guid
					("4EC181EE-ED87-456a-AD46-F50B198CE2D5"));
				toolsDataFromFile.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataFromFile.ToolName = ResourceHelper.GetString(consts.cs3DFromFiletip);
				toolsDataFromFile.ToolTipText = toolsDataFromFile.ToolName;
				toolsDataFromFile.ToolImageIndex = i3DBlockFromFile;

				// The four block sub-tools are "from file", "import", "manually" and "from
				// section". Each has its own click handler and image index, and this first one
				// subscribes without an explicit delegate constructor.
				toolsDataFromFile.ToolClickHandler += Block3DFromFileToolClickHandler;

				toolsDataBlock.SubOrHowTools.Add(toolsDataFromFile);

				ToolsData toolsDataImport = new ToolsData(new Guid
					(consts.csGuid3DBlockImport));
				toolsDataImport.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataImport.ToolName = ResourceHelper.GetString(consts.cs3DImporttip);
				toolsDataImport.ToolTipText = toolsDataImport.ToolName;
				toolsDataImport.ToolImageIndex = i3DBlockImport;
				toolsDataImport.ToolClickHandler += new ToolClickEventHandler(this.import3DBlock);

				int posImportBlock = toolsDataBlock.SubOrHowTools.Add(toolsDataImport);

				ToolsData toolsData3DManually = new ToolsData(new Guid
					("EF34530E-56B4-4fd9-922A-844D54130D2C"));
				toolsData3DManually.ToolType = ToolsData.TypeOfTool.tool;
				toolsData3DManually.ToolName = ResourceHelper.GetString(consts.cs3DManually);
				toolsData3DManually.ToolTipText = toolsData3DManually.ToolName;
				toolsData3DManually.ToolImageIndex = i3DBlockManually;
				// The manual block tool reuses MenuEntryPsiTherm3D, the handler of the
				// notation-form menu entry registered above.
				toolsData3DManually.ToolClickHandler += new ToolClickEventHandler(this.MenuEntryPsiTherm3D);

				toolsDataBlock.SubOrHowTools.Add(toolsData3DManually);

				ToolsData toolsDataFromSection = new ToolsData(new Guid
					("1C085436-2421-4c23-8E62-CD31950B3E51"));
				toolsDataFromSection.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataFromSection.ToolName = ResourceHelper.GetString(consts.cs3DFromSectiontip);
				toolsDataFromSection.ToolTipText = toolsDataFromSection.ToolName;
				toolsDataFromSection.ToolImageIndex = i3DBlockFromSection;
				toolsDataFromSection.ToolClickHandler += new ToolClickEventHandler(this.open3DBlockFromSection);

				int posFromSectionBlock = toolsDataBlock.SubOrHowTools.Add(toolsDataFromSection);



				// The super bar group is linked to SuperBarElement with SUPER_BAR and holds two
				// sub-tools: createNewSuperBar and editSuperBar.
				ToolsData toolsDataSuperBar = new ToolsData(new Guid
					("DA42E2F2-4DE0-459c-B52A-B83C99D205AA"));
				toolsDataSuperBar.ToolName = ResourceHelper.GetString(consts.csBarsTip);
				toolsDataSuperBar.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataSuperBar.ToolImageIndex = iSuperBarAndBars;
				toolsDataSuperBar.ToolTipText = toolsDataSuperBar.ToolName;


				toolsDataSuperBar.AttachToBaseObjectType(typeof(SuperBarElement), (int)eSuperBarType.SUPER_BAR);

				toolsDataSuperBar.SubOrHowTools = new
					ToolsDataList();

				int postsuperbarTools = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataSuperBar);

				ToolsData newSuperBarToolsData = new ToolsData(new Guid
					("D9A4755A-B844-4927-9D28-6295F4D73F95"));
				newSuperBarToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newSuperBarToolsData.ToolName = ResourceHelper.GetString(consts.csNewSuperBarTip);
				newSuperBarToolsData.ToolTipText = newSuperBarToolsData.ToolName;
				newSuperBarToolsData.ToolImageIndex = iNewSuperBarAndBar;
				newSuperBarToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.createNewSuperBar);
				int newIdx = toolsDataSuperBar.SubOrHowTools.Add(newSuperBarToolsData);


				ToolsData editSuperBarToolsData = new ToolsData(new Guid
					("49471801-0CD8-4171-BB8E-E796C10E4C98"));
				editSuperBarToolsData.ToolType = ToolsData.TypeOfTool.tool;
				editSuperBarToolsData.ToolName = ResourceHelper.GetString(consts.csEditSuperBarTip);
				editSuperBarToolsData.ToolTipText = editSuperBarToolsData
					.ToolName;
				editSuperBarToolsData.ToolImageIndex = iEditSuperBarAndBar;
				editSuperBarToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.editSuperBar);

				int editIdx = toolsDataSuperBar.SubOrHowTools.Add(editSuperBarToolsData);



				// The guide beam group is linked only to the GUIDOR sub-type. Its three sub-tools
				// still open separate input controls, one each for the guide beam, the purlin and
				// the parapet.
				ToolsData toolsDataGuideBeamRoof = new ToolsData(new Guid
					("FD8F1FFB-48E6-4b0b-9627-46FB58BB2162"));
				toolsDataGuideBeamRoof.ToolName = ResourceHelper.GetString(consts.csGuideBeamRoofTip);
				toolsDataGuideBeamRoof.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataGuideBeamRoof.ToolImageIndex = iGuideBeamRoof;
				toolsDataGuideBeamRoof.ToolTipText = toolsDataGuideBeamRoof.ToolName;
				toolsDataGuideBeamRoof.AttachToBaseObjectType(typeof(GuideRoofElement),
					(int)eGuideBeamType.GUIDOR);
				toolsDataGuideBeamRoof.SubOrHowTools = new ToolsDataList();

				int postGuideBeamRoofTools =
					m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataGuideBeamRoof);

				ToolsData newGuideBeamRoofToolsData = new ToolsData(new Guid
					("2D865D66-8383-4bec-B4FC-DC90E1D87418"));
				newGuideBeamRoofToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newGuideBeamRoofToolsData.ToolName = ResourceHelper.GetString(consts.csGuideBeamRoofNewTip);
				newGuideBeamRoofToolsData.ToolTipText = newGuideBeamRoofToolsData.ToolName;
				newGuideBeamRoofToolsData.ToolImageIndex = iGuideBeamRoofNew;
				newGuideBeamRoofToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.openInputControlGuideBeamRoof);

				int newGuideBeamRoofIdx = toolsDataGuideBeamRoof.SubOrHowTools.Add(newGuideBeamRoofToolsData);

				// The purlin and parapet tools take their GUIDs from consts, while most tools here
				// use literal GUID strings. Each tool still needs its own GUID.
				ToolsData newPurlinToolsData = new ToolsData(new Guid
					(consts.csGuidPurlinNew));
				newPurlinToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newPurlinToolsData.ToolName = ResourceHelper.GetString(consts.csPurlinNewTip);
				newPurlinToolsData.ToolTipText = newPurlinToolsData.ToolName;
				newPurlinToolsData.ToolImageIndex = iPurlinNew;
				newPurlinToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.openInputControlPurlin);

				int newPurlinIdx = toolsDataGuideBeamRoof.SubOrHowTools.Add(newPurlinToolsData);

				ToolsData newParapetToolsData = new ToolsData(new Guid
					(consts.csGuidParapetNew));
				newParapetToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newParapetToolsData.ToolName = ResourceHelper.GetString(consts.csParapetNewTip);
				newParapetToolsData.ToolTipText = newParapetToolsData.ToolName;
				newParapetToolsData.ToolImageIndex = iParapetNew;
				newParapetToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.openInputControlParapet);

				int newParapetIdx = toolsDataGuideBeamRoof.SubOrHowTools.Add(newParapetToolsData);

				// Three boundary slab groups follow, linked to eBoundaryType INSIDE, OUTSIDE and
				// FREE. Each group holds four sub-tools (new slab, edit slab, new input slab, edit
				// input slab) whose handlers carry the matching variant suffix.
				ToolsData toolsDataBoundaryBlock = new ToolsData(new Guid
					("FBEFEC41-E2E4-4f21-85D3-84E26726E402"));
				toolsDataBoundaryBlock.ToolName = ResourceHelper.GetString(consts.cs3DBoundary);
				toolsDataBoundaryBlock.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataBoundaryBlock.ToolImageIndex = iBoundaryBlock;
				toolsDataBoundaryBlock.ToolTipText = toolsDataBoundaryBlock.ToolName;
				toolsDataBoundaryBlock.SubOrHowTools = new ToolsDataList();
				toolsDataBoundaryBlock.AttachToBaseObjectType(typeof(BoundarySlabElement), (int)eBoundaryType.INSIDE);
				int posBoundaryBlock = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataBoundaryBlock);

				// This variable starts as null and is assigned once per boundary group.
				// Reassigning it is fine because each earlier ToolsData is already in its group's
				// list.
				ToolsData newInputBoundaryElementData = null;

				ToolsData newBoundaryToolsData = new ToolsData(new Guid
					("C2A06D3C-E040-499c-863F-0B77B69EE0A7"));
				newBoundaryToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newBoundaryToolsData.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryblocknewTip);
				newBoundaryToolsData.ToolTipText = newBoundaryToolsData.ToolName;
				newBoundaryToolsData.ToolImageIndex = iNewBoundarySlab;
				newBoundaryToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.newBoundarySlab);
				// The tooltip strings repeat across the three boundary groups, so GUID and handler
				// are the only things that tell the inside, outside and free variants apart.
				int pos0=toolsDataBoundaryBlock.SubOrHowTools.Add(newBoundaryToolsData);

				ToolsData eiditBoundaryToolsData = new ToolsData(new Guid
					("53879905-1FC8-4a34-B01A-109157DFC6E5"));
				eiditBoundaryToolsData.ToolType = ToolsData.TypeOfTool.tool;
				eiditBoundaryToolsData.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryEditTip);
				eiditBoundaryToolsData.ToolTipText = eiditBoundaryToolsData.ToolName;
				eiditBoundaryToolsData.ToolImageIndex = iEditBoundarySlab;
				eiditBoundaryToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.editBoundarySlab);
				int editBoundarySlabPos=toolsDataBoundaryBlock.SubOrHowTools.Add(eiditBoundaryToolsData);

				// The new-input and edit-input tools of every boundary group take their GUIDs from
				// consts, one constant per variant.
				newInputBoundaryElementData = new ToolsData(new Guid
					(consts.csGuidNewInputBoundaryInside));
				newInputBoundaryElementData.ToolType = ToolsData.TypeOfTool.tool;
				newInputBoundaryElementData.ToolName = ResourceHelper.GetString(consts.csNewInputBoundarySlabTip);
				newInputBoundaryElementData.ToolTipText = newInputBoundaryElementData.ToolName;
				newInputBoundaryElementData.ToolImageIndex = iNewInputBoundarySlab;
				newInputBoundaryElementData.ToolClickHandler += new
					ToolClickEventHandler(this.newInputBoundarySlab);
				toolsDataBoundaryBlock.SubOrHowTools.Add(newInputBoundaryElementData);

				ToolsData withInputBoundaryDataToolsData = new ToolsData(new Guid
					(consts.csGuidEditInputBoundaryInside));
				withInputBoundaryDataToolsData.ToolType = ToolsData.TypeOfTool.tool;
				withInputBoundaryDataToolsData.ToolName = ResourceHelper.GetString(consts.csEditInputBoundarySlabTip);
				withInputBoundaryDataToolsData.ToolTipText = withInputBoundaryDataToolsData.ToolName;
				withInputBoundaryDataToolsData.ToolImageIndex = iEditInputBoundarySlab;
				withInputBoundaryDataToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.editInputBoundarySlab);
				int editInputBoundarySlabPos = toolsDataBoundaryBlock.SubOrHowTools.Add(withInputBoundaryDataToolsData);

				// Despite its variable name, this group is the one linked to the OUTSIDE sub-type.
				// The next group, named OutsideInputData, is the one linked to FREE.
				ToolsData newInputBoundaryData = new ToolsData(new Guid
					("23105A0B-D6A3-4dc7-9AE3-9C775976D561"));
				newInputBoundaryData.ToolName = ResourceHelper.GetString(consts.csNewInputBondaryTip);
				newInputBoundaryData.ToolType = ToolsData.TypeOfTool.tool;
				newInputBoundaryData.ToolImageIndex = iNewInputBoundaryData;
				newInputBoundaryData.ToolTipText = newInputBoundaryData.ToolName;
				newInputBoundaryData.SubOrHowTools = new ToolsDataList();

				newInputBoundaryData.AttachToBaseObjectType(typeof(BoundarySlabElement), (int)eBoundaryType.OUTSIDE);

				m_psiTherm3DCategoryToolsData.CategoryTools.Add(newInputBoundaryData);

				// newBoundaryToolsData and editOut are rebound for the outside group. The inside
				// group's objects were already added to its list, so it keeps them.
				newBoundaryToolsData = new ToolsData(new Guid
					("BA4D8CD5-05FE-4cd6-BDAE-3322F1109577"));
				newBoundaryToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newBoundaryToolsData.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryblocknewTip);
				newBoundaryToolsData.ToolTipText = newBoundaryToolsData.ToolName;
				newBoundaryToolsData.ToolImageIndex = iNewBoundarySlab;
				newBoundaryToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.newBoundarySlabOutside);
				int newOutsideInputIdx = newInputBoundaryData.SubOrHowTools.Add(newBoundaryToolsData);

				ToolsData editOut = new ToolsData(new Guid
					("4315A60D-CA2E-47b4-97F9-27A9CFEFA1EC"));

				editOut.ToolType = ToolsData.TypeOfTool.tool;
				editOut.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryEditTip);
				editOut.ToolTipText = editOut.ToolName;
				editOut.ToolImageIndex = iEditBoundarySlab;
				editOut.ToolClickHandler += new
					ToolClickEventHandler(this.editBoundarySlabOutside);
				int editOutsideIdx = newInputBoundaryData.SubOrHowTools.Add(editOut);

				newInputBoundaryElementData = new ToolsData(new Guid
					(consts.csGuidNewInputBoundaryOutside));
				newInputBoundaryElementData.ToolType = ToolsData.TypeOfTool.tool;
				newInputBoundaryElementData.ToolName = ResourceHelper.GetString(consts.csNewInputBoundarySlabTip);
				newInputBoundaryElementData.ToolTipText = newInputBoundaryElementData.ToolName;
				newInputBoundaryElementData.ToolImageIndex = iNewInputBoundarySlab;
				newInputBoundaryElementData.ToolClickHandler += new
					ToolClickEventHandler(this.newInputBoundarySlabOutside);
				newInputBoundaryData.SubOrHowTools.Add(newInputBoundaryElementData);

				withInputBoundaryDataToolsData = new ToolsData(new Guid
					(consts.csGuidEditInputBoundaryOutside));
				withInputBoundaryDataToolsData.ToolType = ToolsData.TypeOfTool.tool;
				withInputBoundaryDataToolsData.ToolName = ResourceHelper.GetString(consts.csEditInputBoundarySlabTip);
				withInputBoundaryDataToolsData.ToolTipText = withInputBoundaryDataToolsData.ToolName;
				withInputBoundaryDataToolsData.ToolImageIndex = iEditInputBoundarySlab;
				withInputBoundaryDataToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.editInputBoundarySlabOutside);
				int editInputOutsideIdx = newInputBoundaryData.SubOrHowTools.Add(withInputBoundaryDataToolsData);

				// This group is linked to eBoundaryType.FREE and gets the "Free" handler variants.
				ToolsData OutsideInputData = new ToolsData(new Guid
					("2F25BA39-0B24-4397-8102-9E61DA3A0371"));
				OutsideInputData.ToolName = ResourceHelper.GetString(consts.csOutsideInputBondaryTip);
				OutsideInputData.ToolType = ToolsData.TypeOfTool.tool;
				OutsideInputData.ToolImageIndex = iOutsideInputData;
				OutsideInputData.ToolTipText = OutsideInputData.ToolName;
				OutsideInputData.SubOrHowTools = new ToolsDataList();

				OutsideInputData.AttachToBaseObjectType(typeof(BoundarySlabElement), (int)eBoundaryType.FREE);

				int posOutsideInput = m_psiTherm3DCategoryToolsData.CategoryTools.Add(OutsideInputData);

				newBoundaryToolsData = new ToolsData(new Guid
					("95B91C90-75CF-42e9-93C5-F63B929EE79B"));
				newBoundaryToolsData.ToolType = ToolsData.TypeOfTool.tool;
				newBoundaryToolsData.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryblocknewTip);
				newBoundaryToolsData.ToolTipText = newBoundaryToolsData.ToolName;
				newBoundaryToolsData.ToolImageIndex = iNewBoundarySlab;
				newBoundaryToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.newBoundarySlabFree);
				int withInputIdx = OutsideInputData.SubOrHowTools.Add(newBoundaryToolsData);


				editOut = new ToolsData(new Guid
					("71CE0DEE-376A-45eb-850D-EC5B1AF549DC"));
				editOut.ToolType = ToolsData.TypeOfTool.tool;
				editOut.ToolName = ResourceHelper.GetString(consts.cs3DBoundaryEditTip);
				editOut.ToolTipText = editOut.ToolName;
				editOut.ToolImageIndex = iEditBoundarySlab;
				editOut.ToolClickHandler += new
					ToolClickEventHandler(this.editBoundarySlabFree);
				OutsideInputData.SubOrHowTools.Add(editOut);

				newInputBoundaryElementData = new ToolsData(new Guid
					(consts.csGuidNewInputBoundaryFree));
				newInputBoundaryElementData.ToolType = ToolsData.TypeOfTool.tool;
				newInputBoundaryElementData.ToolName = ResourceHelper.GetString(consts.csNewInputBoundarySlabTip);
				newInputBoundaryElementData.ToolTipText = newInputBoundaryElementData.ToolName;
				newInputBoundaryElementData.ToolImageIndex = iNewInputBoundarySlab;
				newInputBoundaryElementData.ToolClickHandler += new
					ToolClickEventHandler(this.newInputBoundarySlabFree);
				int newInputFreeIdx = OutsideInputData.SubOrHowTools.Add(newInputBoundaryElementData);

				withInputBoundaryDataToolsData = new ToolsData(new Guid
					(consts.csGuidEditInputBoundaryFree));
				withInputBoundaryDataToolsData.ToolType = ToolsData.TypeOfTool.tool;
				withInputBoundaryDataToolsData.ToolName = ResourceHelper.GetString(consts.csEditInputBoundarySlabTip);
				withInputBoundaryDataToolsData.ToolTipText = withInputBoundaryDataToolsData.ToolName;
				withInputBoundaryDataToolsData.ToolImageIndex = iEditInputBoundarySlab;
				withInputBoundaryDataToolsData.ToolClickHandler += new
					ToolClickEventHandler(this.editInputBoundarySlabFree);
				int editInputFreeIdx = OutsideInputData.SubOrHowTools.Add(withInputBoundaryDataToolsData);



				// The U-value group is linked to UValueAreaElement with equation1. It offers
				// NewOrExistingUValueBlock and editUValueBlock3D.
				ToolsData toolsDataUValueBlock = new ToolsData(new Guid
					("89A87C7B-5E87-4a81-A47D-F7CFFD3A1231"));
				toolsDataUValueBlock.ToolName = ResourceHelper.GetString(consts.csUValueBlock);
				toolsDataUValueBlock.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataUValueBlock.ToolImageIndex = iUValueBlock;
				toolsDataUValueBlock.ToolTipText = toolsDataUValueBlock.ToolName;
				toolsDataUValueBlock.SubOrHowTools = new ToolsDataList();

				toolsDataUValueBlock.AttachToBaseObjectType(typeof(UValueAreaElement), (int)eUValueAreaType.equation1);

				int postUValueTools = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataUValueBlock);

				ToolsData toolsDataUValueBlockNew = new ToolsData(new Guid
					("34D5E61A-181D-4f9a-85C5-7F9AD3271C03"));
				toolsDataUValueBlockNew.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataUValueBlockNew.ToolName = ResourceHelper.GetString(consts.csUCalcNew3D);
				toolsDataUValueBlockNew.ToolTipText = toolsDataUValueBlockNew.ToolName;
				toolsDataUValueBlockNew.ToolImageIndex = iUValueBlockNew;
				toolsDataUValueBlockNew.ToolClickHandler += new
					ToolClickEventHandler(this.NewOrExistingUValueBlock);

				toolsDataUValueBlock.SubOrHowTools.Add(toolsDataUValueBlockNew);

				ToolsData toolsDataUValueBlockEdit = new ToolsData(new Guid
					("DF726B85-13D0-4e61-B07F-7E893E5E49DF"));
				toolsDataUValueBlockEdit.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataUValueBlockEdit.ToolName = ResourceHelper.GetString(consts.csUCalcEdit3D);
				toolsDataUValueBlockEdit.ToolTipText = toolsDataUValueBlockEdit.ToolName;
				toolsDataUValueBlockEdit.ToolImageIndex = iUValueBlockEdit;

				toolsDataUValueBlockEdit.ToolClickHandler += new
					ToolClickEventHandler(this.editUValueBlock3D);

				toolsDataUValueBlock.SubOrHowTools.Add(toolsDataUValueBlockEdit);

				#region PsiDetailTools
				// header
				ToolsData header = new ToolsData(new Guid("9C025B79-80A4-42d8-8811-6C5E74CAB81B"));
				// A separator is a ToolsData with an empty name, the SEPARATOR image index and no
				// click handler. It goes into CategoryTools like any other entry.
				header.ToolType = ToolsData.TypeOfTool.tool;
				header.ToolName = "";
				header.ToolTipText = header.ToolName;
				header.ToolImageIndex = SEPARATOR;
				// This uses = rather than +=, so any handler is cleared and a click on the
				// separator does nothing.
				header.ToolClickHandler = null;
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(header);
				// Add returns a position in cbHeaderIndex, not in CategoryTools. The two lists
				// hold different subsets of entries, so an index from one does not fit the other.
				int separatorIndex = cbHeaderIndex.Add(header);

				ToolsData toolsDataPsiDetailNew = new ToolsData(new Guid(consts.csGuidPsiDetailNew));
				toolsDataPsiDetailNew.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataPsiDetailNew.ToolName = ResourceHelper.GetString(consts.csPsiDetailNewTip);
				toolsDataPsiDetailNew.ToolTipText = toolsDataPsiDetailNew.ToolName;
				toolsDataPsiDetailNew.ToolImageIndex = iPsiDetailNew;
				toolsDataPsiDetailNew.ToolClickHandler +=
					new ToolClickEventHandler(this.createPsiDetail3D);
				// The new, edit and calculate detail tools are top-level entries. All three are
				// linked to PsiDetail3DElement with sub-type 0 and are also collected in
				// cbHeaderIndex.
				toolsDataPsiDetailNew.AttachToBaseObjectType(typeof(PsiDetail3DElement), 0);
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataPsiDetailNew);
				cbHeaderIndex.Add(toolsDataPsiDetailNew);

				ToolsData toolsDataPsiDetailEdit = new ToolsData(new Guid(consts.csGuidPsiDetailEdit));
				toolsDataPsiDetailEdit.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataPsiDetailEdit.ToolName = ResourceHelper.GetString(consts.csPsiDetailEditTip);
				toolsDataPsiDetailEdit.ToolTipText = toolsDataPsiDetailEdit.ToolName;
				toolsDataPsiDetailEdit.ToolImageIndex = iPsiDetailEdit;
				toolsDataPsiDetailEdit.ToolClickHandler +=
					new ToolClickEventHandler(this.editPsiDetail3D);
				toolsDataPsiDetailEdit.AttachToBaseObjectType(typeof(PsiDetail3DElement), 0);
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataPsiDetailEdit);
				cbHeaderIndex.Add(toolsDataPsiDetailEdit);

				ToolsData toolsDataPsiDetailCalculate = new ToolsData(new Guid(consts.csGuidPsiDetailCalculate));
				toolsDataPsiDetailCalculate.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataPsiDetailCalculate.ToolName = ResourceHelper.GetString(consts.csPsiDetailCalculateTip);
				toolsDataPsiDetailCalculate.ToolTipText = toolsDataPsiDetailCalculate.ToolName;
				toolsDataPsiDetailCalculate.ToolImageIndex = iPsiDetailCalculate;
				toolsDataPsiDetailCalculate.ToolClickHandler +=
					new ToolClickEventHandler(this.calculatePsiDetail3D);
				toolsDataPsiDetailCalculate.AttachToBaseObjectType(typeof(PsiDetail3DElement), 0);
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataPsiDetailCalculate);
				cbHeaderIndex.Add(toolsDataPsiDetailCalculate);

				// The results tool is added only to CategoryTools. It is not linked to an element
				// type and is not put into cbHeaderIndex.
				ToolsData toolsDataPsiDetailResults = new ToolsData(new Guid(consts.csGuidPsiDetailResults));
				toolsDataPsiDetailResults.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataPsiDetailResults.ToolName = ResourceHelper.GetString(consts.csPsiDetailResultsTip);
				toolsDataPsiDetailResults.ToolTipText = toolsDataPsiDetailResults.ToolName;
				toolsDataPsiDetailResults.ToolImageIndex = iPsiDetailResults;
				toolsDataPsiDetailResults.ToolClickHandler +=
					new ToolClickEventHandler(this.showPsiDetail3DResults);
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataPsiDetailResults);

				// The visualization group has no click action of its own. Its single sub-tool runs
				// createAndOpenPsiDetail3D, and both entries share the same localized tooltip.
				ToolsData toolsDataSectionViewElement3D = new ToolsData(new Guid("899b6f01-6a89-4a08-8cef-65a0f7989b6f"));
				toolsDataSectionViewElement3D.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataSectionViewElement3D.ToolName = ResourceHelper.GetString(consts.cs3DVisualizationTip);
				toolsDataSectionViewElement3D.ToolTipText = toolsDataSectionViewElement3D.ToolName;
				toolsDataSectionViewElement3D.ToolImageIndex = i3DVisualisationGroup;
				toolsDataSectionViewElement3D.ToolClickHandler = null;
				toolsDataSectionViewElement3D.SubOrHowTools = new ToolsDataList();
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataSectionViewElement3D);

				ToolsData toolsData3DVisualisation = new ToolsData(new Guid("916985c3-e88e-45b7-b48f-0d13ec7363ca"));
				toolsData3DVisualisation.ToolType = ToolsData.TypeOfTool.tool;
				toolsData3DVisualisation.ToolName = ResourceHelper.GetString(consts.cs3DVisualizationTip);
				toolsData3DVisualisation.ToolTipText = toolsData3DVisualisation.ToolName;
				toolsData3DVisualisation.ToolImageIndex = l3DVisualisation;
				// Assigning with = makes createAndOpenPsiDetail3D the only click handler of this
				// sub-tool.
				toolsData3DVisualisation.ToolClickHandler =
					new ToolClickEventHandler(this.createAndOpenPsiDetail3D);
				toolsDataSectionViewElement3D.SubOrHowTools.Add(toolsData3DVisualisation);
				#endregion

				#region NotationTools
				//-----------------------------------------------------------------------------------------
				ToolsData cutFrame = new ToolsData(new Guid("730A8E70-DA92-4a48-83E3-7BDB13231312"));
				// A second separator starts the notation tools. It is also collected in
				// cbTemperatureColorBarIndex, the list that gathers most of the following notation
				// entries.
				cutFrame.ToolType = ToolsData.TypeOfTool.tool;
				cutFrame.ToolName = "";
				cutFrame.ToolTipText = cutFrame.ToolName;
				cutFrame.ToolImageIndex = SEPARATOR;
				cutFrame.ToolClickHandler = null;
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(cutFrame);

				cbTemperatureColorBarIndex.Add(cutFrame);
				//-------------------------------------------------------------------------------------

				ToolsData toolsDataTemperatureLabel = new ToolsData(new Guid
					("AC156E50-481C-4ab2-9902-63D9F88796CD"));
				toolsDataTemperatureLabel.ToolName = ResourceHelper.GetString(consts.csNotationsElementTip);
				toolsDataTemperatureLabel.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataTemperatureLabel.ToolImageIndex = iTemperatureLabel;
				toolsDataTemperatureLabel.ToolTipText = toolsDataTemperatureLabel.ToolName;
				toolsDataTemperatureLabel.SubOrHowTools = new ToolsDataList();

				// The temperature label group is linked to TemperatureLabel with sub-type 0. It
				// goes into both CategoryTools and cbTemperatureColorBarIndex, while its sub-tool
				// goes into neither.
				toolsDataTemperatureLabel.AttachToBaseObjectType(typeof(TemperatureLabel), 0);

				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataTemperatureLabel);

				int labelNotationTools = cbTemperatureColorBarIndex.Add(
					toolsDataTemperatureLabel);

				ToolsData toolsDataTemperatureTextToLabel = new ToolsData(new Guid
					("F98C17A5-3519-4f8f-B0EE-6EA3D19EFCB5"));
				toolsDataTemperatureTextToLabel.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataTemperatureTextToLabel.ToolName = ResourceHelper.GetString(consts.csNotationsElementNewTip);
				toolsDataTemperatureTextToLabel.ToolTipText = toolsDataTemperatureTextToLabel.ToolName;
				toolsDataTemperatureTextToLabel.ToolImageIndex = iTemperatureTextToLabel;
				toolsDataTemperatureTextToLabel.ToolClickHandler +=
					new ToolClickEventHandler(createAndEditTemperatureText);

				int labelNotationToolsIndex = toolsDataTemperatureLabel
					.SubOrHowTools.Add(toolsDataTemperatureTextToLabel);

				ToolsData toolsDataPrintBox = new ToolsData(new Guid("B44D2AD7-5C69-41c6-8E8C-2EB973DC24BF"));
				toolsDataPrintBox.ToolName = ResourceHelper.GetString(consts.cs3DPrintBox);
				toolsDataPrintBox.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataPrintBox.ToolImageIndex = iPrintBox3D;
				toolsDataPrintBox.ToolTipText = toolsDataPrintBox.ToolName;
				toolsDataPrintBox.SubOrHowTools = new ToolsDataList();
				toolsDataPrintBox.AttachToBaseObjectType(typeof(PsiPrintBoxElement), 0);
				// The print box group is added to cbTemperatureColorBarIndex before it is added to
				// CategoryTools, and so is its sub-tool. In that list the print box entries follow
				// the label group.
				cbTemperatureColorBarIndex.Add(toolsDataPrintBox);
				int pbti = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataPrintBox);

				ToolsData toolsDatanewPrintBox3D = new ToolsData(new Guid("a7ff8df9-701a-4dc8-8e9c-15d6d1a01a5e"));
				toolsDatanewPrintBox3D.ToolType = ToolsData.TypeOfTool.tool;
				toolsDatanewPrintBox3D.ToolName = ResourceHelper.GetString(consts.cs3DPrintBoxNew);
				toolsDatanewPrintBox3D.ToolTipText = toolsDatanewPrintBox3D.ToolName;
				toolsDatanewPrintBox3D.ToolImageIndex = iNewPrintBox3D;
				toolsDatanewPrintBox3D.ToolClickHandler +=
					new ToolClickEventHandler(this.openPsiTherm3DPrintBoxInputControl);
				cbTemperatureColorBarIndex.Add(toolsDatanewPrintBox3D);
				toolsDataPrintBox.SubOrHowTools.Add(toolsDatanewPrintBox3D);

				ToolsData toolsDataNotations = new ToolsData(new Guid(consts.csGuidNotations));
				// The notations entry is the only ToolsData in this method with ToolType menu. It
				// groups the color bar, the material legend and the boundary legend as sub-groups,
				// each with its own create-and-edit tool.
				toolsDataNotations.ToolType = ToolsData.TypeOfTool.menu;
				toolsDataNotations.ToolName = ResourceHelper.GetString(consts.csNotationsTip);
				toolsDataNotations.ToolTipText = toolsDataNotations.ToolName;
				// The notations menu and the color bar group, together with its sub-tool, all show
				// the iColorBar image.
				toolsDataNotations.ToolImageIndex = iColorBar;
				toolsDataNotations.SubOrHowTools = new ToolsDataList();
				int notationsIndex = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataNotations);

				ToolsData toolsDataColorBar = new ToolsData(new Guid
					("0C91369E-DF64-418d-960B-CD9653836E28"));
				toolsDataColorBar.ToolName = ResourceHelper.GetString(consts.csNotationBarTip);
				toolsDataColorBar.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataColorBar.ToolImageIndex = iColorBar;
				toolsDataColorBar.ToolTipText = toolsDataColorBar.ToolName;
				toolsDataColorBar.SubOrHowTools = new ToolsDataList();

				toolsDataColorBar.AttachToBaseObjectType(typeof(ColorBar3DElement), 0);
				// The color bar group is linked to ColorBar3DElement with sub-type 0 and sits one
				// level below the notations menu, not directly in CategoryTools.
				int barNotationsIndex = toolsDataNotations.SubOrHowTools.Add(toolsDataColorBar);

				ToolsData toolsDataTextToBar = new ToolsData(new Guid
					("B6CB66EB-938F-4ddc-9A4B-568E5FB89118"));
				toolsDataTextToBar.ToolName = ResourceHelper.GetString(consts.csNotationBarNewTip);
				toolsDataTextToBar.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataTextToBar.ToolImageIndex = iColorBar;
				toolsDataTextToBar.ToolTipText = toolsDataTextToBar.ToolName;

				toolsDataTextToBar.ToolClickHandler +=
					new ToolClickEventHandler(createAndEditColorBar);

				// The color bar's create tool is collected in cbTemperatureColorBarIndex here,
				// before its parent notations menu is added to that list further down.
				cbTemperatureColorBarIndex.Add(toolsDataTextToBar);
				toolsDataColorBar.SubOrHowTools.Add(toolsDataTextToBar);

				ToolsData toolsDataMaterialLegend3D = new ToolsData(new Guid("4CCB561E-4DAB-4C14-A7A2-6F0445686A00"));
				toolsDataMaterialLegend3D.ToolName = ResourceHelper.GetString(consts.csNotationsMaterialLegend);
				toolsDataMaterialLegend3D.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataMaterialLegend3D.ToolImageIndex = iMaterialLegend3D;
				toolsDataMaterialLegend3D.ToolTipText = toolsDataMaterialLegend3D.ToolName;
				toolsDataMaterialLegend3D.SubOrHowTools = new ToolsDataList();

				// The material legend and boundary legend groups are linked to their 3D element
				// types with sub-type 0. Their create tools are kept only in the groups' own
				// lists.
				toolsDataMaterialLegend3D.AttachToBaseObjectType(typeof(MaterialLegend3DElement), 0);
				toolsDataNotations.SubOrHowTools.Add(toolsDataMaterialLegend3D);

				ToolsData toolsDataTextToMaterialLegend3D = new ToolsData(new Guid("3B9DDBE6-9B10-474E-96DD-5D5A8A054F89"));
				toolsDataTextToMaterialLegend3D.ToolName = ResourceHelper.GetString(consts.csNotationsMaterialLegendNewTip);
				toolsDataTextToMaterialLegend3D.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataTextToMaterialLegend3D.ToolImageIndex = iMaterialLegend3D;
				toolsDataTextToMaterialLegend3D.ToolTipText = toolsDataTextToMaterialLegend3D.ToolName;

				toolsDataTextToMaterialLegend3D.ToolClickHandler +=
					new ToolClickEventHandler(this.createAndEditMaterialLegend3D);

				int materialLegend3DIndex = toolsDataMaterialLegend3D.SubOrHowTools.Add(toolsDataTextToMaterialLegend3D);

				ToolsData toolsDataBoundaryLegend3D = new ToolsData(new Guid("50B60F6E-D79A-4d69-9F84-156C93F20BC1"));
				toolsDataBoundaryLegend3D.ToolName = ResourceHelper.GetString(consts.csNotationBoundaryLegend3DText);
				toolsDataBoundaryLegend3D.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataBoundaryLegend3D.ToolImageIndex = iBoundaryLegend3D;
				toolsDataBoundaryLegend3D.ToolTipText = toolsDataBoundaryLegend3D.ToolName;
				toolsDataBoundaryLegend3D.SubOrHowTools = new ToolsDataList();

				toolsDataBoundaryLegend3D.AttachToBaseObjectType(typeof(BoundaryLegend3DElement), 0);
				int boundaryLegend3DIndex = toolsDataNotations.SubOrHowTools.Add(toolsDataBoundaryLegend3D);

				ToolsData toolsDataTextToBoundaryLegend3DText = new ToolsData(new Guid("C3338141-B80B-49e0-B128-4C449830BF63"));
				toolsDataTextToBoundaryLegend3DText.ToolName = ResourceHelper.GetString(consts.csNotationBoundaryLegend3DNewTip);
				toolsDataTextToBoundaryLegend3DText.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataTextToBoundaryLegend3DText.ToolImageIndex = iBoundaryLegend3D;
				toolsDataTextToBoundaryLegend3DText.ToolTipText = toolsDataTextToBoundaryLegend3DText.ToolName;

				toolsDataTextToBoundaryLegend3DText.ToolClickHandler +=
					new ToolClickEventHandler(this.createAndEditBoundaryLegend3D);

				int boundaryLegend3DTextIndex = toolsDataBoundaryLegend3D.SubOrHowTools.Add(toolsDataTextToBoundaryLegend3DText);

				// The notations menu joins cbTemperatureColorBarIndex only after all its children
				// have been built, so it comes last among the notation entries in that list.
				int notationsColorBarIndex = cbTemperatureColorBarIndex.Add(toolsDataNotations);

				//-------------------------------------------------------------------------------------
				ToolsData preView = new ToolsData(new Guid("357E9B1F-5C79-48b2-86C8-2558E86A2A41"));
				// This third separator is added only to CategoryTools. It sets the calculation,
				// evaluation and report groups apart from the notation tools.
				preView.ToolType = ToolsData.TypeOfTool.tool;
				preView.ToolName = "";
				preView.ToolTipText = preView.ToolName;
				preView.ToolImageIndex = SEPARATOR;
				preView.ToolClickHandler = null;
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(preView);
				//-------------------------------------------------------------------------------------
				#endregion

				#region CalculationTools
				ToolsData toolsDataCalculation = new ToolsData(new Guid(consts.csGuidCalculation));
				toolsDataCalculation.ToolName = ResourceHelper.GetString(consts.csCalculationTip);
				toolsDataCalculation.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataCalculation.ToolImageIndex = iCalculation;
				toolsDataCalculation.ToolTipText = toolsDataCalculation.ToolName;
				toolsDataCalculation.SubOrHowTools = new ToolsDataList();
				int calculationIndex = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataCalculation);

				// The shared toolsData variable is rebound for each calculation sub-tool. Every
				// instance is already in the group's list before the next one replaces it.
				toolsData = new ToolsData(new Guid(consts.csGuidRunCalculation));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csRunCalculationTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iRunCalculation;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.runCalculation);
				toolsDataCalculation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowNet));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowNetTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowNet;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showNet);
				toolsDataCalculation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowColors));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowColorsTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowColors;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showColors);
				toolsDataCalculation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowIsolines));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowIsolinesTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowIsolines;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showIsolines);
				toolsDataCalculation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowHeatFlow));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowHeatFlowTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowHeatFlow;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showHeatFlow);
				toolsDataCalculation.SubOrHowTools.Add(toolsData);

				// The evaluation group holds three sub-tools, for the psi value, the temperature
				// factor and the minimum temperature. Like the calculation and report groups, it
				// is not linked to an element type.
				ToolsData toolsDataEvaluation = new ToolsData(new Guid(consts.csGuidEvaluation));
				toolsDataEvaluation.ToolName = ResourceHelper.GetString(consts.csEvaluationTip);
				toolsDataEvaluation.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataEvaluation.ToolImageIndex = iEvaluation;
				toolsDataEvaluation.ToolTipText = toolsDataEvaluation.ToolName;
				toolsDataEvaluation.SubOrHowTools = new ToolsDataList();
				m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataEvaluation);

				toolsData = new ToolsData(new Guid(consts.csGuidShowPsiValue));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowPsiValueTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowPsiValue;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showPsiValue);
				toolsDataEvaluation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowTemperatureFactor));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowTemperatureFactorTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowTemperatureFactor;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showTemperatureFactor);
				toolsDataEvaluation.SubOrHowTools.Add(toolsData);

				toolsData = new ToolsData(new Guid(consts.csGuidShowMinTemperature));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csShowMinTemperatureTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iShowMinTemperature;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.showMinTemperature);
				toolsDataEvaluation.SubOrHowTools.Add(toolsData);

				// The report group holds a single sub-tool that runs createReport.
				ToolsData toolsDataReport = new ToolsData(new Guid(consts.csGuidReport));
				toolsDataReport.ToolName = ResourceHelper.GetString(consts.csReportTip);
				toolsDataReport.ToolType = ToolsData.TypeOfTool.tool;
				toolsDataReport.ToolImageIndex = iReport;
				toolsDataReport.ToolTipText = toolsDataReport.ToolName;
				toolsDataReport.SubOrHowTools = new ToolsDataList();
				int reportIndex = m_psiTherm3DCategoryToolsData.CategoryTools.Add(toolsDataReport);

				toolsData = new ToolsData(new Guid(consts.csGuidCreateReport));
				toolsData.ToolType = ToolsData.TypeOfTool.tool;
				toolsData.ToolName = ResourceHelper.GetString(consts.csCreateReportTip);
				toolsData.ToolTipText = toolsData.ToolName;
				toolsData.ToolImageIndex = iCreateReport;
				toolsData.ToolClickHandler += new ToolClickEventHandler(this.createReport);
				toolsDataReport.SubOrHowTools.Add(toolsData);
				#endregion

				#region MenuEntries
				// Seven menu entries follow, and several share text and handler. Open-detail
				// appears under Insert and File/New, and detail settings likewise under both
				// menus.
				PlugInMenuEntry entry_1 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryNewPsiDetail),
					MenuCategories.File, SubMenuCategories.FileNew,
					new MenuEntryEventHandler(this.MenuEntryNewPsiDetail));
				this.plugInHost.MenuAddEntry(entry_1);

				// The Extras/Tools entry does not have a dedicated handler. It runs menuTriggered,
				// the same method that receives most of the events subscribed above.
				PlugInMenuEntry entry_2 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryPsiTools),
					MenuCategories.Extras, SubMenuCategories.ExtrasTools,
					new MenuEntryEventHandler(this.menuTriggered));
				this.plugInHost.MenuAddEntry(entry_2);

				PlugInMenuEntry entry_3 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntrySaveDetail),
					MenuCategories.Insert, SubMenuCategories.InsertElements,
					new MenuEntryEventHandler(this.MenuEntrySaveDetail));
				this.plugInHost.MenuAddEntry(entry_3);

				PlugInMenuEntry entry_4 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryOpenDetail),
					MenuCategories.Insert, SubMenuCategories.InsertElements,
					new MenuEntryEventHandler(this.MenuEntryOpenDetail));
				this.plugInHost.MenuAddEntry(entry_4);

				PlugInMenuEntry entry_5 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryDetailSettings),
					MenuCategories.Insert, SubMenuCategories.InsertElements,
					new MenuEntryEventHandler(this.MenuEntryDetailSettings));
				this.plugInHost.MenuAddEntry(entry_5);

				// entry_6 uses the same text and handler as entry_5. The only difference is that
				// it is placed under File/New instead of Insert.
				PlugInMenuEntry entry_6 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryDetailSettings),
					MenuCategories.File, SubMenuCategories.FileNew,
					new MenuEntryEventHandler(this.MenuEntryDetailSettings));
				this.plugInHost.MenuAddEntry(entry_6);

				PlugInMenuEntry entry_7 = new PlugInMenuEntry(this,
					ResourceHelper.GetString(consts.csMenuEntryOpenDetail),
					MenuCategories.File, SubMenuCategories.FileNew,
					new MenuEntryEventHandler(this.MenuEntryOpenDetail));
				this.plugInHost.MenuAddEntry(entry_7);

				// The category is handed to the host only after every group and sub-tool has been
				// added to it.
				this.plugInHost.CategoryAddTools(m_psiTherm3DCategoryToolsData);

				// The project start entry shows the localized PsiTherm3D text with the values 20
				// and true. Choosing it runs menuTriggered.
				ProjectStartCategorie projectStartCategorie = new ProjectStartCategorie(
					ResourceHelper.GetString(consts.csProjectStartPsiTherm3D), 20d, true);
				projectStartCategorie.projectStartCategorieEventHandler +=
					new ProjectStartCategorieEventHandler(this.menuTriggered);
				this.plugInHost.AddProjectStartCategorie(projectStartCategorie);
				#endregion
				#endregion

				// The toolbar visibility is set once after everything has been registered.
				// Afterwards, changing the active document updates it through
				// Page_SetVisibleToolbars.
				SetVisibleToolbars();

				// The boundary table is created and loaded last. If LoadFromXML throws, the
				// general catch below only logs it, and the field keeps the table object.
				this.boundary4108Table = new Boundary4108Table3D();
				this.boundary4108Table.LoadFromXML();
			}
			catch (LicenseExpiredException expiredEx)
			{
				// Rethrowing here passes a failed license check on to the host instead of logging
				// it. This is why the general catch below never handles it.
				throw expiredEx;
			}
			catch (Exception exception)
			{
				// Only the stack trace is written to the log, at Error level, and Initialize then
				// returns normally to the host.
				Brivelin.PrilaZo.Logging.Log(this, exception.StackTrace, LoggingType.Error);
			}

		}

		#endregion
	}
}
