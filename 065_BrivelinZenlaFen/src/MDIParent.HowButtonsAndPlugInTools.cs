/*
 * Maintains the tools of the host form's MainToolbarsManager. It shows or hides tools by key, adds
 * and removes temporary buttons, and enables modification buttons from the active document's
 * selection. It also switches the toolbars to selection mode, records plug-in menu entries in one
 * dictionary per category, and builds category and tool buttons for the modification toolbars.
 * Tools are keyed either by Guid strings or by strings from A.TX.L. A tool is first registered in
 * MainToolbarsManager.Tools, and AddTool then places an instance of it by the same key. Work is
 * bracketed by BeginUpdate/EndUpdate, and a false argument leaves the update open for an outer
 * caller, as SetSelectionMode does when it calls UpdateModificationHowButtons.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Brivelin.PrilaZo;
using Brivelin.CyCore;
using Brivelin.CyCore.Reports;
using Brivelin.CyCore.Cg2d;
using Brivelin.CyDoc.Doc2D;
using Brivelin.CyCatalog;
using Brivelin.CyGUI;
using Brivelin.CyMath;
using Brivelin.CyVisu.Renderer;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.PlugIn;

namespace Brivelin.ZenlaFen
{
   /// <summary>
   /// The host for caadOne.
   /// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
	{
      #region Class specific methods

      /// <summary>
      /// Read-only; it reports p.Visible directly and there is no setter.
      /// </summary>
      internal bool IsToolPanelVisible { get => this.p.Visible; }

      /// <summary>
      /// Category operations on tools and submenus.
      /// </summary>
      /// <param name="guid"></param>
      /// <param name="visible"></param>
      public void CategoryVisibleTool(Guid guid, bool visible)
      {

         // The tool key is guid.ToString(), so the empty Guid is rejected with an out-of-range
         // exception instead of being looked up.
         if (guid == Guid.Empty)
         {
            throw new BaseArgumentOutOfRangeException("guid");
         }

         string toolKey = guid.ToString();
         ToolBase tb = this.MainToolbarsManager.Tools[toolKey];
         // A null lookup result changes nothing; SharedProps.Visible applies to every instance
         // that shares this key, not just one toolbar's copy.
         if (tb != null)
         {
            tb.SharedProps.Visible = visible;
         }


      }

      /// <summary>
      /// Overload taking the key directly. It does no validation, and any exception from the lookup
      /// or the assignment is caught and discarded, so a bad key ends with no change and no error.
      /// </summary>
      public void CategoryVisibleTool(string toolKey, bool visible)
      {
         try
         {
            ToolBase tb = this.MainToolbarsManager.Tools[toolKey];
            if (tb != null)
            {
               tb.SharedProps.Visible = visible;
            }
         }
         catch
         {
         }

      }

      /// <summary>
      /// Returns the ToolBase registered under the Guid's string key, typed as object, or null when
      /// the lookup gives null; the empty Guid throws as in CategoryVisibleTool.
      /// </summary>
      public object CategoryGetToolObject(Guid guid)
      {

         if (guid == Guid.Empty)
         {
            throw new BaseArgumentOutOfRangeException("guid");
         }
         string toolKey = guid.ToString();
         ToolBase tb = this.MainToolbarsManager.Tools[toolKey];
         if (tb != null)
         {
            return tb;
         }
         return null;

      }

      /// <summary>
      /// The tool class follows ButtonDescriptor.ButtonType and the key is ButtonGuid.ToString().
      /// The tool is added to MainToolbarsManager.Tools and then placed on ck. Calling again with
      /// the same ButtonGuid keeps the first button unchanged.
      /// </summary>
      public void AddTemporaryHowButton(ButtonDescriptor buttonDescriptor)
      {
         Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
         ToolBase tool;
         if (buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.StateButton)
         {
            tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool(buttonDescriptor.ButtonGuid.ToString());
         }
         else if (buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.ButtonTool)
         {
            tool = new Infragistics.Win.UltraWinToolbars.ButtonTool(buttonDescriptor.ButtonGuid.ToString());
         }
         else if (buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.PopUpButton)
         {
            tool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(buttonDescriptor.ButtonGuid.ToString());
         }
         else
         {
            // Any other ButtonType returns before anything is registered, so no button appears.
            return;
         }

         appearance.Image = buttonDescriptor.ButtonImage;
         tool.SharedProps.AppearancesSmall.Appearance = appearance;
         // The caption is the A.TX.L(6581) text followed by the descriptor's ToolTip, and the
         // customizer caption copies it.
         tool.SharedProps.Caption = A.TX.L(6581) + buttonDescriptor.ToolTip;
         tool.SharedProps.CustomizerCaption = tool.SharedProps.Caption;
         tool.InstanceProps.Visible = DefaultableBoolean.True;


         try
         {
            // An existing key skips both adds, so a second call neither replaces the appearance or
            // caption nor adds a second instance to ck.
            if (!this.MainToolbarsManager.Tools.Exists(tool.Key))
            {
               this.MainToolbarsManager.Tools.Add(tool);
               // AddTool places an instance by key, so it has to follow the Add to
               // MainToolbarsManager.Tools that registers that key.
               ToolBase tmpTool = this.ck.Tools.AddTool(tool.Key);
            }
         }
         catch (Exception error)
         {
            // A failure is only shown in a message box with the exception text, and the method
            // returns normally.
            DialogResult res = MessageBox.Show(error.Message);
         }
      }

      /// <summary>
      /// Removes what AddTemporaryHowButton added: the instance on ck first, then the root tool. An
      /// unknown key does nothing; the empty Guid throws BaseArgumentException.
      /// </summary>
      public void RemoveTemporaryHowButton(Guid guid)
      {

         if (guid == Guid.Empty)
         {
            throw new BaseArgumentException("Button Guid can't be an empty Guid.", "guid");
         }

         string tmpKey = guid.ToString();
         if (this.MainToolbarsManager.Tools.Exists(tmpKey))
         {

            ToolBase tool = this.MainToolbarsManager.Tools[tmpKey];
            if (tool != null)
            {
               this.ck.Tools.Remove(tool);
               this.MainToolbarsManager.Tools.Remove(tool);
            }
         }
      }

      /// <summary>
      /// Update all buttons accourding to the user selection that has been made.
      /// </summary>
      /// <param name="updateToolbarsManager"></param>
      public void UpdateModificationHowButtons(bool updateToolbarsManager)
      {

         // With no active document, selectedObjects stays null and the group flag false, so the
         // selection-based conditions below are false and the flag checks test NoModifications.
         Brivelin.CyCore.Document doc = Brivelin.CyCore.Application.ActiveDocument;
         BaseObjectCollList selectedObjects = null;
         Modifications refMod = Modifications.NoModifications;
         bool selectedObjectsAreOneGroup = false;
         if (doc != null)
         {
            refMod = doc.GetSelectedObjectsModifications();
            selectedObjects = doc.SelectedObjects;
            selectedObjectsAreOneGroup = doc.SelectedObjectsAreOneGroup;
         }

         try
         {
            // BeginUpdate runs only if no update is open, so a call from inside SetSelectionMode
            // joins that caller's update instead of nesting a new one.
            if (!this.MainToolbarsManager.IsUpdating)
            {
               this.MainToolbarsManager.BeginUpdate();
            }

            // Each tool on ck is compared by key with A.TX.L strings, and only the first matching
            // branch passes it to L with a computed bool. Tools whose key matches no branch are
            // not touched.
            foreach (ToolBase tool in this.ck.Tools)
            {

               if (tool.Key == A.TX.L(6639) || tool.Key == A.TX.L(6666)) //Edit  Properties
               {
                  // This and the following branches use one pattern: FlagSet.AnyFlagsSet tests
                  // refMod against a Modifications mask chosen for that pair or group of keys.
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.PropertiesModifications)));

               }
               else if (tool.Key == A.TX.L(6703) || tool.Key == A.TX.L(6752)) //Format.Color...
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.ColorModifications)));

               }
               else if (tool.Key == A.TX.L(6811) || tool.Key == A.TX.L(6852)) //Group or Ungroup
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.GroupModifications)));

               }
               else if (tool.Key == A.TX.L(6903) || tool.Key == A.TX.L(6944)) //Raise or Sink
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.MoveModifications)));

               }
               else if (tool.Key == A.TX.L(6995) || tool.Key == A.TX.L(7036)) //Nudge Up or Nudge Left
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.DisplayModifications)));

               }
               else if (tool.Key == A.TX.L(7087) || tool.Key == A.TX.L(7124) || tool.Key == A.TX.L(7161) || tool.Key == A.TX.L(7196)) //Color Buttons
               {

                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.GdxModifications)));
               }
               else if (tool.Key == A.TX.L(7235)) //Line up Tops
               {
                  // True only for two or more selected objects that are not one group; for example
                  // Count 1 gives false, and Count 3 with selectedObjectsAreOneGroup true also
                  // gives false.
                  L(tool, (selectedObjects != null && selectedObjects.Count > 1 && selectedObjectsAreOneGroup == false));

               }
               else if (tool.Key == A.TX.L(7260)) //Ignore Groups
               {
                  // Depends only on the group flag, which is one part of the Line up Tops
                  // condition negated.
                  L(tool, selectedObjectsAreOneGroup);
               }
               else if (tool.Key == A.TX.L(7289)) //Rerverse Lines
               {
                  // Needs exactly one selected object plus the outline mask, so Count 2 gives
                  // false whatever the flags. Because && short-circuits, a null selection never
                  // reaches Count.
                  L(tool, (selectedObjects != null && selectedObjects.Count == 1 &&
                     FlagSet.AnyFlagsSet(refMod, Modifications.OutlineModifications)));
               }
               else if (tool.Key == A.TX.L(7322)) //TagId modification button
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.TagIdModifications)));
               }
               else if (tool.Key == A.TX.L(7355)) //2D camera manipulation button
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.Camera2D)));
               }
               else if (tool.Key == A.TX.L(7370)) //Outline tolerance
               {
                  L(tool, (FlagSet.AnyFlagsSet(refMod, Modifications.OutlineTolerance)));

               }


            }
         }
         finally
         {
            // With false, the update begun above stays open for the caller to end. With true, it
            // is ended here even if the loop threw.
            if (updateToolbarsManager)
            {
               if (this.MainToolbarsManager.IsUpdating)
               {
                  this.MainToolbarsManager.EndUpdate();
               }
            }
         }
      }


      /// <summary>
      /// ToolClick events are disabled while T, L(co, cj, false) and BL run and the Visual
      /// Selection Mode button is checked, so these changes do not reach ToolClick handlers. Events
      /// are re-enabled in the finally block.
      /// </summary>
      public void SetSelectionMode(bool updateToolbarsManager)
      {

         try
         {
            if (!this.MainToolbarsManager.IsUpdating)
            {
               this.MainToolbarsManager.BeginUpdate();
            }

            this.MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

            T();

            L(this.co, this.cj, false);

            BL();

            foreach (ToolBase tool in this.ck.Tools)
            {
               // Only the first tool with this key is handled. The cast expects a StateButtonTool
               // and throws otherwise; the finally block still re-enables events.
               if (tool.Key == A.TX.L(7385)) //Visual Selection Mode
               {
                  tool.InstanceProps.Visible = DefaultableBoolean.True;
                  tool.SharedProps.Enabled = true;
                  this.au.Add(tool);
                  ((StateButtonTool)tool).Checked = true;
                  break;
               }
            }

            // Passing false keeps the update open, so the single EndUpdate in the finally block
            // below closes the work of both methods.
            UpdateModificationHowButtons(false);
         }
         finally
         {
            this.MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            if (updateToolbarsManager)
            {
               if (this.MainToolbarsManager.IsUpdating)
               {
                  this.MainToolbarsManager.EndUpdate();
               }
            }
         }
      }

      /// <summary>
      /// Validates the entry and records it by Key in the dictionary for its Category. It then
      /// chooses a target popup from cf's tools by Category and SubCategory. Only when a popup is
      /// found does it register a ButtonTool keyed by Key with Name as caption and add it there.
      /// </summary>
      public void AddPlugInMenuEntry(PlugInMenuEntry menuEntry)
      {
         if (menuEntry == null)
         {
            throw new BaseArgumentNullException("menuEntry");
         }
         // Null or empty Name is rejected; Key itself is not validated here.
         if (menuEntry.Name == null || menuEntry.Name == string.Empty)
         {
            throw new BaseArgumentOutOfRangeException("menuEntry.Name");
         }
         if (menuEntry.EventHandler == null)
         {
            throw new BaseArgumentOutOfRangeException("menuEntry.EventHandler");
         }

         PopupMenuTool popupMenuTool = null;
         bool firstMacroFlag = false;
         // PlugIns entries go to bb, Scripting to bc, Information to bd and Config to be. Any
         // other category records nothing, and popupMenuTool stays null, so no button is added.
         switch (menuEntry.Category)
         {
            case MenuCategories.PlugIns:
                  {
                     // Each dictionary is created on first use. The duplicate-key check runs only
                     // when the dictionary already existed, and a duplicate throws before anything
                     // is recorded.
                     if (this.bb == null)
                     {
                        this.bb = new StringObjectDictionary();
                     }
                     else
                     {
                        if (this.bb.ContainsKey(menuEntry.Key))
                        {
                           throw new BaseArgumentOutOfRangeException("menuEntry.Key", A.TX.L(7526));
                        }
                     }
                     // The entry is recorded even if no popup is found below, so a later entry
                     // with the same Key throws although no menu item was shown for the first.
                     int tmpMenuEntryIndex = this.bb.Add(menuEntry.Key, menuEntry);
                     PopupMenuTool menuEntries = this.cf.Tools[A.TX.L(7577)] as PopupMenuTool;
                     if (menuEntries != null)
                     {
                        // Only the ToolsPlugIns subcategory gets a menu item; other subcategories
                        // are recorded without one.
                        if (menuEntry.SubCategory == SubMenuCategories.ToolsPlugIns)
                        {
                           PopupMenuTool plugIns = menuEntries.Tools[A.TX.L(7594)] as PopupMenuTool;
                           if (plugIns != null)
                           {
                              popupMenuTool = plugIns;
                              plugIns.SharedProps.Enabled = true;
                           }
                        }
                     }
                  }
               break;

            case MenuCategories.Scripting:
                  {
                     if (this.bc == null)
                     {
                        this.bc = new StringObjectDictionary();
                     }
                     else
                     {
                        if (this.bc.ContainsKey(menuEntry.Key))
                        {
                           throw new BaseArgumentOutOfRangeException("menuEntry.Key", A.TX.L(7615));
                        }
                     }
                     int tmpMenuEntryIndex = this.bc.Add(menuEntry.Key, menuEntry);
                     PopupMenuTool menu = this.cf.Tools[A.TX.L(7666)] as PopupMenuTool;
                     if (menu != null)
                     {
                        if (menuEntry.SubCategory == SubMenuCategories.ToolsScripting)
                        {
                           popupMenuTool = menu;
                           // Count counts every recorded Scripting entry. For example, the first
                           // entry sees Count 1 and sets firstMacroFlag, while the second sees 2
                           // and does not.
                           if (this.bc.Count == 1)
                           {
                              firstMacroFlag = true;
                           }
                        }
                     }
                  }
               break;

            case MenuCategories.Information:
                  {
                     if (this.bd == null)
                     {
                     this.bd = new StringObjectDictionary();
                     }
                     else
                     {
                        if (this.bd.ContainsKey(menuEntry.Key))
                        {
                           throw new BaseArgumentOutOfRangeException("menuEntry.Key", A.TX.L(7526));
                        }
                     }
                     int tmpMenuEntryIndex = this.bd.Add(menuEntry.Key, menuEntry);
                     PopupMenuTool menu = this.cf.Tools[A.TX.L(7683)] as PopupMenuTool;
                     if (menu != null)
                     {
                        // FileManuals and FileHelp items sit one level deeper, under the popup
                        // found with A.TX.L(7704). That popup is enabled even if the inner lookup
                        // yields null.
                        if (menuEntry.SubCategory == SubMenuCategories.FileManuals || menuEntry.SubCategory == SubMenuCategories.FileHelp)
                        {
                           PopupMenuTool help = menu.Tools[A.TX.L(7704)] as PopupMenuTool;
                           if (help != null)
                           {
                              if (menuEntry.SubCategory == SubMenuCategories.FileManuals)
                              {
                                 // The as cast yields null when the tool is not a PopupMenuTool,
                                 // and then no item is added.
                                 popupMenuTool = help.Tools[A.TX.L(7719)] as PopupMenuTool;
                              }
                              else if (menuEntry.SubCategory == SubMenuCategories.FileHelp)
                              {
                                 popupMenuTool = help.Tools[A.TX.L(7730)] as PopupMenuTool;
                              }
                              help.SharedProps.Enabled = true;
                           }
                        }else if (menuEntry.SubCategory == SubMenuCategories.InfoSeminars)
                        {
                           // The remaining subcategories are looked up directly in menu; a
                           // SubCategory matching none leaves popupMenuTool null.
                           popupMenuTool = menu.Tools[A.TX.L(7747)] as PopupMenuTool;
                        }else if (menuEntry.SubCategory == SubMenuCategories.InfoWebLinks)
                        {
                           popupMenuTool = menu.Tools[A.TX.L(7766)] as PopupMenuTool;
                        }else if (menuEntry.SubCategory == SubMenuCategories.AssembleSourceCode)
                        {
                           popupMenuTool = menu.Tools[A.TX.L(7783)] as PopupMenuTool;
                        }
                        else if (menuEntry.SubCategory == SubMenuCategories.AssembleCredo )
                        {
                           popupMenuTool = menu.Tools[A.TX.L(7806)] as PopupMenuTool;
                        }
                     }
                  }

               break;
            
            case MenuCategories.Config:
                  {
                     if (this.be == null)
                     {
                        this.be = new StringObjectDictionary();
                     }
                     else
                     {
                        if (this.be.ContainsKey(menuEntry.Key))
                        {
                           throw new BaseArgumentOutOfRangeException("menuEntry.Key", A.TX.L(7526));
                        }
                     }
                     int tmpMenuEntryIndex = this.be.Add(menuEntry.Key, menuEntry);
                     PopupMenuTool menu = this.cf.Tools[A.TX.L(7813)] as PopupMenuTool;
                     if (menu != null)
                     {
                        if (menuEntry.SubCategory == SubMenuCategories.ConfigPlugIn)
                        {
                           // Only ConfigPlugIn places an item, in the popup found with
                           // A.TX.L(6152), which is enabled when found.
                           PopupMenuTool confMenu = menu.Tools[A.TX.L(6152)] as PopupMenuTool;
                           if (confMenu != null)
                           {
                              popupMenuTool = confMenu;
                              confMenu.SharedProps.Enabled = true;
                           }
                        }
                     }
                  }
               break;

            default:
               break;
         }
         // The parent popup is enabled, and the new ButtonTool is registered under menuEntry.Key
         // before AddTool places its instance in the popup.
         if (popupMenuTool != null)
         {
            popupMenuTool.SharedProps.Enabled = true;
            ButtonTool tool = new ButtonTool(menuEntry.Key);
            tool.SharedProps.Caption = menuEntry.Name;
            this.MainToolbarsManager.Tools.Add(tool);

            ToolBase tmpTool = popupMenuTool.Tools.AddTool(menuEntry.Key);
            if (firstMacroFlag)
            {
               // The instance just added is fetched by key and marked first in its group, which
               // applies only to the first Scripting entry.
               popupMenuTool.Tools[menuEntry.Key].InstanceProps.IsFirstInGroup = true;
            }
         }
      }

      /// <summary>
      /// Draws the number in blue, in a size 38 font of family A.TX.L(7830), centred on a white
      /// 96×96 bitmap. For example, text measuring 40×58 is drawn at x=(96-40)/2=28 and
      /// y=(96-58)/2=19. Graphics and Font are disposed here, and the bitmap goes to the caller
      /// undisposed.
      /// </summary>
      private System.Drawing.Bitmap CreateNumberImage(int number)
      {
         Bitmap bitmap = new Bitmap(96, 96);
         using (Graphics graphics = Graphics.FromImage(bitmap))
         {
            graphics.Clear(Color.White);
            using (Font font = new Font(A.TX.L(7830), 38))
            {
               string text = number.ToString();
               SizeF size = graphics.MeasureString(text, font);
               float x = (96f - size.Width) / 2f;
               float y = (96f - size.Height) / 2f;
               graphics.DrawString(text, font, Brushes.Blue, new PointF(x, y));
            }
         }
         return bitmap;
      }

      /// <summary>
      /// Ensures a category StateButtonTool keyed by categoryName exists on cq, paired with an EX
      /// in bf. If tool is given, it adds a disabled StateButtonTool keyed by ToolID, hidden on cm,
      /// and records it with its ToolsData in that EX. A null name, a null image list or a negative
      /// index returns silently.
      /// </summary>
      public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, CategoryToolsData.LargeImageDic largeImages=null)
      {
         if (categoryName == null || categoryImageIndex < 0 || categoryImages == null)
         {
            return;
         }

         StateButtonTool stateButtonTool = null;
         EX tmpQX = null;

         // Stops at the first tool whose key matches and finds its EX by comparing keys in bf. A
         // matching category button with no entry in bf throws BaseInvalidOperationException.
         foreach (ToolBase tb in this.cq.Tools)
         {
            if (tb.Key == categoryName)
            {
               stateButtonTool = tb as StateButtonTool;

               foreach (KeyValuePair<ToolBase, EX> kvc in this.bf)
               {
                  if (kvc.Key.Key == tb.Key)
                  {
                     tmpQX = kvc.Value;
                     break;
                  }
               }
               if (tmpQX == null)
               {
                  throw new BaseInvalidOperationException(A.TX.L(7841));
               }
               else
               {
                  break;
               }
            }
         }

         // No existing category button was found, so a new one is created. Its small image comes
         // from categoryImages and its large image from L(largeImages, index), where largeImages
         // defaults to null.
         if (stateButtonTool == null)
         {
            stateButtonTool = new StateButtonTool(categoryName);
            Infragistics.Win.Appearance appColumn = new Infragistics.Win.Appearance();
            // Only negative indices are checked above; an index past the image count makes the
            // ImageList indexer throw.
            appColumn.Image = categoryImages.Images[categoryImageIndex];
            stateButtonTool.SharedProps.AppearancesSmall.Appearance.Image = appColumn.Image;
            stateButtonTool.SharedProps.AppearancesLarge.Appearance.Image = L(largeImages,categoryImageIndex);
            stateButtonTool.SharedProps.Caption = categoryName;
            stateButtonTool.SharedProps.CustomizerCaption = categoryName;
            this.MainToolbarsManager.Tools.Add(stateButtonTool);

            ToolBase tmpTool = this.cq.Tools.AddTool(stateButtonTool.Key);
            tmpQX = new EX();
            // This pairing is what the search above finds on later calls for the same
            // categoryName.
            bf.Add(new KeyValuePair<ToolBase, EX>(stateButtonTool, tmpQX));

         }

         if (tool == null)
         {
            return;  //this is not a bug - if the tool is null, then we just want to make sure that the category button has been added!
         }

         Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
         // The key is ToolID.ToString(); no existing-key check happens before the Add below.
         ToolBase tb2 = new StateButtonTool(tool.ToolID.ToString());
         appearance.Image = categoryImages.Images[tool.ToolImageIndex];
         tb2.SharedProps.AppearancesSmall.Appearance = appearance;
         tb2.SharedProps.AppearancesLarge.Appearance.Image = L(largeImages,tool.ToolImageIndex);
         tb2.SharedProps.Caption = tool.ToolName;
         tb2.SharedProps.CustomizerCaption = tool.ToolName;
         // The tool starts disabled, and its instance on cm is hidden; nothing here enables or
         // shows it.
         tb2.SharedProps.Enabled = false;
         // Only TextAndImage changes DisplayStyle; every other style keeps the tool's default.
         if (tool.DisplayStyle == ToolsData.ToolStyle.TextAndImage)
         {
            tb2.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
         }
         int tmpInd = this.MainToolbarsManager.Tools.Add(tb2);
         ToolBase tmpTool = this.cm.Tools.AddTool(tb2.Key);
         this.cm.Tools[tb2.Key].InstanceProps.Visible = DefaultableBoolean.False;

         // The tool is recorded with its ToolsData under its category's EX, found or created
         // above.
         tmpQX.Add(new KeyValuePair<ToolBase, ToolsData>(tb2, tool));

         // Runs after tb2 was added, so the collection passed already holds a tool under this
         // ToolID key.
         A.KX.L(tool.ToolID.ToString(), tool.ToolBarSetting, this.MainToolbarsManager.Tools);


      }

      /// <summary>
      /// Checks the category button whose key matches. A null or empty name, no match, a tool that
      /// is not a StateButtonTool, or a button already checked all leave things unchanged. The loop
      /// ends at the first match.
      /// </summary>
      public void ModificationToolbarSelectCategory(string categoryName)
      {
         if (categoryName == null || categoryName == string.Empty)
         {
            return;
         }
         foreach (ToolBase tb in this.cq.Tools)
         {
            if (tb.Key == categoryName)
            {
               StateButtonTool stateButtonTool = tb as StateButtonTool;
               if (stateButtonTool == null)
               {
                  break;
               }
               if (stateButtonTool.Checked == true)
               {
                  break;
               }
               else
               {
                  stateButtonTool.Checked = true;
                  break;
               }

            }
         }
      }

      /// <summary>
      /// Validates the image and descriptor, maps the ApplicationToolbars value to a toolbar,
      /// creates the tool class for ToolType, and hands the rest to L with position and the
      /// optional large image.
      /// </summary>
      public void ToolbarAddTool(ApplicationToolbars toolBar, System.Drawing.Image toolImage, ToolsData toolDescriptor, int position, System.Drawing.Image largeImage = null)
      {
         if (toolImage == null)
         {
            throw new BaseArgumentNullException(A.TX.L(7918));
         }
         if (toolDescriptor == null)
         {
            throw new BaseArgumentNullException(A.TX.L(7937));
         }
         // The tool key is built from ToolID, so the empty Guid is rejected before any toolbar
         // work.
         if (toolDescriptor.ToolID == Guid.Empty)
         {
            throw new BaseArgumentException(A.TX.L(7966));
         }

         try
         {
            // When the finally block runs, EndUpdate is called whenever IsUpdating is true,
            // including an update a caller had begun before this call.
            if (!this.MainToolbarsManager.IsUpdating)
            {
               this.MainToolbarsManager.BeginUpdate();
            }

            UltraToolbar toolbar = null;
            if (toolBar == Brivelin.CyCore.ApplicationToolbars.StandardModification)
            {
               toolbar = this.MainToolbarsManager.Toolbars[A.TX.L(8039)];
            }
            else if (toolBar == Brivelin.CyCore.ApplicationToolbars.Modification)
            {
               toolbar = this.MainToolbarsManager.Toolbars[A.TX.L(8056)];
            }
            else if (toolBar == Brivelin.CyCore.ApplicationToolbars.StepFormat)
            {
               toolbar = this.MainToolbarsManager.Toolbars[A.TX.L(8069)];
            }
            // Any ApplicationToolbars value other than the three listed leaves toolbar null and
            // returns; the finally block still runs.
            if (toolbar == null)
            {
               return;
            }

            ToolBase tb = null;
            Infragistics.Win.Appearance appColumn = new Infragistics.Win.Appearance();
            if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Toggle)
            {
               tb = new StateButtonTool(toolDescriptor.ToolID.ToString());
            }
            else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Command)
            {
               tb = new ButtonTool(toolDescriptor.ToolID.ToString());
            }
            else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.PopUp)
            {
               tb = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(toolDescriptor.ToolID.ToString());
            }
            // A ToolType other than Toggle, Command or PopUp leaves tb null, and nothing is added.
            if (tb == null)
            {
               return;
            }
            L(toolImage, toolDescriptor, position, toolbar, tb, appColumn, largeImage);
            return;
         }
         catch (Exception e)
         {
            // Any exception is logged at Debug level with this form as source and then swallowed,
            // so the caller gets no sign that the tool was not added.
            Logging.Log(this, A.TX.L(8082), e, LoggingType.Debug);
            return;
         }
         finally
         {
            if (this.MainToolbarsManager.IsUpdating)
            {
               this.MainToolbarsManager.EndUpdate();
            }
         }
      }
      #endregion
   }
}
