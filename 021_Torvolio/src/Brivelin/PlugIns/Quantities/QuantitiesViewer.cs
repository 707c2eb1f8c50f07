/*
 * Lets the user pick model nodes and quantity types and shows the chosen quantities for the
 * current document. The choice is kept in a BQuantitiesVisualizer object in the document's
 * internal foil. The Document setter loads that object into the two trees, and each tree change
 * runs util_OnCurrentChoiceChanged, which creates, updates or removes it while the view managers
 * are disabled. With auto-adjust on, elements of the old choice are reset and the new choice's
 * elements are hidden or made transparent. ShowDetails turns the stored choice into a text report
 * of formulas and results.
 */
using System;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Collections;
using Brivelin.CyCore.Quantities;
using Brivelin.CyGUI.Base;

namespace Brivelin.PlugIns.Quantities
{
	/// <summary>
	/// User control that will be the base of the Viewer-tab in the project tool panel.
	/// </summary>
	[System.ComponentModel.ToolboxItem(true)]
	public partial class QuantitiesViewer : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Set by the plugin on active-document changes; null when no document is open.
		/// </summary>
		private Brivelin.CyCore.Document m_Document;
		/// <summary>
		/// Document on which the viewer is working.
		/// </summary>
		[Browsable(false)]
		public CyCore.Document Document
		{
			get { return m_Document; }
			set
			{
				// Setting the same document again does nothing, so the trees are not reloaded.
				if (!Object.ReferenceEquals(m_Document, value))
				{
					m_Document = value;
					aecModelTree.Document = m_Document;
					if (m_Document != null)
					{
						BQuantitiesVisualizer props = util_TryGetVisProps();
						if (props != null)
						{
							// A document that already has a visualizer restores its checked nodes
							// and visibilities into the trees.
							aecModelTree.CheckedItems = props.VisualizerProps.CheckedModelNodes;
							quantitiesVisibilityTree.Visibilities = props.VisualizerProps.Visibilities;
						}
						else
						{
							// Otherwise no node is checked and the shared default visibilities are
							// shown.
							aecModelTree.CheckedItems = null;
							quantitiesVisibilityTree.Visibilities = Quantities.DefaultVisualizerProperties.Visibilities;
						}
					}
					else
					{
						// With no document, the visibility tree is emptied while the model tree
						// gets the null document.
						quantitiesVisibilityTree.Visibilities = null;
					}
				}
			}
		}

