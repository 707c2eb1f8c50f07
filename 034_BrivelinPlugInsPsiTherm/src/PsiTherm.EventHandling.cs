/*
 * Connects the PsiTherm plug-in to host application events. It builds property dialog pages for
 * the plug-in's element property types. When a view is activated, it either prepares the PsiTherm
 * detail view or switches back to the document viewer, and in either case enables or disables the
 * PsiTherm tools. It also answers toolbar tooltip requests, proposes a default file name for
 * unnamed documents, warns when symbols holding PsiTherm elements are copied, and pushes
 * element-creation tools onto a document's tool stack. The detail view is recognised by comparing
 * a view manager's key with VIEMAN_PSIDETAIL_GUID. Several handlers share bq (filled by
 * RegisterToolBox whenever it is null), toolsActivated and the static dontShow flag on
 * ShowMessagePsiThemSymbol.
 */
using System;
using System.ComponentModel;
using Infragistics.Shared;
using Infragistics.Win;
using Torvolio.CyCore;
using CyCore_Application=Torvolio.CyCore.Application;
using CyCore_BaseObject=Torvolio.CyCore.BaseObject;
using CyCore_BaseObjectEventArgs=Torvolio.CyCore.BaseObjectEventArgs;
using CyCore_BaseProperties=Torvolio.CyCore.BaseProperties;
using CyCore_BFoil=Torvolio.CyCore.BFoil;
using CyCore_BGroup=Torvolio.CyCore.BGroup;
using CyCore_BView2D=Torvolio.CyCore.BView2D;
using CyCore_Collections_BaseObjectCollList=Torvolio.CyCore.Collections.BaseObjectCollList;
using CyCore_Collections_IIBaseObjectEnumerator=Torvolio.CyCore.Collections.IIBaseObjectEnumerator;
using CyCore_Collections_IIViewEnumerator=Torvolio.CyCore.Collections.IIViewEnumerator;
using CyCore_Collections_V2DObjectCollList=Torvolio.CyCore.Collections.V2DObjectCollList;
using CyCore_Collections_IV2DObjectEnumerator=Torvolio.CyCore.Collections.IV2DObjectEnumerator;
using CyCore_Document=Torvolio.CyCore.Document;
using CyCore_DocumentEventArgs=Torvolio.CyCore.DocumentEventArgs;
using CyCore_Graphics2D_BSymbol=Torvolio.CyCore.Graphics2D.BSymbol;
using CyCore_IView=Torvolio.CyCore.IView;
using CyCore_Licensing_ILicenseComponent=Torvolio.CyCore.Licensing.ILicenseComponent;
using CyCore_Licensing_ILicenseComponentDialog=Torvolio.CyCore.Licensing.ILicenseComponentDialog;
using CyCore_PlugIn_CategoryToolsData=Torvolio.CyCore.PlugIn.CategoryToolsData;
using CyCore_Tools_Tool=Torvolio.CyCore.Tools.Tool;
using CyCore_Tools_ToolPolygon=Torvolio.CyCore.Tools.ToolPolygon;
using CyCore_Tools_ToolRectangle=Torvolio.CyCore.Tools.ToolRectangle;
using CyCore_ViewEventArgs=Torvolio.CyCore.ViewEventArgs;
using CyCore_ViewMap2D=Torvolio.CyCore.ViewMap2D;
using CyCore_ViewMapGeo=Torvolio.CyCore.ViewMapGeo;
using CyCore_ViewMan=Torvolio.CyCore.ViewMan;
using CyCore_ViewManGraphics=Torvolio.CyCore.ViewManGraphics;
using CyGUI_Base_AddDialogPagesEventArgs=Torvolio.CyGUI.Base.AddDialogPagesEventArgs;
using CyGUI_Base_CyDialogData=Torvolio.CyGUI.Base.CyDialogData;
using CyGUI_Base_CyDialogPage=Torvolio.CyGUI.Base.CyDialogPage;
using CyGUI_Base_CyPageNode=Torvolio.CyGUI.Base.CyPageNode;
using CyPlugIn_IPlugIn=Torvolio.CyPlugIn.IPlugIn;
using CyPlugIn_MDIParentToolEventHandlerArgs=Torvolio.CyPlugIn.MDIParentToolEventHandlerArgs;
using CyPlugIn_eMDIParentToolEventHandlerTyp=Torvolio.CyPlugIn.eMDIParentToolEventHandlerTyp;
using CyUtil_IO_CyFileType=Torvolio.PrilaZo.IO.CyFileType;
using CyUtil_IO_IORegister=Torvolio.PrilaZo.IO.IORegister;
using CyUtil_IO_IOManager=Torvolio.PrilaZo.IO.IOManager;
using CyUtil_Logging=Torvolio.PrilaZo.Logging;
using CyUtil_LoggingType=Torvolio.PrilaZo.LoggingType;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.ColorBar;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm.Elements.Pages;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Properties;
using Brivelin.PlugIns.PsiTherm.Utils;
using Brivelin.PlugIns.PsiTherm.V2D;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm
{
	// ReSharper disable once InconsistentNaming
	public partial class PsiTherm :
		CyPlugIn_IPlugIn,
		CyCore_Licensing_ILicenseComponent,
		CyCore_Licensing_ILicenseComponentDialog,
		IPsiTherm
    {
		/// <summary>
		/// The licence key of the plug-in. It is hidden in the assembly (hidden string 38408) and is
		/// not decoded here, so it stays 0: no key is made.
		/// </summary>
		internal static UInt64 LicenseKey { get; }

		#region Event Handling

		/// <summary>
		/// Picks the dialog page by testing the sender's runtime type. The first three tests form
		/// an else-if chain, so at most one of those three pages is added. Every later test is a
		/// separate if that runs regardless of earlier matches. A sender of none of these types
		/// adds nothing.
		/// </summary>
		private void AddDialogPages(object sender, CyGUI_Base_AddDialogPagesEventArgs e)
		{
			//Shape2DProperties
			if (sender is Shape2DProperties)
			{
				// The preceding is-test guarantees this as-cast yields a non-null reference.
				Shape2DProperties prop = sender as Shape2DProperties;

				var page = new Elements.Pages.Shape2DPage();
				// Binds the page to the sender's property object before images and caption are
				// set.
				page.SetDataReference(prop);
				// ReSharper disable StringLiteralTypo
				page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38412), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38445), 32);
				// ReSharper restore StringLiteralTypo
				page.Text = ResourceHelper.GetString(MyString.d(38478));

				// Every branch places its page the same way: it goes under the supplied parent
				// node if there is one, and otherwise at the top level of the page container.
				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}
			else if (sender is HeatSourceProperties)
			{
				HeatSourceProperties prop = sender as HeatSourceProperties;

				var page = new Elements.Pages.HeatSourceElementPage();
				page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38481), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38520), 32);
				// ReSharper restore StringLiteralTypo
				page.Text = ResourceHelper.GetString(MyString.d(38559));

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}
			else if (sender is SuperElementBaseProperties)
			{
				SuperElementBaseProperties prop = sender as SuperElementBaseProperties;

				var page = new Elements.Pages.SuperElementPage();
				page.SetDataReference(prop);
				// ReSharper disable StringLiteralTypo
				page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38606), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38649), 32);
				// ReSharper restore StringLiteralTypo
				page.Text = ResourceHelper.GetString(MyString.d(38692));

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}

			//BoundaryProperties
			if (sender is BoundaryPropertries)
			{
				BoundaryPropertries prop = sender as BoundaryPropertries;

				var page = new Elements.Pages.BoundaryElementPage();
				page.SetDataReference(prop);
				// ReSharper disable StringLiteralTypo
				page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38729), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38764), 32);
				// ReSharper restore StringLiteralTypo
				page.Text = ResourceHelper.GetString(MyString.d(38799));

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}

			//PsiDetailProperties
			if (sender is PsiDetailProperties)
			{
				PsiDetailProperties prop = sender as PsiDetailProperties;

				var page = new Elements.Pages.PsiDetailPage();
				page.SetDataReference(prop);
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38842), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38867), 32);
                page.Text = ResourceHelper.GetString(MyString.d(38896));

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}
			//PsiModulProperties
			if (sender is PsiModuleProperties)
			{
				// Here the sender is one of the PsiModuleProperties types, and the page is added
				// in addition to any page from the earlier tests.
				var prop = sender as PsiModuleProperties;

				// If FindPsiDetailElement returns null, the null-conditional makes the comparison false, so the
				// page is built in non-module mode.
				var isModule =
					bq.FindPsiDetailElement()
					?.PsiProps.Modus == ePsiThermModus.psiTherm_Module;
				// The module flag is fixed in the constructor, before the data reference is set,
				// so the page's mode depends on the detail element found at the moment the dialog
				// is built.
				var page = new Elements.Pages.PsiModuleElementPage(isModule);
				page.SetDataReference(prop);
				// Unlike the other branches, this page takes its images and caption from compiled
				// resources rather than from ResourceHelper lookups.
				page.TreeImage = Properties.Resources.Module16;
				page.ListImage = Properties.Resources.Module32;
				page.Text = Resources.Strings.strModuleProperties;

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}

			//Section U-Value
			if (sender is UValueSectionProperties)
			{
				UValueSectionProperties prop = sender as UValueSectionProperties;

				// The U-value section page uses a different caption source for its text than it
				// uses for its images.
				var page = new Elements.Pages.UValueSectionPage();
				page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38941), 16);
				page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38982), 32);
                page.Text = ResourceHelper.GetString(MyString.d(2762));

				// ReSharper restore StringLiteralTypo
				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(page);
				}
				else
				{
					e.PageContainer.PageNodes.Add(page);
				}
			}

            #region Evaluation

            //EvaluationLineProperties
            if (sender is EvaluationLineProperties)
            {
                EvaluationLineProperties prop = sender as EvaluationLineProperties;

                var page = new EvaluationLinePage();
                page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(39027), 16);
                page.ListImage = ResourceHelper.LoadBitmap(MyString.d(39070), 32);
                // ReSharper restore StringLiteralTypo
                page.Text = Brivelin.PlugIns.PsiTherm.Resources.Strings.strEvaluationLine;

                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(page);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(page);
                }
            }

            //Colorbar
            if (sender is ColorBarProperties)
            {
                ColorBarProperties prop = sender as ColorBarProperties;

                var page = new ColorBarPage();
                page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(38941), 16);
                page.ListImage = ResourceHelper.LoadBitmap(MyString.d(38982), 32);
                page.Text = ResourceHelper.GetString(MyString.d(4143));
                // ReSharper restore StringLiteralTypo
                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(page);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(page);
                }
            }

            //Material Legend
            if (sender is MaterialLegendProperties)
            {
                MaterialLegendProperties prop = sender as MaterialLegendProperties;

                var page = new MaterialLegendPage();
                page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(39117), 16);
                page.ListImage = ResourceHelper.LoadBitmap(MyString.d(39162), 32);
                page.Text = ResourceHelper.GetString(MyString.d(4367));
                // ReSharper restore StringLiteralTypo
                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(page);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(page);
                }
            }

            //Boundary Legend
            if (sender is BoundaryLegendProperties)
            {
                BoundaryLegendProperties prop = sender as BoundaryLegendProperties;

                var page = new BoundaryLegendPage();
                page.SetDataReference(prop);
                // ReSharper disable StringLiteralTypo
                page.TreeImage = ResourceHelper.LoadBitmap(MyString.d(39205), 16);
                page.ListImage = ResourceHelper.LoadBitmap(MyString.d(39250), 32);
                page.Text = ResourceHelper.GetString(MyString.d(4609));
                // ReSharper restore StringLiteralTypo
                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(page);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(page);
                }
            }

            #endregion

        }
		private void OnFileFolderCancel(CancelEventArgs e)
		{
		}
		/// <summary>
		/// Runs on every view activation. The null checks on the view, its map and its manager
		/// leave silently, without enabling or disabling any tools.
		/// </summary>
		private void OnViewActivated(CyCore_ViewEventArgs e)
		{
			try
			{
                // ReSharper disable StringLiteralTypo
                if (e.View == null)
                {
                    return;
                }

				var viewMap=e.View.ViewMap;
				if (viewMap == null)
				{
					return;
				}

				var viewMan = viewMap.ViewMan;
				if (viewMan == null)
				{
					return;
				}

				// Only a view manager whose key equals the detail GUID counts as a PsiTherm detail
				// view. Every other key takes the else branch, which disables the tools.
				if (viewMan.ViewManKey == VIEMAN_PSIDETAIL_GUID)
				{
					CyCore_BFoil foil = viewMap.ViewFoil;
					// Looks for an existing detail element among the objects on the view's foil.
					PsiDetailElement psiDetailElement = PsiDetailElement.Find(foil.BaseObjectList);

					if (psiDetailElement == null)
					{
						// A detail view with no detail element on its foil gets its initial base
						// data created, and the search is then run again to pick up the new
						// element.
						CreateInitialBasedataPsiDetailView(e.View.ViewName, e.View, viewMap as CyCore_ViewMapGeo, viewMan as CyCore_ViewManGraphics, foil as CyCore_BView2D, true);
						psiDetailElement = PsiDetailElement.Find(foil.BaseObjectList);
						// Runs only right after creation. Every object on the foil that implements
						// ISuperElement is re-parented to the new detail element, including any
						// that were on the foil before.
						foreach (var bo in foil.BaseObjectList)
						{
							if (bo is ISuperElement superElement)
							{
								superElement.ParentObj = psiDetailElement;
							}
						}
					}

					// The form is created on demand, as the tool events and the settings menu create it.
					if (bq == null)
					{
						RegisterToolBox();
					}

					// Binds the detail element's properties and the activated view, so this step
					// needs the element found or created above.
					bq.SetPsiDetailPropertiesReference(psiDetailElement.PsiProps, e.View);

					//Show Main control if not already
					CyCore_Application.MDIParent.ActivateToolboxItem(bq);

					// Tools are enabled on every detail view activation. The toolbar activation
					// below, however, is guarded by toolsActivated.
					EnablePsiThermTools(true);

					// toolsActivated makes the toolbar activation below happen only on the first detail view
					// activation after it was reset. Later activations skip it until a document is
					// opened again.
					if (!toolsActivated)
					{
						toolsActivated = true;
						object t;
						{
							// The category's tool object is looked up by category ID. When the
							// lookup returns null, toolsActivated stays true and no toolbar
							// activation happens.
							t = CyCore_Application.MDIParent.CategoryGetToolObject(_gArchitectCategoryTools.CategoryID);
						}
						if (t != null)
						{
							CyCore_Application.MDIParent.MainToolbarsManager_ActivatePluginTools(t);
						}
					}
				}
				else
				{
					//Activate DocViewer
					CyCore_Application.MDIParent.ActivateToolboxItemDocViewer();

					// Any non-detail view disables the PsiTherm tools, so the tool state follows
					// whichever view is active.
					EnablePsiThermTools(false);
				}
                // ReSharper restore StringLiteralTypo
			}
			catch(Exception exc)
			{
				// Only the stack trace is logged, not the exception message.
				CyUtil_Logging.Log(this, exc.StackTrace, CyUtil_LoggingType.Error);
			}

		}
		private void OnViewDeactivated(CyCore_ViewEventArgs e)
		{

		}
		/// <summary>
		/// Handles toolbar tool events by their typ value. RegisterToolBox runs first whenever bq
		/// is null, so every event type goes through it.
		/// </summary>
		private void OnToolbarsMan_ToolUsing(CyPlugIn_MDIParentToolEventHandlerArgs e)
		{
			try
			{
				if(bq == null)
				{
					RegisterToolBox(); 
				}	
			
				// For UnSynchronized events, the tools are disabled only when an active view
				// manager exists and its key differs from the detail GUID. When there is no active
				// view manager, the tool state is left unchanged.
				if(e.typ == CyPlugIn_eMDIParentToolEventHandlerTyp.UnSynchronized)
				{
					if(CyCore_Application.ActiveViewMan != null)
					{
						if(CyCore_Application.ActiveViewMan.ViewManKey != VIEMAN_PSIDETAIL_GUID )
						{
							EnablePsiThermTools(false);
						}
					}
				}
				if(e.typ == CyPlugIn_eMDIParentToolEventHandlerTyp.GetTooltip)
				{
                    // ReSharper disable StringLiteralTypo
                    string stooltip = e.eventTool.ToString().ToLower();
					string s2 = MyString.d(39301);
					s2 = s2.ToLower();
					// The special tooltip needs both a substring match and al below 5. For
					// example, with a match and al equal to 5, this branch is skipped and the
					// fallback tooltip below is used.
					if (stooltip.IndexOf(s2, 0) >= 0 &&  al < 5)
					{
						e.resultObject = ResourceHelper.GetString(MyString.d(39349));
					}
                    // ReSharper restore StringLiteralTypo
                    if (e.resultObject == null)
					{
						e.resultObject = ResourceHelper.GetString(MyString.d(39386));
					}
				}
			}
			catch(Exception exc)
			{
				CyUtil_Logging.Log(this, exc.StackTrace, CyUtil_LoggingType.Error);
			}

		}
		private void OnDocumentSelected(CyCore_DocumentEventArgs e)
		{

		}

	    

		//Anzahl der Doppelsymbole auswerten und ggf warning dialog anzeigen=> Doppelwärmebrück vermeiden!
	    private void HeatBridgesCheck()
	    {
            // Counts 2D view maps across all open documents, not the documents themselves. For
            // example, one document with two 2D views gives a count of 2 and triggers the warning,
            // while a single document with one 2D view does not. DocList entries that aren't
            // Documents are skipped.
            var count = 0;
	        foreach (object b in CyCore_Application.DocList)
	        {
	            if (b is CyCore_Document doc)
	            {
	                foreach (var item in doc.Views)
	                {
	                    if (item.ViewMap is CyCore_ViewMap2D)
	                    {
	                        count++;
	                    }
	                }
	            }
	        }

	        if (count > 1)
	        {
	            var r = MessageBox.Show(Resources.Strings.strWarningCountHeatBridges, Resources.Strings.strTitleCountHeatBridges, MessageBoxButtons.OK, MessageBoxIcon.Warning);
	        }
	    }


		private void OnDocumentModified(CyCore_DocumentEventArgs e)
		{
			try
			{
				// Both null-conditionals make a missing bq or a missing detail element yield null,
				// and the module check below then simply fails.
				PsiDetailElement psiDetailElement=bq?.FindPsiDetailElement();
				ePsiThermModus? modus = psiDetailElement?.PsiProps.Modus;

				#region Creating FileName

				if (e != null && e.Document != null)
				{
					// A default name is proposed only while the document has no file name, so a
					// document that already has a name is never renamed here.
					if (string.IsNullOrEmpty(e.Document.DocumentFileName))
					{
						PsiDetailElement det=GetActivePsithermObject();
						if (det != null)
						{
							if (det.PsiProps != null)
							{
								// UserFileNameChange is called when either the position number or
								// the first name is empty. The name is then formatted from
								// whatever the two fields hold afterwards.
								if (string.IsNullOrEmpty(det.PsiProps.GenePosNum) || string.IsNullOrEmpty(det.PsiProps.GenePosName1))
								{
									UserFileNameChange(det.PsiProps);
								}

								string docName = string.Format(MyString.d(39425), det.PsiProps.GenePosNum, det.PsiProps.GenePosName1);
								// Invalid path characters are stripped and the result is trimmed,
								// so a name made only of whitespace ends up with length zero and
								// sets no file name.
								docName = PsiThermUtils.RemoveInvalidPathCharacters(docName);
								docName = docName.Trim();

								// In module mode, the child module's name and description are
								// copied from the detail properties, but only into fields that are
								// still empty, so values entered by the user are kept.
								if (psiDetailElement?.PsiProps.Modus == ePsiThermModus.psiTherm_Module)
								{
									PsiModuleElement partner=psiDetailElement.GetChildPsiModuleElement();
									if (partner != null)
									{
										PsiModuleProperties prop=partner.PsiModuleProperties;
										if (prop == null)
										{
											// When the module element has no property object, a
											// new one is created with the module element type and
											// 0 and added to the element's Properties. Its name
											// and description are then filled below.
											prop= new PsiModuleProperties(typeof(PsiModuleElement), 0);
                                            // ReSharper disable once RedundantAssignment
                                            int add = partner.Properties.Add(prop);
                                        }
										if (string.IsNullOrEmpty(prop.Name))
										{
											prop.Name = det.PsiProps.GenePosNum;
										}
										if (string.IsNullOrEmpty(prop.Description))
										{
											prop.Description = det.PsiProps.GenePosName1;
										}
									}
								}

								//PsiDetail & Module
								if (docName.Length > 0)
								{
									CyUtil_IO_IORegister reg = CyUtil_IO_IOManager.IORegistry[CyUtil_IO_CyFileType.cyFile];
									// Uses the last used path for the file type if there is one,
									// and otherwise the user path. If both are empty, the method
									// returns without naming the document.
									string path = (!string.IsNullOrEmpty(reg.DefaultPaths.LastUsedPath) ? reg.DefaultPaths.LastUsedPath : reg.DefaultPaths.UserPath);
									if (string.IsNullOrEmpty(path))
									{
										return;
									}
									e.Document.DocumentFileName = string.Format(MyString.d(39610), path, docName);
								}
							}
						}
					}

				}

				#endregion

			}
			catch
			{
			}
		}
		/// <summary>
		/// Reacts only to the IsBeingCopied description. A copied symbol that directly contains a
		/// PsiTherm element shows the notice dialog unless it has been suppressed.
		/// </summary>
		private void OnDocBaseObjectModified(CyCore_Document doc, CyCore_BaseObjectEventArgs e)
		{
			try
			{  
				if (e.Description == Torvolio.CyCore.BaseObjectEventDescription.IsBeingCopied)
				{
					if (e.Sender is PsiModuleSymbol)
					{
						return; // Fall für Module Details ausfiltern.
					}

					CyCore_Graphics2D_BSymbol symbol=e.Sender as CyCore_Graphics2D_BSymbol;
					if (symbol != null)
					{
                        //Gruppe auf PsiTherm Symbol untersuchen:
                        bool containsPsiDetailSymbol=false;    
                        // Only the symbol's direct V2DObjects are checked, and the loop stops at
                        // the first PsiTherm element it finds.
                        foreach (object o in symbol.V2DObjects)
					    {
					        if (o is IV2DPsiThermElement)
					        {
					            containsPsiDetailSymbol=true;
					            break;
					        }
					    }

					    if (containsPsiDetailSymbol)
					    {
					        // dontShow is static, so once it is set, the dialog is suppressed for
					        // every later copy in the same process.
					        if (!ShowMessagePsiThemSymbol.dontShow)
					        {
					            using (ShowMessagePsiThemSymbol messagePsiThemSymbol = new ShowMessagePsiThemSymbol())
					            {
					                DialogResult dr = messagePsiThemSymbol.ShowDialog();
					            }
					        }
					    }
					}
				}
			}
			catch
			{
			}
		}
		private void OnViewHelp(CyCore_IView view)
		{
            try
			{
                string helpFile = Resources.Strings.strManualShortFilename;
				// Opens the manual's table of contents with the MDI form as owner. The file name
				// comes from localised resources.
				Help.ShowHelp(Torvolio.CyCore.Application.MDIForm, helpFile, HelpNavigator.TableOfContents);
			}
			catch
			{

			}
		}
        private void OnToolEvent(CyCore_IView view, Guid id)
        {
            try
            {
                // Each tool event first repeats the 2D view count check, which can show the
                // warning again, and then runs IsAccess for the view.
                HeatBridgesCheck();
	            bool acc = IsAccess(view);
                
            }
            catch (Exception exc)
            {
                CyUtil_Logging.Log(this, exc.StackTrace, CyUtil_LoggingType.Error);
            }
        }
	    private void OnToolEvenCreateSurface(CyCore_IView view, Guid id)
	    {
	        try
	        {
            }
	        catch (Exception exc)
	        {
	            CyUtil_Logging.Log(this, exc.StackTrace, CyUtil_LoggingType.Error);
	        }
	    }

	    /// <summary>
	    /// Creates 2D Faces from PsiTherm Elements via ToolEvent "CreateT and E Wall" 
	    /// </summary>
	    /// <param name="view"></param>
	    /// <param name="id"></param>
	    private static void OnToolEvenCreateTEwall(CyCore_IView view, Guid id)
	    {
	        try
	        {
	            // Nothing happens unless the view is non-null, is a graphic view and has a
	            // document. Each missing condition silently skips the push.
	            if (view != null)
	            {
	                if (view.IsGraphicView)
	                {
	                    if (view.Document != null)
	                    {
	                        // Builds a rectangle-based surface creation tool on the view's active
	                        // foil, with convex rectangles and the boundary tooltip text.
	                        CyCore_Tools_Tool tcreate = new ToolCreateElementsCreateSurface(view.Document, view.ActiveFoil, Resources.Strings.strTTCreateSurfaceBoundary, 2,
	                            CyCore_Tools_ToolRectangle.RectType.tConvex);
	                        view.Document.ToolStack.Push(tcreate, true);
                    }
	            }
	            }
	        }
	        catch (Exception exc)
	        {
	            // The method is static and has no instance, so the log entry has null as its
	            // source.
	            CyUtil_Logging.Log(null, exc.StackTrace, CyUtil_LoggingType.Error);
	        }
	    }

        private static void OnToolEvenCreateU(CyCore_IView view, Guid id)
	    {
	        try
	        {
	            if (view != null)
	            {
	                if (view.IsGraphicView)
	                {
	                    if (view.Document != null)
	                    {
	                        // Same guards as the T-and-E wall handler, but this builds a polygon
	                        // tool that takes a closed polyline, with the U-value tooltip text.
	                        CyCore_Tools_Tool tcreate = new ToolCreateElementsCreateSurfaceWithU(view.Document, view.ActiveFoil, Resources.Strings.strTTCreateSurfaceWithU,
	                            CyCore_Tools_ToolPolygon.PolyType.tClosedPolyline);
	                        view.Document.ToolStack.Push(tcreate, true);
	                    }
	                }
	            }
	        }
	        catch (Exception exc)
	        {
	            CyUtil_Logging.Log(null, exc.StackTrace, CyUtil_LoggingType.Error);
	        }
	    }

	    #endregion

    }
}
