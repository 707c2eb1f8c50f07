/*
 * Turns plugin commands and paste events into interactive drawing tools for walls, supports,
 * ceilings, openings and holes. Each start method takes the current view and a command GUID,
 * checks that the view and its active foil can host a tool, and matches the GUID against
 * resource-defined ids to build one tool. The tool is then pushed onto the document's tool stack.
 * The wall starters differ only in cursor type and in the three boolean flags passed after the
 * wall type. Paste handling picks the tool from the type of the first pasted object, and an
 * optional sill text comes from the second.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.PlugIns.ConstructionalParts.OpeningConstruction;
using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PlugIns.ConstructionalParts.Support;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;

namespace Torvolio.PlugIns.ConstructionalParts
{
  public partial class ConstructionalParts : Torvolio.CyPlugIn.IPlugIn
  {
    /// <summary>
    /// Starts a placement tool for a pasted opening. Tests run in order: window construction, then
    /// door, then window, so an object matching more than one test goes to the first. Any other
    /// first object type makes the handler return without pushing a tool.
    /// </summary>
    private void OnPasteObject(Document document, PasteObjectEventArgs args)
    {
      IView activeView = args.ActiveView;
      // A tool needs a graphic view with a document, so paste into any other view is ignored.
      if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
        return;

      if (args.Sender[0] is BaseWindowConstruction)
      {
        WindowConstructionTool windowConstructionTool = new WindowConstructionTool(activeView.Document, activeView.ActiveFoil, Torvolio.CaltaRa.Elements.Wall.InsertionDirection.Along);
        // The second pasted object, when there is one, is handed over as a sill text; the 'as'
        // cast yields null when it is absent or of another type, so the tool gets null rather than
        // an exception.
        windowConstructionTool.InitializationData((BaseWindowConstruction) args.Sender[0], (args.Sender.Count > 1 ? args.Sender[1] : null) as BSillText);
        activeView.Document.ToolStack.Push((Tool) windowConstructionTool, true);
      }
      else
      {
        BaseDoor baseDoor = args.Sender[0] as BaseDoor;
        if (baseDoor != null)
        {
          DoorTool doorTool = new DoorTool(activeView.Document, activeView.ActiveFoil);
          // Doors take no sill text, so only the first pasted object is used here.
          doorTool.Initialize(baseDoor);
          activeView.Document.ToolStack.Push((Tool) doorTool, true);
        }
        else
        {
          BaseWindow baseWindow = args.Sender[0] as BaseWindow;
          if (baseWindow == null)
            return;
          WindowTool windowTool = new WindowTool(activeView.Document, activeView.ActiveFoil, Torvolio.CaltaRa.Elements.Wall.InsertionDirection.Along);
          // Uses the same optional sill-text pickup as the window-construction branch above.
          windowTool.Initialize(baseWindow, (args.Sender.Count > 1 ? args.Sender[1] : null) as BSillText);
          activeView.Document.ToolStack.Push((Tool) windowTool, true);
        }
      }
    }

    public void Dispose()
    {
    }

    /// <summary>
    /// Returns the stored plugin description; the Author, Name and Version properties below follow
    /// the same pattern, each returning its own field.
    /// </summary>
    public string Description
    {
      get
      {
        return this.plugInDescription;
      }
    }

    public string Author
    {
      get
      {
        return this.plugInAuthor;
      }
    }

    public string Name
    {
      get
      {
        return this.plugInName;
      }
    }

    public string Version
    {
      get
      {
        return this.plugInVersion;
      }
    }

    /// <summary>
    /// Chain start without the delete prompt; all checks and GUID matching happen in StartWallTool.
    /// </summary>
    private static void StartWallChain(IView view, Guid commandId)
    {
      ConstructionalParts.StartWallTool(view, commandId, false);
    }

    /// <summary>
    /// Same as StartWallChain except that the last WallTool flag is true, so the prompt is enabled.
    /// </summary>
    private static void StartWallChainPrompting(IView view, Guid commandId)
    {
      ConstructionalParts.StartWallTool(view, commandId, true);
    }

    /// <summary>
    /// Starts a wall tool with the TwoPoints cursor for ordinary walls and divide-room walls. The
    /// facade wall still uses TwoPointsSequenced. An unrecognised GUID aborts every running tool
    /// instead of pushing a new one.
    /// </summary>
    private static void StartWallTwoPoints(IView view, Guid commandId)
    {
      // Section views are allowed here; internal, shell and sub foils are rejected, and
      // NotifyToolUnavailable is called instead.
      if (!ConstructionalParts.CanUseView(view, true) || !ConstructionalParts.CanUseFoil(view.ActiveFoil))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        // The delete prompt is turned off only for one fixed command id and is on for all others.
        // Guid.ToString() already gives lowercase hex, so ToLower does not change the result for a
        // Guid.
        bool promptToDeleteObjects = !(commandId.ToString().ToLower() == "8d08b720-bc25-4b33-b89b-6a0cfaac99f3");
        if (commandId == ResourceHelper.GetGuid("WallOuter"))
        {
          // The three booleans after the wall type are positional flags of WallTool. This method
          // always passes false, false, and then the prompt flag.
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.Outer, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.CarryingInner, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallNotCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.NotCarryingInner, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallLightWeight"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.LightWeight, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallMoveable"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.Moveable, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallDivideRoom"))
        {
          // The divide-room tool takes no wall type or flags, so promptToDeleteObjects has no
          // effect on this branch.
          Tool tool = (Tool) new DivideRoomWallTool(view.Document, view.ActiveFoil, Strings.strDivideRoomWall, null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallFacade"))
        {
          // The facade wall is built as an Outer wall type, but through FacadeWallTool with its
          // own caption string.
          Tool tool = (Tool) new FacadeWallTool(view.Document, view.ActiveFoil, Strings.strWallFacade, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else
          view.Document.ToolStack.AbortAllTools();
      }
    }

    /// <summary>
    /// Sequenced-cursor wall start with the first WallTool flag set to true and the delete prompt
    /// always off. There is no divide-room branch, so the divide-room id falls through to
    /// AbortAllTools.
    /// </summary>
    private static void StartWallChainVariant(IView view, Guid commandId)
    {
      if (!ConstructionalParts.CanUseView(view, true) || !ConstructionalParts.CanUseFoil(view.ActiveFoil))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        if (commandId == ResourceHelper.GetGuid("WallOuter"))
        {
          // Flag pattern here is true, false, false, in contrast to false, false, prompt in
          // StartWallTool.
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.CarryingInner, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallNotCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.NotCarryingInner, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallLightWeight"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.LightWeight, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallMoveable"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Moveable, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallFacade"))
        {
          Tool tool = (Tool) new FacadeWallTool(view.Document, view.ActiveFoil, Strings.strWallFacade, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, true, false, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else
          view.Document.ToolStack.AbortAllTools();
      }
    }

    /// <summary>
    /// Two-point wall start with the second WallTool flag set to true and the prompt off. As in
    /// StartWallChainVariant, the divide-room id is not matched and ends in AbortAllTools.
    /// </summary>
    private static void StartWallTwoPointsVariant(IView view, Guid commandId)
    {
      if (!ConstructionalParts.CanUseView(view, true) || !ConstructionalParts.CanUseFoil(view.ActiveFoil))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        if (commandId == ResourceHelper.GetGuid("WallOuter"))
        {
          // Flag pattern here is false, true, false; only the cursor type and this pattern differ
          // from the other wall starters.
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.Outer, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.CarryingInner, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallNotCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.NotCarryingInner, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallLightWeight"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.LightWeight, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallMoveable"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPoints, WallType.Moveable, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallFacade"))
        {
          // Facade keeps TwoPointsSequenced even in this two-point starter, matching
          // StartWallTwoPoints.
          Tool tool = (Tool) new FacadeWallTool(view.Document, view.ActiveFoil, Strings.strWallFacade, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, false, true, false);
          view.Document.ToolStack.Push(tool, true);
        }
        else
          view.Document.ToolStack.AbortAllTools();
      }
    }

    /// <summary>
    /// Returns false for a null view, a view without a document, a non-graphic view, or a section
    /// view when allowSectionView is false.
    /// </summary>
    private static bool CanUseView(IView view, bool allowSectionView = true)
    {
      // '&&' binds tighter than '||', so a section view fails only when allowSectionView is false.
      // Because of short-circuiting, ViewMap is read only after the null and graphic checks have
      // passed.
      if (view == null || view.Document == null || !view.IsGraphicView || view.ViewMap.ViewMan is ViewManSection && !allowSectionView)
        return false;
      return true;
    }

    /// <summary>
    /// Rejects the three foil kinds named here and accepts every other foil, including a null one,
    /// since 'is' is false for null.
    /// </summary>
    private static bool CanUseFoil(BFoil foil)
    {
      if (foil is BFoilInternal || foil is BFoilShell || foil is BSubFoil)
        return false;
      return true;
    }

    private static void NotifyToolUnavailable()
    {
    }

    /// <summary>
    /// Shared by StartWallChain and StartWallChainPrompting, which differ only in
    /// promptToDeleteObjects. Every wall kind, including divide-room and facade, is drawn with the
    /// TwoPointsSequenced cursor. Any GUID that is not matched aborts all tools on the stack.
    /// </summary>
    private static void StartWallTool(IView view, Guid commandId, bool promptToDeleteObjects)
    {
      if (!ConstructionalParts.CanUseView(view, true) || !ConstructionalParts.CanUseFoil(view.ActiveFoil))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        if (commandId == ResourceHelper.GetGuid("WallOuter"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.CarryingInner, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallNotCarryingInner"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.NotCarryingInner, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallLightWeight"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.LightWeight, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallMoveable"))
        {
          Tool tool = (Tool) new WallTool(view.Document, view.ActiveFoil, Strings.strWall, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Moveable, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallDivideRoom"))
        {
          // Unlike the two-point starter, the divide-room tool gets the sequenced cursor here.
          Tool tool = (Tool) new DivideRoomWallTool(view.Document, view.ActiveFoil, Strings.strDivideRoomWall, null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced);
          view.Document.ToolStack.Push(tool, true);
        }
        else if (commandId == ResourceHelper.GetGuid("WallFacade"))
        {
          Tool tool = (Tool) new FacadeWallTool(view.Document, view.ActiveFoil, Strings.strWallFacade, (Cursor) null, Tool.ExclusiveMode.Restricted, WallTool.CursorType.TwoPointsSequenced, WallType.Outer, false, false, promptToDeleteObjects);
          view.Document.ToolStack.Push(tool, true);
        }
        else
          view.Document.ToolStack.AbortAllTools();
      }
    }

    /// <summary>
    /// Starts a one-point support tool after a plain view check, with no foil check. The elliptical
    /// and rectangular ids select their tools; Guid.Empty defaults to elliptical. Any other id
    /// returns without pushing anything.
    /// </summary>
    private static void StartSupportTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || view.Document == null)
        return;

      if (commandId == ResourceHelper.GetGuid("SupportEllipticalTool"))
      {
        Tool tool = (Tool) new SupportEllipticalToolOnePoint(view.Document, view.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
      else if (commandId == ResourceHelper.GetGuid("SupportRectTool"))
      {
        Tool tool = (Tool) new SupportRectToolOnePoint(view.Document, view.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
      else
      {
        // Only the empty GUID reaches the elliptical default. Unknown non-empty ids are ignored,
        // not aborted as in the wall starters.
        if (!(commandId == Guid.Empty))
          return;
        Tool tool = (Tool) new SupportEllipticalToolOnePoint(view.Document, view.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Ceiling tools pass allowSectionView = false, so section views are refused. The command id is
    /// not used, so every call starts the same rectangle tool.
    /// </summary>
    private static void StartCeilingRectangleTool(IView view, Guid commandId)
    {
      // A null view skips this branch, because the view checks would fail on it. It is then caught
      // by the plain null check below, which returns silently without the unavailable notice.
      if (view != null && (!ConstructionalParts.CanUseView(view, false) || !ConstructionalParts.CanUseFoil(view.ActiveFoil)))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        if (view == null || !view.IsGraphicView || view.Document == null)
          return;
        Tool tool = (Tool) new CeilingToolRectangle(view.Document, view.ActiveFoil, Strings.strCeiling, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Same gating as StartCeilingRectangleTool, but it pushes the polygon ceiling tool; commandId
    /// is ignored here as well.
    /// </summary>
    private static void StartCeilingPolygonTool(IView view, Guid commandId)
    {
      if (view != null && (!ConstructionalParts.CanUseView(view, false) || !ConstructionalParts.CanUseFoil(view.ActiveFoil)))
      {
        ConstructionalParts.NotifyToolUnavailable();
      }
      else
      {
        if (view == null || !view.IsGraphicView || view.Document == null)
          return;
        Tool tool = (Tool) new CeilingToolPolygon(view.Document, view.ActiveFoil, Strings.strCeiling, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Toggles ceilings in and out of the view by adding BaseCeiling to the view's excluded-types
    /// collection, or removing it if it is already there. For example, calling it twice leaves the
    /// collection as it started.
    /// </summary>
    private static void ToggleCeilingVisibility(IView view, Guid commandId)
    {
      if (view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof (BaseCeiling)))
        view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(typeof (BaseCeiling));
      else
        view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof (BaseCeiling));
      // Applies the changed exclusion set; the collection edit above only takes effect on screen
      // after this call.
      view.ViewMap.ViewMan.AdjustVisibility();
    }

    /// <summary>
    /// Starts a blank window tool only for the default-window command id; any other id, or an
    /// unusable view, returns with nothing pushed.
    /// </summary>
    private static void StartWindowTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || (view.Document == null || !(commandId == ResourceHelper.GetGuid("WindowToolDefault"))))
        return;
      WindowTool windowTool = new WindowTool(view.Document, view.ActiveFoil, Torvolio.CaltaRa.Elements.Wall.InsertionDirection.Along);
      // The string-typed null picks the string overload of Initialize, as opposed to the object
      // overload used when pasting a window.
      windowTool.Initialize((string) null);
      view.Document.ToolStack.Push((Tool) windowTool, true);
    }

    /// <summary>
    /// Same pattern as StartWindowTool, limited to the window-construction command id.
    /// </summary>
    private static void StartWindowConstructionTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || (view.Document == null || !(commandId == ResourceHelper.GetGuid("WindowToolConstruction"))))
        return;
      WindowConstructionTool constructionTool = new WindowConstructionTool(view.Document, view.ActiveFoil, Torvolio.CaltaRa.Elements.Wall.InsertionDirection.Along);
      // Initialize gets null here, while pasting calls InitializationData with the copied
      // construction instead.
      constructionTool.Initialize(null);
      view.Document.ToolStack.Push((Tool) constructionTool, true);
    }

    /// <summary>
    /// Starts a blank door tool only for the default-door command id, mirroring StartWindowTool.
    /// </summary>
    private static void StartDoorTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || (view.Document == null || !(commandId == ResourceHelper.GetGuid("DoorToolDefault"))))
        return;
      DoorTool doorTool = new DoorTool(view.Document, view.ActiveFoil);
      doorTool.Initialize((string) null);
      view.Document.ToolStack.Push((Tool) doorTool, true);
    }

    /// <summary>
    /// Chooses a wall or ceiling hole tool from the command id. The wall id and Guid.Empty both
    /// give the wall variant, and any other id does nothing. The rectangle, circle and polygon
    /// starters below follow the same rule.
    /// </summary>
    private static void StartHoleTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || view.Document == null)
        return;
      if (commandId == ResourceHelper.GetGuid("HoleWallTool") || commandId == Guid.Empty)
      {
        Tool tool = (Tool) new HoleWallTool(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
      else
      {
        // Only the ceiling id gets past this check; unknown ids return silently and leave the tool
        // stack unchanged.
        if (!(commandId == ResourceHelper.GetGuid("HoleCeilingTool")))
          return;
        Tool tool = (Tool) new HoleCeilingTool(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Same id rule as StartHoleTool, but one tool class serves both targets, with HoleType passed
    /// to its constructor.
    /// </summary>
    private static void StartHoleRectangleTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || view.Document == null)
        return;
      if (commandId == ResourceHelper.GetGuid("HoleWallTool") || commandId == Guid.Empty)
      {
        Tool tool = (Tool) new HoleToolRectangle(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Wall);
        view.Document.ToolStack.Push(tool, true);
      }
      else
      {
        if (!(commandId == ResourceHelper.GetGuid("HoleCeilingTool")))
          return;
        Tool tool = (Tool) new HoleToolRectangle(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Ceiling);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Circle variant of the hole rule: wall or empty id gives HoleType.Wall, the ceiling id gives
    /// HoleType.Ceiling.
    /// </summary>
    private static void StartHoleCircleTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || view.Document == null)
        return;
      if (commandId == ResourceHelper.GetGuid("HoleWallTool") || commandId == Guid.Empty)
      {
        Tool tool = (Tool) new HoleToolCircle(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Wall);
        view.Document.ToolStack.Push(tool, true);
      }
      else
      {
        if (!(commandId == ResourceHelper.GetGuid("HoleCeilingTool")))
          return;
        Tool tool = (Tool) new HoleToolCircle(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Ceiling);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    /// <summary>
    /// Polygon variant of the same rule, the last of the shape-specific hole starters.
    /// </summary>
    private static void StartHolePolygonTool(IView view, Guid commandId)
    {
      if (view == null || !view.IsGraphicView || view.Document == null)
        return;
      if (commandId == ResourceHelper.GetGuid("HoleWallTool") || commandId == Guid.Empty)
      {
        Tool tool = (Tool) new HoleToolPolygon(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Wall);
        view.Document.ToolStack.Push(tool, true);
      }
      else
      {
        if (!(commandId == ResourceHelper.GetGuid("HoleCeilingTool")))
          return;
        Tool tool = (Tool) new HoleToolPolygon(view.Document, view.ActiveFoil, Strings.strHole, null, Tool.ExclusiveMode.Restricted, HoleType.Ceiling);
        view.Document.ToolStack.Push(tool, true);
      }
    }
  }
}
