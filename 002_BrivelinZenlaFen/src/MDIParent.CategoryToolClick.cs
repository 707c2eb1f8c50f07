/*
 * Routes a click on a category, What, option or How tool to the matching plug-in handler and, on a
 * left click, changes which What and How tools are shown for the active MDI child. The tool key is
 * turned into a GUID, first stripping a ribbon tab key prefix when the ribbon is visible. That
 * GUID is then searched in mCategories, in each category's CategoryTools and in their nested
 * SubOrHowTools. Right clicks are resolved through the ribbon layout or the owning toolbar key
 * ("What" or "How") and leave tool visibility alone. Left clicks swap visibility between
 * SuspendToolbarsRefresh and ResumeToolbarsRefresh, record the shown tools in mWhatToolsOnMdiChild
 * or mOptToolsOnMdiChild, then fire the click handlers of checked state buttons and of the clicked
 * item.
 */
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Brivelin.PrilaZo;
using CyMaster = Brivelin.ZenlaFen.ZenlaFen;

namespace Brivelin.ZenlaFen
{
	#region Classe MDIParent

	public partial class MDIParent : Form, Brivelin.CyCore.IMDIParent
	{
		/// <summary>
		/// The search order is category, then What tool, then option, then How tool. Each branch
		/// returns after its first dispatch, except where several checked How buttons each fire
		/// their handler.
		/// </summary>
		private void CategoryToolClick(ToolBase pTool, MouseButtons pButton)
		{
			// A null tool is ignored, and so is any click that arrives while mRefreshToolbars is
			// set.
			if (pTool == null || mRefreshToolbars)
				return;

			var vTool = pTool;
			// Null when the owner is not an UltraToolbar; otherwise its key ("What" or "How")
			// picks the right-click branch used further down.
			var vOwningMenu = vTool.Owner as UltraToolbar;

			// The active MDI child, or null if it does not implement IView, is passed to every
			// handler.
			var view = this.ActiveMdiChild as Brivelin.CyCore.IView;

			var vID = Guid.Empty;
			// Set when the key started with a ribbon tab key; the ribbon right-click branch
			// depends on it.
			var lUiRibbonToolClick = false;
			try
			{
				if (uttlsIHM.Ribbon.Visible)
				{
					// A key is taken as a tab key followed by GUID text. For example, tab key
					// "Edit" plus a 36-character GUID leaves only the GUID after Remove. The first
					// tab whose key is a prefix wins.
					for (var vIndex = 0; vIndex < uttlsIHM.Ribbon.Tabs.Count; vIndex++)
					{
						var ribbonTab = uttlsIHM.Ribbon.Tabs[vIndex];

						if (vTool.Key.StartsWith(ribbonTab.Key))
						{
							lUiRibbonToolClick = true;
							Guid.TryParse(vTool.Key.Remove(0, ribbonTab.Key.Length), out vID);
							break;
						}
					}
				}

				// If no tab matched or the remainder did not parse, the whole key must be a GUID;
				// otherwise the FormatException below ends the click silently.
				if (vID == Guid.Empty)
					vID = new Guid(vTool.Key);
			}
			catch (FormatException) { return; }
			catch (Exception vException)
			{
				// Any other failure is shown to the user and the click is dropped.
				System.Windows.Forms.MessageBox.Show(vException.Message);
				return;
			}
			Brivelin.CyCore.PlugIn.CategoryToolsData vCategory = null;
			// on recupere les données de l'outils
			Brivelin.CyCore.PlugIn.ToolsData vToolsDataHow = null, vToolsDataWhat = null, vToolsDataOpt = null;


			// On a right click only right-click handlers, or the two-argument OnClick overload,
			// are invoked.
			if (pButton == MouseButtons.Right)
			{
				// A right click on a category tool fires the category's right-click handler, if it
				// has one, and stops there.
				vCategory = mCategories[vID] as Brivelin.CyCore.PlugIn.CategoryToolsData;
				if (vCategory != null)
				{
					if (vCategory.CategoryToolRightClickHandler != null)
						OnClick(vCategory.CategoryToolRightClickHandler, view, Guid.Empty, vCategory, null);

					return;
				}

				// For ribbon tools, the menu that owns the clicked tool names the What tool. Its
				// ID is read from the last 36 characters of that menu's key, the length of a
				// hyphenated GUID.
				if (uttlsIHM.Ribbon.Visible && lUiRibbonToolClick)
				{
					if (vTool.OwningMenu != null)
						Guid.TryParse(vTool.OwningMenu.Key.Remove(0, vTool.OwningMenu.Key.Length - 36), out vID);

					// Finds the first category whose CategoryTools holds that What ID. If none
					// matches, vCategory is left on the last category visited and vToolsDataWhat
					// is null.
					foreach (DictionaryEntry vEntry in mCategories)
					{
						vCategory = vEntry.Value as Brivelin.CyCore.PlugIn.CategoryToolsData;
						if (vCategory == null || vCategory.CategoryTools == null)
							continue;

						vToolsDataWhat = vCategory.CategoryTools[vID];
						if (vToolsDataWhat == null)
							continue;
						break;
					}

					var vPopupOpt = vTool as PopupMenuTool;

					// parcour de l'ensemble des outils WHAT
					if (vToolsDataWhat != null && vToolsDataWhat.SubOrHowTools != null)
					foreach (var vData in vToolsDataWhat.SubOrHowTools)
					{
						Guid vGuid;
						// The clicked tool's key also ends in a GUID. If that GUID is a direct
						// option of the What tool, it is dispatched first.
						Guid.TryParse(vTool.Key.Remove(0, vTool.Key.Length - 36), out vGuid);
						if (vData.ToolID != vGuid)
							continue;

						if (vData.ToolRightClickHandler != null)
							OnClick(vData.ToolRightClickHandler, view, Guid.Empty, vCategory, null);
						else
							OnClick(vData, vCategory);
						return;
					}



					// parcours de l'ensemble des outils de l'outil actif pour voir si l'un d'eux est un HOW

					if (vPopupOpt != null)
					foreach (var vTools in vPopupOpt.Tools)
					{
						// Otherwise the first child popup of the clicked tool whose key ends with
						// an option ID of the What tool is dispatched.
						var vPopupTool = vTools as PopupMenuTool;
						if (vPopupTool == null) continue;

						var vKey = vPopupTool.Key.Substring(vPopupTool.Key.Length - 36);
						Guid vGuid;

						var vValue = Guid.TryParse(vKey, out vGuid);
						if (!vValue) continue;

						vToolsDataOpt = vToolsDataWhat != null && vToolsDataWhat.SubOrHowTools != null ? vToolsDataWhat.SubOrHowTools[vGuid] : null;

						if (vToolsDataOpt == null) continue;

						if (vToolsDataOpt.ToolRightClickHandler != null)
							OnClick(vToolsDataOpt.ToolRightClickHandler, view, Guid.Empty, vCategory,
								vToolsDataOpt);
						else
							OnClick(vToolsDataOpt, vCategory);
						return;
					}

					// If no option matched, the What tool's own right-click handler or OnClick
					// overload is used. When there is no What tool, the click goes unhandled.
					if (vToolsDataWhat != null)
					{
						if (vToolsDataWhat.ToolRightClickHandler != null)
						{
							OnClick(vToolsDataWhat.ToolRightClickHandler, view, Guid.Empty, vCategory, vToolsDataWhat);
							return;
						}

						OnClick(vToolsDataWhat, vCategory);
					}
					return;
				}

				// On classic toolbars, the owning toolbar's key tells whether vID names a What
				// tool or a How tool.
				if (vOwningMenu != null && vOwningMenu.Key == "What")
				{
					// parcours de l'ensemble des outils WHAT
					foreach (DictionaryEntry vEntry in mCategories)
					{
						vCategory = vEntry.Value as Brivelin.CyCore.PlugIn.CategoryToolsData;
						if (vCategory == null || vCategory.CategoryTools == null)
							continue;

						// on recupere le tooldata de l'outil dans la categorie
						vToolsDataWhat = vCategory.CategoryTools[vID];
						if (vToolsDataWhat == null)
							continue;

						// test si l'outil est un simple like or how
						if (vToolsDataWhat.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.LikeAnd ||
							vToolsDataWhat.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.LikeOr)
						{
							if (vToolsDataWhat.ToolRightClickHandler != null)
								OnClick(vToolsDataWhat.ToolRightClickHandler, view, Guid.Empty, vCategory,
									vToolsDataWhat);
							else
								OnClick(vToolsDataWhat, vCategory);

							return;
						}

						// Only Option What tools go further; any other type moves on to the next
						// category. An Option also needs the clicked tool to be a popup, or the
						// click ends here.
						if (vToolsDataWhat.ToolType != Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.Option) continue;

						var vPopupOpt = vTool as PopupMenuTool;

						if (vPopupOpt == null)
							return;


						// parcours de l'ensemble des outils de l'outil actif pour voir si l'un d'eux est un HOW
						foreach (var vTools in vPopupOpt.Tools)
						{
							// The checked state button in the popup carries the selected option's
							// GUID as its key. A key that fails to parse is logged and ends the
							// click.
							var vStateButtonTool = vTools as StateButtonTool;
							if (vStateButtonTool == null || !vStateButtonTool.Checked)
								continue;

							Guid vGuid;
							try
							{
								vGuid = new Guid(vStateButtonTool.Key);
							}
							catch (Exception vException)
							{
								Logging.Log(this, "CategoryToolClick", vException.Message, LoggingType.Error);
								return;
							}

							// on recupere le HOW si il y en a un
							vToolsDataOpt = vToolsDataWhat.SubOrHowTools != null
								? vToolsDataWhat.SubOrHowTools[vGuid]
								: null;
							// A checked button whose ID is not an option of this What tool is
							// skipped. If no button matches, the search goes on with the next
							// category.
							if (vToolsDataOpt == null)
								continue;


							if (vToolsDataOpt.ToolRightClickHandler != null)
								OnClick(vToolsDataOpt.ToolRightClickHandler, view, Guid.Empty, vCategory,
									vToolsDataOpt);
							else
								OnClick(vToolsDataOpt, vCategory);

							return;
						}

					}
				}
				else if (vOwningMenu != null && vOwningMenu.Key == "How")
				{
					// How tools may sit one or two levels under a What tool, so the whole tree of
					// every category is searched for vID.
					foreach (DictionaryEntry vEntry in mCategories)
					{
						vCategory = vEntry.Value as Brivelin.CyCore.PlugIn.CategoryToolsData;
						if (vCategory == null || vCategory.CategoryTools == null)
							continue;

						foreach (var vData in vCategory.CategoryTools)
						{
							if (vData == null || vData.SubOrHowTools == null)
								continue;
							foreach (var vDataOpt in vData.SubOrHowTools)
							{
								if (vDataOpt != null)
								{
									if (vDataOpt.ToolID == vID)
									{

										// For a first-level match, the parent What tool's ID is
										// passed as the GUID argument.
										if (vDataOpt.ToolRightClickHandler != null)
											OnClick(vDataOpt.ToolRightClickHandler, view, vData.ToolID,
												vCategory, vDataOpt);
										else
											OnClick(vDataOpt, vCategory);

										return;
									}

									if (vDataOpt.SubOrHowTools != null)
										foreach (var vDataOpt2 in vDataOpt.SubOrHowTools)
										{
											if (vDataOpt2 == null || vDataOpt2.ToolID != vID)
												continue;
											// For a second-level match, the parent option's ID and
											// the option itself are passed, not the matched tool.
											if (vDataOpt2.ToolRightClickHandler != null)
												OnClick(vDataOpt2.ToolRightClickHandler, view,
													vDataOpt.ToolID, vCategory, vDataOpt);
											else
												OnClick(vDataOpt2, vCategory);
											return;
										}
								}
							}
						}
					}
				}
				// A right click that matches nothing ends here without any action.
				return;
			}

			// fin du cas d'utilisation du clic droit

			vCategory = mCategories[vID] as Brivelin.CyCore.PlugIn.CategoryToolsData;

			if (vCategory != null)
			{
				#region refresh des outils additionnels

				var mrt = true;
				try
				{
					// mrt starts as true, so ResumeToolbarsRefresh still gets a value if
					// SuspendToolbarsRefresh throws. Otherwise it receives what the suspend call
					// returned.
					mrt = SuspendToolbarsRefresh();

					#region retrait des des outils WHAT et HOW
					// Tools shown for the previous category are hidden and the list is cleared, so
					// mWhatToolsOnMdiChild holds only what this click shows.
					foreach (var vTools in mWhatToolsOnMdiChild)
					{
						var vToolBase = vTools as ToolBase;
						if (vToolBase != null)
							vToolBase.InstanceProps.Visible = DefaultableBoolean.False;
					}
					mWhatToolsOnMdiChild.Clear();
					#endregion

					#region recuperation des outils WHAT de la category pour le mdichild
					foreach (var vToolsData in vCategory.CategoryTools)
					{
						// What tools are found in mWhatToolbar by the GUID text of their ID; IDs
						// with no tool there are skipped.
						var vNewTool = mWhatToolbar.Tools[vToolsData.ToolID.ToString()];
						if (vNewTool == null)
							continue;

						vNewTool.InstanceProps.Visible = DefaultableBoolean.True;
						vNewTool.SharedProps.Enabled = true;

						mWhatToolsOnMdiChild.Add(vNewTool);
					}
					#endregion
				}
				catch (Exception vException)
				{
					Logging.Log(this, vException);
				}
				finally
				{
					ResumeToolbarsRefresh(mrt);
				}
				#endregion

				if (vCategory.CategoryToolClickHandler != null)
					OnClick(vCategory.CategoryToolClickHandler, view, Guid.Empty, vCategory, null);

				SetSelectionMode(false);
				return;
			}

			// Otherwise vID is matched against the tree as a What tool in a category, an option
			// under a What tool, or a How under an option. The ancestors found are kept in
			// vToolsDataWhat and vToolsDataOpt, and vCategory stays on the category where the
			// search stopped.
			foreach (DictionaryEntry vEntry in mCategories)
			{
				vCategory = vEntry.Value as Brivelin.CyCore.PlugIn.CategoryToolsData;
				if (vCategory == null || vCategory.CategoryTools == null)
					continue;

				// A direct What match stops all searching, leaving vToolsDataOpt and vToolsDataHow
				// null.
				vToolsDataWhat = vCategory.CategoryTools[vID];
				if (vToolsDataWhat != null)
					break;


				foreach (var vData in vCategory.CategoryTools)
				{
					if (vData.SubOrHowTools == null)
						continue;

					vToolsDataOpt = vData.SubOrHowTools[vID];
					if (vToolsDataOpt != null)
					{
						vToolsDataWhat = vData;
						break;
					}

					foreach (var vDataSub in vData.SubOrHowTools)
					{
						if (vDataSub.SubOrHowTools == null)
							continue;

						// vToolsDataHow is overwritten for each sub tool, so it is non-null only
						// when this lookup has just matched.
						vToolsDataHow = vDataSub.SubOrHowTools[vID];
						if (vToolsDataHow != null)
						{
							vToolsDataWhat = vData;
							vToolsDataOpt = vDataSub;
							break;
						}
					}

					if (vToolsDataWhat != null && vToolsDataOpt != null && vToolsDataHow != null)
						break;
				}
				// Finding an option, or a How (which also sets vToolsDataOpt), ends the category
				// loop.
				if (vToolsDataOpt != null) break;
			}

			// When a How tool is clicked, only its own click handler runs, given the ID of the
			// selected What option as context.
			if (vToolsDataHow != null)
			{
				if (vToolsDataHow.ToolClickHandler != null)
				{
					var vCategoryIDWhat = Guid.Empty;
					if (vToolsDataWhat != null)
					{
						// Without the ribbon, the selection is the checked state button inside the
						// What tool's popup on mWhatToolbar, and its key is parsed as the ID.
						if (!uttlsIHM.Ribbon.Visible)
						{
							var vPopup = mWhatToolbar.Tools[vToolsDataWhat.ToolID.ToString()] as PopupMenuTool;
							if (vPopup != null)
								foreach (var vSubTool in vPopup.Tools)
								{
									var vStateButtonTool = vSubTool as StateButtonTool;
									if (vStateButtonTool == null || !vStateButtonTool.Checked)
										continue;
									vCategoryIDWhat = new Guid(vStateButtonTool.Key);
									break;
								}
						}
						else
						{
							// With the ribbon, the ID comes from the key of the popup that owns
							// the clicked tool, after a ribbon tab prefix is stripped.
							var vOwnerPopup = vTool.Owner as PopupMenuTool;
							if (vOwnerPopup != null)
							{
								foreach (RibbonTab vRibbonTab in uttlsIHM.Ribbon.Tabs)
								{
									if (vOwnerPopup.Key.StartsWith(vRibbonTab.Key))
									{
										Guid.TryParse(vOwnerPopup.Key.Remove(0, vRibbonTab.Key.Length), out vCategoryIDWhat);
										break;
									}
								}
							}
							else
							{
								// With no owning popup, the first entry of the quick-access
								// ToolStackMenu is read. Its Tag must be a two-item string list
								// whose second item is the GUID; otherwise the ID stays empty.
								var vStackMenu = (PopupMenuTool)uttlsIHM.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];
								if (vStackMenu.Tools.Count > 0)
								{
									var vTag = vStackMenu.Tools[0].SharedProps.Tag as List<string>;
									if (vTag != null && vTag.Count == 2)
										Guid.TryParse(vTag[1], out vCategoryIDWhat);
								}
							}
						}
					}
					else if (vToolsDataOpt != null)
						vCategoryIDWhat = vToolsDataOpt.ToolID;

					OnClick(vToolsDataHow.ToolClickHandler, view, vCategoryIDWhat, vCategory, vToolsDataOpt);
				}

				return;
			}

