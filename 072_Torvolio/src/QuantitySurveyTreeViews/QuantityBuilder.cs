/*
 * Builds a per-building report of quantities for the whole project, or only for the buildings
 * named in the list. A fresh ProjectTreeView is built in tree mode and walked depth-first, from
 * building nodes to story nodes to the nodes two levels under each story. Each node tagged with a
 * QuantityNode has its quantities computed and appended as AnyBaseInformation entries to one
 * shared list. A second pass reads that flat list in order and files each entry by its type key:
 * buildings open a new report entry, stories join the latest building, and element types join the
 * latest story. The grouping therefore depends on the walk emitting each parent before its
 * children.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;

using QuantityHelpers;

namespace QuantitySurveyTreeViews
{
  internal class QuantityBuilder
  {
    public QuantityBuilder(List<string> chosenBuildings)
    {
      var anyInformationList = new List<AnyBaseInformation>();

      var finalTreeView = new ProjectTreeView();
      // An empty list means no building filter, so the tree is built for the whole project.
      if (chosenBuildings.Count > 0)
      {
        finalTreeView.RebuildProjectTree(ProjectTreeView.DisplayOption.Tree, chosenBuildings);
      }
      else
      {
        finalTreeView.RebuildProjectTree(ProjectTreeView.DisplayOption.Tree);
      }

      foreach (TreeNode treeNode1 in finalTreeView.Nodes)
      {
        var nodeInfo1 = treeNode1.Tag as QuantityNodeTag;
        if (nodeInfo1 != null)
        {
          var quantityNode = nodeInfo1.QualNode as QuantityNode;
          if (quantityNode != null)
          {
            // OutDataList is cleared before GetQuantities so this node's output is not mixed with
            // data from an earlier call; CreateElementInfo then adds the node's entries to the
            // shared list. A node whose tag or QualNode has another type is skipped together with
            // its whole subtree.
            quantityNode.AddUnit = false;
            var desBaseObj2 = nodeInfo1.BaseObj as BaseObject;
            quantityNode.OutDataList.Clear();
            quantityNode.GetQuantities(desBaseObj2);
            quantityNode.CreateElementInfo(anyInformationList);

            foreach (TreeNode treeNode in treeNode1.Nodes)
            {
              //building -> story
              var nodeInfo2 = treeNode.Tag as QuantityNodeTag;
              if (nodeInfo2 != null)
              {
                var quantityNode2 = nodeInfo2.QualNode as QuantityNode;
                if (quantityNode2 != null)
                {
                  quantityNode2.AddUnit = false;
                  var desBaseObj1 = nodeInfo2.BaseObj as BaseObject;
                  quantityNode2.OutDataList.Clear();
                  quantityNode2.GetQuantities(desBaseObj1);
                  quantityNode2.CreateElementInfo(anyInformationList);

                  // The level directly under a story is not evaluated itself, only its children,
                  // so each story's entries are followed by those of its parts before the next
                  // story starts.
                  foreach (TreeNode treeNode2 in treeNode.Nodes)
                  foreach (TreeNode treeNode3 in treeNode2.Nodes)
                  {
                    //story -> storyPart
                    var nodeInfo3 = treeNode3.Tag as QuantityNodeTag;
                    if (nodeInfo3 != null)
                    {
                      var quantityNode3 = nodeInfo3.QualNode as QuantityNode;
                      if (quantityNode3 != null)
                      {
                        quantityNode3.AddUnit = false;
                        var desBaseObj3 = nodeInfo3.BaseObj as BaseObject;
                        quantityNode3.OutDataList.Clear();
                        quantityNode3.GetQuantities(desBaseObj3);
                        quantityNode3.CreateElementInfo(anyInformationList);
                      }
                    }
                  }
                }
              }
            }
          }
        }
      }

      // Building
      BuildingQuantityInfoList = new List<BuildingQuantityInformation>();

      // Placeholders give the cases below a current building and story to write to; entries that
      // arrive before the first building or story go into these instances, which are never added
      // to BuildingQuantityInfoList.
      var buildingInfoList = new BuildingQuantityInformation();
      var storyInfoList = new StoryQuantityInformation();

      // FeatureList[0] holds the type key; types with no case here, and entries without
      // features, are dropped from the report without notice.
      foreach (AnyBaseInformation anyInformation in anyInformationList)
        switch (anyInformation.FeatureList.Count > 0 ? anyInformation.FeatureList[0] : string.Empty)
        {
          case "BBuilding":
            // Each building gets its own new story list and becomes the target for the stories
            // that follow; storyInfoList keeps pointing at the previous story until the next
            // BStory entry.
            buildingInfoList = new BuildingQuantityInformation(anyInformation);
            buildingInfoList.StoryQuantityInfoList = new List<StoryQuantityInformation>();
            BuildingQuantityInfoList.Add(buildingInfoList);
            break;

          case "BStory":
            // This story receives every element entry up to the next BStory; e.g. entries
            // BBuilding, BStory, BaseWall, BaseDoor give one building with one story holding one
            // wall and one door.
            storyInfoList = new StoryQuantityInformation(anyInformation);
            buildingInfoList.StoryQuantityInfoList.Add(storyInfoList);
            break;

          case "BRoom":
            var baseInformationRoom = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationRoom(anyInformation);
            // Floor layers and wall faces are split from the same entry into the room's own lists
            // before the room is stored.
            QuantityLayerSplitter.SplitFloorLayers(baseInformationRoom.FloorLayerInfoList, anyInformation);
            QuantityLayerSplitter.SplitWallFaces(baseInformationRoom.WallFacesInfoList, anyInformation);
            storyInfoList.RoomDetailsInformationList.Add(baseInformationRoom);
            break;

          case "BaseWall":
            var baseInformationWall = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWall(anyInformation);
            QuantityLayerSplitter.SplitWallLayers(baseInformationWall.LayerInfoList, anyInformation);
            storyInfoList.WallDetailsInformationList.Add(baseInformationWall);
            break;

          case "BaseDoor":
            var baseInformationDoor = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationDoor(anyInformation);
            storyInfoList.DoorDetailsInformationList.Add(baseInformationDoor);
            break;

          case "BaseWindowConstruction":
            var baseInformationWinCon = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWinCon(anyInformation);
            storyInfoList.WinConDetailsInformationList.Add(baseInformationWinCon);
            break;

          case "BaseWindow":
            var baseInformationWin = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWin(anyInformation);
            storyInfoList.WinDetailsInformationList.Add(baseInformationWin);
            break;

          case "BaseSupport":
            var baseInformationSupport = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationSupport(anyInformation);
            storyInfoList.SuppDetailsInformationList.Add(baseInformationSupport);
            break;

          case "BaseCeiling":
            var baseInformationCeiling = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationCeiling(anyInformation);
            QuantityLayerSplitter.SplitCeilingLayers(baseInformationCeiling.CeilLayerInfoList, anyInformation);
            storyInfoList.CeilDetailsInformationList.Add(baseInformationCeiling);
            break;

          case "BaseChimney":
            var baseInformationChimney = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationChimney(anyInformation);
            storyInfoList.ChimDetailsInformationList.Add(baseInformationChimney);
            break;

          case "BaseRoofShape":
          // Both roof keys are stored as the same roof type in the same list.
          case "BaseRoofShapeEx":
            var baseInformationRoof = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationRoof(anyInformation);
            storyInfoList.RoofDetailsInformationList.Add(baseInformationRoof);
            break;

          case "BaseFoundation":
            var baseInformationFoundation = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationFoundation(anyInformation);
            QuantityLayerSplitter.SplitFoundationLayers(baseInformationFoundation.FoundationLayerInfoList, anyInformation);
            storyInfoList.FoundationDetailsInformationList.Add(baseInformationFoundation);
            break;

          case "BaseStripFoundation":
            var baseInformationStripFoundation = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationStripFoundation(anyInformation);
            QuantityLayerSplitter.SplitStripFoundationLayers(baseInformationStripFoundation.LayerInfoList, anyInformation);
            storyInfoList.StripFoundationDetailsInformationList.Add(baseInformationStripFoundation);
            break;
        }
    }

    /// <summary>
    /// Set only by the constructor: one item per BBuilding entry, in tree order, each carrying its
    /// stories and their elements.
    /// </summary>
    internal List<BuildingQuantityInformation> BuildingQuantityInfoList { get; private set; }
  }
}
