/*
 * Persists the main window's toolbar, recently used material, tiling, tab and URL state into the
 * MDI parent's configuration category, and routes clicks on plugin-defined tools to their
 * registered handlers. SaveLayoutData writes its settings into numbered sub-categories under one
 * parent category and then passes that category to the MRU path writer. ClickCategoryTool parses
 * the clicked tool's key as a Guid and resolves it against the ay dictionary of CategoryToolsData,
 * either as a category itself or as a tool one, two or three levels deep in its CategoryTools and
 * SubOrHowTools trees. Right clicks only reach right-click handlers. Other clicks also make the
 * matching tools visible and enabled, collecting them in av or au, before raising the click
 * handlers through RaiseToolClickEvent.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;

namespace Brivelin.ZenlaFen
{
	public partial class MDIParent : System.Windows.Forms.Form, CyCore.IMDIParent
	{
		#region Methods

		#region Private

		#region --- Common ---

		/// <summary>
		/// Writes the current layout under the MDIParentPath category, fetched through its indexer
		/// with true; if that lookup yields null, nothing at all is saved.
		/// </summary>
		private void SaveLayoutData()
		{
			CyConfigCategory		mdiParentCategory	= GlobalConfig.Categories[MDIParentPath, true];
			if(mdiParentCategory!=null)
			{
				// Clears the options held directly on the parent category. The toolbar, toolbar
				// item and material values below live in numbered sub-categories, written slot by
				// slot.
				mdiParentCategory.Options.Clear();

				CyConfigOption	rowOption, colOption, indexOption;

				#region Toolbar Items

				ListTool	toolbarItemsTool	= MainToolbarsManager.Tools[CyCore.ControlStr.TOOL_TOOLBARITEMS] as ListTool;
				if( toolbarItemsTool != null && toolbarItemsTool.ListToolItems != null )
				{
					// Each list item gets its own sub-category named ToolbarItemPath plus its
					// index, so the third item is stored under ToolbarItemPath + "2".
					if( toolbarItemsTool.ListToolItems.Count > 0 )
					{
						int iCounter = 0;
						foreach(ListToolItem toolbarItem in toolbarItemsTool.ListToolItems)
						{
							string	toolbarItemCategoryPath	= CyCore.BaseConfigStr.ToolbarItemPath + iCounter.ToString();
							CyConfigCategory	toolbarItemCategory = mdiParentCategory.Categories[toolbarItemCategoryPath,true];
							if(toolbarItemCategory!=null)
							{
								rowOption	= toolbarItemCategory.Options[CyCore.BaseConfigStr.ToolbarItemKeyPath, true];
								if(rowOption!=null)
								{
									// A value is assigned only when the fetched option already
									// holds a non-null Value, and an option with a null Value
									// keeps it. The same guard recurs for every toolbar and
									// material option below.
									if(rowOption.Value!=null)
										rowOption.Value	= toolbarItem.Key;
								}

								rowOption	= toolbarItemCategory.Options[CyCore.BaseConfigStr.ToolbarItemTextPath, true];
								if(rowOption!=null)
								{
									if(rowOption.Value!=null)
										rowOption.Value	= toolbarItem.Text;
								}
								// The counter advances only when the sub-category lookup
								// succeeded, so after a null lookup the next item reuses the same
								// number.
								iCounter++;
							}
						}
					}
				}


				#endregion Toolbar Items

				#region Toolbar

				// Toolbars are numbered in the order MainToolbarsManager enumerates them, like the
				// toolbar items above.
				int iToolbCounter = 0;
				foreach(UltraToolbar toolbar in MainToolbarsManager.Toolbars)
				{
					string	toolbarCategoryPath	= CyCore.BaseConfigStr.ToolbarPath + iToolbCounter.ToString();

					CyConfigCategory	toolbarCategory = mdiParentCategory.Categories[toolbarCategoryPath,true];
					if(toolbarCategory!=null)
					{
						// Title
						rowOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarItemKeyPath, true];
						if(rowOption!=null)
						{
							if(rowOption.Value!=null)
								rowOption.Value			= toolbar.Key;
						}

						// DockPosition

						rowOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarDockPath, true];
						if(rowOption!=null)
						{
							if(rowOption.Value!=null)
								rowOption.Value			= (int)(toolbar.DockedPosition);
						}

						// DockColumn

						colOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarColumnPath, true];
						if(colOption!=null)
						{
							if(colOption.Value!=null)
								colOption.Value			= toolbar.DockedColumn;
						}

						// DockRow

						rowOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarRowPath, true];
						if(rowOption!=null)
						{
							if(rowOption.Value!=null)
								rowOption.Value			= toolbar.DockedRow;
						}

						// DockLocation

						indexOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarLocationPath, true];
						if(indexOption!=null)
						{
							// Floating location and size are saved for every toolbar, whether or
							// not it is floating at the moment.
							if(indexOption.Value!=null)
								indexOption.Value			= toolbar.FloatingLocation;
						}

						// DockSize

						indexOption	= toolbarCategory.Options[CyCore.BaseConfigStr.ToolbarSizePath, true];
						if(indexOption!=null)
						{
							if(indexOption.Value!=null)
								indexOption.Value			= toolbar.FloatingSize;
						}

						iToolbCounter++;
					}
				}


				#endregion Toolbar

				#region Used material Lists

				// Exactly 20 numbered material slots are written on every save, independent of how
				// many materials are in use.
				string	usedMaterialBaseCategoryPath	= CyCore.UtilConfigStr.UsedMaterialBase;
				CyConfigCategory	usedMaterialBaseCategory	= mdiParentCategory.Categories[usedMaterialBaseCategoryPath,true];
				if(usedMaterialBaseCategory!=null)
				{
					// Write all entries
					for(int ii=0;ii<20;ii++)
					{
						// Slots beyond the UsedMaterials list get an empty name and a count of 0.
						// With 3 used materials, slots 0 to 2 hold those items and slots 3 to 19
						// are blanked wherever the option already has a value.
						string	materialItemName = "";
						int		materialItemCount= 0;
						if(ii<CyCore.Application.Settings.Common.UsedMaterials.Count)
						{
							CyCore.Settings.UsedMaterialItem	item = CyCore.Application.Settings.Common.UsedMaterials[ii];
							materialItemName	= item.MatName;
							materialItemCount	= item.CntUsed;
						}

						string	materialItemBaseCategoryPath	= CyCore.UtilConfigStr.UsedMaterialItemBase + ii.ToString();
						CyConfigCategory	materialItemBaseCategory	= usedMaterialBaseCategory.Categories[materialItemBaseCategoryPath,true];
						if(materialItemBaseCategory!=null)
						{
							// Material Name

							rowOption	= materialItemBaseCategory.Options[CyCore.UtilConfigStr.UsedMaterialItemNamePath, true];
							if(rowOption!=null)
							{
								if(rowOption.Value!=null)
									rowOption.Value			= materialItemName;
							}
					
							rowOption	= materialItemBaseCategory.Options[CyCore.UtilConfigStr.UsedMaterialItemCountPath, true];
							if(rowOption!=null)
							{
								if(rowOption.Value!=null)
									rowOption.Value			= materialItemCount;
							}
						}
					}
				}

				#endregion Used material Lists
				
				#region TileVertical

				// Unlike the options above, the TileVertical, tab and URL options are assigned
				// without checking their current Value.
				indexOption	= mdiParentCategory.Options[CyCore.BaseConfigStr.TileVerticalPath, true];
				if(indexOption!=null)
				{
					indexOption.Value	= cx.Enabled;
				}

				#endregion

				#region Tabkind & Tabpercent

				// All three tools must resolve as StateButtonTool. Otherwise neither the tab type
				// nor the tab percent is saved.
				StateButtonTool	MDITabs		= MainToolbarsManager.Tools[CyCore.ControlStr.TOOL_TileHorizontal] as StateButtonTool;
				StateButtonTool	MDIControl	= MainToolbarsManager.Tools[CyCore.ControlStr.TOOL_VSplitter] as StateButtonTool;
				StateButtonTool	MDIDialog	= MainToolbarsManager.Tools[CyCore.ControlStr.TOOL_HSplitter] as StateButtonTool;

				if(MDITabs != null && MDIDialog != null && MDIControl != null )
				{
					string			strTabKind		= CyCore.ControlStr.TOOL_TileHorizontal;

					indexOption	= mdiParentCategory.Options[CyCore.BaseConfigStr.TabTypePath, true];
					if(indexOption!=null)
					{
						// Priority order: the TOOL_TileHorizontal button wins, then
						// TOOL_HSplitter. TOOL_VSplitter is stored whenever neither of those is
						// checked, even if its own button is unchecked.
						if(MDITabs.Checked)
						{
							indexOption.Value = CyCore.ControlStr.TOOL_TileHorizontal;
						}
						else if(MDIDialog.Checked)
						{
							indexOption.Value = CyCore.ControlStr.TOOL_HSplitter;
						}
						else
						{
							indexOption.Value = CyCore.ControlStr.TOOL_VSplitter;
						}

						// strTabKind keeps its TOOL_TileHorizontal default if the TabTypePath
						// option lookup returned null.
						strTabKind			= indexOption.Value as string;
					}

					indexOption	= mdiParentCategory.Options[CyCore.BaseConfigStr.TabPercentPath, true];
					if(indexOption!=null)
					{
						int		iTabKindReturn;
						float	fTabPercentReturn;
						// GetTabPercentFromTabIDCtrl returns both a kind and a percent for the tab
						// kind. Only the percent is stored.
						GetTabPercentFromTabIDCtrl(strTabKind, out iTabKindReturn ,out fTabPercentReturn);

						indexOption.Value	= fTabPercentReturn;
					}
				}

				#endregion

				#region StartupURL

				indexOption	= mdiParentCategory.Options[CyCore.BaseConfigStr.LastURLPath, true];
				if(indexOption!=null)
				{
					// The field bv is stored as the last URL.
					indexOption.Value	= bv;
				}

				#endregion StartupURL
				
				// MRU paths are written last into the same category, after the Clear at the top,
				// so the clear cannot remove them.
				CyUtil.IO.IOManager.WriteMRUPaths(mdiParentCategory);
			}

		}

		/// <summary>
		/// Dispatches a click on a plugin tool. The tool's Key must parse as a Guid. A format error
		/// or any other exception from parsing is shown in a message box, and the click is ignored.
		/// A null tool is ignored as well.
		/// </summary>
		private void ClickCategoryTool(ToolBase ToolbarBase, MouseButtons MouseButton)
		{
			if(ToolbarBase == null)
			{
				return;
			}

			ToolBase			item = ToolbarBase;
			// parentToolbar is null when the owner is not an UltraToolbar. In that case the menu
			// and tool toolbar searches for right clicks are skipped.
			UltraToolbar		parentToolbar	= item.Owner as UltraToolbar;
			// activeView is null when there is no active MDI child or it does not implement IView.
			// It is passed to the handlers as it is.
			CyCore.IView		activeView		= this.ActiveMdiChild as CyCore.IView;

			Guid	typeIDResult;
			try
			{
				typeIDResult = new Guid(item.Key);
			}
			catch(System.FormatException exc)
			{
				DialogResult result = MessageBox.Show(exc.Message);
				return;
			}
			catch(Exception exc)
			{
				MessageBox.Show(exc.Message);
				return;
			}

			CyCore.PlugIn.CategoryToolsData	catTools		= null;
			CyCore.PlugIn.ToolsData			categorytool	= null;
			CyCore.PlugIn.ToolsData			subortools		= null;
			CyCore.PlugIn.ToolsData			subortoolssub	= null;

			// Every path in the right-click branch returns, so a right click never reaches the
			// left-click handling below.
			if(MouseButton == MouseButtons.Right)
			{
				// The key names a category. Its right-click handler is raised if one is set, and
				// the method returns even without a handler, so the toolbar searches are skipped.
				catTools = ay[typeIDResult] as CyCore.PlugIn.CategoryToolsData;
				if(catTools != null)
				{
					if(catTools.CategoryToolRightClickHandler != null)
					{
						RaiseToolClickEvent(catTools.CategoryToolRightClickHandler, activeView, Guid.Empty, catTools, null);
					}

					return;
				}

				if(parentToolbar != null)
				{
					// On the TOOL_MENU toolbar, each category's CategoryTools is checked directly
					// for the Guid. The first match in the dictionary's enumeration order is
					// handled.
					if(parentToolbar.Key == CyCore.ControlStr.TOOL_MENU)
					{
						IDictionaryEnumerator	enumCat	= this.ay.GetEnumerator();
						while(enumCat.MoveNext())
						{
							DictionaryEntry		ent	= (DictionaryEntry)(enumCat.Current);
							catTools		= ent.Value as CyCore.PlugIn.CategoryToolsData;
							if(catTools == null)
								continue;
							if(catTools.CategoryTools == null)
								continue;
							CyCore.PlugIn.ToolsData retool = catTools.CategoryTools[typeIDResult];
							if(retool != null)
							{
								// Command and Tool entries use their own right-click handler if
								// set, and MouseHandler_HandleRightClick otherwise.
								if(retool.ToolType == CyCore.PlugIn.ToolsData.TypeOfTool.Command || retool.ToolType == CyCore.PlugIn.ToolsData.TypeOfTool.Tool)
								{
									if(retool.ToolRightClickHandler != null)
									{
										RaiseToolClickEvent(retool.ToolRightClickHandler, activeView, Guid.Empty, catTools, retool);
										return;
									}
									else
									{
										MouseHandler_HandleRightClick(retool, catTools);
										return;
									}

								}
								else if(retool.ToolType == CyCore.PlugIn.ToolsData.TypeOfTool.Specification)
								{
									// For a Specification entry, the checked state button inside
									// the clicked popup picks the sub-tool. A click on anything
									// other than a PopupMenuTool ends here without handling.
									PopupMenuTool popupTool = item as PopupMenuTool;
									if(popupTool == null)
										return;

									IEnumerator tool = popupTool.Tools.GetEnumerator();
									try
									{
										while(tool.MoveNext())
										{
											StateButtonTool	StateButtonTool	= tool.Current as StateButtonTool;
											if(StateButtonTool != null)
											{
												if(StateButtonTool.Checked == true)			// Ermittle den 'gecheckten' und rufe ihn auf...
												{
													Guid		tooltype;
													try
													{
														// A checked button whose key is not a Guid is logged
														// and aborts the whole click.
														tooltype = new Guid(StateButtonTool.Key);
													}
													catch(Exception xc)
													{
														CyUtil.Logging.Log( this, GlobalSR.Error_Guid, xc.Message, CyUtil.LoggingType.Error);
														return;
													}
						
													// When no sub-tool matches the checked button, the
													// scan goes on with the remaining categories.
													CyCore.PlugIn.ToolsData	tooltyperet	= retool.SubOrHowTools != null ? retool.SubOrHowTools[tooltype] : null;
													if(tooltyperet != null)
													{
														if(tooltyperet.ToolRightClickHandler != null)
														{
															RaiseToolClickEvent(tooltyperet.ToolRightClickHandler, activeView, Guid.Empty, catTools, tooltyperet);
															return;
														}
														else
														{
															MouseHandler_HandleRightClick(tooltyperet, catTools);
															return;
														}
													}
												}
											}
										}
									}
									finally
									{
										// The popup's tool enumerator is disposed even when a
										// handler returns early from inside the loop.
										if (tool != null) ((IDisposable)tool).Dispose ();
									}

								}

							}

						}
					}
				}
				if(parentToolbar != null)
				{
					// On the TOOL_TOOL toolbar, only second and third level entries are searched,
					// not the category tools themselves. The enclosing tool's ToolID goes to the
					// handler as the parent Guid. At the third level, toolDatasub serves as both
					// the parent Guid source and the tool data argument.
					if(parentToolbar.Key == CyCore.ControlStr.TOOL_TOOL)
					{
						IDictionaryEnumerator	enumCat	= this.ay.GetEnumerator();
						while(enumCat.MoveNext())
						{
							DictionaryEntry		ent	= (DictionaryEntry)(enumCat.Current);
							catTools		= ent.Value as CyCore.PlugIn.CategoryToolsData;
							if(catTools == null)
								continue;
							if(catTools.CategoryTools == null)
								continue;
							IEnumerator				cattoolenum		= catTools.CategoryTools.GetEnumerator();
							while(cattoolenum.MoveNext())
							{
								CyCore.PlugIn.ToolsData	toolData	= (CyCore.PlugIn.ToolsData)cattoolenum.Current;
								if(toolData != null)
								{
									if(toolData.SubOrHowTools != null)
									{
										IEnumerator	cattoolenumsub	= toolData.SubOrHowTools.GetEnumerator();
										while(cattoolenumsub.MoveNext())
										{
											CyCore.PlugIn.ToolsData	toolDatasub	= (CyCore.PlugIn.ToolsData)cattoolenumsub.Current;
											if(toolDatasub != null)
											{
												if(toolDatasub.ToolID == typeIDResult)
												{
													if(toolDatasub.ToolRightClickHandler != null)
													{
														RaiseToolClickEvent(toolDatasub.ToolRightClickHandler, activeView, toolData.ToolID, catTools, toolDatasub);
														return;
													}
													else
													{
														MouseHandler_HandleRightClick(toolDatasub, catTools);
														return;
													}
												}

												if(toolDatasub.SubOrHowTools != null)
												{
													IEnumerator	cattoolenumsubsub	= toolDatasub.SubOrHowTools.GetEnumerator();
													while(cattoolenumsubsub.MoveNext())
													{
														CyCore.PlugIn.ToolsData	toolDatasubsub	= (CyCore.PlugIn.ToolsData)cattoolenumsubsub.Current;
														if(toolDatasubsub != null)
														{
															if(toolDatasubsub.ToolID == typeIDResult)
															{
																if(toolDatasubsub.ToolRightClickHandler != null)
																{
																	RaiseToolClickEvent(toolDatasubsub.ToolRightClickHandler, activeView, toolDatasub.ToolID, catTools, toolDatasub);
																	return;
																}
																else
																{
																	MouseHandler_HandleRightClick(toolDatasubsub, catTools);
																	return;
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
				// A right click that matched nothing is ignored.
				return;
			}
			
			// A left or other click on a category key replaces the set of tools shown for the
			// active category.
			catTools = ay[typeIDResult] as CyCore.PlugIn.CategoryToolsData;
			if(catTools != null)
			{
				if(av != null)
				{
					foreach(ToolBase tool in av)
					{
						// Hides every tool from the previously selected category before av is
						// emptied.
						tool.InstanceProps.Visible	= DefaultableBoolean.False;
					}
				}
				av.Clear();

				IEnumerator cattoolenum = catTools.CategoryTools.GetEnumerator();
				while(cattoolenum.MoveNext())
				{
					CyCore.PlugIn.ToolsData	toolData	= (CyCore.PlugIn.ToolsData)cattoolenum.Current;
					// Tools are found in cj.Tools by ToolID.ToString(), which yields the lowercase
					// hyphenated form. A category tool with no tool under that key is skipped
					// silently.
					ToolBase	newTool = cj.Tools[toolData.ToolID.ToString()];
					if(newTool != null)
					{
						newTool.InstanceProps.Visible	= DefaultableBoolean.True;
						newTool.SharedProps.Enabled = true;
						// av records the tools shown, so the next category click can hide them
						// again.
						int iNewToolMemberIndex = av.Add(newTool);
					}
				}

				if(catTools.CategoryToolClickHandler != null)
				{
					RaiseToolClickEvent(catTools.CategoryToolClickHandler, activeView, Guid.Empty, catTools, null);
				}

				// Selection mode is turned off only after the category's click handler has run.
				SetSelectionMode(false);

				return;
			}

			#region handle included toolbars...

			// Finds the first place the Guid occurs. At depth 1 only categorytool is set. At depth
			// 2, categorytool is the parent and subortools the match. At depth 3, categorytool and
			// subortools are the two ancestors and subortoolssub the match. catTools is left
			// holding the category where the search stopped. If nothing matches, all three stay
			// null and nothing is invoked.
			IDictionaryEnumerator			enum2			= this.ay.GetEnumerator();
			while(enum2.MoveNext())
			{
				DictionaryEntry		ent	= (DictionaryEntry)(enum2.Current);
				catTools		= ent.Value as CyCore.PlugIn.CategoryToolsData;
				if(catTools == null)
					continue;
				if(catTools.CategoryTools == null)
					continue;
				categorytool = catTools.CategoryTools[typeIDResult];
				// This break leaves the outer category loop at once, so a depth 1 match ends the
				// whole search.
				if(categorytool != null)
					break;
				IEnumerator				cattoolenum		= catTools.CategoryTools.GetEnumerator();
				while(cattoolenum.MoveNext())
				{
					CyCore.PlugIn.ToolsData		toolData	= (CyCore.PlugIn.ToolsData)cattoolenum.Current;
					if(toolData.SubOrHowTools == null)
						continue;
					subortools = toolData.SubOrHowTools[typeIDResult];
					if(subortools != null)
					{
						categorytool = toolData;
						break;
					}
					IEnumerator	cattoolenumsub	= toolData.SubOrHowTools.GetEnumerator();
					while(cattoolenumsub.MoveNext())
					{
						CyCore.PlugIn.ToolsData	toolDatasub	= (CyCore.PlugIn.ToolsData)cattoolenumsub.Current;
						if(toolDatasub.SubOrHowTools == null)
							continue;
						subortoolssub = toolDatasub.SubOrHowTools[typeIDResult];
						if(subortoolssub != null)
						{
							categorytool = toolData;
							subortools = toolDatasub;
							break;
						}
					}

					// A depth 3 match leaves the tool loop here, and the check after it leaves the
					// category loop.
					if( categorytool != null && subortools != null && subortoolssub != null )
						break;
				}
				// A depth 2 or depth 3 match stops the search at this category.
				if(subortools != null)
					break;
			}	// while(enum2.MoveNext())
			
			// check for a tool and directly execute the command, or de-/activate related commands:
			//
			if(subortoolssub != null)	// are you a tool in the sub of a sub of the category ?
			{
				// Depth 3 match: its handler runs only if set, and the method returns either way.
				if(subortoolssub.ToolClickHandler != null)
				{
					Guid	realsuperSubtool = Guid.Empty;
					if(categorytool != null)	// is there another layer (e.g. a popup menu tool) before you ?
					{
						// The parent Guid comes from the first checked state button in
						// categorytool's popup in cj. It stays Guid.Empty if that popup is missing
						// or has no checked button.
						PopupMenuTool	toolParent = cj.Tools[categorytool.ToolID.ToString()] as PopupMenuTool;
						if(toolParent != null)
						{
							IEnumerator		subToolCollenum			= toolParent.Tools.GetEnumerator();
							while(subToolCollenum.MoveNext())	// get any checked child tool...
							{
								StateButtonTool	subSubtoolsStateButton	= subToolCollenum.Current as StateButtonTool;
								if(subSubtoolsStateButton != null)
									if(subSubtoolsStateButton.Checked == true)
									{
										realsuperSubtool = new Guid(subSubtoolsStateButton.Key);
										break;
									}
							}
						}
					}
					else if(subortools != null)
						realsuperSubtool = subortools.ToolID;
					// The depth 2 ancestor is passed as the tool data, together with the checked
					// sibling's Guid.
					RaiseToolClickEvent(subortoolssub.ToolClickHandler, activeView, realsuperSubtool, catTools, subortools);
				}
				return;
			}
			// Depth 2 match: its children are shown first, then its own handler runs.
			if(subortools != null)
			{
				if(subortools.SubOrHowTools != null)
				{
					IEnumerator	subortoolsenum = subortools.SubOrHowTools.GetEnumerator();
					while(subortoolsenum.MoveNext())
					{
						CyCore.PlugIn.ToolsData toolData = ((CyCore.PlugIn.ToolsData)subortoolsenum.Current);
						if(toolData != null)
						{
							// Each child is looked up in ck.Tools, made visible and enabled, and
							// added to au.
							ToolBase	newTool = ck.Tools[toolData.ToolID.ToString()];
							if(newTool != null)
							{
								newTool.InstanceProps.Visible	= DefaultableBoolean.True;
								newTool.SharedProps.Enabled = true;
								int iNewToolMemberIndex = au.Add(newTool);
							}
							StateButtonTool	sbTool = newTool as StateButtonTool;
							if(sbTool != null)
							{
								// Only checked state-button children run their handler right away,
								// with the parent Guid taken from the checked button of
								// categorytool's popup.
								if(sbTool.Checked == true)
									if(toolData.ToolClickHandler != null)
									{
										Guid	realsubtools = Guid.Empty;
										if(categorytool != null)
										{
											PopupMenuTool	toolParent = cj.Tools[categorytool.ToolID.ToString()] as PopupMenuTool;
											if(toolParent != null)
											{
												IEnumerator		subToolCollenum			= toolParent.Tools.GetEnumerator();
												while(subToolCollenum.MoveNext())
												{
													StateButtonTool	subSubtoolsStateButton	= subToolCollenum.Current as StateButtonTool;
													if(subSubtoolsStateButton != null)
														if(subSubtoolsStateButton.Checked == true)
														{
															realsubtools = new Guid(subSubtoolsStateButton.Key);
															break;
														}
												}
											}
										}
										else if(subortools != null)
											realsubtools = subortools.ToolID;
										RaiseToolClickEvent(toolData.ToolClickHandler, activeView, realsubtools, catTools, subortools);
									}
							}
						}
					}
				}
				
				// The matched tool's own handler receives categorytool's ID as the parent Guid.
				if(subortools.ToolClickHandler != null)
				{
					Guid	realsubtools = categorytool != null ? categorytool.ToolID : Guid.Empty;
					RaiseToolClickEvent(subortools.ToolClickHandler, activeView, realsubtools, catTools, subortools);
				}
				return;
			}
			// Depth 1 match: categorytool is the clicked entry itself.
			if(categorytool != null)
			{
				if(subortools == null)
				{
					if(categorytool.ToolType == CyCore.PlugIn.ToolsData.TypeOfTool.Specification)
					{
						// Guid.ToString() yields the lowercase hyphenated form, so a key that
						// parsed but was written differently, for example in uppercase or with
						// braces, fails this test. Such a click falls through to the generic
						// handling below.
						if( categorytool.ToolID.ToString() == item.Key )	// is this the right tool ?
						{
							if(categorytool.SubOrHowTools != null)
							{
								// new Guid() is Guid.Empty. It stays so when no button is checked
								// or when every checked key fails to parse, and then the lookup
								// below uses Guid.Empty.
								Guid	selectedsubtype = new Guid();
								PopupMenuTool	toolParent = item as PopupMenuTool;
								if(toolParent != null)
								{
									IEnumerator		subToolCollenum			= toolParent.Tools.GetEnumerator();
									while(subToolCollenum.MoveNext())
									{
										StateButtonTool	subSubtoolsStateButton	= subToolCollenum.Current as StateButtonTool;
										if(subSubtoolsStateButton != null)
										{
											if(subSubtoolsStateButton.Checked == true)
											{
												try
												{
													selectedsubtype = new Guid(subSubtoolsStateButton.Key);
													break;
												}
												catch(Exception xc)
												{
													// A checked button with an unparsable key is logged,
													// and the search moves on to the next button.
													CyUtil.Logging.Log( this, GlobalSR.Error_Guid, xc.Message, CyUtil.LoggingType.Error);
												}
											}
										}
									}
								}

								// If the selected sub-type exists, its children are shown and its
								// checked children run, then its handler runs and the method
								// returns. If it does not exist, the code falls through to the
								// generic path.
								subortools = categorytool.SubOrHowTools[selectedsubtype];
								if(subortools != null)
								{
									if(subortools.SubOrHowTools != null)
									{
										IEnumerator	subortoolsenum = subortools.SubOrHowTools.GetEnumerator();
										while(subortoolsenum.MoveNext())
										{
											CyCore.PlugIn.ToolsData subortoolitem = ((CyCore.PlugIn.ToolsData)subortoolsenum.Current);
											if(subortoolitem != null)
											{
												try
												{
													ToolBase	newTool = ck.Tools[subortoolitem.ToolID.ToString()];
													if(newTool != null)
													{
														newTool.InstanceProps.Visible	= DefaultableBoolean.True;
														newTool.SharedProps.Enabled = true;
														int iNewToolMemberIndex = au.Add(newTool);
													}
													StateButtonTool	sbTool = newTool as StateButtonTool;
													if(sbTool != null)
													{
														if(sbTool.Checked == true)
															if(subortoolitem.ToolClickHandler != null)
															{
																Guid	realsuperSubtool = Guid.Empty;
																if(categorytool != null)
																{
																	PopupMenuTool	toolinnerParent = cj.Tools[categorytool.ToolID.ToString()] as PopupMenuTool;
																	if(toolinnerParent != null)
																	{
																		IEnumerator		subToolCollenum			= toolinnerParent.Tools.GetEnumerator();
																		while(subToolCollenum.MoveNext())
																		{
																			StateButtonTool	subSubtoolsStateButton	= subToolCollenum.Current as StateButtonTool;
																			if(subSubtoolsStateButton != null)
																			{
																				if(subSubtoolsStateButton.Checked == true)
																				{
																					realsuperSubtool = new Guid(subSubtoolsStateButton.Key);
																					break;
																				}
																			}
																		}
																	}
																}
																else if(subortools != null)
																	realsuperSubtool = subortools.ToolID;
																RaiseToolClickEvent(subortoolitem.ToolClickHandler, activeView, realsuperSubtool, catTools, subortools);
															}
													}
												} catch(Exception exc)
												{
													// A failure while handling one child is logged, and
													// the loop carries on with the next child.
													CyUtil.Logging.Log( this, GlobalSR.Error_Guid, exc.Message, CyUtil.LoggingType.Error);
												}
											}
										}
									}
								}

								if(subortools != null)
								{
									if(subortools.ToolClickHandler != null)
									{
										Guid	realsubtools = categorytool != null ? categorytool.ToolID : Guid.Empty;
										RaiseToolClickEvent(subortools.ToolClickHandler, activeView, realsubtools, catTools, subortools);
									}
									return;
								}
							}
						}
					}
				}

				// Generic path: every child of categorytool is shown in au, and checked
				// state-button children run with categorytool's ID as the parent Guid.
				if(categorytool.SubOrHowTools != null)
				{
					IEnumerator	tooloftypeenum = categorytool.SubOrHowTools.GetEnumerator();
					while(tooloftypeenum.MoveNext())
					{
						CyCore.PlugIn.ToolsData	tooloftype = ((CyCore.PlugIn.ToolsData)tooloftypeenum.Current);
						if(tooloftype != null)
						{
							try
							{
								ToolBase	newTool = ck.Tools[tooloftype.ToolID.ToString()];
								if(newTool != null)
								{
									newTool.InstanceProps.Visible	= DefaultableBoolean.True;
									newTool.SharedProps.Enabled = true;
									int iNewToolMemberIndex = au.Add(newTool);
								}
								StateButtonTool	sbTool = newTool as StateButtonTool;
								if(sbTool != null)
								{
									if(sbTool.Checked == true)
										if(tooloftype.ToolClickHandler != null)
										{
											Guid	realsubtype = new Guid();
											// Rebuilding the Guid from its own string yields a
											// value equal to categorytool.ToolID.
											if(categorytool != null)
												realsubtype = new Guid(categorytool.ToolID.ToString());
					
											RaiseToolClickEvent(tooloftype.ToolClickHandler, activeView, realsubtype, catTools, tooloftype);
										}
								}
							}
							catch(Exception exc)
							{
								// Exceptions for a single child are logged under
								// GlobalSR.Error_Guid, and the remaining children are still
								// processed.
								CyUtil.Logging.Log( this, GlobalSR.Error_Guid, exc.Message, CyUtil.LoggingType.Error);
							}
						}
					}
				}

				// The category-level tool's own handler runs last, with Guid.Empty as the parent.
				if(categorytool.ToolClickHandler != null)
				{
					RaiseToolClickEvent(categorytool.ToolClickHandler, activeView, Guid.Empty, catTools, categorytool);
				}
				return;
			}

			#endregion
		}

		#endregion --- Common ---

		#endregion

		#endregion
	}
}
