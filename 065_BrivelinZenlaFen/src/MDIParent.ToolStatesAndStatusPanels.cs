using System;
using System.Collections;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.CyCore;
using Brivelin.CyGUI;
using Brivelin.CyVisu.Public;

using Brivelin.CyCatalog;


namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// This is the main design surface for the MDI container. Infragistic's UltraToolbarManager is used
	/// to host the toolbars here. 
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form ,IMDIParent 
	{
		/// <summary>
		/// True once cm is set.
		/// </summary>
		internal bool IsReady
		{
			get 
			{
				return cm;
			}
		}

		private void UpdateViewTools(bool enabled,ViewMap3D view) 
		{
			// ToolValueChanged is switched off while the Checked states are set from the view, so
			// the handlers do not treat the sync as a user click and write back to the view; the
			// finally block always turns it back on.
			MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, false);

			try
			{
				// enable the camera state tools
				foreach (ToolBase tool in ci.Tools) 
					tool.SharedProps.Enabled = enabled;
			

				// get the current display mode and background mode and check the
				// buttons accordingly
				if( enabled && view != null ) 
				{
					// export display mode popup
					PopupMenuTool popup = ci.Tools[A.TX.L(5521)] as PopupMenuTool;
					// Each mode maps to one entry of the popup. Checking that entry and copying
					// its small image onto the popup makes the closed popup show the active mode.
					// A mode with no matching branch leaves the popup unchanged.
					if( popup != null ) 
					{
						if( view.DisplayMode==CyVisu.Public.DisplayMode.Wireframe ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5544)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.DisplayMode==CyVisu.Public.DisplayMode.WireframeWithHiddenLine ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5561)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.DisplayMode==CyVisu.Public.DisplayMode.Facet ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5586)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.DisplayMode==CyVisu.Public.DisplayMode.Shaded ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5619)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.DisplayMode==CyVisu.Public.DisplayMode.Smooth ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5636)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
					}

					// Ortho mode
					StateButtonTool stateTool = ci.Tools[A.TX.L(5665)] as StateButtonTool;
					// The lookups use cast-as, so a missing or differently typed tool is skipped
					// quietly.
					if( stateTool != null ) 
						stateTool.Checked = view.IsOrtho;
			

					// Internal Lights
					stateTool = ci.Tools[A.TX.L(5684)] as StateButtonTool;
					if( stateTool != null ) 
						stateTool.Checked = view.InternalLightsOn;
			

					// background popup
					popup = ci.Tools[A.TX.L(5713)] as PopupMenuTool;
					if( popup != null ) 
					{
						if( view.BackgroundMode==CyVisu.Public.BackgroundMode.Normal ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5742)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.BackgroundMode==CyVisu.Public.BackgroundMode.GradientH ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5761)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.BackgroundMode==CyVisu.Public.BackgroundMode.Black ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5786)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.BackgroundMode==CyVisu.Public.BackgroundMode.SnowDay ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5801)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.BackgroundMode==CyVisu.Public.BackgroundMode.SnowNight ) 
						{
							StateButtonTool button = popup.Tools[A.TX.L(5824)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if( view.BackgroundMode==CyVisu.Public.BackgroundMode.ZebraHorizon )
						{
							StateButtonTool button = popup.Tools[A.TX.L(5851)] as StateButtonTool;
							if( button != null ) 
							{
								button.Checked = true;

								// change the button image
								popup.SharedProps.AppearancesSmall.Appearance.Image = button.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
					}
				}
			}
			finally
			{
				// This always re-enables the event, even if it was off before the call;
				// UpdateDrawingAidTools restores the prior state instead.
				MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, true);
			}
		}

		private void UpdateDrawingAidTools() 
		{
			// The prior state is remembered so that a call nested inside another suspended update
			// leaves the event disabled for the outer caller when it returns.
			bool eventsEnabled = MainToolbarsManager.EventManager.IsEnabled(ToolbarEventIds.ToolValueChanged);

			try
			{
				if( eventsEnabled )
				{
					// disable the event handling
					MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, false);
				}

				
				// get the tools
				StateButtonTool gridTool = cg.Tools[A.TX.L(5888)] as StateButtonTool;
				if( gridTool != null ) 
					gridTool.Checked = CyCore.Application.Settings.Grid.Enabled;

				StateButtonTool snapTool = cg.Tools[A.TX.L(5897)] as StateButtonTool;
				if( snapTool != null ) 
					snapTool.Checked = CyCore.Application.Settings.Snap.Enabled;

				StateButtonTool lineWidthTool = cg.Tools[A.TX.L(5906)] as StateButtonTool;
				if( lineWidthTool != null ) 
					lineWidthTool.Checked = CyCore.Application.Settings.Common.ShowLineWidth;

				StateButtonTool guidesTool = cg.Tools[A.TX.L(5933)] as StateButtonTool;
				if( guidesTool != null ) 
					guidesTool.Checked = CyCore.Application.Settings.Common.ShowGuides;

				// EL runs while ToolValueChanged is still suspended, so any tool state it changes
				// raises no value-changed handlers.
				EL();
			}
			finally
			{
				if( eventsEnabled ) 
				{
					// re-enable the event handling
					MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, true);
				}
			}
		}

		/// <summary>
		/// Gives a radio-style choice: in the toolbar only selectedTool is checked and every other
		/// state button is unchecked. If selectedTool sits in a popup, that popup's entries are
		/// treated the same way.
		/// </summary>
		private static void CheckToolInGroup(ToolBase selectedTool, UltraToolbar toolbar, bool visibleOnly) 
		{
			foreach( ToolBase tool in toolbar.Tools )
			{
				if (visibleOnly)
				{
					// only do this if the tool is visible to the user
					if (tool.InstanceProps.Visible != DefaultableBoolean.True)
					{
						continue;
					}
				}

				// update the tool state
				if( tool is StateButtonTool )
				{
					StateButtonTool stateTool = (StateButtonTool)tool;
				
					stateTool.Checked = stateTool == selectedTool;
				}
			}

			// now check the entry in the popup
			if( selectedTool.OwnerIsMenu ) 
			{
				PopupMenuTool popup = selectedTool.OwningMenu;

				if( popup != null ) 
				{					
					// check the items
					foreach( ToolBase tool in popup.Tools ) 
					{
						// only do this if the tool is visible to the user
						if (!visibleOnly || tool.InstanceProps.Visible == DefaultableBoolean.True)
						{
							StateButtonTool menuStateTool = tool as StateButtonTool;
							if( menuStateTool != null ) 
							{
								menuStateTool.Checked = menuStateTool==selectedTool;
							}
						}
					}

					// update the appearance
					popup.SharedProps.AppearancesSmall.Appearance.Image = selectedTool.SharedProps.AppearancesSmall.Appearance.Image;
					popup.SharedProps.AppearancesLarge.Appearance.Image = selectedTool.SharedProps.AppearancesLarge.Appearance.Image;
                    popup.SharedProps.Caption = selectedTool.SharedProps.Caption;
				}
			}
		}
		
		private void InitializeCatalogPaths() 
		{
			// setup the catalog page root node
			dh.RootDirectory = GlobalConfig.CatalogPath;

			// Each folder is the default path of its file type resolved under the catalog root, so
			// changing GlobalConfig.CatalogPath moves all of them together.
			dh.ObjectsDirectory = IOManager.IORegistry[CyFileType.Occ].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			dh.TexturesDirectory = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			dh.MaterialsDirectory = IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			dh.Graphics2DDirectory = IOManager.IORegistry[CyFileType.Graphics2D].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			dh.AECDirectory = GlobalConfig.AECPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
		}

		private void CreateStatusPanels() 
		{
			// add the DalbeNia message panel
			UltraStatusPanel panel = ca.Panels.Add(PanelStyle.Standard);
			// The first panel springs to take the width left over; the three after it stay fixed
			// at 80 pixels each. Panels are laid out in the order they are added.
			panel.SizingMode = PanelSizingMode.Spring;
			cr = panel;
			
			// add standard text panels
			panel = ca.Panels.Add(PanelStyle.Standard); 
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			cs = panel;
			
			panel = ca.Panels.Add(PanelStyle.Standard); 
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			ct = panel;

			panel = ca.Panels.Add(PanelStyle.Standard); 
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			cu = panel;
		}

		private void InitializeTabbedMdi() 
		{
			// set up some properties on the tabbed mdi
			cx.TabGroupSettings.MaxTabWidth = 150;
			cx.TabSettings.TabAppearance.TextTrimming = TextTrimming.EllipsisCharacter;

			cx.SplitterBorderStyle = UIElementBorderStyle.None;
			cx.SplitterWidth = 3;

			StateButtonTool tabbedMdiTool = MainToolbarsManager.Tools[A.TX.L(5954)] as StateButtonTool;
			// The tabbed MDI layout starts in the state of its toolbar toggle; if that tool is
			// missing, cx keeps its current Enabled value.
			if( tabbedMdiTool != null ) 
				cx.Enabled = tabbedMdiTool.Checked;
		}

		/// <summary>
		/// Sets enabled and visible on a tool, and on every tool inside a popup, recursively. Tools
		/// whose Key is in exceptions are skipped along with their whole subtree. With keepHidden,
		/// a tool whose Visible is already False is left untouched. Popups themselves change only
		/// when updatePopups is true; their children are always visited.
		/// </summary>
		private void SetToolState(ToolBase tool, bool keepHidden, bool enabled, bool visible, bool updatePopups, ArrayList exceptions) 
		{
			try 
			{
				// do not do anything for the exceptions
				if( exceptions != null ) 
				{
					for( int i = 0; i < exceptions.Count; i++ ) 
					{
						// The list holds tool keys compared as strings; a non-string entry makes
						// this cast throw, and the catch below turns that into a message box.
						if( tool.Key == (string)exceptions[i] ) 
							return;
					}
				}			
				
				// this is a bit tricky because the tool may be a popup tool
				// however, all we need to do is to show/hide the tool since
				// disabled popups are naturally visible; if there are menu
				// entries only, there is no way to access the commands!!!
				if( tool is PopupMenuTool )
				{
					// A popup the caller asked to keep hidden stays hidden and keeps its enabled
					// state; its children are still visited below, so they follow their own rule.
					if( updatePopups && !(tool.InstanceProps.Visible==DefaultableBoolean.False && keepHidden) )
					{
						tool.SharedProps.Enabled = enabled;
						tool.InstanceProps.Visible = visible ? DefaultableBoolean.True : DefaultableBoolean.False;
					}

					// walk through the popup's submenu and set the enable state
					// of the tools there
					foreach( ToolBase subTool in ((PopupMenuTool)tool).Tools ) 
						SetToolState(subTool, keepHidden, enabled, visible, updatePopups, exceptions);
				}
				else
				{
					//write property only on change
					if( !(tool.InstanceProps.Visible==DefaultableBoolean.False && keepHidden) )
					{
						tool.SharedProps.Enabled = enabled;
						tool.InstanceProps.Visible = visible ? DefaultableBoolean.True : DefaultableBoolean.False;
					}
				}
			} 
			catch( Exception ex ) 
			{
				// Any failure, including one deep in the recursion, shows the message and returns;
				// sibling tools already visited keep their new state.
				DialogResult result = MessageBox.Show(ex.Message);
			}
		}
	}
}