			// When an option is clicked, the How toolbar is refilled with the option's sub tools
			// and the checked ones fire. The option's own handler then runs.
			if (vToolsDataOpt != null)
			{
				if (vToolsDataOpt.SubOrHowTools != null)
				{
					var mrt = true;
					try
					{
						mrt = SuspendToolbarsRefresh();

						#region retrait des outils WHAT et HOW
						// Called inside the suspend/resume pair, before new tools are added to
						// mOptToolsOnMdiChild.
						DisposeLastOptions();
						#endregion

						#region recuperation des outils WHAT et HOW de la category pour le mdichild
						foreach (var vData in vToolsDataOpt.SubOrHowTools)
						{
							// Tools flagged IsHiddenByDefault are neither shown nor fired.
							if (vData == null || vData.IsHiddenByDefault) continue;

							var vNewTool = mHowToolbar.Tools[vData.ToolID.ToString()];
							if (vNewTool == null) continue;

							vNewTool.InstanceProps.Visible = DefaultableBoolean.True;
							vNewTool.SharedProps.Enabled = true;

							mOptToolsOnMdiChild.Add(vNewTool);
						}
						#endregion
					}
					catch (Exception vException)
					{
						Logging.Log(this, vException);
					}
					finally
					{
						ResumeToolbarsRefresh(mrt);
					}

					// Only How tools whose state button on mHowToolbar is checked and that have a
					// click handler are fired, after the refresh has resumed.
					foreach (var vData in vToolsDataOpt.SubOrHowTools)
					{
						if (vData == null || vData.IsHiddenByDefault) continue;
						var vStateButtonTool = mHowToolbar.Tools[vData.ToolID.ToString()] as StateButtonTool;
						if (vStateButtonTool == null || !vStateButtonTool.Checked ||
							vData.ToolClickHandler == null) continue;

						var vCategoryID = Guid.Empty;
						if (vToolsDataWhat != null)
						{
							// The context ID is the key of the checked state button in the What
							// tool's popup. For example, with button A unchecked and button B
							// checked, B's key becomes vCategoryID; it stays empty if no button is
							// checked.
							var vPopup = mWhatToolbar.Tools[vToolsDataWhat.ToolID.ToString()] as PopupMenuTool;
							if (vPopup != null)
								foreach (var vSubTool in vPopup.Tools)
									if (vSubTool is StateButtonTool &&
										((StateButtonTool)vSubTool).Checked)
									{
										vCategoryID = new Guid(vSubTool.Key);
										break;
									}
						}
						else if (vToolsDataOpt != null)
							vCategoryID = vToolsDataOpt.ToolID;

						OnClick(vData.ToolClickHandler, view, vCategoryID, vCategory, vToolsDataOpt);
					}
				}

				// The option's handler receives the parent What tool's ID, or Guid.Empty when
				// there is none.
				if (vToolsDataOpt.ToolClickHandler != null)
					OnClick(
						vToolsDataOpt.ToolClickHandler, view,
						vToolsDataWhat != null ? vToolsDataWhat.ToolID : Guid.Empty,
						vCategory, vToolsDataOpt);
				return;
			}


