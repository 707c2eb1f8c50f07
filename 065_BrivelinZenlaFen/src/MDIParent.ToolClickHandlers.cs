/*
 * Routes clicks on tools of the Infragistics toolbars manager to their handlers and keeps the
 * UI-size, shrink and culture state buttons in step. Each click method takes the clicked tool and
 * checks whether it belongs to its own toolbar or menu, climbing owner links to the top-level tool
 * where needed. It then looks the tool up by key in the collections held on the form and returns a
 * bool. Handlers from those collections receive the active MDI child as an IView, which is null
 * when no child is active or the child is not an IView. UIFontSizeChanged and
 * ShrinkFontSizeChanged find their state buttons by key, check one of them, and log any exception
 * at debug level instead of rethrowing it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using System.Runtime.InteropServices;

using System.Globalization;
using System.Threading;

using System.Security.Permissions;

using Microsoft.Win32;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinEditors;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.PlugIn;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Win32;

namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// The MDIParent Form is the  MDI Frame of the Application UI.
	/// </summary>
	public partial class MDIParent : Form, IMDIParent
	{
		/// <summary>
		/// 
		/// </summary>
		internal bool IsClosing
		{
			get
			{
				return shutdown_;
			}
		}

        /// <summary>
        /// Hamburger Button event handler
        /// </summary>
        private bool HamburgerButton_Click(ToolBase sender)
        {
            if (sender == null)
            {
                return false;
            }

            // A null or empty key cannot match any entry, so the click is declined.
            string key = sender.Key;
            if (key == null || key == string.Empty)
            {
                return false;
            }

            // Climb the OwningMenu links to the root menu; only the root's key decides which of
            // bd, be, bb or bc is searched for this tool's key.
            ToolBase owningMenu = sender.OwningMenu;
            if (owningMenu == null)
                return false;

            while (owningMenu.OwningMenu != null)
                owningMenu = owningMenu.OwningMenu;

            if (owningMenu != null)
            {

                PlugInMenuEntry entry = null;
                // Each branch declines the click when its collection is null; a root key matching
                // none of the four leaves entry null, and the method ends in false.
                if (owningMenu.Key == A.TX.L(7683))
                {
                    if (bd == null)
                        return false;
                    entry = bd.GetByKey(key) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == A.TX.L(7813))
                {
                    if (be == null)
                        return false;
                    entry = be.GetByKey(key) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == A.TX.L(7577))
                {
                    if (bb == null)
                        return false;
                    entry = bb.GetByKey(key) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == A.TX.L(7666))
                {
                    if (bc == null)
                        return false;
                    entry = bc.GetByKey(key) as PlugInMenuEntry;
                }

                if (entry != null)
                {
                    if (entry.EventHandler != null)
                    {
                        // A plugin handler that throws is caught here: the error is shown in a
                        // dialog and logged at debug level, and the method still returns true
                        // because a handler existed.
                        try
                        {
#pragma warning disable CS0618 // El tipo o el miembro están obsoletos
                            entry.EventHandler(this.ActiveMdiChild as IView);
#pragma warning restore CS0618 // El tipo o el miembro están obsoletos
                        }
                        catch (Exception x)
                        {
                            // A resource string stands in for the plugin name when the entry has
                            // no plugin or the plugin has no name.
                            string pluginName = ResourceHelper.GetString(A.TX.L(8567));

                            if (entry.PlugIn != null)
                            {
                                if (entry.PlugIn.Name != null)
                                    pluginName = entry.PlugIn.Name;
                            }

                            string caption = ResourceHelper.GetString(A.TX.L(8588));
                            // The format string receives three arguments: plugin name, exception
                            // message and stack trace.
                            string message = string.Format(ResourceHelper.GetString(A.TX.L(8635)),
                                pluginName, x.Message, x.StackTrace);


                            DialogResult ret = MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);

                            Logging.Log(this, message, LoggingType.Debug);
                        }

                        return true;
                    }
                }
            }

            return false;
        }


        /// <summary>
        /// Main Menu Button event handler
        /// </summary>
        private bool MainMenuButton_Click(ToolBase sender, MouseButtons buttons)
        {
            if (sender == null)
			{
				return false;
			}

			// Resolve the toolbar that owns the tool, either directly or, for a menu item, through
			// its chain of owners.
			Infragistics.Win.UltraWinToolbars.UltraToolbar owningToolbar = null;

			IView view = ActiveMdiChild as IView;

			ToolBase currentTool;
			if (sender.OwnerIsToolbar)
			{
				owningToolbar = (sender.Owner as Infragistics.Win.UltraWinToolbars.UltraToolbar);
			}
			else if (sender.OwnerIsMenu)
			{
				currentTool = sender;
				// Walk up while each tool is owned by a menu; the loop stops at the first tool
				// whose owner is not a menu, and that tool's Owner is taken as the toolbar.
				while (currentTool != null && currentTool.Owner != null)
				{
					if (!(currentTool.OwnerIsMenu))
						break;
					currentTool = currentTool.Owner as ToolBase;
				}
				if (currentTool != null)
				{
					owningToolbar = (currentTool.Owner as Infragistics.Win.UltraWinToolbars.UltraToolbar);
				}
			}
			else
			{
				return false;
			}
			if (owningToolbar == null)
			{
				return false;
			}
			// Only one toolbar key is handled here; tools on any other toolbar return false.
			if (owningToolbar.Key == A.TX.L(9191))
			{
				// Clicking the parent tool itself claims the click and does nothing else.
				if (sender.Key == A.TX.L(9216))
				{					
					return true;
				}
				else
				{
					//sender is plugin submenu tool
					EX tempToolsColl = null;

					if (sender.OwnerIsMenu)
					{
						// A direct child of that parent tool becomes the selection: its small and
						// large images and its caption are copied onto cq, then each tool listed
						// in the bf entry for the sender is made visible in cm.Tools.
						if (((ToolBase)sender.Owner).Key == A.TX.L(9216))
						{
							cq.SharedProps.AppearancesSmall.Appearance.Image = sender.SharedProps.AppearancesSmall.Appearance.Image;
							cq.SharedProps.AppearancesLarge.Appearance.Image = sender.SharedProps.AppearancesLarge.Appearance.Image;
							cq.SharedProps.Caption = sender.SharedProps.Caption;
							
							//find this tool's sub-tools
							foreach (KeyValuePair<ToolBase,EX> kvpLoop in bf)
							{
								if (kvpLoop.Key.Key == sender.Key)
								{
									tempToolsColl = kvpLoop.Value;
									break;
								}
							}
							if (tempToolsColl != null)
							{
								//make all tools visible for this one
								foreach (KeyValuePair<ToolBase,ToolsData> loopKVPtd in tempToolsColl)
								{
									ToolBase hamburgerTool = cm.Tools[loopKVPtd.Key.Key];
									if (hamburgerTool != null)
									{
										hamburgerTool.InstanceProps.Visible = DefaultableBoolean.True;
									}
								}
							}
							return true;
						}
					}

					// Any other item is resolved through the first checked state button found in
					// cq.Tools; when none is checked, the click is claimed and nothing runs.
					StateButtonTool checkedTool = null;
					foreach (ToolBase thisTool in cq.Tools)
					{
						StateButtonTool thisStateButtonTool = thisTool as StateButtonTool;
						if (thisStateButtonTool != null)
						{
							if (thisStateButtonTool.Checked == true)
							{
								checkedTool = thisStateButtonTool;
								break;
							}
						}
					}

					if (checkedTool == null)
					{
						return true;
					}
					
					// bf is keyed by ToolBase, so entries are matched by comparing Key strings
					// rather than tool instances, and the first match is used.
					tempToolsColl = null;
					foreach (KeyValuePair<ToolBase, EX> kvp1 in bf)
					{
						KeyValuePair<ToolBase, EX> tempKvp = kvp1;
						if (tempKvp.Key.Key == checkedTool.Key)
						{
							tempToolsColl = tempKvp.Value;
							break;
						}
					}

					if (tempToolsColl == null)
					{
						return true;
					}
					
					// id stays Guid.Empty on every path and is passed unchanged to the handlers.
					ToolsData tempToolsData = null;
					Guid id = System.Guid.Empty;
					//find it:
					foreach (KeyValuePair<ToolBase,ToolsData> tempKVP in tempToolsColl)
					{
						if (tempKVP.Key.Key == sender.Key)
						{
							tempToolsData = tempKVP.Value;
							break;
						}
					}

					//if we found it, call the delegate
					if (tempToolsData != null)
					{
						// A left click runs ToolClickHandler. A right click runs
						// ToolRightClickHandler, or the two-argument L call when that handler is
						// null. Other buttons run nothing.
						if (buttons == System.Windows.Forms.MouseButtons.Left)
						{
							if (tempToolsData.ToolClickHandler != null)
							{
								L(tempToolsData.ToolClickHandler, view, id, null, tempToolsData);
							}
						}
						else if (buttons == System.Windows.Forms.MouseButtons.Right)
						{
							if (tempToolsData.ToolRightClickHandler != null)
							{
								L(tempToolsData.ToolRightClickHandler, view, id, null, tempToolsData);
							}
							else
							{
								L(tempToolsData, null);
							}
						}
					}
					
					// Reached both after a dispatch and when the sender is missing from the
					// collection; this path returns false in either case.
					return false;
				}
			}
			return false;
		}

        /// <summary>
        /// Plugin Toolbar Button event handler
        /// </summary>
        private bool PluginToolbarButton_Click(ToolBase sender)
        {
            if (sender == null)
            {
                return false;
            }

            UltraToolbar owningToolbar = null;

            // A tool placed directly on a toolbar is claimed exactly when that toolbar is cn, and
            // no handler is run for it here.
            if (sender.OwnerIsToolbar)
            {
                owningToolbar = sender.Owner as UltraToolbar;
                return owningToolbar == cn;
            }

            if (sender.OwnerIsMenu)
            {
                ToolBase topTool = sender;
                // Climb to the top-level tool, the first one whose owner is not a menu; it must
                // sit on cn and be a PopupMenuTool, otherwise the click is declined.
                while (topTool != null && topTool.Owner != null && topTool.OwnerIsMenu)
                    topTool = topTool.Owner as ToolBase;

                if (topTool != null)
                {
                    owningToolbar = topTool.Owner as UltraToolbar;
                }

                if (owningToolbar != cn)
                {
                    return false;
                }

                PopupMenuTool topMenu = topTool as PopupMenuTool;
                if (topMenu == null)
                {
                    return false;
                }

                // Entries in bl are matched by comparing ff.ToString() with the top menu's key,
                // and null entries are skipped. The first matching entry whose L(sender) returns
                // an entry with a ClickHandler is invoked and ends the search.
                foreach (HX menuData in bl)
                {
                    if (menuData == null || menuData.ff.ToString() != topMenu.Key)
                        continue;

                    MenuEntry entry = menuData.L(sender);
                    if (entry != null && entry.ClickHandler != null)
                    {
                        IView view = this.ActiveMdiChild as IView;
                        // Tools that are not state buttons pass false; a StateButtonTool passes
                        // its Checked value as it stands when this code runs.
                        bool isChecked = false;
                        StateButtonTool stateTool = sender as StateButtonTool;
                        if (stateTool != null)
                        {
                            isChecked = stateTool.Checked;
                        }

                        entry.ClickHandler(view, isChecked);
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Handler for the CultureMenu Buttons
        /// </summary>
        private bool CultureButton_Click(StateButtonTool sender)
		{
			if (sender != null)
			{
                // The menu's Tag holds the key of the culture currently checked. Only keys of that
                // menu's own children are accepted, and each key must be a valid culture name or
                // the CultureInfo constructor throws.
                if (MainToolbarsManager.Tools[A.TX.L(4332)] is PopupMenuTool CultureMenuButton_)
				{
					if (CultureMenuButton_.Tools.Exists(sender.Key))
					{
						//it's one of our children! woohoo!
						CultureInfo newCulture = new CultureInfo(sender.Key);

						//store the new Current Culture info in the registry.
                        RegistryAccess.SetStringRegistryValue(A.TX.L(4332), newCulture.Name);

                        // The previous item, found through Tag, is unchecked before the new one is
                        // checked so that a single culture stays checked; Tag then records the new
                        // key.
                        StateButtonTool oldCULTURE_ = CultureMenuButton_.Tools[CultureMenuButton_.Tag.ToString()] as StateButtonTool;
						if (oldCULTURE_ != null)
							oldCULTURE_.Checked = false;

						sender.Checked = true;
						CultureMenuButton_.Tag = sender.Key;

						// The notice appears only when switching from a checked culture to a
						// different one; choosing the same culture again, or having no previous
						// item, skips it.
						if (oldCULTURE_ != null)
						{
							if (sender.Key != oldCULTURE_.Key)
							{
                                MessageBox.Show(ResourceHelper.GetString(A.TX.L(9261)));
                            }
						}
						
                        // Only the calling thread's UI culture changes here; the choice lasts
                        // beyond this session through the registry value written above.
                        Thread.CurrentThread.CurrentUICulture = new CultureInfo(sender.Key);
						return true;
					}
				}
			}
			return false;
        }

        /// <summary>
        /// Handler for the FontSize Buttons
        /// </summary>
        private bool FontSizeButton_Click(ToolBase sender, MouseButtons buttons)
        {
			if (sender != null)
			{
                ToolsData foundTooldata = null;
				// Linear search of bm for the entry whose key equals the tool's key; entries with
				// null keys are skipped.
				foreach (KeyValuePair<string, ToolsData> t in bm)
				{
					if ((t.Key != null) && (t.Key == sender.Key))
					{
						foundTooldata = t.Value;
						break;
					}
				}
				if (foundTooldata != null)
				{
					// The tool's key must also equal the entry's ToolID text, otherwise the click
					// is declined.
					if (sender.Key == foundTooldata.ToolID.ToString())
					{
                        // Both handlers receive the active view and Guid.Empty. The click is
                        // claimed even for other mouse buttons, or when the matching handler is
                        // null.
                        if (buttons == System.Windows.Forms.MouseButtons.Left)
						{
                            if (foundTooldata.ToolClickHandler != null)
							{
                                foundTooldata.ToolClickHandler(this.ActiveMdiChild as IView, System.Guid.Empty);
							}
						}
                        else if (buttons == System.Windows.Forms.MouseButtons.Right)
						{
                            if (foundTooldata.ToolRightClickHandler != null)
							{
                                foundTooldata.ToolRightClickHandler(this.ActiveMdiChild as IView, System.Guid.Empty);
							}
                        }

                        return true;
					}
                }
			}
			return false;
		}

        #region FONT_METHODS
        /// <summary>
        /// Derives the image size and menu text size for a size key. The default is 16 px with
        /// bu.Size. The medium key gives 26 px and round(1.5 × bu.Size × 26 / 16) / 2. The large
        /// key gives 32 px and round(1.3 × bu.Size × 32 / 16) / 2. Halving after rounding puts text
        /// in half-point steps; with bu.Size 8, medium is round(19.5) = 20 → 10 pt and large is
        /// round(20.8) = 21 → 10.5 pt.
        /// </summary>
        private void MainMenuFontSizeChanged(string sender, out int imageSize, out float textSize)
		{
			//define with appropriate default's
			imageSize = 16;
			textSize = bu.Size;

			if (sender == A.TX.L(9041))
			{
				imageSize = 26;
				double roundedValue = System.Math.Round(1.5 * bu.Size * imageSize / 16d);
				textSize = (float)(roundedValue / 2d);
			}
			else if (sender == A.TX.L(9092))
			{
				imageSize = 32;
				double roundedValue = System.Math.Round(1.3 * bu.Size * imageSize / 16d);

				textSize = (float)(roundedValue / 2d);
			}
		}

		/// <summary>
		/// Checks only the button whose key equals sender and, when doAction is set, applies the
		/// matching font and image sizes. Any exception is logged at debug level and not rethrown.
		/// </summary>
		private void UIFontSizeChanged(string sender, bool doAction = false)
		{
			try
			{
                StateButtonTool UISmallToolButton_ = MainToolbarsManager.Tools[A.TX.L(9077)] as StateButtonTool;
                StateButtonTool UIMediumToolButton_ = MainToolbarsManager.Tools[A.TX.L(9041)] as StateButtonTool;
                StateButtonTool UILargeToolButton_ = MainToolbarsManager.Tools[A.TX.L(9092)] as StateButtonTool;

                UISmallToolButton_.Checked = (sender == A.TX.L(9077)) ? true : false;
                UIMediumToolButton_.Checked = (sender == A.TX.L(9041)) ? true : false;
                UILargeToolButton_.Checked = (sender == A.TX.L(9092)) ? true : false;

                // With doAction false only the check marks change; the manager's font and image
                // settings are left as they are.
                if (doAction)
                {
                    if (UIMediumToolButton_.Checked)
                    {
                        int imageSize;
                        float textSize;
                        MainMenuFontSizeChanged(sender, out imageSize, out textSize);
                        MainToolbarsManager.Appearance.FontData.SizeInPoints = textSize;
                        MainToolbarsManager.ImageSizeLarge = new Size(imageSize, imageSize);
                    }
                    else if (UILargeToolButton_.Checked)
                    {
                        int imageSize;
                        float textSize;
                        MainMenuFontSizeChanged(sender, out imageSize, out textSize);
                        MainToolbarsManager.Appearance.FontData.SizeInPoints = textSize;
                        MainToolbarsManager.ImageSizeLarge = new Size(imageSize, imageSize);
                    }
                    else
                    {
                        //
                        //use defaults:
                        //
                        MainToolbarsManager.Appearance.FontData.Reset();
                    }
                    // Large images are used on both menus and toolbars for the medium and large
                    // settings; for any other key the font is reset to its default and large
                    // images are turned off.
                    MainToolbarsManager.UseLargeImagesOnMenu = UIMediumToolButton_.Checked || UILargeToolButton_.Checked;
                    MainToolbarsManager.UseLargeImagesOnToolbar = MainToolbarsManager.UseLargeImagesOnMenu;
                }
            }
			catch (Exception ex)
			{
				Logging.Log(this, A.TX.L(9294), ex.Message, LoggingType.Debug);
			}
		}

		/// <summary>
		/// Stores the chosen shrink key in bv, mapping any key other than the two recognised ones
		/// to the no-shrink key. It then checks only the matching one of the three buttons and logs
		/// any exception at debug level.
		/// </summary>
		private void ShrinkFontSizeChanged(string sender)
		{
			try
			{
				if (sender == A.TX.L(5153)) //Max
				{
					bv = A.TX.L(5153);
				}
				else if (sender == A.TX.L(5255))
				{
					bv = A.TX.L(5255);
				}
				else
				{
					bv = A.TX.L(9373);
				}
				StateButtonTool contextToolsNoShrinkButton_= MainToolbarsManager.Tools[A.TX.L(9373)] as StateButtonTool;
				StateButtonTool contextToolsMaxShrinkButton_= MainToolbarsManager.Tools[A.TX.L(5153)] as StateButtonTool;
				StateButtonTool contextToolsMinShrinkButton_= MainToolbarsManager.Tools[A.TX.L(5255)] as StateButtonTool;
				contextToolsNoShrinkButton_.Checked = bv == A.TX.L(9373);
				contextToolsMaxShrinkButton_.Checked = bv == A.TX.L(5153);
				contextToolsMinShrinkButton_.Checked = bv == A.TX.L(5255);
			}
			catch (Exception ex)
			{
				Logging.Log(this, A.TX.L(9402), ex.Message, LoggingType.Debug);
			}
		}
		#endregion
	}

}
