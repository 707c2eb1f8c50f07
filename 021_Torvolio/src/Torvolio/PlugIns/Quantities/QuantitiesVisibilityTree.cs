/*
 * Shows a list of quantity visibilities as a checkbox tree of group nodes, optional type nodes and
 * leaf nodes, and writes the user's ticks back into the Visible flags of its own copy of the list.
 * Setting Visibilities copies the list, rebuilds the nodes and sets the check marks. A tick on any
 * node cascades to its descendants and recomputes its ancestors. The flags are then refilled from
 * the leaves, and VisibilitiesChanged fires only if the list differs from before. The
 * noChangeHandling flag keeps the control's own Checked changes from being handled again.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using Torvolio.CyGUI;
using Torvolio.CyCore;
using System.Collections.Specialized;

namespace Torvolio.PlugIns.Quantities
{
	[ToolboxItem(true)]
	public class QuantitiesVisibilityTree : System.Windows.Forms.TreeView
	{

		#region Members

		/// <summary>
		/// Set while this control changes Checked itself, so OnAfterCheck returns at once for those
		/// changes.
		/// </summary>
		private bool noChangeHandling;
		private System.Collections.Specialized.StringCollection groupNodeNames = new StringCollection();
		/// <summary>
		/// Indices returned by StringCollection.Add: 0 for the elements group and 1 for the rooms
		/// group, matched against each visibility's GroupIndex.
		/// </summary>
		private int groupNodeNameElements = -1;
		private int groupNodeNameRooms = -1;

		#endregion


		#region Constructors

    public QuantitiesVisibilityTree()
    {
      this.CheckBoxes = true;
      groupNodeNameElements = groupNodeNames.Add(ResourceHelper.GetString("strGroupNameElements"));
      groupNodeNameRooms = groupNodeNames.Add(ResourceHelper.GetString("strGroupNameRooms"));
    }

		#endregion


		#region Events

    [Description("Occurs when the checked-state of an item changed.")]
    [Category("QuantitiesVisibilityTree")]
    public event EventHandler VisibilitiesChanged;

    #endregion


		#region Properties

    QuantitiesVisibilityCollList visibilities = new QuantitiesVisibilityCollList();

    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public QuantitiesVisibilityCollList Visibilities
    {
      get { return visibilities; }
      set
      {
        if (value == null)
        {
          this.Nodes.Clear();
          return;
        }

        // Copied so that ticks change this control's list and not the caller's; a null value only
        // clears the nodes.
        visibilities = value.Copy();
        InitGroupNodes();
        UpdateTreeViewCheckStatus();
      }
    }

		#endregion


		#region Methods

    protected override void OnAfterCheck(TreeViewEventArgs e)
    {
      base.OnAfterCheck(e);

      // The Checked changes made below come back through here and return at once, so only the
      // user's tick is handled.
      if (noChangeHandling)
        return;

      noChangeHandling = true;

      // Knoten
      CheckChildNodes(e.Node.Nodes, e.Node.Checked);

      CheckParentNode(e.Node.Parent);
            
      noChangeHandling = false;

      // Runs after the flag is cleared and only once per user tick.
      FillVisibilityCollList(e);
    }

    protected virtual void FireVisibilitiesChanged(EventArgs e)
    {
      if (VisibilitiesChanged != null)
      {
        VisibilitiesChanged(this, e);
      }
    }

    #endregion


    #region Private Methods

    /// <summary>
    /// Each visibility whose GroupIndex names an existing group goes under that group. It is placed
    /// beneath a type node named by its BaseObjectName when it has one, or directly under the group
    /// otherwise. A visibility with any other GroupIndex gets no node. With more than one group,
    /// only the second group is expanded.
    /// </summary>
    private void InitGroupNodes()
    {
      this.Nodes.Clear();

      foreach (string displayName in groupNodeNames)
      {
        Nodes.Add(displayName);
      }

      foreach (QuantitiesVisibility visibility in visibilities)
      {
        if((visibility.GroupIndex >= 0) && (visibility.GroupIndex < Nodes.Count))
        {
          TreeNode typeNode = FindSubTreeNode(Nodes[visibility.GroupIndex].Nodes, visibility.BaseObjectName, visibility.BaseObjectType);
          if (typeNode != null)
          {
            TreeNode newNode = CreateNode(visibility.SubTypeName, visibility);
            typeNode.Nodes.Add(newNode);
          }
          else
          {
            TreeNode newNode = CreateNode(visibility.SubTypeName, visibility);
            Nodes[visibility.GroupIndex].Nodes.Add(newNode);
          }
        }
      }

      if(Nodes.Count>1)
        Nodes[1].Expand();
      else
        ExpandAll();
    }

    private void UpdateTreeViewCheckStatus()
    {
      noChangeHandling = true;
      UpdateNodesCheckedState(this.Nodes);
      noChangeHandling = false;
    }

    private void FillVisibilityCollList(TreeViewEventArgs e)
    {
      // The copy taken before refilling lets the event fire only on a real change.
      QuantitiesVisibilityCollList oldVisibilities = visibilities.Copy();

      FillVisibilityCollList(this.Nodes);

      if (!EqualVisibilityLists(visibilities, oldVisibilities))
      {
        FireVisibilitiesChanged(e);
      }
    }

    private static TreeNode CreateNode(string text, QuantitiesVisibility visibility)
    {
      // Name holds the VisibilityID and Tag holds the visibility, which is how leaves are told
      // apart from group and type nodes.
      return new TreeNode(text) { Name = visibility.VisibilityID, Tag = visibility };
    }

    /// <summary>
    /// Reuses a node with the same text (case-sensitive) whose Tag is the same Type, or else adds
    /// one. An empty name returns null, so the leaf goes straight under the group.
    /// </summary>
    private static TreeNode FindSubTreeNode(TreeNodeCollection nodes, string name, Type type)
    {
      if (string.IsNullOrEmpty(name))
        return null;

      // Suchen den spezifischen Knoten nach Text
      foreach (TreeNode node in nodes)
      {
        if (string.Compare(node.Text, name, false) == 0 && (Type)node.Tag == type)
        {
          return node;
        }
      }

      TreeNode newNode = new TreeNode(name);
      newNode.Name = name;
      newNode.Tag = type;
      nodes.Add(newNode);
      return newNode;
    }

    private static bool NodesHaveChecked(TreeNodeCollection nodes)
    {
      foreach(TreeNode node in nodes)
      {
        if(node.Checked)
          return true;
        if(NodesHaveChecked(node.Nodes))
          return true;
      }
      return false;
    }

    private static void CheckChildNodes(TreeNodeCollection nodes, bool check)
    {
      foreach(TreeNode node in nodes)
      {
        node.Checked = check;
        CheckChildNodes(node.Nodes, check);
      }
    }

    /// <summary>
    /// A parent is ticked while any descendant is ticked, repeating up to the root; unticking the
    /// last ticked leaf under a group therefore unticks the group.
    /// </summary>
    private static void CheckParentNode(TreeNode node)
    {
      if (node == null) return;

      node.Checked = NodesHaveChecked(node.Nodes);

      if(node.Parent!=null)
        CheckParentNode(node.Parent);
    }

    /// <summary>
    /// Leaves take their Visible flag; other nodes are ticked when any of their descendants already
    /// is.
    /// </summary>
    private static void UpdateNodesCheckedState(TreeNodeCollection nodes)
    {
      foreach (TreeNode node in nodes)
      {
        QuantitiesVisibility visib = node.Tag as QuantitiesVisibility;
        if (visib != null)
        {
          node.Checked = visib.Visible;
        }
        else
        {
          node.Checked = NodesHaveChecked(node.Nodes);
        }

        UpdateNodesCheckedState(node.Nodes);
      }
    }

    private static void FillVisibilityCollList(TreeNodeCollection nodes)
    {
      foreach(TreeNode node in nodes)
      {
        QuantitiesVisibility visib = node.Tag as QuantitiesVisibility;
        if (visib != null)
        {
          visib.Visible = node.Checked;
        }

        FillVisibilityCollList(node.Nodes);
      }
    }

    /// <summary>
    /// Null lists or different counts are unequal; otherwise items are compared position by
    /// position with ==.
    /// </summary>
    private static bool EqualVisibilityLists(QuantitiesVisibilityCollList visList1, QuantitiesVisibilityCollList visList2)
    {
      if (visList1 == null || visList2 == null)
        return false;

      if (visList1.Count != visList2.Count)
        return false;

      for (int i = 0; i < visList1.Count; i++)
      {
        if (!(visList2[i] == visList1[i]))
          return false;
      }

      return true;
    }

    #endregion

  }
}