			if (vToolsDataWhat != null)
			{
				// An Option What tool clicked directly, whose key is the plain GUID text of its
				// ID, acts as a click on its currently checked option.
				if (vToolsDataOpt == null && vToolsDataWhat.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.Option)
				{
					if (vToolsDataWhat.ToolID.ToString() == vTool.Key && vToolsDataWhat.SubOrHowTools != null)
					{
						var optID = default(Guid);


						var vPopupOption = vTool as PopupMenuTool;
						// Scans the popup for a checked state button. A key that fails to parse is
						// logged and the scan moves on to the next checked button; if none parses,
						// optID stays Guid.Empty.
						if (vPopupOption != null)
							foreach (var tool in vPopupOption.Tools)
								if (tool is StateButtonTool && ((StateButtonTool)tool).Checked)
								{
									try
									{
										optID = new Guid(((StateButtonTool)tool).Key);

										break;
									}
									catch (Exception vException)
									{
										Logging.Log(this, vException);
									}
								}

						// If no option exists under optID, control falls through to the generic
						// What handling below.
						vToolsDataOpt = vToolsDataWhat.SubOrHowTools[optID];

						if (vToolsDataOpt != null && vToolsDataOpt.SubOrHowTools != null)
						{
							#region recuperation des outils WHAT et HOW de la category pour le mdichild
							var mrt = true;
							try
							{
								mrt = SuspendToolbarsRefresh();

								DisposeLastOptions();

								foreach (var vData in vToolsDataOpt.SubOrHowTools)
								{
									if (vData == null || vData.IsHiddenByDefault) continue;

									var vNewTool = mHowToolbar.Tools[vData.ToolID.ToString()];
									if (vNewTool == null) continue;

									vNewTool.InstanceProps.Visible = DefaultableBoolean.True;
									vNewTool.SharedProps.Enabled = true;

									mOptToolsOnMdiChild.Add(vNewTool);
								}

							}
							catch (Exception vException)
							{
								Logging.Log(this, vException);
							}
							finally
							{
								ResumeToolbarsRefresh(mrt);
							}
							#endregion

							foreach (var vData in vToolsDataOpt.SubOrHowTools)
							{
								if (vData == null || vData.IsHiddenByDefault) continue;

								// Each How tool is dispatched in its own try, so a failing handler
								// is logged and the remaining tools still run.
								try
								{
									var vButton = mHowToolbar.Tools[vData.ToolID.ToString()] as StateButtonTool;
									if (vButton != null && vButton.Checked &&
										vData.ToolClickHandler != null)
									{
										var vCategoryID = Guid.Empty;
										if (vToolsDataWhat != null)
										{
											var vPopup = mWhatToolbar.Tools[vToolsDataWhat.ToolID.ToString()] as PopupMenuTool;
											if (vPopup != null)
												foreach (var vSubTool in vPopup.Tools)
												{
													var vStateButtonTool = vSubTool as StateButtonTool;
													if (vStateButtonTool == null || !vStateButtonTool.Checked)
														continue;
													vCategoryID = new Guid(vStateButtonTool.Key);
													break;
												}
										}
										else if (vToolsDataOpt != null)
											vCategoryID = vToolsDataOpt.ToolID;

										OnClick(vData.ToolClickHandler, view, vCategoryID, vCategory,
											vToolsDataOpt);
									}
								}
								catch (Exception vException)
								{
									Logging.Log(this, "CategoryToolClick", vException.Message, LoggingType.Error);
								}
							}

						}

						if (vToolsDataOpt != null)
						{
							if (vToolsDataOpt.ToolClickHandler != null)
								OnClick(
									vToolsDataOpt.ToolClickHandler, view,
									vToolsDataWhat != null ? vToolsDataWhat.ToolID : Guid.Empty,
									vCategory, vToolsDataOpt);
							return;
						}
					}
				}

				// For a generic What click, its sub tools are shown on mHowToolbar and their
				// handlers fired. Then the What tool's own handler runs.
				if (vToolsDataWhat.SubOrHowTools != null)
				{
					#region recuperation des outils WHAT et HOW de la category pour le mdichild
					var mrt = true;
					try
					{
						mrt = SuspendToolbarsRefresh();

						#region retrait des outils WHAT et HOW
						DisposeLastOptions();
						#endregion

						foreach (var vToolsData in vToolsDataWhat.SubOrHowTools)
						{
							if (vToolsData == null || vToolsData.IsHiddenByDefault) continue;

							// Exists is checked first, so absent keys are skipped before the
							// indexer is used.
							if (!mHowToolbar.Tools.Exists(vToolsData.ToolID.ToString())) continue;

							// recuperation et affectation des outils dans les differents menus ou toolbar
							var vToolBase = mHowToolbar.Tools[vToolsData.ToolID.ToString()];
							if (vToolBase == null) continue;

							vToolBase.InstanceProps.Visible = DefaultableBoolean.True;
							vToolBase.SharedProps.Enabled = true;

							mOptToolsOnMdiChild.Add(vToolBase);
						}
					}
					catch (Exception vException)
					{
						Logging.Log(this, vException);
					}
					finally
					{
						ResumeToolbarsRefresh(mrt);
					}
					#endregion

					#region recuperation des outils WHAT et HOW de la category pour le mdichild

					foreach (var vToolsData in vToolsDataWhat.SubOrHowTools)
					{
						if (vToolsData == null || vToolsData.IsHiddenByDefault) continue;

						if (!mHowToolbar.Tools.Exists(vToolsData.ToolID.ToString())) continue;

						try
						{
							var vStateButtonTool = mHowToolbar.Tools[
								vToolsData.ToolID.ToString()] as StateButtonTool;
							// State buttons fire only when checked. Any other tool type is handled
							// as a command and fires whenever it has a handler. The What tool's ID
							// is passed as context.
							if (vStateButtonTool != null)
							{
								if (vStateButtonTool.Checked && vToolsData.ToolClickHandler != null)
								{
									var vWhatID = Guid.Empty;
									if (vToolsDataWhat != null) vWhatID = new Guid(vToolsDataWhat.ToolID.ToString());
									OnClick(vToolsData.ToolClickHandler, view, vWhatID, vCategory, vToolsData);
								}
							}
							else
							{
								// gestion des commandes

								var vToolsCMD = mHowToolbar.Tools[vToolsData.ToolID.ToString()] as CommandTool;
								if (vToolsData.ToolClickHandler != null)
								{
									var vWhatID = Guid.Empty;
									if (vToolsDataWhat != null) vWhatID = new Guid(vToolsDataWhat.ToolID.ToString());
									OnClick(vToolsData.ToolClickHandler, view, vWhatID, vCategory, vToolsData);
								}
							}
						}
						catch (Exception vException)
						{
							Logging.Log(this, vException);
						}
					}

					#endregion
				}

				// The What tool's handler runs last with an empty context ID, including when it
				// has no sub tools.
				if (vToolsDataWhat.ToolClickHandler != null)
					OnClick(vToolsDataWhat.ToolClickHandler, view, Guid.Empty, vCategory, vToolsDataWhat);
			}
		}
	}
	#endregion
}
