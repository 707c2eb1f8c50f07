/*
 * Sets up the plug-in when the host calls Initialize. It reads a license code, checks the license
 * unless the host runs as a demo, and picks a program type. That type sets the mesh size limit and
 * decides which tools go to sub-toolbars. It then subscribes to document, view and application
 * events, adds global text variables, and builds a two-level tool tree plus a separate set of
 * modification-toolbar tools. It also registers element types with default base properties, a
 * module file I/O register, menu entries and project-start categories. A LicenseExpiredException
 * goes to the host; any other exception is logged and swallowed, which can leave setup stopped
 * part-way.
 */
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.V2D;
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore.Text;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Graphics2D;
using Brivelin.PlugIns.PsiTherm.Elements.ColorBar;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm.Elements;
using Torvolio.CyGUI.Drawing;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Text;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Resources;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Summary description for PlugIn.
	/// </summary>
	public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
	{
		#region IPlugIn Member

		/// <summary>
		/// The IPlugIn entry point. Every step writes into fields or host registries and runs top
		/// to bottom, leaving early only through an exception. Event subscriptions use += and
		/// nothing here removes them, so a second call would attach every handler a second time.
		/// </summary>
		public void Initialize(IPlugInHost plugInHost)
		{
			// Nothing in the try block is undone on failure. Registrations made before a throw
			// stay in place; for example, the event handlers are attached before the license
			// check, so they remain even when that check throws.
			try
			{
				// The plug-in instance (PsiThermObject) is set before anything else so that code
				// reached from the registrations below can find this instance, even if a later step
				// stops the setup part-way.
				s_psiTherm = this;
				// The license string is the host's stored data for this plug-in. It is read
				// through Application.PlugInHost, because the plugInHost argument is not stored in
				// _plugInHost until further down.
				string sTest = Application.PlugInHost.GetPluginDataString(this);
				LicenseInfoCode = sTest;
				// A missing string becomes empty so that the IndexOf checks below need no null
				// test. Any other string is upper-cased, so the letter and word searches ignore
				// case: "viewer-d" becomes "VIEWER-D" and matches both searches.
				if (LicenseInfoCode == null)
				{
                    LicenseInfoCode = "";
				}
				else
				{
					LicenseInfoCode = LicenseInfoCode.ToUpper();
				}

                // bDemo is set whenever a "D" appears anywhere in the code, not at a fixed
                // position; "D", "ABD" and "XDX" all set it. It is only ever set to true here and
                // never cleared.
                if (LicenseInfoCode.IndexOf("D") > -1)
				{
					bDemo=true;
				}

				SetLicensingDialog();

				// Some handlers serve more than one event. OnDocumentOpened answers both
				// DocumentCreated and DocumentLoaded, and OnDocumentSelected answers both
				// ActiveDocumentChanged and DocumentDeserialized, so each of these handlers is
				// entered from two different sources.
				Application.DocManager.DocumentCreated += new DocumentEventHandler(OnDocumentOpened);
				// OnDocumentModified is tied to DocumentBeforeWriting, while DocumentWriting and
				// DocumentWritten go to OnBeforeSaveDocument and OnAfterSaveDocument. One save can
				// therefore reach three handlers of this class.
				Application.DocManager.DocumentBeforeWriting+=new DocumentEventHandler(OnDocumentModified);
				Application.DocManager.ActiveDocumentChanged += new DocumentEventHandler(this.OnDocumentSelected);
				// Both view events use ViewEventHandler. A change of visibility is routed to
				// OnViewDeactivated and a change of active view to OnViewActivated.
				Application.DocManager.ActiveViewChanged+=new ViewEventHandler(OnViewActivated);
				Application.DocManager.ViewVisibilityChanged +=new ViewEventHandler(this.OnViewDeactivated);
				Application.DocManager.DocumentLoaded +=new DocumentEventHandler(OnDocumentOpened);
				Application.DocManager.DocumentWritten +=new DocumentEventHandler(this.OnAfterSaveDocument);
				// DocumentWriting is the one document event here that takes a
				// DocumentCancelEventHandler; every other document event uses the plain
				// DocumentEventHandler.
				Application.DocManager.DocumentWriting +=new DocumentCancelEventHandler(this.OnBeforeSaveDocument);
				Application.DocManager.DocumentDeserialized +=new DocumentEventHandler(this.OnDocumentSelected);
				
				// From this line on, the same host object is reached both through the plugInHost
				// parameter and through the _plugInHost field; the code below uses the two
				// interchangeably.
				_plugInHost = plugInHost;
                // These subscriptions go through _plugInHost, so they must come after the
                // assignment above; before it, the field would not yet hold the host passed in.
                _plugInHost.ApplicationClosing += new ApplicationClosingEventHandler(this.OnFileFolderCancel);
				_plugInHost.MDIParentTool += new MDIParentToolEventHandler(this.OnToolbarsMan_ToolUsing);
				BaseProperties.AddingDialogPages += new AddDialogPagesEventHandler(this.AddDialogPages);

				//add text variables ---------------------------
				TextVariableList listG = DrawUtil.GlobalTextVariables;
				// When the host has no global text variable list, all eight variables are skipped
				// without error and setup carries on.
				if (listG !=null)
				{
					// Each PsiThermTextVariable pairs a key from Constants with a caption read
					// from ResourceHelper under a resource key that has the same suffix as the
					// constant.
					listG.Add(new PsiThermTextVariable(Constants.TextVar_Psiv2D,ResourceHelper.GetString("strPsitextVar_Psiv2D")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiForcedAxis,ResourceHelper.GetString("strPsitextVar_PsiForcedAxis")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiForcedLin,ResourceHelper.GetString("strPsitextVar_PsiForcedLin")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiForcedNot,ResourceHelper.GetString("strPsitextVar_PsiForcedNot")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiRoofColPerimeterPsi0,ResourceHelper.GetString("strPsitextVar_PsiRoofColPerimeterPsi0")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiRoofColPerimeterPsiA,ResourceHelper.GetString("strPsitextVar_PsiRoofColPerimeterPsiA")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiBC01,ResourceHelper.GetString("strPsitextVar_PsiBC01")));
					listG.Add(new PsiThermTextVariable(Constants.TextVar_PsiBC02,ResourceHelper.GetString("strPsitextVar_PsiBC02")));
				}
				//----------------------------------------------
                C1Version version = Application.Version;

                // The license is checked only for non-demo versions. Access is first set up with
                // LicenseServer and s_code. A registration result other than 1, or an expiry
                // result other than 0, then throws LicenseExpiredException, which skips every
                // registration that follows.
                if (!version.IsDemo)
                {
                    SevLockHelper.InitializeAccess(LicenseServer, s_code);
                    if ((SevLockApi.IsRegistered() != 1) || (SevLockApi.HasExpired() != 0))
                    {
                        throw new LicenseExpiredException();
                    }
                }
                // The viewer flag can only be switched on here for a demo version whose code
                // contains "VIEWER". A non-demo version keeps whatever IsViewer value the host
                // already had.
                if (version.IsDemo)
				{
					if (LicenseInfoCode.IndexOf("VIEWER")>-1)//is only a viewer program -> only eval of psi values and display it
					{
						Application.Version.IsViewer = true;
					}
				}
				//viewer programs get type 2
				if (version.IsViewer)
				{
					_iTypeOfProgram = 2;
				}
				else
				{
					// For non-viewers, a value already in _iTypeOfProgram is kept and only a
					// negative value is replaced; -1 becomes 0, while 3 stays 3.
					if (_iTypeOfProgram < 0)
					{
						_iTypeOfProgram = 0;
					}
				}
				//set max size
				switch(_iTypeOfProgram)
				{
					// Types 2, 3 and 4 get the smaller limit, and types 0 and 5 the larger. Any
					// other value, such as 1, matches no case and leaves _maxBB2Size at whatever
					// it held before.
					case 2:
					case 3:
					case 4:
						_maxBB2Size = 25000; //maximum number of nodes in the FE-Mesh 
						break;
					case 0:
					case 5:
						_maxBB2Size = 1000000; //maximum number of nodes in the FE-Mesh 
						break;
				}
				// This first menu entry goes under Tools and opens the category through
				// OnInsertCategory. It is added through the plugInHost parameter.
				PlugInMenuEntry menuDox = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuText"),
					MenuCategories.Tools, SubMenuCategories.ToolsUserPlugIns,
					new MenuEntryEventHandler(this.OnInsertCategory));
				plugInHost.MenuAddEntry(menuDox);

				// g3GID identifies the category whose tool tree is assembled below. The finished
				// tree is passed to the host once, through CategoryAddTools near the end of the
				// method.
				Guid g3GID= new Guid("83bb95a6-c60a-11d3-b8e3-0004aca99325");

				//define the category toolbar enty, and set is the active category
				_gArchitectCategoryTools  = new CategoryToolsData(g3GID);			
				// The category and every tool use the ImageList32 and ImageList48 pair, so each
				// ToolImageIndex below is an index into those two lists.
				_gArchitectCategoryTools.CategoryPlugIn = this;
				_gArchitectCategoryTools.CategoryAndToolsImageList = ImageList32;
				_gArchitectCategoryTools.CategoryAndToolsImageListLarge =ImageList48;
				_gArchitectCategoryTools.CategoryImageIndex = ICON_INDEX_PSIThermV2D;
				_gArchitectCategoryTools.CategoryName = ResourceHelper.GetString("strCategoriePsiThermV2D");
				_gArchitectCategoryTools.CategoryToolTipText =_gArchitectCategoryTools.CategoryName;

				// Tools form a tree. Most top-level entries carry AttachToBaseObjectType and a
				// SubOrHowTools list, and the child in that list carries the ToolClickHandler. A
				// few entries, such as the detail tools, are clickable at top level instead.
				_gArchitectCategoryTools.CategoryTools =  new ToolsDataList();

				// The first detail tool is attached to PsiDetailElement and also has its own click
				// handler. The XML and V3 detail tools further down attach to the same type with
				// the same index 0.
				ToolsData tdPsiDetail = new ToolsData(new Guid("67c9352e-7477-40af-a026-22e7b60b0905"));								
				tdPsiDetail.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdPsiDetail.ToolName = ResourceHelper.GetString("strToolBoxNewDetail");
				tdPsiDetail.ToolTipText = tdPsiDetail.ToolName;
				tdPsiDetail.ToolImageIndex = ICON_INDEX_PsiNew;
				tdPsiDetail.ToolClickHandler = new ToolClickEventHandler(this.OnInsertCommandClick);
				// AttachToBaseObjectType ties a tool to an element type and an index. That index
				// matches the second argument used when base properties for the type are
				// registered later in this method.
				tdPsiDetail.AttachToBaseObjectType(typeof(PsiDetailElement), 0);
				_gArchitectCategoryTools.CategoryTools.Add(tdPsiDetail);

				// tdNet has no click handler; clicks go through its child tdNetRect. The child has
				// no attachment of its own, so the link to SuperElementRect lives only on the
				// parent. The polygon, cross-section, heat source, boundary and U-value groups
				// follow the same parent/child pattern.
				ToolsData tdNet = new ToolsData(new Guid("c4b0aaac-bf97-11d4-98c0-00104b7a562d"));								
				tdNet.ToolName = ResourceHelper.GetString("strToolBoxNet");
				tdNet.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNet.ToolImageIndex = ICON_INDEX_PsiNet;
				tdNet.ToolTipText = tdNet.ToolName;
                // The children are added through this list, so it has to exist before
                // tdNet.SubOrHowTools.Add is called below.
                tdNet.SubOrHowTools = new ToolsDataList();
				tdNet.AttachToBaseObjectType(typeof(SuperElementRect), 0);
				int iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdNet);


                ToolsData tdNetRect = new ToolsData(new Guid("c4b0aace-bf97-11d4-98c0-00104b7a562d"));
				tdNetRect.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNetRect.ToolName = ResourceHelper.GetString("strToolBoxNet");
				tdNetRect.ToolTipText = tdNetRect.ToolName;
				tdNetRect.ToolImageIndex = ICON_INDEX_PsiNetRect;
				tdNetRect.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickRect);
				int baseCalculatorButtonIndex = tdNet.SubOrHowTools.Add(tdNetRect);

				ToolsData tdNetPoly = new ToolsData(new Guid("2202ac98-c860-11d5-98ca-00104b7a562d"));								
				tdNetPoly.ToolName = ResourceHelper.GetString("strToolBoxNetPoly");
				tdNetPoly.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNetPoly.ToolImageIndex = ICON_INDEX_PsiNetPoly;
				tdNetPoly.ToolTipText = tdNetPoly.ToolName;
				tdNetPoly.SubOrHowTools = new ToolsDataList();
				tdNetPoly.AttachToBaseObjectType(typeof(SuperElementPoly), 0);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdNetPoly);

				// tdNetPoly2 is the clickable child of the polygon group, handled by
				// OnInsertCommandClickPoly. It sits in tdNetPoly.SubOrHowTools, not in the
				// category list.
				ToolsData tdNetPoly2 = new ToolsData(new Guid("420C9620-C875-11d5-98CA-00104B7A562D"));				
				tdNetPoly2.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNetPoly2.ToolName = ResourceHelper.GetString("strToolBoxNetPoly");
				tdNetPoly2.ToolTipText = tdNetPoly2.ToolName;
				tdNetPoly2.ToolImageIndex = ICON_INDEX_PsiNetPolyTool;
				tdNetPoly2.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickPoly);
				iTdIndex = tdNetPoly.SubOrHowTools.Add(tdNetPoly2);


				// The cross-section group uses the polygon name resource for its caption and
				// shares ICON_INDEX_PsiNetCross between parent and child.
				ToolsData tdNetCross = new ToolsData(new Guid("139ca554-cef7-11d5-98cb-00104b7a562d"));					
				tdNetCross.ToolName = ResourceHelper.GetString("strToolBoxNetPoly");
				tdNetCross.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNetCross.ToolImageIndex = ICON_INDEX_PsiNetCross;
				tdNetCross.ToolTipText = tdNetCross.ToolName;
				tdNetCross.SubOrHowTools = new ToolsDataList();
				tdNetCross.AttachToBaseObjectType(typeof(SuperCrossSecElement), 0);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdNetCross);

				ToolsData tdNetCross2 = new ToolsData(new Guid("1ebeef01-cef7-11d5-98cb-00104b7a562d"));			
				tdNetCross2.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdNetCross2.ToolName = ResourceHelper.GetString("strToolBoxNetPoly");
				tdNetCross2.ToolTipText = tdNetCross2.ToolName;
				tdNetCross2.ToolImageIndex = ICON_INDEX_PsiNetCross;
				tdNetCross2.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickCross);
				iTdIndex = tdNetCross.SubOrHowTools.Add(tdNetCross2);
	
				// The heat source group attaches HeatSourceElement, and its child tdHeatSource2
				// handles clicks through OnInsertCommandClickHS.
				ToolsData tdHeatSource = new ToolsData(new Guid("464a7de6-f204-11d5-98cf-00104b7a562d"));					
				tdHeatSource.ToolName = ResourceHelper.GetString("strToolBoxHeatSource");
				tdHeatSource.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdHeatSource.ToolImageIndex = ICON_INDEX_GlaceableHeatSource;
				tdHeatSource.ToolTipText = tdHeatSource.ToolName;
				tdHeatSource.SubOrHowTools = new ToolsDataList();
				tdHeatSource.AttachToBaseObjectType(typeof(HeatSourceElement), 0);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdHeatSource);

				ToolsData tdHeatSource2 = new ToolsData(new Guid("5a87d1ec-f204-11d5-98cf-00104b7a562d"));				
				tdHeatSource2.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdHeatSource2.ToolName = ResourceHelper.GetString("strToolBoxHeatSource");
				tdHeatSource2.ToolTipText = tdHeatSource2.ToolName;
				tdHeatSource2.ToolImageIndex = ICON_INDEX_HeatSourceTool;
				tdHeatSource2.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickHS);
				iTdIndex = tdHeatSource.SubOrHowTools.Add(tdHeatSource2);

				// Both heat source tools go to the sub-toolbar for every type other than 0, 4 and
				// 5. For type 4, the later branch moves only the parent tdHeatSource, not
				// tdHeatSource2.
				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=4 && _iTypeOfProgram!=5)
				{
					tdHeatSource.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdHeatSource2.ToolBarSetting = eToolBarSetting.SubToolBar;		
				}


				// The three boundary groups attach to BoundaryElement with indexes 0, 1 and 2.
				// These are the same iBoundaryType values used for the BoundaryPropertries
				// registered later: 0 inside, 1 outside and 2 free. Each group has an inside child
				// and an outside child, which share names and icons but have different handlers.
				ToolsData tdBoundary = new ToolsData(new Guid("950bc10b-c873-11d4-ba11-0050daee1358"));					
				tdBoundary.ToolName = ResourceHelper.GetString("strToolBoxBoundary");
				tdBoundary.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundary.ToolImageIndex = ICON_Boundary;
				tdBoundary.ToolTipText = tdBoundary.ToolName;
				tdBoundary.SubOrHowTools = new ToolsDataList();
				tdBoundary.AttachToBaseObjectType(typeof(BoundaryElement), 0);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdBoundary);

				ToolsData tdBoundaryInside = new ToolsData(new Guid("a7344f4a-c875-11d4-ba18-0050daee1358"));				
				tdBoundaryInside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryInside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryInside");
				tdBoundaryInside.ToolTipText = tdBoundaryInside.ToolName;
				tdBoundaryInside.ToolImageIndex = ICON_InsideBoundaryCondition;
				tdBoundaryInside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryInside);
				tdBoundary.SubOrHowTools.Add(tdBoundaryInside);

				ToolsData tdBoundaryOutside = new ToolsData(new Guid("06dabe09-0bba-402d-b446-7886da8a1986"));	
				tdBoundaryOutside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryOutside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryOutside");
				tdBoundaryOutside.ToolTipText =tdBoundaryOutside.ToolName;
				tdBoundaryOutside.ToolImageIndex = ICON_OutsideBoundaryCondition;
				tdBoundaryOutside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryOutside);
				tdBoundary.SubOrHowTools.Add(tdBoundaryOutside);

				// The boundary-type group repeats the inside/outside pair of tdBoundary with its
				// own handlers, OnInsertCommandClickBoundaryTypeInside and
				// OnInsertCommandClickBoundaryTypeOutside, and attaches with index 1.
				ToolsData tdBoundaryType = new ToolsData(new Guid("8368e195-c62b-4244-aed6-fcb696612dc4"));					
				tdBoundaryType.ToolName = ResourceHelper.GetString("strToolBoxBoundaryType");
				tdBoundaryType.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryType.ToolImageIndex =ICON_BoundaryType;
				tdBoundaryType.ToolTipText = tdBoundaryType.ToolName;
				tdBoundaryType.SubOrHowTools = new ToolsDataList();
				tdBoundaryType.AttachToBaseObjectType(typeof(BoundaryElement), 1);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdBoundaryType);

				ToolsData tdBoundaryTypeInside = new ToolsData(new Guid("eacbf90c-7165-42d9-a6b0-25ba0ce875d8"));				
				tdBoundaryTypeInside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryTypeInside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryInside");
				tdBoundaryTypeInside.ToolTipText = tdBoundaryTypeInside.ToolName;
				tdBoundaryTypeInside.ToolImageIndex = ICON_InsideBoundaryCondition;
				tdBoundaryTypeInside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryTypeInside);
				int baseButtonIndex = tdBoundaryType.SubOrHowTools.Add(tdBoundaryTypeInside);

				ToolsData tdBoundaryTypeOutside = new ToolsData(new Guid("fe580961-fa92-4bf2-a95b-3b046e2741ef"));				
				tdBoundaryTypeOutside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryTypeOutside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryOutside");
				tdBoundaryTypeOutside.ToolTipText = tdBoundaryTypeOutside.ToolName;
				tdBoundaryTypeOutside.ToolImageIndex = ICON_OutsideBoundaryCondition;
				tdBoundaryTypeOutside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryTypeOutside);
				int tmpIndex = tdBoundaryType.SubOrHowTools.Add(tdBoundaryTypeOutside);

				// The free boundary group is the third BoundaryElement group, with index 2. Its
				// inside and outside children again use handlers of their own.
				ToolsData tdBoundaryFree = new ToolsData(new Guid("5b1f3c2a-7d4e-4f8a-9c61-2e8b7a4d3f10"));
				tdBoundaryFree.ToolName = ResourceHelper.GetString("strToolBoxBoundaryFree");
				tdBoundaryFree.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryFree.ToolImageIndex = ICON_BoundaryFree;
				tdBoundaryFree.ToolTipText = tdBoundaryFree.ToolName;
				tdBoundaryFree.SubOrHowTools = new ToolsDataList();
				tdBoundaryFree.AttachToBaseObjectType(typeof(BoundaryElement), 2);
				_gArchitectCategoryTools.CategoryTools.Add(tdBoundaryFree);

				ToolsData tdBoundaryFreeInside = new ToolsData(new Guid("8e2d4a71-3c5b-4e96-a1f7-6b9c0d2e4a83"));
				tdBoundaryFreeInside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryFreeInside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryInside");
				tdBoundaryFreeInside.ToolTipText = tdBoundaryFreeInside.ToolName;
				tdBoundaryFreeInside.ToolImageIndex = ICON_InsideBoundaryCondition;
				tdBoundaryFreeInside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryFreeInside);
				int freeInsideIndex = tdBoundaryFree.SubOrHowTools.Add(tdBoundaryFreeInside);

				ToolsData tdBoundaryFreeOutside = new ToolsData(new Guid("c3a7e5d9-1f2b-4c68-8d4e-9a0b7c6f5e21"));
				tdBoundaryFreeOutside.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryFreeOutside.ToolName = ResourceHelper.GetString("strToolBoxBoundaryOutside");
				tdBoundaryFreeOutside.ToolTipText = tdBoundaryFreeOutside.ToolName;
				tdBoundaryFreeOutside.ToolImageIndex = ICON_OutsideBoundaryCondition;
				tdBoundaryFreeOutside.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryFreeOutside);
				int freeOutsideIndex = tdBoundaryFree.SubOrHowTools.Add(tdBoundaryFreeOutside);

				// The U-value section parent is attached to UValueSectionElement; its child
				// handles clicks through OnInsertCommandClickUValueSection.
				ToolsData tdUValueSection = new ToolsData(new Guid("b252b021-dcd0-11d5-98e9-00104b7a562d"));					
				tdUValueSection.ToolName = ResourceHelper.GetString("strUValueSection");
				tdUValueSection.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdUValueSection.ToolImageIndex = ICON_UValueSection;
				tdUValueSection.ToolTipText = tdUValueSection.ToolName;
				tdUValueSection.SubOrHowTools = new ToolsDataList();
				tdUValueSection.AttachToBaseObjectType(typeof(UValueSectionElement), 0);
				int tdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdUValueSection);

				ToolsData tdUValueSectionElement = new ToolsData(new Guid("d0e49760-dce1-11d5-98e9-00104b7a562d"));			
				tdUValueSectionElement.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdUValueSectionElement.ToolName = ResourceHelper.GetString("strUValueSection");
				tdUValueSectionElement.ToolTipText = tdUValueSectionElement.ToolName;
				tdUValueSectionElement.ToolImageIndex = ICON_UValueSectionTool;
				tdUValueSectionElement.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickUValueSection);
				int sectionButtonIndex = tdUValueSection.SubOrHowTools.Add(tdUValueSectionElement);
				
				// For type 2, all eight top-level modelling groups move to the sub-toolbar. For
				// type 4, only tdHeatSource moves. Types 0 and 5 keep their defaults here. Types
				// such as 1 or 3 are not changed in this block; they keep only the heat source
				// moves made earlier.
				if (_iTypeOfProgram==2)
				{
					tdNet.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdNetPoly.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdNetCross.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdHeatSource.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdBoundary.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdBoundaryType.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdBoundaryFree.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdUValueSection.ToolBarSetting = eToolBarSetting.SubToolBar;		
				}
				else
				{
					if (_iTypeOfProgram==4)
					{
						tdHeatSource.ToolBarSetting = eToolBarSetting.SubToolBar;
					}
				}				
                // The XML detail tool is a clickable top-level entry attached to PsiDetailElement,
                // like tdPsiDetail and tdDetailNew, so three top-level tools share that
                // attachment.
                ToolsData toolsData = new ToolsData(new Guid("7508928e-daab-497c-8cc3-02a185e08b09"));
                toolsData.ToolType = ToolsData.TypeOfTool.CommandButton;
                toolsData.ToolName = ResourceHelper.GetString("strToolBoxNewDetailFromXML");
                toolsData.ToolTipText = toolsData.ToolName;
                toolsData.ToolImageIndex = ICON_INDEX_PsiNewFromXML;
                toolsData.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickDetailFromXML);
                toolsData.AttachToBaseObjectType(typeof(PsiDetailElement), 0);
                _gArchitectCategoryTools.CategoryTools.Add(toolsData);

				// tdDetailNew is the third detail tool, with its own handler
				// OnInsertCommandClickDetailV3 and image ICON_INDEX_PsiNew3.
				ToolsData tdDetailNew = new ToolsData(new Guid("13dc0cfb-9917-42fb-8126-f16b6b0f7f45"));					
				tdDetailNew.ToolType = ToolsData.TypeOfTool.CommandButton;
                tdDetailNew.ToolName =  ResourceHelper.GetString("strToolBoxNewDetailV3");
				tdDetailNew.ToolTipText = tdDetailNew.ToolName;
				tdDetailNew.ToolImageIndex = ICON_INDEX_PsiNew3;
				tdDetailNew.ToolClickHandler = new ToolClickEventHandler(this.OnInsertCommandClickDetailV3);
				tdDetailNew.AttachToBaseObjectType(typeof(PsiDetailElement), 0);
				_gArchitectCategoryTools.CategoryTools.Add(tdDetailNew);

                // tdTemperatur is a Menu rather than a command button and has no attachment. It
                // only groups the temperature-label and evaluation sub-groups, each of which
                // carries its own attachment and clickable child.
                ToolsData tdTemperatur = new ToolsData(new Guid("0fd337e3-3570-4c01-89fe-502882e24410"));								
				tdTemperatur.ToolName = ResourceHelper.GetString("strToolBoxTemperatur");
				tdTemperatur.ToolType = ToolsData.TypeOfTool.Menu;
				tdTemperatur.ToolImageIndex = ICON_INDEX_Temperatur;
				tdTemperatur.ToolTipText = tdTemperatur.ToolName;
				tdTemperatur.SubOrHowTools = new ToolsDataList();
				_gArchitectCategoryTools.CategoryTools.Add(tdTemperatur);

				// The label group is a command button nested in the tdTemperatur menu and attached
				// to TemperatureLabel. It holds the clickable tdTemperaturLabel, which is added
				// further down.
				ToolsData tdTemperaturLabelGroup = new ToolsData(new Guid("4f6e8a2c-9b3d-4a71-b5c8-1d2e3f4a5b6c"));
				tdTemperaturLabelGroup.ToolName = ResourceHelper.GetString("strToolBoxTemperatur");
				tdTemperaturLabelGroup.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdTemperaturLabelGroup.ToolImageIndex = ICON_INDEX_Temperatur;
				tdTemperaturLabelGroup.ToolTipText = tdTemperaturLabelGroup.ToolName;
				tdTemperaturLabelGroup.SubOrHowTools = new ToolsDataList();
				tdTemperaturLabelGroup.AttachToBaseObjectType(typeof(TemperatureLabel), 0);
				iTdIndex = tdTemperatur.SubOrHowTools.Add(tdTemperaturLabelGroup);

				// The evaluation group becomes the second entry in tdTemperatur.SubOrHowTools,
				// after the label group, and attaches EvaluationLineElement.
				ToolsData tdEvaluation = new ToolsData(new Guid("cf3089b1-f841-11d5-98f4-00104b7a562d"));								
				tdEvaluation.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdEvaluation.ToolName = ResourceHelper.GetString("strToolBoxEval");
				tdEvaluation.ToolTipText = tdEvaluation.ToolName;
				tdEvaluation.ToolImageIndex = ICON_INDEX_EvaluationColor;
				tdEvaluation.SubOrHowTools = new ToolsDataList();
                tdEvaluation.AttachToBaseObjectType(typeof(EvaluationLineElement), 0);
				iTdIndex = tdTemperatur.SubOrHowTools.Add(tdEvaluation);

				ToolsData tdTemperaturLabel = new ToolsData(new Guid("90a06885-c404-11d5-98e3-00104b7a562d"));				
				tdTemperaturLabel.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdTemperaturLabel.ToolName = ResourceHelper.GetString("strToolBoxTemperaturLabel");
				tdTemperaturLabel.ToolTipText = tdTemperaturLabel.ToolName;
				tdTemperaturLabel.ToolImageIndex = ICON_INDEX_TemperaturLabel;
				tdTemperaturLabel.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickTemperatur);
				iTdIndex = tdTemperaturLabelGroup.SubOrHowTools.Add(tdTemperaturLabel);

				// The clickable evaluation tool uses ICON_InsideBoundaryCondition as its image and
				// is handled by OnInsertCommandClickEval.
				ToolsData tdEvaluationElement = new ToolsData(new Guid("706e826c-f842-11d5-98f4-00104b7a562d"));								
				tdEvaluationElement.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdEvaluationElement.ToolName = ResourceHelper.GetString("strToolBoxEval");
				tdEvaluationElement.ToolTipText = tdEvaluationElement.ToolName;
				tdEvaluationElement.ToolImageIndex = ICON_InsideBoundaryCondition;
				tdEvaluationElement.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickEval);
				iTdIndex = tdEvaluation.SubOrHowTools.Add(tdEvaluationElement);

				// The evaluation tools move for every type except 0 and 5. Type 4 therefore moves
				// them too, unlike the heat source tools.
				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=5)
				{
					tdEvaluation.ToolBarSetting = eToolBarSetting.SubToolBar;		
					tdEvaluationElement.ToolBarSetting = eToolBarSetting.SubToolBar;	
				}

				// The print box group attaches PsiPrintBoxElement. Its child uses the
				// ICON_INDEX_PsiNetRect image and handles clicks through
				// OnInsertCommandClickPrintBox.
				ToolsData tdPrintBox = new ToolsData(new Guid("c8ab76c7-f342-44cf-9dca-b4a47b8ce5b0"));										
				tdPrintBox.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdPrintBox.ToolName = ResourceHelper.GetString("strToolBoxPrintBox");
				tdPrintBox.ToolTipText = tdPrintBox.ToolName;
				tdPrintBox.ToolImageIndex = ICON_INDEX_PrintBox;
				tdPrintBox.SubOrHowTools = new ToolsDataList();
				tdPrintBox.AttachToBaseObjectType(typeof(PsiPrintBoxElement), 0);
				_gArchitectCategoryTools.CategoryTools.Add(tdPrintBox);

				ToolsData tdPrintBoxElement = new ToolsData(new Guid("491b8241-573f-4834-8e56-355704e0a491"));										
				tdPrintBoxElement.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdPrintBoxElement.ToolName = ResourceHelper.GetString("strToolBoxPrintBox");
				tdPrintBoxElement.ToolTipText = tdPrintBoxElement.ToolName;
				tdPrintBoxElement.ToolImageIndex = ICON_INDEX_PsiNetRect;
				tdPrintBoxElement.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickPrintBox);
				iTdIndex = tdPrintBox.SubOrHowTools.Add(tdPrintBoxElement);

				// tdColorMap is a second Menu group and holds three sub-groups: colour bar,
				// material legend and boundary legend. The three sub-group tools are kept in
				// fields, while their clickable children are locals.
				ToolsData tdColorMap = new ToolsData(new Guid("dd064cfc-260c-4f09-9c92-4607aba81f2a"));											
				tdColorMap.ToolType = ToolsData.TypeOfTool.Menu;
				tdColorMap.ToolName = ResourceHelper.GetString("strToolBoxColorBar");
				tdColorMap.ToolTipText = tdColorMap.ToolName;
				tdColorMap.ToolImageIndex =ICON_INDEX_ColorBar;
				tdColorMap.SubOrHowTools = new ToolsDataList();
				_gArchitectCategoryTools.CategoryTools.Add(tdColorMap);

				// _colorBarTool is nested in tdColorMap and holds tdColorMapColorBar2, which calls
				// OnInsertCommandClickTemperatureColorBar. This gives three levels: menu, group
				// and clickable tool.
				_colorBarTool = new ToolsData(new Guid("ee8bb1bb-867b-4a3e-b8f1-b3073fd579c9"));												
				_colorBarTool.ToolType = ToolsData.TypeOfTool.CommandButton;
				_colorBarTool.ToolName = ResourceHelper.GetString("strColorBar");
				_colorBarTool.ToolTipText = _colorBarTool.ToolName;
				_colorBarTool.ToolImageIndex = ICON_INDEX_ColorBar;
				_colorBarTool.SubOrHowTools = new ToolsDataList();
				_colorBarTool.AttachToBaseObjectType(typeof(ColorBarElement), 0);
                tdColorMap.SubOrHowTools.Add(_colorBarTool);

				ToolsData tdColorMapColorBar2 = new ToolsData(new Guid("95a0b476-1e72-46bb-8082-ae43a06b4034"));												
				tdColorMapColorBar2.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdColorMapColorBar2.ToolName = ResourceHelper.GetString("strToolBoxColorBar");
				tdColorMapColorBar2.ToolTipText = tdColorMapColorBar2.ToolName;
				tdColorMapColorBar2.ToolImageIndex = ICON_INDEX_ColorBar;
				tdColorMapColorBar2.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickTemperatureColorBar);
				iTdIndex = _colorBarTool.SubOrHowTools.Add(tdColorMapColorBar2);

				// The colour-bar menu, group and child move for every type except 0, 4 and 5. The
				// legend groups below use only 0 and 5 as exceptions, so with type 4 the colour
				// bar stays in place while both legends move.
				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=4 && _iTypeOfProgram!=5)
				{
					tdColorMap.ToolBarSetting = eToolBarSetting.SubToolBar;		
					tdColorMapColorBar2.ToolBarSetting = eToolBarSetting.SubToolBar;	
					_colorBarTool.ToolBarSetting = eToolBarSetting.SubToolBar;
				}

				// The material legend group is attached to MaterialLegendElement and added to
				// tdColorMap after the colour bar group. Its child calls
				// OnInsertCommandClickMaterialLegend.
				_materialLegendTool = new ToolsData(new Guid("546644d8-0aeb-494f-a54f-7ddbf1ab071c"));	
				_materialLegendTool.ToolType = ToolsData.TypeOfTool.CommandButton;
				_materialLegendTool.ToolName = ResourceHelper.GetString("strToolBoxMaterialLegend");
				_materialLegendTool.ToolTipText = _materialLegendTool.ToolName;
				_materialLegendTool.ToolImageIndex = ICON_INDEX_MatLegend;
				_materialLegendTool.SubOrHowTools = new ToolsDataList();
				_materialLegendTool.AttachToBaseObjectType(typeof(MaterialLegendElement), 0);
				iTdIndex = tdColorMap.SubOrHowTools.Add(_materialLegendTool);

				ToolsData tdMaterialLegendElement = new ToolsData(new Guid("a9d847d7-7e29-44bf-9a1b-0dabc47ffd26"));
				tdMaterialLegendElement.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdMaterialLegendElement.ToolName = ResourceHelper.GetString("strToolBoxMaterialLegend");
				tdMaterialLegendElement.ToolTipText = _materialLegendTool.ToolName;
				tdMaterialLegendElement.ToolImageIndex = ICON_INDEX_MatLegend;
				tdMaterialLegendElement.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickMaterialLegend);
				iTdIndex = _materialLegendTool.SubOrHowTools.Add(tdMaterialLegendElement);

				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=5)
				{
					_materialLegendTool.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdMaterialLegendElement.ToolBarSetting = eToolBarSetting.SubToolBar;
				}
			
				// The boundary legend group is the third entry in tdColorMap and is attached to
				// BoundaryLegendElement. Its child calls OnInsertCommandClickBoundaryLegend.
				_boundaryLegendTool = new ToolsData(new Guid("b4b1f6c8-d7aa-42a8-93b8-949f0e4e2919"));								
				_boundaryLegendTool.ToolType = ToolsData.TypeOfTool.CommandButton;
				_boundaryLegendTool.ToolName = ResourceHelper.GetString("strToolBoxBoundaryLegend");
				_boundaryLegendTool.ToolTipText = _boundaryLegendTool.ToolName;
				_boundaryLegendTool.ToolImageIndex = ICON_INDEX_BoundLegend;
				_boundaryLegendTool.SubOrHowTools = new ToolsDataList();
				_boundaryLegendTool.AttachToBaseObjectType(typeof(BoundaryLegendElement), 0);
				iTdIndex = tdColorMap.SubOrHowTools.Add(_boundaryLegendTool);

				ToolsData tdBoundaryLegend2 = new ToolsData(new Guid("1e1c02e3-c33e-4ec1-8af7-e14616c84a46"));						
				tdBoundaryLegend2.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdBoundaryLegend2.ToolName = ResourceHelper.GetString("strToolBoxBoundaryLegend");
				tdBoundaryLegend2.ToolTipText = _boundaryLegendTool.ToolName;
				tdBoundaryLegend2.ToolImageIndex = ICON_INDEX_BoundLegend;
				tdBoundaryLegend2.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickBoundaryLegend);
				_boundaryLegendTool.SubOrHowTools.Add(tdBoundaryLegend2);

				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=5)
				{
					_boundaryLegendTool.ToolBarSetting = eToolBarSetting.SubToolBar;		
					tdBoundaryLegend2.ToolBarSetting = eToolBarSetting.SubToolBar;	
				}

				//tools of the modification toolbar
				Guid toolGuid = Guid.Empty;
				// These six locals are filled twice. They first hold the tools for the host's
				// modification toolbar, then are reassigned to new ToolsData objects with
				// different Guids for the category tree, so each place gets its own object.
				ToolsData tdAutomatic = null;
				ToolsData tdGridViewMesh = null;
				ToolsData tdGridViewColorNet = null;
				ToolsData tdGridViewIso = null;
				ToolsData tdGridViewIsoLines = null;
				ToolsData tdHeatFlowArrow = null;

				toolGuid = new Guid("9a1b2c3d-4e5f-4a6b-8c7d-0e1f2a3b4c5d");
				tdAutomatic = new ToolsData(toolGuid);
				tdAutomatic.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdAutomatic.ToolName = ResourceHelper.GetString("strToolBoxGridTool");
				tdAutomatic.ToolTipText = tdAutomatic.ToolName;
				tdAutomatic.ToolImageIndex = ICON_INDEX_Grid;
				tdAutomatic.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGrid);
				// Each modification-toolbar tool is passed to ModificationToolbarAddTool with the
				// same localized toolbar caption, ICON_INDEX_PSIThermV2D and the
				// ImageList32/ImageList48 pair, so all six join one toolbar entry.
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdAutomatic, ImageList48);

				toolGuid = new Guid("2c4e6a8b-1d3f-4b5a-9c7e-8f0a1b2c3d4e");
				tdGridViewMesh = new ToolsData(toolGuid);
				tdGridViewMesh.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewMesh.ToolName = ResourceHelper.GetString("strToolBoxDisplayGrid");
				tdGridViewMesh.ToolTipText = tdGridViewMesh.ToolName;
				tdGridViewMesh.ToolImageIndex = ICON_INDEX_Mesh;
				tdGridViewMesh.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewMesh);
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdGridViewMesh, ImageList48);

				toolGuid = new Guid("7e9f1a2b-3c4d-4e5f-a6b7-c8d9e0f1a2b3");
				tdGridViewColorNet = new ToolsData(toolGuid);
				tdGridViewColorNet.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewColorNet.ToolName = ResourceHelper.GetString("strToolBoxDisplayColorNet");
				tdGridViewColorNet.ToolTipText = tdGridViewColorNet.ToolName;
				tdGridViewColorNet.ToolImageIndex = ICON_INDEX_ColorNet;
				tdGridViewColorNet.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewColorNet);
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdGridViewColorNet, ImageList48);

				toolGuid = new Guid("b1c2d3e4-f5a6-4b7c-8d9e-0f1a2b3c4d5e");
				tdGridViewIso = new ToolsData(toolGuid);
				tdGridViewIso.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewIso.ToolName = ResourceHelper.GetString("strToolBoxDisplayIso");
				tdGridViewIso.ToolTipText = tdGridViewIso.ToolName;
				tdGridViewIso.ToolImageIndex = ICON_INDEX_IsoColor;
				tdGridViewIso.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewLines);
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdGridViewIso, ImageList48);

				toolGuid = new Guid("d4e5f6a7-b8c9-4d0e-9f1a-2b3c4d5e6f70");
				tdGridViewIsoLines = new ToolsData(toolGuid);
				tdGridViewIsoLines.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewIsoLines.ToolName = ResourceHelper.GetString("strToolBoxDisplayIsoLines");
				tdGridViewIsoLines.ToolTipText = tdGridViewIsoLines.ToolName;
				tdGridViewIsoLines.ToolImageIndex = ICON_INDEX_Iso;
				tdGridViewIsoLines.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewIsoLines);
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdGridViewIsoLines, ImageList48);

				// The heat flow arrow is the sixth and last tool passed to that toolbar, under the
				// same caption as the other five.
				toolGuid = new Guid("e6f7a8b9-c0d1-4e2f-8a3b-4c5d6e7f8091");
				tdHeatFlowArrow = new ToolsData(toolGuid);
				tdHeatFlowArrow.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdHeatFlowArrow.ToolName = ResourceHelper.GetString("strToolBoxHeatFlowArrow");
				tdHeatFlowArrow.ToolTipText = tdHeatFlowArrow.ToolName;
				tdHeatFlowArrow.ToolImageIndex = ICON_INDEX_HeatFlowArrow;
				tdHeatFlowArrow.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickHeatFlowArrow);
				plugInHost.ModificationToolbarAddTool(ResourceHelper.GetString("strModificationToolbarPsiTherm"), ICON_INDEX_PSIThermV2D, ImageList32, tdHeatFlowArrow, ImageList48);

				// This block changes only the modification-toolbar instances, because the locals
				// are reassigned right after it. For types 0, 4 and 5 these tools keep their
				// default setting.
				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=4 && _iTypeOfProgram!=5)
				{
					tdAutomatic.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewMesh.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewColorNet.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewIsoLines.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewIso.ToolBarSetting = eToolBarSetting.SubToolBar;
				}

				// tdGridTool has an empty name and tooltip and a null ToolClickHandler; it is
				// added to the category with only ICON_INDEX_GridTool set.
				ToolsData tdGridTool = null;
				toolGuid = new Guid("374ff42a-2bb2-4f42-9eec-fa6986bbac8c");
				tdGridTool = new ToolsData(toolGuid);
				tdGridTool.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridTool.ToolName = "";
				tdGridTool.ToolTipText = tdGridTool.ToolName;
				tdGridTool.ToolImageIndex = ICON_INDEX_GridTool;
				tdGridTool.ToolClickHandler = null;
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdGridTool);

				// From here the grid, mesh, colour net, iso colour, iso lines and heat flow arrow
				// tools are built again as category tools with new Guids but the same handlers. A
				// click from either the toolbar or the category therefore reaches the same method.
				toolGuid = new Guid("a2d9c9ef-38a4-4af2-8be1-8de6abac9724");
				tdAutomatic = new ToolsData(toolGuid);
				tdAutomatic.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdAutomatic.ToolName = ResourceHelper.GetString("strToolBoxGridTool");
				tdAutomatic.ToolTipText = tdAutomatic.ToolName;
				tdAutomatic.ToolImageIndex = ICON_INDEX_Grid;
				tdAutomatic.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGrid);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdAutomatic);

				toolGuid = new Guid("3cb20bdb-439f-44b3-895d-7bbc5a82fde0");
				tdGridViewMesh = new ToolsData(toolGuid);
				tdGridViewMesh.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewMesh.ToolName = ResourceHelper.GetString("strToolBoxDisplayGrid");
				tdGridViewMesh.ToolTipText = tdGridViewMesh.ToolName;
				tdGridViewMesh.ToolImageIndex = ICON_INDEX_Mesh;
				tdGridViewMesh.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewMesh);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdGridViewMesh);

				toolGuid = new Guid("a27f119d-70ac-4c08-9aad-bf14f26ed8e9");
				tdGridViewColorNet = new ToolsData(toolGuid);
				tdGridViewColorNet.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewColorNet.ToolName = ResourceHelper.GetString("strToolBoxDisplayColorNet");
				tdGridViewColorNet.ToolTipText = tdGridViewColorNet.ToolName;
				tdGridViewColorNet.ToolImageIndex = ICON_INDEX_ColorNet;
				tdGridViewColorNet.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewColorNet);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdGridViewColorNet);

				toolGuid = new Guid("5dc82f52-9543-4611-8d26-67a01d2ccb3a");
				tdGridViewIso = new ToolsData(toolGuid);
				tdGridViewIso.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewIso.ToolName = ResourceHelper.GetString("strToolBoxDisplayIso");
				tdGridViewIso.ToolTipText = tdGridViewIso.ToolName;
				tdGridViewIso.ToolImageIndex = ICON_INDEX_IsoColor;
				tdGridViewIso.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewLines);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdGridViewIso);

				toolGuid = new Guid("af8b9239-e94a-4d14-aaf0-cc41473b2da1");
				tdGridViewIsoLines = new ToolsData(toolGuid);
				tdGridViewIsoLines.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdGridViewIsoLines.ToolName = ResourceHelper.GetString("strToolBoxDisplayIsoLines");
				tdGridViewIsoLines.ToolTipText = tdGridViewIsoLines.ToolName;
				tdGridViewIsoLines.ToolImageIndex = ICON_INDEX_Iso;
				tdGridViewIsoLines.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickGridToolViewIsoLines);
				_gArchitectCategoryTools.CategoryTools.Add(tdGridViewIsoLines);

				toolGuid = new Guid("12d089e7-54d8-4248-ad51-128726bacb1a");
				tdHeatFlowArrow = new ToolsData(toolGuid);
				tdHeatFlowArrow.ToolType = ToolsData.TypeOfTool.CommandButton;
				tdHeatFlowArrow.ToolName = ResourceHelper.GetString("strToolBoxHeatFlowArrow");
				tdHeatFlowArrow.ToolTipText = tdHeatFlowArrow.ToolName;
				tdHeatFlowArrow.ToolImageIndex = ICON_INDEX_HeatFlowArrow;
				tdHeatFlowArrow.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickHeatFlowArrow);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(tdHeatFlowArrow);

				toolGuid = new Guid("f1e2d3c4-b5a6-4978-8a9b-0c1d2e3f4a5b");
				// The extra evaluation tool is stored in ExtraEvaluationTool.Tool rather than in a
				// local. Its image index comes from ExtraEvaluationTool.ImageIndex instead of an
				// ICON_ constant.
				ExtraEvaluationTool.Tool = new ToolsData(toolGuid);
				ExtraEvaluationTool.Tool.ToolType = ToolsData.TypeOfTool.CommandButton;
				ExtraEvaluationTool.Tool.ToolName = ResourceHelper.GetString("strToolBoxExtraEvaluation");
				ExtraEvaluationTool.Tool.ToolTipText = ExtraEvaluationTool.Tool.ToolName;
				ExtraEvaluationTool.Tool.ToolImageIndex = ExtraEvaluationTool.ImageIndex;
				ExtraEvaluationTool.Tool.ToolClickHandler = new ToolClickEventHandler(OnInsertCommandClickExtraEvaluation);
				iTdIndex = _gArchitectCategoryTools.CategoryTools.Add(ExtraEvaluationTool.Tool);

				// This block covers the seven category grid and display tools, including the heat
				// flow arrow and extra evaluation tools. For types 0, 4 and 5, all seven keep
				// their default setting.
				if (_iTypeOfProgram!=0 && _iTypeOfProgram!=4 && _iTypeOfProgram!=5)
				{
					tdAutomatic.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewMesh.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewColorNet.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewIsoLines.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdGridViewIso.ToolBarSetting = eToolBarSetting.SubToolBar;
					tdHeatFlowArrow.ToolBarSetting = eToolBarSetting.SubToolBar;
					ExtraEvaluationTool.Tool.ToolBarSetting = eToolBarSetting.SubToolBar;
				}

				// categoryName is read from the same resource key as the category caption. All
				// nineteen element types below are registered under that name, each with a
				// localized label.
				string categoryName = ResourceHelper.GetString("strCategoriePsiThermV2D");
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiDetailElement),ResourceHelper.GetString("strPsiDetail"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiNetElement),ResourceHelper.GetString("strNetRect"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiColorElement),ResourceHelper.GetString("strNetColor"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiIsoElement),ResourceHelper.GetString("strPsiIsoLines"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(HeatFlowColorElement),ResourceHelper.GetString("strFlowColor"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(HeatFlowIsoElement),ResourceHelper.GetString("strPsiHeatFlowIsoLines"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(HeatFlowArrowElement),ResourceHelper.GetString("strPsiHeatFlowArrows"));
                _plugInHost.RegisterBaseObjectType(categoryName, typeof(SuperElementPoly), ResourceHelper.GetString("strPsiNetPoly"));
                _plugInHost.RegisterBaseObjectType(categoryName, typeof(SuperCrossSecElement), ResourceHelper.GetString("strPsiCrossSec"));
                _plugInHost.RegisterBaseObjectType(categoryName, typeof(HeatSourceElement), ResourceHelper.GetString("strHeatSource"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(BoundaryElement),ResourceHelper.GetString("strBoundary"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(UValueSectionElement),ResourceHelper.GetString("strUValueSectionElement"));

				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiPrintBoxElement),ResourceHelper.GetString("strPrintBox"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(TemperatureLabel),ResourceHelper.GetString("strTemperaturLabelAtNode"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(ColorBarElement),ResourceHelper.GetString("strColorBar"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(MaterialLegendElement),ResourceHelper.GetString("strMaterialLegend"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(BoundaryLegendElement),ResourceHelper.GetString("strBoundaryLegend"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(PsiModuleSymbol),ResourceHelper.GetString("strPsiModuleSymbol"));
				_plugInHost.RegisterBaseObjectType(categoryName,typeof(EvaluationLineElement),ResourceHelper.GetString("strEvaluationLine"));

				//---- base properties ------------
				System.Drawing.Color colorFillNet = System.Drawing.Color.LightGray;
				System.Drawing.Color colorLineNet = System.Drawing.Color.Black;

                // Base properties are registered per element type and index. Several types get
                // more than one object under the same type and index, such as a type-specific
                // object plus a Filled2DProperties or Shape2DProperties.
                _plugInHost.RegisterBasePropertiesObject(new PsiDetailProperties(typeof(PsiDetailElement), 0));


				// The detail shape uses a light grey fill at alpha 100 of 255, about 39% opacity,
				// with a dotted black outline of width 0.18. FromArgb(255, colorLineNet) forces
				// the line colour to full opacity.
				Filled2DProperties prop0 = new Filled2DProperties(typeof(PsiDetailElement), 0 , Filled2DType.Shape);
				prop0.FillProps.FillStyle = FillStyle.Solid;
				prop0.FillProps.FillColor = System.Drawing.Color.FromArgb(100,colorFillNet.R,colorFillNet.G,colorFillNet.B);

				prop0.LineProps.Width = 0.18f;
				prop0.LineProps.PenStyle = PenStyle.Dot;
				prop0.LineProps.LineColor = System.Drawing.Color.FromArgb(255,colorLineNet);
				prop0.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(prop0);

				//PsiNetRect
				colorFillNet = System.Drawing.Color.OrangeRed;
				colorLineNet = System.Drawing.Color.OrangeRed;


				// SuperElementRect registers its super-element properties and a Poly-type
				// Filled2DProperties, keeping each object's constructor defaults except that
				// scaling is switched off.
				SuperElementBaseProperties ebProp = new SuperElementBaseProperties(typeof(SuperElementRect),0);
				_plugInHost.RegisterBasePropertiesObject(ebProp);

				Filled2DProperties prop3 = new Filled2DProperties(typeof(SuperElementRect),0 , Filled2DType.Poly);
				prop3.WithScaling = false;
				_plugInHost.RegisterBasePropertiesObject(prop3);

				//PsiNetPoly
				colorFillNet = System.Drawing.Color.YellowGreen;
				colorLineNet = System.Drawing.Color.YellowGreen;

				// The polygon and cross-section super-elements both get a solid Poly fill in
				// yellow-green at alpha 80 of 255, about 31% opacity. Their Filled2DProperties
				// companions use the Shape type with scaling off.
				ebProp = new SuperElementBaseProperties(typeof(SuperElementPoly),0);
				ebProp.Filled2DType = Filled2DType.Poly;
				ebProp.FillProps.FillStyle = FillStyle.Solid;
				ebProp.FillProps.FillColor = System.Drawing.Color.FromArgb(80,colorFillNet.R,colorFillNet.G,colorFillNet.B);
				_plugInHost.RegisterBasePropertiesObject(ebProp);

				Filled2DProperties prop4 = new Filled2DProperties(typeof(SuperElementPoly),0 , Filled2DType.Shape);
				prop4.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(prop4);

				colorFillNet = System.Drawing.Color.YellowGreen;
				colorLineNet = System.Drawing.Color.YellowGreen;

				ebProp = new SuperElementBaseProperties(typeof(SuperCrossSecElement),0);
				ebProp.Filled2DType= Filled2DType.Poly;
				ebProp.FillProps.FillStyle = FillStyle.Solid;
				ebProp.FillProps.FillColor = System.Drawing.Color.FromArgb(80,colorFillNet.R,colorFillNet.G,colorFillNet.B);
				_plugInHost.RegisterBasePropertiesObject(ebProp);

				prop4 = new Filled2DProperties(typeof(SuperCrossSecElement), 0 , Filled2DType.Shape);
				prop4.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(prop4);

				// The cross-section element, and the heat source element below, each get an extra
				// Shape2DProperties at index 0 next to their main properties object.
				Shape2DProperties lineProp = new Shape2DProperties(typeof(SuperCrossSecElement),0);
				_plugInHost.RegisterBasePropertiesObject(lineProp);
				
				//PsiHeatSource
				HeatSourceProperties hsEbProp = new HeatSourceProperties(typeof(HeatSourceElement),0);
				_plugInHost.RegisterBasePropertiesObject(hsEbProp);

				Shape2DProperties lineProp2 = new Shape2DProperties(typeof(HeatSourceElement),0);
				_plugInHost.RegisterBasePropertiesObject(lineProp2);


				//-------PsiBoundary--------
				int iBoundaryType = 0;
				// iBoundaryType matches the index the boundary tool groups passed to
				// AttachToBaseObjectType. Index 0 is inside, with a solid orange line of 0.25.
				// Index 1 is outside, with a solid blue line of 0.5. Index 2 is free, with a
				// short-dash black line of 0.5. prop4 and prop5 are new objects for each index.
				BoundaryPropertries prop5 = new BoundaryPropertries(typeof(BoundaryElement),iBoundaryType, BoundaryType.inside);
				_plugInHost.RegisterBasePropertiesObject(prop5);

				prop4 = new Filled2DProperties(typeof(BoundaryElement), iBoundaryType, Filled2DType.Shape);
				prop4.LineProps.LineColor = System.Drawing.Color.Orange;
				prop4.LineProps.PenStyle = PenStyle.Solid;
				prop4.LineProps.Width=0.25f;
				prop4.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(prop4);

				iBoundaryType = 1;
				prop5 = new BoundaryPropertries(typeof(BoundaryElement), iBoundaryType,BoundaryType.outside);
				_plugInHost.RegisterBasePropertiesObject(prop5);

				prop4 = new Filled2DProperties(typeof(BoundaryElement), iBoundaryType, Filled2DType.Shape);
				prop4.LineProps.LineColor = System.Drawing.Color.Blue;
				prop4.LineProps.PenStyle = PenStyle.Solid;
				prop4.LineProps.Width=0.5f;
				prop4.WithScaling = false;
				plugInHost.RegisterBasePropertiesObject(prop4);

				iBoundaryType = 2;
				prop5 = new BoundaryPropertries(typeof(BoundaryElement), iBoundaryType, BoundaryType.free);
				_plugInHost.RegisterBasePropertiesObject(prop5);

				prop4 = new Filled2DProperties(typeof(BoundaryElement), iBoundaryType, Filled2DType.Shape);
				prop4.LineProps.LineColor =  System.Drawing.Color.Black;
				prop4.LineProps.PenStyle = PenStyle.ShortDash;
				prop4.LineProps.Width=0.5f;
				prop4.WithScaling=false;
				plugInHost.RegisterBasePropertiesObject(prop4);

				//------ U-Value-Section  base properties
				UValueSectionProperties uvProp = new UValueSectionProperties(typeof(UValueSectionElement), 0);
				// U-value sections default to a solid white fill.
				uvProp.FillProps.FillStyle = FillStyle.Solid;
				uvProp.FillProps.FillColor = System.Drawing.Color.White;
				_plugInHost.RegisterBasePropertiesObject(uvProp);

				//----- module symbol
				PsiModuleProperties pmProp =new PsiModuleProperties(typeof(PsiModuleSymbol),0);
				// The module symbol registers only its PsiModuleProperties, at index 0.
				_plugInHost.RegisterBasePropertiesObject(pmProp);

				//Texts
				TemperatureLabelProperties tlProp=new TemperatureLabelProperties();
				// TemperatureLabelProperties is built without arguments. The TextProperties that
				// follow belong to TemperatureLabel at index 0 and set its world text height to
				// 2.5.
				_plugInHost.RegisterBasePropertiesObject(tlProp);
	
				TextProperties textProp = new TextProperties(typeof(TemperatureLabel), 0);
				textProp.TextData.WorldHeight =2.5;
				_plugInHost.RegisterBasePropertiesObject(textProp);

				//------Print-Box base propert
				Filled2DProperties printProperty= new Filled2DProperties(typeof(PsiPrintBoxElement),0,Filled2DType.Poly);
				printProperty.FillProps.FillStyle = FillStyle.Solid;
				printProperty.FillProps.FillColor = System.Drawing.Color.Silver;
				// The print box properties are built as Poly and then switched to Rect, so Rect is
				// the type that gets registered, with a solid silver fill and scaling off.
				printProperty.Filled2DType = Filled2DType.Rect;
				printProperty.WithScaling=false;
				_plugInHost.RegisterBasePropertiesObject(printProperty);
				//------Color-Bar base properties
				ColorBarProperties cblProp= new ColorBarProperties(typeof(ColorBarElement),0);
				// The colour bar, material legend and boundary legend each register one properties
				// object at index 0, the same index their tool groups attach with.
				_plugInHost.RegisterBasePropertiesObject(cblProp);

				//------Material-Legend base properties
				MaterialLegendProperties mlProp= new MaterialLegendProperties(typeof(MaterialLegendElement),0);
				_plugInHost.RegisterBasePropertiesObject(mlProp);

				//------Boundary-Legend base properties
				BoundaryLegendProperties blProp= new BoundaryLegendProperties(typeof(BoundaryLegendElement),0);
				_plugInHost.RegisterBasePropertiesObject(blProp);

				//------Evaluation-Line base properties
				EvaluationLineProperties elProp= new EvaluationLineProperties(typeof(EvaluationLineElement),0);
				// The default caption of the evaluation line comes from the Strings resource
				// class, as do the module I/O texts below, rather than from ResourceHelper.
				elProp.SectionCaption = Strings.strEvaluationLineCaption;
				elProp.SectionNumber = "";

				
				_plugInHost.RegisterBasePropertiesObject(elProp);

				//input/output CY FileInfo
				IORegister _moduleBB2IORegister = new IORegister(Strings.strModuleBB2FileDescription);
				// The module register starts with every loader registered for CyFileType.Script.
				// Its default path comes from PsiModuleSymbol.GetPath for the reference
				// calculation type. UpdateSupportedFileTypes is called only after the loaders and
				// the path have been added.
				_moduleBB2IORegister.Loaders.AddRange(IOManager.IORegistry[CyFileType.Script].Loaders);
				int defPathIndex = _moduleBB2IORegister.DefaultPaths.AddPath(PsiModuleSymbol.GetPath(ePsiThermModuleCalcType.reference));
				_moduleBB2IORegister.UpdateSupportedFileTypes();
				_moduleBB2IORegister.FileDetailsFormat = Strings.strModuleBB2Format;
				_moduleBB2IORegister.UnknownFormat = Strings.strModuleBB2Unknown;
				// The value returned by IORegistry.Add is kept in m_oModuleBB2IORegister.
				m_oModuleBB2IORegister = IOManager.IORegistry.Add(_moduleBB2IORegister);


				//define category specific menu --------
				PlugInMenuEntry menuDxxTools4 = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermSettings")//Settings
                    , MenuCategories.Settings, SubMenuCategories.SettingsUserPlugIns,
					new MenuEntryEventHandler(this.OnSettingsCategory));
				// The settings entry goes into the Settings menu and opens through
				// OnSettingsCategory.
				_plugInHost.MenuAddEntry(menuDxxTools4);

				PlugInMenuEntry menuDxxTools1 = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermUtilitie")
                    ,MenuCategories.File, SubMenuCategories.FileUserPlugIns,
					new MenuEntryEventHandler(this.OnOpenPSIModuleFile));
				// Three File menu entries follow. OnOpenPsiBBReportFactory and OnOpenBB2Model are
				// also attached to View menu entries with the same captions, so each can be
				// started from two menus.
				_plugInHost.MenuAddEntry(menuDxxTools1);

				PlugInMenuEntry menuDxxTools2 = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermImportBB2")
                    , MenuCategories.File, SubMenuCategories.FileUserPlugIns,
					new MenuEntryEventHandler(this.OnOpenBB2Model));
				_plugInHost.MenuAddEntry(menuDxxTools2);

				PlugInMenuEntry menuDxxTools3 = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermGenerateModule")
                    , MenuCategories.File, SubMenuCategories.FileUserPlugIns,
					new MenuEntryEventHandler(this.OnOpenPsiBBReportFactory));
				_plugInHost.MenuAddEntry(menuDxxTools3);

				PlugInMenuEntry _menuDxBar = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermGenerateModule"), 
					MenuCategories.View, SubMenuCategories.ViewWindows,
					new MenuEntryEventHandler(this.OnOpenPsiBBReportFactory));
				_plugInHost.MenuAddEntry(_menuDxBar);

				PlugInMenuEntry _menuDxBar2 = new PlugInMenuEntry(this,
					ResourceHelper.GetString("strMenuTextPSIThermImportBB2"), 
					MenuCategories.View, SubMenuCategories.ViewWindows,
					new MenuEntryEventHandler(this.OnOpenBB2Model));
				_plugInHost.MenuAddEntry(_menuDxBar2);

				// The category is handed over here, after every tool, sub-tool and toolbar setting
				// above has been set on its tree.
				_plugInHost.CategoryAddTools(_gArchitectCategoryTools);
				// The main project-start category uses the same caption as the tool category and
				// starts through PsiTherm_projectStartCategorieEventHandler.
				ProjectStartCategorie oCategorie = new ProjectStartCategorie(ResourceHelper.GetString("strCategoriePsiThermV2D"),20,true);
				oCategorie.projectStartCategorieEventHandler += new ProjectStartCategorieEventHandler(this.PsiTherm_projectStartCategorieEventHandler);
				_plugInHost.AddProjectStartCategorie(oCategorie);
				// Both extra start categories depend on am. A value above 5 adds both the BB2 and
				// the own-model categories, exactly 5 adds only the own-model category, and 4 or
				// less adds neither.
				if (am>5) //new BB2-ModuleType
				{
					ProjectStartCategorie oCategorieB = new ProjectStartCategorie(Strings.strModuleTypBB2,20,true);
					oCategorieB.projectStartCategorieEventHandler += new ProjectStartCategorieEventHandler(this.OnNewProjectStartBB2Model);
					_plugInHost.AddProjectStartCategorie(oCategorieB);
				}
				if (am>4) //new Own-ModuleType
				{
					ProjectStartCategorie oCategorieB = new ProjectStartCategorie(Strings.strModuleTypOwn,20,true);
					oCategorieB.projectStartCategorieEventHandler += new ProjectStartCategorieEventHandler(this.OnNewProjectStartOwnModel);
					_plugInHost.AddProjectStartCategorie(oCategorieB);
				}
				// UpdateCategoryTools runs after the category has been given to the host, so it
				// acts on tools that are already registered.
				UpdateCategoryTools();

				// The static table is assigned before LoadFromXML runs. If loading throws, the
				// general catch logs the error and s_boundary4108Table keeps pointing at this
				// instance.
				s_boundary4108Table = new Boundary4108Table();
				s_boundary4108Table.LoadFromXML();				
			}
			catch(LicenseExpiredException ex)
			{
				// C# requires this specific catch to come before the general one. It passes the
				// failed license check on to the host instead of letting the general catch log it.
				throw ex;
			}
			catch(Exception ex)
			{
				// Any other failure is logged with its stack trace only. Initialize then returns
				// normally, so the host sees no error and setup simply ends at the step that
				// threw.
				Logging.Log(this,ex.StackTrace, LoggingType.Error);
			}
		}
        #endregion
    }
}
