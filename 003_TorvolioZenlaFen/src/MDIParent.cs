/*
 * Keeps the main window's toolbars, catalog and status bar in step with application state.
 * UpdateViewToolState enables or disables the display tools and mirrors the active 3D view's
 * display mode, projection, lights and background mode onto state buttons and popup-menu icons.
 * SyncSnapToolStates copies the grid, snap and display settings onto the snap toolbar. Both turn
 * off ToolValueChanged events while they set Checked, so these changes do not raise that event,
 * and turn them back on in a finally block. SetCheckedTool makes one state button exclusive within
 * its toolbar and owning menu, ApplyCatalogPaths points the catalog at folders derived from the
 * configured catalog path, CreateStatusPanels and ConfigureTabbedMdi set up the status bar and
 * tabbed MDI, and ApplyToolStateRecursive walks popup menus to set Enabled and Visible, sparing
 * keys on an exemption list.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa;
using Torvolio.CyPlugIn;
using Torvolio.CyVisu.Public;
using Torvolio.DalbeNia;
using Torvolio.CyMath;
using Infragistics.Win;

namespace Torvolio.ZenlaFen
{
   /// <summary>
   /// Main application class of TORVOLIO(mdi parent). It also implements the Torvolio.CyCore.IMDIParent 
   /// interface, which helps the doc management to stay decoupled from the visual environment, 
   /// and to cooperate with this object. 
   /// </summary>
    public partial class MDIParent : System.Windows.Forms.Form , Torvolio.CyCore.IMDIParent
	{
      #region Context menu events
      /// <summary>
      /// _enabled is applied to every display tool and to both Adjust3DView buttons, but checked
      /// states are only refreshed when _enabled is true and _activeViewMap is non-null.
      /// ToolValueChanged is switched off without first reading its state, and the finally block
      /// switches it back on even if it was off before the call.
      /// </summary>
      private void UpdateViewToolState(bool _enabled, ViewMap3D _activeViewMap)
      {
         //---------------- Disable event handling ------------------------
         toolbarsManager.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, false);


         // The try/finally makes sure events are switched back on even if a lookup or property set
         // below throws.
         try
         {
            //--------------- enable or disable the view tools
            foreach (Infragistics.Win.UltraWinToolbars.ToolBase V_tool in displayToolbar.Tools)
            {
               // Setting SharedProps changes every instance of the tool that shares these props,
               // not just the one on this toolbar.
               V_tool.SharedProps.Enabled = _enabled;
            }

            //--------------- AdjustCamera
            try
            {
               // Context menu
               Infragistics.Win.UltraWinToolbars.PopupMenuTool V_viewPopupMenu = mainToolbar.Tools["ViewMenu"] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
               if (V_viewPopupMenu != null)
               {
                  Infragistics.Win.UltraWinToolbars.ToolBase V_formAdjustButton = V_viewPopupMenu.Tools["Adjust3DView"];
                  if (V_formAdjustButton != null)
                     V_formAdjustButton.SharedProps.Enabled = _enabled;
               }


               // If any lookup in this block throws, the empty catch discards the exception and
               // the method carries on to the display mode sync. The menu button may already have
               // been set by then.
               toolbarsManager.Ribbon.Tabs["RibbonView"].Groups["ViewNew"].Tools["AdjustView3D"].SharedProps.Enabled = _enabled;
            }
            catch { }


            // When disabling, or when there is no active view, every Checked state and menu icon
            // is left exactly as it was.
            if ((_enabled) && (_activeViewMap != null))
            {
               // This one variable is reused for every state button below, so each section must
               // assign it before testing it.
               Infragistics.Win.UltraWinToolbars.StateButtonTool V_tool;

               //--------------- DisplayMode
               Infragistics.Win.UltraWinToolbars.PopupMenuTool V_displayMenu = displayToolbar.Tools["DisplayMode"] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
               // The else-if chain matches at most one of the five modes. It checks that button
               // and copies its small image onto the DisplayMode popup so the collapsed menu shows
               // the current mode. For example, a view in HiddenLine checks DispHiddenLine, and
               // the popup takes the hidden-line icon. Only the matching button's Checked is
               // written here. A mode outside these five changes nothing.
               if (V_displayMenu != null)
               {
                  // Wire
                  if (_activeViewMap.DisplayMode == Torvolio.CyVisu.Public.DisplayMode.Wire)
                  {
                     V_tool = V_displayMenu.Tools["DispWire"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                     if (V_tool != null)
                     {
                        V_tool.Checked = true;
                        V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                     }
                  }
                  else
                     // Inclined
                     if (_activeViewMap.DisplayMode == Torvolio.CyVisu.Public.DisplayMode.Inclined)
                     {
                        // If the keyed tool is not a StateButtonTool, the as-cast yields null and
                        // this mode is silently skipped.
                        V_tool = V_displayMenu.Tools["DispInklined"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                        if (V_tool != null)
                        {
                           V_tool.Checked = true;
                           V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                        }
                     }
                     else
                        //FullFeatured
                        if (_activeViewMap.DisplayMode == Torvolio.CyVisu.Public.DisplayMode.FullFeatured)
                        {
                           V_tool = V_displayMenu.Tools["DispFullFeatured"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                           if (V_tool != null)
                           {
                              V_tool.Checked = true;
                              V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                           }
                        }
                        else
                           //Texture
                           if (_activeViewMap.DisplayMode == Torvolio.CyVisu.Public.DisplayMode.TextureMapping)
                           {
                              V_tool = V_displayMenu.Tools["DispGTex"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                              if (V_tool != null)
                              {
                                 V_tool.Checked = true;
                                 V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                              }
                           }
                           else
                              //Hidden line
                              if (_activeViewMap.DisplayMode == Torvolio.CyVisu.Public.DisplayMode.HiddenLine)
                              {
                                 V_tool = V_displayMenu.Tools["DispHiddenLine"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                                 if (V_tool != null)
                                 {
                                    V_tool.Checked = true;
                                    V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                                 }
                              }
               }

               //--------------- ViewOrtho
               V_tool = displayToolbar.Tools["ViewOrtho"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
               if (V_tool != null)
               {
                  V_tool.Checked = _activeViewMap.IsOrtho;
               }


               //--------------- InternalLights               
               V_tool = displayToolbar.Tools["InternalLights"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
               if (V_tool != null)
               {
                  // This mirrors the view's InternalLightsOn flag directly onto the button.
                  V_tool.Checked = _activeViewMap.InternalLightsOn;
               }

               //---------------- Background mode
               V_displayMenu = displayToolbar.Tools["BackgroundMode"] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
               // V_displayMenu is reused for the BackgroundMode popup. The mapping is Color to
               // BackColor, Gradient to BackGradient, BitmapUC to BackPic, BitmapTile to
               // BackPicTile, BitmapCenter to BackPicCenter and BitmapEnvironment to
               // BackPicEnvironment. As with the display mode, the popup icon follows the checked
               // button.
               if (V_displayMenu != null)
               {
                  // Background color
                  if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.Color)
                  {
                     V_tool = V_displayMenu.Tools["BackColor"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                     if (V_tool != null)
                     {
                        V_tool.Checked = true;
                        V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                     }
                  }
                  else
                     // Background gradient
                     if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.Gradient)
                     {
                        V_tool = V_displayMenu.Tools["BackGradient"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                        if (V_tool != null)
                        {
                           V_tool.Checked = true;
                           V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                        }
                     }
                     else
                        // Back pic upper corner
                        if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.BitmapUC)
                        {
                           V_tool = V_displayMenu.Tools["BackPic"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                           if (V_tool != null)
                           {
                              V_tool.Checked = true;
                              V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                           }
                        }
                        else
                           // Background pic tile
                           if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.BitmapTile)
                           {
                              V_tool = V_displayMenu.Tools["BackPicTile"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                              if (V_tool != null)
                              {
                                 V_tool.Checked = true;
                                 V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                              }
                           }
                           else
                              // Background pic center
                              if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.BitmapCenter)
                              {
                                 V_tool = V_displayMenu.Tools["BackPicCenter"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                                 if (V_tool != null)
                                 {
                                    V_tool.Checked = true;
                                    V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                                 }
                              }
                              else
                                 // Background pic environment
                                 if (_activeViewMap.BackgroundMode == Torvolio.CyVisu.Public.BackgroundMode.BitmapEnvironment)
                                 {
                                    V_tool = V_displayMenu.Tools["BackPicEnvironment"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                                    if (V_tool != null)
                                    {
                                       V_tool.Checked = true;
                                       V_displayMenu.SharedProps.AppearancesSmall.Appearance.Image = V_tool.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                 }
               }
            }
         }
         finally
         {
            //--------------- Enable event handling            
            toolbarsManager.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, true);
         }
      }
      #endregion
      #region Quick buttons mehtods
      /// <summary>
      /// Set the state buttons from the application settings
      /// </summary>
      private void SyncSnapToolStates()
      {
         // The prior event state is saved, so a call made while ToolValueChanged is already off
         // leaves it off afterwards.
         bool V_evEnabled = toolbarsManager.EventManager.IsEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged);
         try
         {
            if (V_evEnabled) // disable event treatment
               toolbarsManager.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, false);

            // Grid
            Infragistics.Win.UltraWinToolbars.StateButtonTool V_tempTool = snapToolbar.Tools["Grid"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (V_tempTool != null)
               V_tempTool.Checked = Torvolio.CyCore.Application.Settings.Grid.Enabled;

            // Snap
            V_tempTool = snapToolbar.Tools["Snap"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (V_tempTool != null)
               V_tempTool.Checked = Torvolio.CyCore.Application.Settings.Snap.Enabled;

            // Snap on elements
            V_tempTool = snapToolbar.Tools["SnapOnObjects"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (V_tempTool != null)
               V_tempTool.Checked = Torvolio.CyCore.Application.Settings.SnapOnObjects.Enabled;


            // ShowLineWidth
            V_tempTool = snapToolbar.Tools["ShowLineWidth"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            // ShowLineWidth and ShowGuides are read from Settings.Common rather than from sections
            // of their own like Grid and Snap.
            if (V_tempTool != null)
               V_tempTool.Checked = Torvolio.CyCore.Application.Settings.Common.ShowLineWidth;

            // ShowGuides
            V_tempTool = snapToolbar.Tools["ShowGuides"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (V_tempTool != null)
               V_tempTool.Checked = Torvolio.CyCore.Application.Settings.Common.ShowGuides;


         }
         finally
         {
            if (V_evEnabled) // enable event treatment            
               toolbarsManager.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, true);
         }

      }


      /// <summary>
      /// Parse recursively a toolbar, uncheck all buttons and check clickedRibbonButton
      /// </summary>
      /// <param name="clickedRibbonButton"></param>
      /// <param name="currentToolbar"></param>
      static private void SetCheckedTool(Infragistics.Win.UltraWinToolbars.ToolBase clickedRibbonButton,
         Infragistics.Win.UltraWinToolbars.UltraToolbar currentToolbar, bool only_visible)
      {
         // Gives radio-button behaviour: each state button's Checked becomes the result of a
         // reference comparison with clickedRibbonButton. For toolbar buttons A, B and C with B
         // clicked, the result is A false, B true, C false. If the clicked tool is not among
         // these, every state button visited ends up unchecked. Only the toolbar's direct tools
         // are visited; the owning menu is handled below.
         foreach (Infragistics.Win.UltraWinToolbars.ToolBase V_tool in currentToolbar.Tools)
         {
            // Only tools whose Visible is explicitly False are skipped; Default counts as visible.
            // Skipped state buttons keep their current check.
            if (only_visible && V_tool.InstanceProps.Visible == Infragistics.Win.DefaultableBoolean.False) continue;

            Infragistics.Win.UltraWinToolbars.StateButtonTool V_stateTool = V_tool as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (V_stateTool != null)
               V_stateTool.Checked = (V_stateTool == clickedRibbonButton);
         }

         // For a tool inside a popup menu, the same exclusive check runs over the menu's tools.
         // The menu then takes on the clicked tool's image and caption, so the collapsed menu
         // shows the current choice.
         if (clickedRibbonButton.OwnerIsMenu)
         {
            // Parse owning menu, check clickedRibbonButton, uncheck otherwise	
            Infragistics.Win.UltraWinToolbars.PopupMenuTool V_clickedMenu = clickedRibbonButton.OwningMenu;
            if (V_clickedMenu != null)
            {

               foreach (Infragistics.Win.UltraWinToolbars.ToolBase V_tool in V_clickedMenu.Tools)
               {
                  if (only_visible && V_tool.InstanceProps.Visible == Infragistics.Win.DefaultableBoolean.False) continue;

                  Infragistics.Win.UltraWinToolbars.StateButtonTool V_stateTool = V_tool as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                  if (V_stateTool != null)
                     V_stateTool.Checked = (V_stateTool == clickedRibbonButton);
               }

               // update image and caption of owning menu
               V_clickedMenu.SharedProps.AppearancesSmall.Appearance.Image = clickedRibbonButton.SharedProps.AppearancesSmall.Appearance.Image;
               // The caption is copied as well as the image, unlike UpdateViewToolState, which
               // copies only the image.
               V_clickedMenu.SharedProps.Caption = clickedRibbonButton.SharedProps.Caption;
            }
         }
      }


      #endregion
      #region MDI interface

      /// <summary>
      /// Update catalog categories and catalog directories
      /// </summary>
      private void ApplyCatalogPaths()
      {
         //Update categories           
         this.catalog.UpdateCategoryMenus(false);


         //-------------------------------
         this.catalog.RootDirectory = GlobalConfig.CatalogPath;
         // Each subdirectory comes from the default path item registered for its file type in the
         // IO registry, passed the same GlobalConfig.CatalogPath through GetSubPath. Changing
         // CatalogPath before this call therefore moves the root and all subfolders together.
         this.catalog.ObjectsDirectory = IOManager.IORegistry[CyFileType.CyObjectFile].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
         this.catalog.TexturesDirectory = IOManager.IORegistry[CyFileType.CyTextureFile].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
         this.catalog.MaterialsDirectory = IOManager.IORegistry[CyFileType.CyMaterialFile].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
         this.catalog.Graphics2DDirectory = IOManager.IORegistry[CyFileType.CyGraphics2DFile].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
         // The AEC directory set next is derived from GlobalConfig.AECPaths instead of the IO
         // registry, but from the same CatalogPath.
         this.catalog.ObjectGroupsDirectory = IOManager.IORegistry[CyFileType.CyObjectGroupFile].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);

         //-------------------------------
         this.catalog.AECDirectory = GlobalConfig.AECPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
      }


      #endregion


      /// <summary>
      /// Create the status panels
      /// </summary>
      private void CreateStatusPanels()
      {
         //Create the coordinate panel, it fills the remaining width
         Infragistics.Win.UltraWinStatusBar.UltraStatusPanel V_tempStatusPanel;

         // Panels appear in the order they are added: message, then X, Y and Z. The fields keep
         // references so other code can reach each panel directly.
         V_tempStatusPanel = this.statusBar.Panels.Add(Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer);
         V_tempStatusPanel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring;
         this.m_statusBarPaneMessage = V_tempStatusPanel;

         // Create the grid panel
         V_tempStatusPanel = this.statusBar.Panels.Add(Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer);
         V_tempStatusPanel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed;
         // Each coordinate panel is fixed at 80, so the three take 240 together and the spring
         // panel fills the rest. A status bar 1000 wide leaves roughly 760 for the message panel,
         // less borders.
         V_tempStatusPanel.Width = 80;
         this.m_statusBarCoordX = V_tempStatusPanel;

         // Create the snap panel
         V_tempStatusPanel = this.statusBar.Panels.Add(Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer);
         V_tempStatusPanel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed;
         V_tempStatusPanel.Width = 80;
         this.m_statusBarCoordY = V_tempStatusPanel;

         // Create the mode panel
         V_tempStatusPanel = this.statusBar.Panels.Add(Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer);
         V_tempStatusPanel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed;
         V_tempStatusPanel.Width = 80;
         this.m_statusBarCoordZ = V_tempStatusPanel;



      }

      /// <summary>
      /// Create the tab manager for MDI
      /// </summary>
      private void ConfigureTabbedMdi()
      {
         // TabGroupSettings.MaxTabWidth: is used to limit width of tab item in tab group
         this.tabbedMdiManager.TabGroupSettings.MaxTabWidth = 150;

         // TabSettings.TabAppearance.TextTrimming: is used to truncate text on tab
         this.tabbedMdiManager.TabSettings.TabAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;

         // SplitterBorderStyle property: is used to change border style of tab group splitter element
         this.tabbedMdiManager.SplitterBorderStyle = Infragistics.Win.UIElementBorderStyle.None;

         // Splitter width: is used to define width of tab group splitter element
         this.tabbedMdiManager.SplitterWidth = 3;

         // Enable TabbedMDI at startup if neccessary
         Infragistics.Win.UltraWinToolbars.StateButtonTool V_tempButtonTool = toolbarsManager.Tools["TabbedMDI"] as Infragistics.Win.UltraWinToolbars.StateButtonTool;
         // tabbedMdiManager.Enabled follows the TabbedMDI button's checked state at the time of
         // this call. If that tool is not a StateButtonTool, Enabled keeps its existing value.
         if (V_tempButtonTool != null)
            this.tabbedMdiManager.Enabled = V_tempButtonTool.Checked;

      }

      /// <summary>
      /// Set Help and Skin properties
      /// </summary>
      /// <param name="_tool"></param>
      /// <param name="_setHelp"></param>
      /// <param name="_setSkin"></param>
      /// <param name="_set"></param>
      /// <param name="_setVisible"></param>
      /// <param name="V_tempArray"></param>
      private void ApplyToolStateRecursive(Infragistics.Win.UltraWinToolbars.ToolBase _tool, bool _setHelp, bool _setSkin, bool _set, bool _setVisible, ArrayList V_tempArray)
      {
         // _setSkin becomes SharedProps.Enabled and _set becomes Visible true or false. When
         // _setHelp is true, tools whose Visible is already explicitly False are left alone.
         // _setVisible only gates popup menus themselves; ordinary tools are always updated. For
         // example, with _setHelp true, _setSkin false, _set false and the list holding "Help",
         // the Help tool is enabled, a default-visible Open tool is disabled and hidden, and an
         // already hidden tool is untouched.
         try
         {
            // A null list means no tool is exempt.
            if (V_tempArray != null)
            {
               for (int V_i = 0; V_i < V_tempArray.Count; V_i++)
               {
                  // Keys are compared with string equality, so the match is exact and
                  // case-sensitive. An exempt tool is enabled and returned at once: its visibility
                  // is not changed, and if it is a popup menu its children are not visited.
                  if (_tool.Key == V_tempArray[V_i].ToString())
                  {
                     _tool.SharedProps.Enabled = true;
                     return;
                  }
               }
            }

            if (_tool is Infragistics.Win.UltraWinToolbars.PopupMenuTool)
            {
               // The menu itself is changed only when _setVisible is true and it is not an already
               // hidden menu with _setHelp set.
               if (_setVisible)
                  if (!(_tool.InstanceProps.Visible == Infragistics.Win.DefaultableBoolean.False && _setHelp))
                  {
                     _tool.SharedProps.Enabled = _setSkin;
                     _tool.InstanceProps.Visible = _set ? Infragistics.Win.DefaultableBoolean.True : Infragistics.Win.DefaultableBoolean.False;
                  }

               // Children are visited whether or not the menu itself was changed, so nested tools
               // are updated even inside a skipped menu.
               foreach (Infragistics.Win.UltraWinToolbars.ToolBase V_child in ((Infragistics.Win.UltraWinToolbars.PopupMenuTool)_tool).Tools)
               {
                  // Go rec
                  ApplyToolStateRecursive(V_child, _setHelp, _setSkin, _set, _setVisible, V_tempArray);
               }
            }
            else
            {
               // Ordinary tools ignore _setVisible and are updated unless _setHelp protects an
               // already hidden tool.
               if (!(_tool.InstanceProps.Visible == Infragistics.Win.DefaultableBoolean.False && _setHelp))
               {
                  _tool.SharedProps.Enabled = _setSkin;
                  _tool.InstanceProps.Visible = _set ? Infragistics.Win.DefaultableBoolean.True : Infragistics.Win.DefaultableBoolean.False;
               }
            }
         }
         catch (Exception exc)
         {
            // Each recursive call has its own catch, so a failure on one child shows a message box
            // and the loop in the parent call goes on with the remaining siblings.
            MessageBox.Show(exc.Message);
         }
      }
   }
}
