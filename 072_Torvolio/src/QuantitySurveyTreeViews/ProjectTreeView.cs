/*
 * Builds a quantity-survey view of the active document's environment as nested tree nodes, with
 * buildings and stories at the top, element-type group nodes below them, and one node per model
 * object under its group. Two layouts are available. Tree gives each building its own stories and
 * gives each story its own groups. List gives each building one root whose groups collect objects
 * from all its stories. Objects are shown only when `QuantityNode.FindNodeByType` resolves their
 * type against `QuantitySurvey.elementListCopy`, the list that `QuantityElementsListView` edits
 * through its checkboxes. `GetIndexString` numbers each object and records numbers in the shared
 * `QuantitySurvey` GUID lists, and owner-drawn text keeps the selection visible when the control
 * loses focus.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using System.Linq;
using Torvolio.PlugIns.QuantitySurvey;
using Application = Torvolio.CyCore.Application;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;
namespace QuantitySurveyTreeViews
{
  class ProjectTreeView : TreeView
  {
    public enum DisplayOption
    {
      Tree,
      List
    }
    /// <summary>
    /// Defaults to Tree, the enum's first member. It is set only after an environment is found, so
    /// a rebuild with no active environment keeps the previous option for the parameterless
    /// overload.
    /// </summary>
    private DisplayOption currentDisplayOption;
    public ProjectTreeView()
    {
      InitializeComponent();
      // OwnerDrawText makes the control raise `DrawNode` for node text, and `InitializeComponent`
      // routes that event to `HandleDrawNode`.
      DrawMode = TreeViewDrawMode.OwnerDrawText;
    }
    public void RebuildProjectTree() => RebuildProjectTree(currentDisplayOption);
    /// <summary>
    /// Clears all nodes before checking the environment, so with no environment the tree is left
    /// empty rather than stale.
    /// </summary>
    public void RebuildProjectTree(DisplayOption displayOption)
    {
      Nodes.Clear();
      BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
      if(environment == null)
        return;
      currentDisplayOption = displayOption;
      if(displayOption == DisplayOption.Tree)
      {
        foreach(BBuilding building in environment.Buildings)
        {
          // The building and story nodes carry a `QuantityNodeTag` pairing the model object with
          // the quantity node for its type.
          IQuantityNode node = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, typeof(BBuilding));
          TreeNode treeNode1 = new(building.Props.ObjectName)
          {
            Tag = new QuantityNodeTag(node, building)
          };
          _ = Nodes.Add(treeNode1);
          foreach(BStory story in building.Stories)
          {
            IQuantityNode node3 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, typeof(BStory));
            TreeNode treeNode = new(story.Props.ObjectName)
            {
              Tag = new QuantityNodeTag(node3, story)
            };
            _ = treeNode1.Nodes.Add(treeNode);
            // Adds one group node per quantity node whose parent type is `BStory`. Its Name is the
            // type's full name, so the object loop below can find it with `Nodes.Find`. The
            // `IndexOf > 0` checks match inside the namespace-qualified name, so room and roof
            // groups get plural captions.
            foreach(QuantityNode node2 in QuantitySurvey.elementListCopy.OfType<QuantityNode>().Where((QuantityNode e) => e.ParentType == typeof(BStory)))
            {
              TreeNode treeNode2 = new(Application.GetRegisteredBaseObjectName(node2.Type))
              {
                Name = node2.Type.FullName
              };
              if(treeNode2.Name.IndexOf("BRoom", StringComparison.Ordinal) > 0)
                treeNode2.Text = ResourceHelper.GetString("strRoomPlural");
              if(treeNode2.Name.IndexOf("BaseRoof", StringComparison.Ordinal) > 0)
                treeNode2.Text = ResourceHelper.GetString("strRoofPlural");
              treeNode2.Tag = node2;
              _ = treeNode.Nodes.Add(treeNode2);
            }
            // Only `BFoilAEC` foils can be excluded, through `IgnoreQuantities`. Other foils are
            // always scanned.
            foreach(BFoil foil in story.Foils.BaseObjectList.OfType<BFoil>())
            {
              if(foil is BFoilAEC fa && fa.Props.IgnoreQuantities)
                continue;
              for(int i = 0; i < foil.BaseObjectList.Count; ++i)
              {
                Type type = foil.BaseObjectList[i].GetType();
                IQuantityNode node1 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, type);
                // An object is skipped when its type has no quantity node, or when no group with
                // that type's name exists under this story.
                if(node1 == null)
                  continue;
                // `Find` matches on the Name key and searches all descendants, and the first match
                // is used as the group.
                TreeNode[] foundNodes = treeNode.Nodes.Find(node1.Type.FullName, true);
                if(foundNodes.Length == 0)
                  continue;
                // The index is computed before the child is added, so the group's current child
                // count plus one is this object's position.
                string indexStr = GetIndexString(foundNodes, type, foil, i);
                TreeNode child = indexStr == String.Empty ? new TreeNode(node1.GetName(foil.BaseObjectList[i])) : new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " " + indexStr);
                // The child's Name is the object's GUID, which makes the node findable by object.
                child.Name = foil.BaseObjectList[i].ObjectGuid.ToString();
                // Only this branch writes the position name and number back to the object. For
                // rooms the index string is empty, so `TryParse` fails and `PosNumber` becomes 0.
                if(foil.BaseObjectList[i] is IAutoPositionTextProvider)
                {
                  IAutoPositionTextProvider posTextProvider = (IAutoPositionTextProvider)foil.BaseObjectList[i];
                  posTextProvider.PosName = node1.GetName(foil.BaseObjectList[i]);
                  _ = int.TryParse(indexStr, out int number);
                  posTextProvider.PosNumber = number;
                }
                BaseObject obj = foil.BaseObjectList[i] as BaseObject;
                QuantityNodeTag nodeTag = new(node1, obj);
                child.Tag = nodeTag;
                _ = foundNodes[0].Nodes.Add(child);
              }
            }
          }
          treeNode1.Checked = true;
        }
      }
      else if(displayOption == DisplayOption.List)
      {
        // List layout: one root per building whose Tag is the `BBuilding` itself rather than a
        // `QuantityNodeTag`, so readers of Tag must check its type.
        foreach(BBuilding building in environment.Buildings)
        {
          TreeNode treeNode3 = new(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strElementListName") + " (" + building.Props.ObjectName + ")")
          {
            Tag = building
          };
          _ = Nodes.Add(treeNode3);
          foreach(BStory story in building.Stories)
          {
            foreach(QuantityNode node in QuantitySurvey.elementListCopy.OfType<QuantityNode>().Where((QuantityNode e) => e.ParentType == typeof(BStory)))
            {
              string registeredBaseObjectName = Application.GetRegisteredBaseObjectName(node.Type);
              // A group is created only if the building root doesn't already hold one for this
              // type, so all stories of a building share the same groups. Only rooms get a plural
              // caption here.
              if(treeNode3.Nodes.Find(node.Type.FullName, true).Length == 0)
              {
                TreeNode treeNode4 = new(registeredBaseObjectName)
                {
                  Name = node.Type.FullName
                };
                if(treeNode4.Name.IndexOf("BRoom") > 0)
                  treeNode4.Text = ResourceHelper.GetString("strRoomPlural");
                treeNode4.Tag = node;
                _ = treeNode3.Nodes.Add(treeNode4);
              }
            }
            foreach(BFoil foil in story.Foils.BaseObjectList.OfType<BFoil>())
            {
              if(foil is BFoilAEC fa && fa.Props.IgnoreQuantities)
                continue;
              for(int i = 0; i < foil.BaseObjectList.Count; ++i)
              {
                Type type = foil.BaseObjectList[i].GetType();
                IQuantityNode node1 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, type);
                if(node1 == null)
                  continue;
                TreeNode[] foundNodes = treeNode3.Nodes.Find(node1.Type.FullName, true);
                if(foundNodes.Length == 0)
                  continue;
                string indexStr = GetIndexString(foundNodes, type, foil, i);
                // Because groups mix stories, each label ends with "(story/building)", for example
                // "Wall 3 (Ground floor/House A)".
                TreeNode child = indexStr == String.Empty ? new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " (" + story.Props.ObjectName + "/" + building.Props.ObjectName + ")") : new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " " + indexStr + " (" + story.Props.ObjectName + "/" + building.Props.ObjectName + ")");
                child.Name = foil.BaseObjectList[i].ObjectGuid.ToString();
                BaseObject obj = foil.BaseObjectList[i] as BaseObject;
                QuantityNodeTag nodeTag = new(node1, obj);
                child.Tag = nodeTag;
                _ = foundNodes[0].Nodes.Add(child);
              }
            }
          }
        }
      }
      // Expands every node so the whole hierarchy is visible after a rebuild.
      ExpandAll();
    }
    /// <summary>
    /// Same build as the overload above, but only for buildings whose `ObjectName` appears in
    /// `chosenBuildings`. Matching is by name, so buildings sharing a chosen name all appear, and
    /// an empty list yields an empty tree. The filter is not stored, so a later parameterless
    /// rebuild shows every building.
    /// </summary>
    public void RebuildProjectTree(DisplayOption displayOption, System.Collections.Generic.List<string> chosenBuildings)
    {
      Nodes.Clear();
      BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
      if(environment == null)
        return;
      currentDisplayOption = displayOption;
      if(displayOption == DisplayOption.Tree)
      {
        // The environment's buildings are copied to an array before the name filter is applied.
        foreach(BBuilding building in environment.Buildings.ToArray().Where(e => chosenBuildings.Contains(e.Props.ObjectName)))
        {
          IQuantityNode node = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, typeof(BBuilding));
          TreeNode treeNode1 = new(building.Props.ObjectName)
          {
            Tag = new QuantityNodeTag(node, building)
          };
          _ = Nodes.Add(treeNode1);
          foreach(BStory story in building.Stories)
          {
            IQuantityNode node3 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, typeof(BStory));
            TreeNode treeNode = new(story.Props.ObjectName)
            {
              Tag = new QuantityNodeTag(node3, story)
            };
            _ = treeNode1.Nodes.Add(treeNode);
            foreach(QuantityNode node2 in QuantitySurvey.elementListCopy.OfType<QuantityNode>().Where((QuantityNode e) => e.ParentType == typeof(BStory)))
            {
              TreeNode treeNode2 = new(Application.GetRegisteredBaseObjectName(node2.Type))
              {
                Name = node2.Type.FullName
              };
              if(treeNode2.Name.IndexOf("BRoom", StringComparison.Ordinal) > 0)
                treeNode2.Text = ResourceHelper.GetString("strRoomPlural");
              if(treeNode2.Name.IndexOf("BaseRoof", StringComparison.Ordinal) > 0)
                treeNode2.Text = ResourceHelper.GetString("strRoofPlural");
              treeNode2.Tag = node2;
              _ = treeNode.Nodes.Add(treeNode2);
            }
            foreach(BFoil foil in story.Foils.BaseObjectList.OfType<BFoil>())
            {
              if(foil is BFoilAEC fa && fa.Props.IgnoreQuantities)
                continue;
              for(int i = 0; i < foil.BaseObjectList.Count; ++i)
              {
                Type type = foil.BaseObjectList[i].GetType();
                IQuantityNode node1 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, type);
                if(node1 == null)
                  continue;
                TreeNode[] foundNodes = treeNode.Nodes.Find(node1.Type.FullName, true);
                if(foundNodes.Length == 0)
                  continue;
                string indexStr = GetIndexString(foundNodes, type, foil, i);
                // Unlike the first overload, this Tree branch doesn't update
                // `IAutoPositionTextProvider` objects.
                TreeNode child = indexStr == String.Empty ? new TreeNode(node1.GetName(foil.BaseObjectList[i])) : new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " " + indexStr);
                child.Name = foil.BaseObjectList[i].ObjectGuid.ToString();
                BaseObject obj = foil.BaseObjectList[i] as BaseObject;
                QuantityNodeTag nodeTag = new(node1, obj);
                child.Tag = nodeTag;
                _ = foundNodes[0].Nodes.Add(child);
              }
            }
          }
          treeNode1.Checked = true;
        }
      }
      else if(displayOption == DisplayOption.List)
      {
        foreach(BBuilding building in environment.Buildings.ToArray().Where(e => chosenBuildings.Contains(e.Props.ObjectName)))
        {
          TreeNode treeNode3 = new(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strElementListName") + " (" + building.Props.ObjectName + ")")
          {
            Tag = building
          };
          _ = Nodes.Add(treeNode3);
          foreach(BStory story in building.Stories)
          {
            foreach(QuantityNode node in QuantitySurvey.elementListCopy.OfType<QuantityNode>().Where((QuantityNode e) => e.ParentType == typeof(BStory)))
            {
              string registeredBaseObjectName = Application.GetRegisteredBaseObjectName(node.Type);
              if(treeNode3.Nodes.Find(node.Type.FullName, true).Length == 0)
              {
                TreeNode treeNode4 = new(registeredBaseObjectName)
                {
                  Name = node.Type.FullName
                };
                if(treeNode4.Name.IndexOf("BRoom") > 0)
                  treeNode4.Text = ResourceHelper.GetString("strRoomPlural");
                treeNode4.Tag = node;
                _ = treeNode3.Nodes.Add(treeNode4);
              }
            }
            foreach(BFoil foil in story.Foils.BaseObjectList.OfType<BFoil>())
            {
              if(foil is BFoilAEC fa && fa.Props.IgnoreQuantities)
                continue;
              for(int i = 0; i < foil.BaseObjectList.Count; ++i)
              {
                Type type = foil.BaseObjectList[i].GetType();
                IQuantityNode node1 = QuantityNode.FindNodeByType(QuantitySurvey.elementListCopy, type);
                if(node1 == null)
                  continue;
                TreeNode[] foundNodes = treeNode3.Nodes.Find(node1.Type.FullName, true);
                if(foundNodes.Length == 0)
                  continue;
                string indexStr = GetIndexString(foundNodes, type, foil, i);
                TreeNode child = indexStr == String.Empty ? new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " (" + story.Props.ObjectName + "/" + building.Props.ObjectName + ")") : new TreeNode(node1.GetName(foil.BaseObjectList[i]) + " " + indexStr + " (" + story.Props.ObjectName + "/" + building.Props.ObjectName + ")");
                child.Name = foil.BaseObjectList[i].ObjectGuid.ToString();
                BaseObject obj = foil.BaseObjectList[i] as BaseObject;
                QuantityNodeTag nodeTag = new(node1, obj);
                child.Tag = nodeTag;
                _ = foundNodes[0].Nodes.Add(child);
              }
            }
          }
        }
      }
      ExpandAll();
    }
    /// <summary>
    /// Returns the display number for object `i` of `searchFoil`, where `foundNodes[0]` is its
    /// group. The default is the group's child count plus one, for example "3" when two children
    /// exist. Types whose name contains "Room" get an empty string. Types containing "Wall" are
    /// numbered by their position in the shared `WallGuidList`, appended on first sight, so a wall
    /// keeps its number across stories and rebuilds. For example, the third distinct wall seen
    /// gives "3". All other types return the count-based number and store it in `ElementGuidList`,
    /// adding an entry or overwriting the stored index.
    /// </summary>
    private static string GetIndexString(TreeNode[] foundNodes, Type type, BFoil searchFoil, int i)
    {
      int index = foundNodes[0].Nodes.Count + 1;
      string indexStr = index.ToString();
      if(type.Name.IndexOf("Room", StringComparison.Ordinal) >= 0)
        indexStr = string.Empty;
      else if(type.Name.IndexOf("Wall", StringComparison.Ordinal) >= 0)
      {
        if(!QuantitySurvey.WallGuidList.Contains(searchFoil.BaseObjectList[i].ObjectGuid))
          QuantitySurvey.WallGuidList.Add(searchFoil.BaseObjectList[i].ObjectGuid);
        int wallIndex = QuantitySurvey.WallGuidList.IndexOf(searchFoil.BaseObjectList[i].ObjectGuid);
        indexStr = wallIndex < 0 ? string.Empty : (1 + wallIndex).ToString("");
      }
      else
      {
        QuantitySurvey.TypeGuid guid = QuantitySurvey.ElementGuidList.Find(e => e.Guid == searchFoil.BaseObjectList[i].ObjectGuid);
        if(guid == null)
          QuantitySurvey.ElementGuidList.Add(new QuantitySurvey.TypeGuid(searchFoil.BaseObjectList[i].ObjectGuid, type, index));
        else
          guid.Index = index;
      }
      return indexStr;
    }
    private void InitializeComponent()
    {
      SuspendLayout();
      DrawNode += new DrawTreeNodeEventHandler(HandleDrawNode);
      ResumeLayout(false);
    }
    /// <summary>
    /// When a node is selected but the control has no focus, the highlight and text are painted by
    /// hand in system highlight colours, using the node's font or else the control's font. Every
    /// other case falls back to default drawing.
    /// </summary>
    private void HandleDrawNode(object sender, DrawTreeNodeEventArgs e)
    {
      if(e.Node == null)
        return;
      bool isSelected = (e.State & TreeNodeStates.Selected) == TreeNodeStates.Selected;
      bool notFocused = !e.Node.TreeView.Focused;
      if(isSelected && notFocused)
      {
        Font font = e.Node.NodeFont ?? e.Node.TreeView.Font;
        e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds);
        TextRenderer.DrawText(e.Graphics, e.Node.Text, font, e.Bounds,
          SystemColors.HighlightText, TextFormatFlags.Default);
      }
      else
        e.DrawDefault = true;
    }
  }
}