		/// <summary>
		/// Called when the model is changed.
		/// Updates the model tree.
		/// </summary>
		public void OnAECModelChanged()
		{
			aecModelTree.UpdateTree();
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		public QuantitiesViewer()
		{
			InitializeComponent();
		}

		#region UI events

		/// <summary>
		/// Checked items in the model tree have changed.
		/// </summary>
		private void OnCheckedItemsChanged(Object sender, System.EventArgs e)
		{
			util_OnCurrentChoiceChanged();
		}

		/// <summary>
		/// Visibilities have changed.
		/// </summary>
		private void OnVisibilitiesChanged(Object sender, System.EventArgs e)
		{
			util_OnCurrentChoiceChanged();
		}

		/// <summary>
		/// Settings buttons is clicked.
		/// Show settings dialog.
		/// </summary>
		private void OnSettingsButtonClick(Object sender, System.EventArgs e)
		{
			BQuantitiesVisualizer props = util_TryGetVisProps();
			if (props != null)
			{
				// Edits the document's own visualizer when it has one; otherwise the shared
				// defaults are edited.
				props.ShowDialog(CyCore.Application.MDIWindow);
			}
			else
			{
				Quantities.DefaultVisualizerProperties.ShowDialog(CyCore.Application.MDIWindow);
			}
		}

		/// <summary>
		/// Details button is clicked.
		/// </summary>
		private void OnDetailsButtonClick(Object sender, System.EventArgs e)
		{
			ShowDetails();
		}

		#endregion

		/// <summary>
		/// Shows Details of all current choices in a DetailsForm
		/// </summary>
		public void ShowDetails()
		{
			DetailsForm details = new DetailsForm();

			BQuantitiesVisualizer props = util_TryGetVisProps();
			if (props != null)
			{
				QuantitiesVisualizerProperties visProps = props.VisualizerProps;
				if (visProps != null)
				{
					StringBuilder capBuilder = new StringBuilder();

					// Holds the current choice; only foils in it are listed below, and other items
					// are skipped.
					CyCore.Collections.BaseObjectCollList coll = visProps.GetChoiceCollection();
					foreach (QuantitiesVisibility curVis in visProps.Visibilities)
					{
						if (curVis.Visible)
						{
							capBuilder.AppendLine(String.Empty);
							capBuilder.AppendLine(curVis.SubTypeName);
							// Underlines the heading with one '=' per character, e.g. "Rooms" gets
							// "=====".
							for (Int32 k = 0; k < curVis.SubTypeName.Length; k++)
							{
								capBuilder.Append("=");
							}
							capBuilder.Append(System.Environment.NewLine);
							capBuilder.AppendLine(String.Empty);

							foreach (IBaseObject curItem in coll)
							{
								BFoil curFoil;
								if ((curFoil = curItem as BFoil) != null)
								{
									Boolean first = true;
									// A foil with an empty name and no document counts as
									// stand-alone, and each of its objects is titled by its own
									// dialog title instead of the foil name.
									Boolean isStandAlone = String.IsNullOrEmpty(curFoil.Name) && curFoil.Document == null;
									foreach (IBaseObject ofCompObj in curFoil.BaseObjectList)
									{
										Type ofCompType = ofCompObj.GetType();
										// Matches the visibility's base type or any subclass of
										// it.
										if (ofCompType == curVis.BaseObjectType || ofCompType.IsSubclassOf(curVis.BaseObjectType))
										{
											if (first || isStandAlone)
											{
												if (isStandAlone)
												{
													capBuilder.AppendLine(((BaseObject)ofCompObj).DialogTitle + ":");
													capBuilder.AppendLine(String.Empty);
												}
												else
												{
													capBuilder.AppendLine(curFoil.NameExtended + ":");
													capBuilder.AppendLine(String.Empty);
												}
												first = false;
											}
											BRoom curRoom = ofCompObj as BRoom;
											// Rooms in a named foil get their own title line under
											// the foil heading.
											if (!isStandAlone && curRoom != null)
											{
												capBuilder.AppendLine(curRoom.DialogTitle + ":");
											}

											Boolean gotResult = false;
											switch (curVis.QuantitiesType)
											{
												case QuantitiesType.Area:
													IAreaProvider areaProv = ofCompObj as IAreaProvider;
													if (areaProv != null)
													{
														AreaResult result = areaProv.GetAreaResult(curVis.Params);
														if (result != null)
														{
															capBuilder.AppendLine(result.Formula);
															capBuilder.AppendLine("= " + result.Area + " m²");
															capBuilder.AppendLine(String.Empty);
															gotResult = true;
														}
													}
													else
													{
														// Objects that cannot supply this quantity are
														// skipped entirely, including the blank line added
														// for missing results.
														continue;
													}
													break;
												case QuantitiesType.Length:
													ILengthProvider lengthProv = ofCompObj as ILengthProvider;
													if (lengthProv != null)
													{
														LengthResult result = lengthProv.GetLengthResult(curVis.Params);
														if (result != null)
														{
															capBuilder.AppendLine(result.Formula);
															// The first polygon length follows "=", the rest
															// follow "+", e.g. 3.5 and 2 give "=   3.5 m" then "
															// + 2 m".
															for(Int32 k = 0; k < result.Polygons.Count; k++)
															{
																if (k == 0)
																{
																	capBuilder.AppendLine("=   " + result.Polygons[k].Length+ " m");	
																}
																else
																{
																	capBuilder.AppendLine("  + " + result.Polygons[k].Length + " m");
																}
															}
															capBuilder.AppendLine(String.Empty);
															gotResult = true;
														}
													}
													else
													{
														continue;
													}
													break;
												case QuantitiesType.Volume:
													IVolumeProvider volumeProv = ofCompObj as IVolumeProvider;
													if (volumeProv != null)
													{
														VolumeResult result = volumeProv.GetVolumeResult(curVis.Params);
														// A volume result without a solid counts as no
														// result.
														if (result != null && result.Solid != null)
														{
															capBuilder.AppendLine(result.Formula);
															capBuilder.AppendLine("= " + result.Solid.Volume() +  " m³");
															capBuilder.AppendLine(String.Empty);
															gotResult = true;
														}
													}
													else
													{
														continue;
													}
													break;
											}
											// A provider that returned nothing still leaves a
											// blank line, so the entries stay separated.
											if (!gotResult)
											{
												capBuilder.AppendLine(String.Empty);
											}
										}
									}
								}
							}
						}
					}
					details.lblDetail.Text = capBuilder.ToString();
				}
			}
			else
			{
				// With no visualizer the dialog opens empty; if the visualizer has no properties,
				// the label keeps its default text.
				details.lblDetail.Text = "";
			}
			details.ShowDialog(CyCore.Application.MDIWindow);
			// The form is shown modally and disposed once it closes.
			details.Dispose();
		}

		#region Helper methods

		/// <summary>
		/// Returns QuantitiesVisualizer object or null of no is available.
		/// </summary>
		private BQuantitiesVisualizer util_TryCreateVisProps()
		{
			if (m_Document == null)
			{
				return null;
			}

			BFoil foil = m_Document.FoilInternal;
			if (foil == null)
			{
				return null;
			}

			// The new visualizer is seeded from the shared defaults and inserted with an undo
			// text.
			BQuantitiesVisualizer props = new BQuantitiesVisualizer(m_Document, Quantities.DefaultVisualizerProperties);
			m_Document.InsertInternally(props, ResourceHelper.GetString("strVisualizerUndoText"));

			return props;
		}

		/// <summary>
		/// Returns QuantitiesVisualizer object or null of no is available.
		/// </summary>
		private BQuantitiesVisualizer util_TryGetVisProps()
		{
			if (m_Document == null)
			{
				return null;
			}

			BFoil foil = m_Document.FoilInternal;
			if (foil == null)
			{
				return null;
			}

			// The first visualizer in the foil wins, so the document is expected to hold at most
			// one.
			foreach (IBaseObject curItem in foil.BaseObjectList)
			{
				if (curItem is BQuantitiesVisualizer)
				{
					return curItem as BQuantitiesVisualizer;
				}
			}
			return null;
		}

		/// <summary>
		/// Tries to remove the QuantitiesVisualizer from document.
		/// </summary>
		private void util_TryRemoveVisProps()
		{
			if (m_Document == null)
			{
				return;
			}

			BQuantitiesVisualizer viewProps = util_TryGetVisProps();
			if (viewProps != null)
			{
				// Removed through the document's undo mode rather than just dropped from the foil.
				m_Document.Remove(viewProps, Document.UndoMode.Remove);
			}
		}

		/// <summary>
		/// Gets called from OnVisibilitiesChanged or OnCheckedItemsChanged.
		/// </summary>
		private void util_OnCurrentChoiceChanged()
		{
			// The choice counts as empty unless at least one model node is checked and at least
			// one quantity type is visible.
			Boolean nonEmptyChoice = (aecModelTree.CheckedItems.Count > 0) && quantitiesVisibilityTree.Visibilities.AnyItemVisible();
			if (nonEmptyChoice)
			{
				BQuantitiesVisualizer props = util_TryGetVisProps();
				if (props == null)
				{
					props = util_TryCreateVisProps();
				}
				if (props != null && m_Document != null)
				{
					// View updates are suspended during the changes; the finally block re-enables
					// them only if this call was the one that disabled them.
					Boolean disabledViewMen = m_Document.DisableAllViewMans(ViewManEnableToggleFlags.All);
					try
					{
						// Elements of the previous choice are reset before the choice changes.
						if (props.VisualizerProps.AutoAdjustElements)
						{
							// Resets the elements of the old choice while CheckedModelNodes still
							// holds it; doing this after the update would reset the wrong
							// elements.
							util_AutoAdjustElements(props.VisualizerProps, true);
						}
						// The visualizer leaves the views before its choice changes and is
						// reinserted afterwards, so the views rebuild it with the new nodes and
						// flags.
						m_Document.ViewManRemove(props, false);
						props.VisualizerProps.CheckedModelNodes.Clear();
						props.VisualizerProps.CheckedModelNodes.AddRange(aecModelTree.CheckedItems);
						props.VisualizerProps.Visibilities.CopyVisibleFlagsFrom(quantitiesVisibilityTree.Visibilities);
						m_Document.ViewManInsert(props, false);
						if (props.VisualizerProps.AutoAdjustElements)
						{
							// Hides and applies transparency to the elements of the new choice.
							util_AutoAdjustElements(props.VisualizerProps, false);
						}
					}
					finally
					{
						if (disabledViewMen)
						{
							m_Document.EnableAllViewMans(true);
						}
					}
				}
			}
			else
			{
				Boolean disabledViewMen = m_Document.DisableAllViewMans(ViewManEnableToggleFlags.All);
				try
				{
					BQuantitiesVisualizer props = util_TryGetVisProps();
					if (props != null)
					{
						if (props.VisualizerProps.AutoAdjustElements)
						{
							util_AutoAdjustElements(props.VisualizerProps, true);
						}
						// An empty choice resets the adjusted elements first, then removes the
						// visualizer from the document.
						util_TryRemoveVisProps();
					}
				}
				finally
				{
					if (disabledViewMen)
					{
						m_Document.EnableAllViewMans(true);
					}
				}
			}
		}

		/// <summary>
		/// With reset true, the type lists are empty, so nothing is hidden, every constructional
		/// element loses transparency and other objects are reinserted into the views. With reset
		/// false, hide types are removed from the views and transparency is set from the
		/// transparent types. Types are looked up by each object's runtime type.
		/// </summary>
		private void util_AutoAdjustElements(QuantitiesVisualizerProperties visProp, Boolean reset)
		{
			CyCore.Collections.BaseObjectCollList coll = visProp.GetChoiceCollection();
			TypeList transparentTypes = reset ? new TypeList() : visProp.GetTransparentVisTypes();
			TypeList hideTypes = reset ? new TypeList() : visProp.GetHideTypes();

			foreach (IBaseObject curItem in coll)
			{
				BFoil curFoil;
				if ((curFoil = curItem as BFoil) == null)
				{
					continue;
				}

				foreach (IBaseObject ofCompObj in curFoil.BaseObjectList)
				{
					Type ofCompType = ofCompObj.GetType();
					if (hideTypes.Contains(ofCompType))
					{
						// Hidden types are removed from the views and not reinserted. They come
						// back only through a later reset's reinsertion.
						m_Document.ViewManRemove(ofCompObj as BaseObject, false);
						continue;
					}

					// Objects that are not constructional elements are only refreshed on reset and
					// left as they are otherwise.
					BConstructionalElement curElem = ofCompObj as BConstructionalElement;
					if (curElem == null)
					{
						if (reset)
						{
							m_Document.ViewManRemove(ofCompObj as BaseObject, false);
							m_Document.ViewManInsert(ofCompObj as BaseObject, false);
						}
						continue;
					}

					// The element leaves the views before its transparency flag changes and is
					// reinserted after, so the views show it with the new setting.
					m_Document.ViewManRemove(ofCompObj as BaseObject, false);
					if (transparentTypes.Contains(ofCompType))
					{
						curElem.TransparentVisualization = true;
					}
					else
					{
						curElem.TransparentVisualization = false;
					}
					m_Document.ViewManInsert(ofCompObj as BaseObject, false);
				}
			}
		}

		#endregion
	}
}
