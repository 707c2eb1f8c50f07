/*
 * Builds and maintains a tree of the open documents, with one root node per document. Under each
 * root it places building, story and foil nodes, an optional apartments group, one foil subtree
 * for the foil shell or the terrain, and a Views node that holds view categories and uncategorized
 * views. Node keys carry the document GUID as a prefix so that equal object GUIDs in different
 * documents do not clash. RebuildDocumentNode clears and refills one document subtree inside
 * BeginUpdate/EndUpdate while isUpdating is set. Static helpers locate nodes by tag or key, test
 * and change foil visibility per ViewMan, and make a building, story or foil active.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Linq;

using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinToolbars;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.ViewCategories;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

using Torvolio.DalbeNia.Resources;

using Torvolio.CyMath;
using Torvolio.PrilaZo;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Res;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.DalbeNia
{
    public partial class DocumentViewer : UserControl, ISupportInitialize
    {
        /// <summary>
        /// Adds or replaces the node for one apartment under nodeDocContainer. If a node with the
        /// same key already exists, it is removed and a fresh node is inserted at the same index,
        /// so sibling order is kept. Otherwise the node is appended. ConfigureNode then gives it a
        /// checked checkbox, the apartment icon, an editable label and the apartment as its tag.
        /// </summary>
        private void AddApartmentNode(UltraTreeNode nodeDoc, UltraTreeNode nodeDocContainer, BApartment apartment)
        {
            string nodeKey = apartment.ObjectGuid.ToString();
            Document doc = nodeDoc.Tag as Document;
            if ( doc != null )
            {
                // Prefixing ties the key to the document. With document GUID "D…" and object GUID
                // "O…" the key is "D…O…", so the same object GUID in two documents gives two
                // distinct keys. Without a Document tag the bare object GUID is used.
                nodeKey = doc.DocumentGuid.ToString() + nodeKey;
            }
            UltraTreeNode ultraTreeNode;
            int index = nodeDocContainer.Nodes.IndexOf( nodeKey );
            if ( index >= 0 )
            {
                // The old node is replaced rather than renamed, so the new node starts with no
                // children and no leftover state, but it stays at the old position.
                nodeDocContainer.Nodes.RemoveAt( index );
                ultraTreeNode = nodeDocContainer.Nodes.Insert( index, nodeKey, apartment.Props.ObjectName );
            }
            else
            {
                ultraTreeNode = nodeDocContainer.Nodes.Add( nodeKey, apartment.Props.ObjectName );
            }
            ConfigureNode( ultraTreeNode, true, ResourceHelper.LoadBitmap( "Apartment_16x16.bmp" ), apartment, DefaultableBoolean.True );
        }

        /// <summary>
        /// Uses the same add-or-replace scheme as AddApartmentNode, under the building node. It
        /// then adds one foil subtree for each non-null entry in the story's foil list. nodeDoc is
        /// passed down only so that InsertFoilNode can build document-prefixed keys.
        /// </summary>
        private void AddStoryNode(UltraTreeNode nodeDoc, UltraTreeNode nodeBuilding, BStory story)
        {
            string nodeKey = story.ObjectGuid.ToString();
            Document doc = nodeDoc.Tag as Document;
            if ( doc != null )
            {
                nodeKey = doc.DocumentGuid.ToString() + nodeKey;
            }
            UltraTreeNode ultraTreeNode;
            int index = nodeBuilding.Nodes.IndexOf( nodeKey );
            if ( index >= 0 )
            {
                nodeBuilding.Nodes.RemoveAt( index );
                ultraTreeNode = nodeBuilding.Nodes.Insert( index, nodeKey, story.Props.ObjectName );
            }
            else
            {
                ultraTreeNode = nodeBuilding.Nodes.Add( nodeKey, story.Props.ObjectName );
            }
            ConfigureNode( ultraTreeNode, true, ResourceHelper.LoadBitmap( "Story_16x16.bmp" ), story, DefaultableBoolean.True );
            foreach ( IBaseObject item in story.Foils.BaseObjectList )
            {
                // This is a direct cast, so any entry that is not a BFoil throws instead of being
                // skipped; the null test only skips null entries.
                BFoil foil = (BFoil)item;
                if ( foil != null )
                {
                    InsertFoilNode(nodeDoc, ultraTreeNode, foil);
                }
            }
        }

        /// <summary>
        /// Adds or replaces a building node directly under the document node. It fills in one story
        /// node per story, in the order of building.Stories. An "Apartments" group node is added
        /// only when the building has at least one apartment.
        /// </summary>
        private void AddBuildingNode(UltraTreeNode nodeDoc, BBuilding building)
        {
            string nodeKey = building.ObjectGuid.ToString();
            Document doc = nodeDoc.Tag as Document;
            if ( doc != null )
            {
                nodeKey = doc.DocumentGuid.ToString() + nodeKey;
            }
            int index = nodeDoc.Nodes.IndexOf( nodeKey );
            UltraTreeNode ultraTreeNode;
            if ( index >= 0 )
            {
                nodeDoc.Nodes.RemoveAt( index );
                ultraTreeNode = nodeDoc.Nodes.Insert( index, nodeKey, building.Props.ObjectName );
            }
            else
            {
                ultraTreeNode = nodeDoc.Nodes.Add( nodeKey, building.Props.ObjectName );
            }
            ConfigureNode( ultraTreeNode, true, ResourceHelper.LoadBitmap( "Building_16x16.bmp" ), building, DefaultableBoolean.True );
            foreach ( BStory story in building.Stories )
            {
                AddStoryNode(nodeDoc, ultraTreeNode, story);
            }
            if ( building.Apartments.Count > 0 )
            {
                // The group node has no object of its own, so it gets a new random GUID key on
                // every call. It can therefore never match an earlier group node by key.
                nodeKey = System.Guid.NewGuid().ToString();
                if ( doc != null )
                {
                    nodeKey = doc.DocumentGuid.ToString() + nodeKey;
                }
                UltraTreeNode apartmentsNode = ultraTreeNode.Nodes.Add( nodeKey, Torvolio.DalbeNia.Resources.Strings.strApartments );
                apartmentsNode.Override.LabelEdit = DefaultableBoolean.True;
                // The group's tag is the apartment collection itself, while each child node below
                // it is tagged with a single apartment.
                apartmentsNode.Tag = building.Apartments;
                foreach ( BApartment apartment in building.Apartments )
                {
                    AddApartmentNode(nodeDoc, apartmentsNode, apartment);
                }
            }
        }

        /// <summary>
        /// Passes no node, so RebuildDocumentNode has to look the document node up through
        /// FindDocumentNode.
        /// </summary>
        private void RefreshDocumentNode(Document doc)
        {
            this.RebuildDocumentNode(doc, null);
        }

        /// <summary>
        /// Does nothing when forceFoilSelection is set, when doc is null, when no node is found, or
        /// when the document has no environment. Otherwise it discards every child of the document
        /// node and rebuilds them in this order: buildings, one foil subtree, then the Views node.
        /// After that it restores check states, expansion and selection.
        /// </summary>
        private void RebuildDocumentNode(Document doc, UltraTreeNode nodeDoc)
        {
            if ( forceFoilSelection || doc == null )
                return;
            if ( nodeDoc == null )
            {
                nodeDoc = this.FindDocumentNode(doc);
            }
            if ( nodeDoc == null )
            {
                return;
            }
            BEnvironment environment = AECManager.GetEnvironment(doc);
            if ( environment == null )
                return;
            // Tree painting is suspended from here until EndUpdate at the end. No return path
            // exists between the two calls.
            this.tree.BeginUpdate();
            if ( nodeDoc.Text != doc.DocumentName )
            {
                nodeDoc.Text = doc.DocumentName;
            }
            // Because all children are cleared first, the building nodes added below are appended;
            // the replace-at-index branch only applies when a key repeats within this rebuild.
            nodeDoc.Nodes.Clear();
            this.isUpdating = true;
            foreach ( BBuilding building in environment.Buildings )
            {
                AddBuildingNode(nodeDoc, building);
            }
            // Exactly one foil subtree is added: the document's foil shell when present, otherwise
            // the terrain foil.
            if ( doc.FoilShell != null )
            {
                InsertFoilNode(nodeDoc, nodeDoc, doc.FoilShell);
            }
            else
            {
                InsertFoilNode(nodeDoc, nodeDoc, environment.Terrain.Foil);
            }
            nodeDoc.Expanded = true;
            UltraTreeNode ultraTreeNode;
            // The key is the document GUID followed by ", Views", for example "D…, Views".
            // FindViewsNode rebuilds the same string to find this node, so the two must stay in
            // step.
            ultraTreeNode = nodeDoc.Nodes.Add( string.Concat( new string[]
            {
                doc.DocumentGuid.ToString(),
                ", Views"
            } ), ResourceHelper.GetString( "strViews" ) );
            ultraTreeNode.Tag = doc.Views;
            // First pass: removes from each category every view GUID that no longer resolves in
            // doc.Views. It iterates over a ToArray copy so that removing items does not break the
            // enumeration of the list being changed.
            foreach ( ViewCategory viewCategory in doc.ViewCategories )
            {
                if ( viewCategory.ViewGuidList != null )
                {
                    foreach ( System.Guid guid in viewCategory.ViewGuidList.ToArray() )
                    {
                        if ( doc.Views.GetByKey( guid ) == null )
                        {
                            viewCategory.ViewGuidList.Remove( guid );
                        }
                    }
                }
            }
            // Second pass: gathers every GUID held by any category and adds one node per category.
            // Views whose GUID appears in a category are left to that category's node; the rest go
            // directly under the Views node. For example, with views A, B, C and one category
            // holding A and B, only C is inserted here.
            System.Collections.Generic.List<System.Guid> list = new System.Collections.Generic.List<System.Guid>();
            foreach ( ViewCategory category in doc.ViewCategories )
            {
                if ( category.ViewGuidList != null )
                {
                    category.ViewGuidList.ForEach( delegate( System.Guid v )
                    {
                        list.Add( v );
                    } );
                    this.InsertViewCategoryNode(nodeDoc, ultraTreeNode, category);
                }
            }
            foreach ( IView view in doc.Views )
            {
                if ( !list.Contains( view.ViewGuid ) )
                {
                    this.InsertViewNode(nodeDoc, ultraTreeNode, view);
                }
            }
            // The Views node is expanded only after all its children exist. Check states,
            // expansion down to the active foil and selection are then applied to the finished
            // subtree.
            ultraTreeNode.Expanded = true;
            UpdateCheckedStates(null, nodeDoc);
            ExpandToActiveFoil(doc, nodeDoc);
            SelectDocumentNode(null, nodeDoc);
            // The flag is cleared before EndUpdate repaints the tree.
            this.isUpdating = false;
            this.tree.EndUpdate( true );
        }

        /// <summary>
        /// Creates the root node for a document, keyed by its GUID and tagged with the document,
        /// before calling RefreshDocumentNode. The rebuild finds this node through
        /// FindDocumentNode, so it must already exist when the rebuild runs.
        /// </summary>
        private void AddDocumentNode(Document doc)
        {
            isUpdating = true;
            var nodeDoc = tree.Nodes.Add(doc.DocumentGuid.ToString(), doc.DocumentName);
            nodeDoc.Override.LabelEdit = DefaultableBoolean.True;
            nodeDoc.Tag = doc;
            RefreshDocumentNode( doc );
            UpdateToolbarsForSelection();
            isUpdating = false;
        }

        /// <summary>
        /// Removes the document's root node together with its whole subtree. If no node is found
        /// for the document, nothing happens.
        /// </summary>
        private void RemoveDocumentNode(Document doc)
        {
            var nodeDoc = FindDocumentNode(doc);
            if ( nodeDoc == null )
            {
                return;
            }

            tree.Nodes.Remove(nodeDoc);
        }

        /// <summary>
        /// Rebuilds the entire tree, but only while there is an active view with an active foil;
        /// otherwise the existing tree is left as it is. Every toolbar except the one keyed
        /// "Actions" is hidden before the documents are re-added in DocList order.
        /// </summary>
        private void RebuildDocumentTree()
        {
            if ( Application.ActiveView == null || Application.ActiveView.ActiveFoil == null )
            {
                return;
            }
            tree.Nodes.Clear();
            foreach (UltraToolbar ultraToolbar in toolbarsManager.Toolbars)
            {
                if (ultraToolbar.Key != "Actions")
                {
                    ultraToolbar.Visible = false;
                }
            }
            var enumerator = Application.DocList.GetEnumerator();
            while ( enumerator.MoveNext() )
            {
                // DocList is read through a non-generic enumerator, so each item is cast to
                // Document.
                Document doc = (Document)enumerator.Current;
                this.AddDocumentNode(doc);
            }
        }

        /// <summary>
        /// Searches only the root and its direct children, because the recursive flag is false.
        /// </summary>
        private static UltraTreeNode FindNodeByTag(UltraTreeNode nodeRoot, BaseObject obj)
        {
            return FindNodeByTagRecursive( nodeRoot, obj, false );
        }

        /// <summary>
        /// Tags are compared with ==, which on object operands is reference equality, so only the
        /// very same object instance matches. The search is depth-first, parent before children,
        /// and the first match wins. A node without children returns null before its own tag is
        /// compared; a childless match is therefore found only through its parent's loop.
        /// </summary>
        private static UltraTreeNode FindNodeByTagRecursive(UltraTreeNode nodeRoot, BaseObject obj, bool bRecursive)
        {
            if ( nodeRoot.Nodes == null || nodeRoot.Nodes.Count == 0 )
                return null;
            if ( nodeRoot.Tag == obj )
            {
                return nodeRoot;
            }
            foreach ( UltraTreeNode ultraTreeNode in nodeRoot.Nodes )
            {
                if ( ultraTreeNode.Tag == obj )
                {
                    return ultraTreeNode;
                }
                if ( bRecursive )
                {
                    UltraTreeNode foundNode = DocumentViewer.FindNodeByTagRecursive(ultraTreeNode, obj, true);
                    if ( foundNode != null )
                    {
                        return foundNode;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Scans only the direct children of the document node. It matches the Views node by the
        /// same key string that RebuildDocumentNode gives it.
        /// </summary>
        private static UltraTreeNode FindViewsNode(UltraTreeNode nodeDoc, Document doc)
        {
            if ( nodeDoc == null || doc == null )
                return null;
            string a = doc.DocumentGuid.ToString() + ", Views";
            foreach ( UltraTreeNode ultraTreeNode in nodeDoc.Nodes )
            {
                if ( ultraTreeNode.Key == a )
                {
                    return ultraTreeNode;
                }
            }
            return null;
        }

        /// <summary>
        /// Showing a foil removes it from the ViewMan's excluded set. Only when it was excluded and
        /// is a BFoilAEC does this also add the ViewMan GUID to the foil's VisibleViewsGuids, if
        /// that GUID is missing. Hiding a foil only adds it to the excluded set when absent and
        /// never touches VisibleViewsGuids. Repeated calls with the same arguments leave the state
        /// unchanged.
        /// </summary>
        private static void SetFoilVisibility(BFoil foil, ViewMan viewMan, bool visible)
        {
            if ( visible )
            {
                if ( viewMan.ViewVisibilities.ExcludedFoils.Contains( foil ) )
                {
                    viewMan.ViewVisibilities.ExcludedFoils.Remove( foil );
                    BFoilAEC bfoilAEC = foil as BFoilAEC;
                    if ( bfoilAEC != null && !bfoilAEC.Props.VisibleViewsGuids.Contains( viewMan.ViewManGuid ) )
                    {
                        bfoilAEC.Props.VisibleViewsGuids.Add( viewMan.ViewManGuid );
                        return;
                    }
                }
            }
            else
            {
                if ( !viewMan.ViewVisibilities.ExcludedFoils.Contains( foil ) )
                {
                    viewMan.ViewVisibilities.ExcludedFoils.Add( foil );
                }
            }
        }

        /// <summary>
        /// A null ViewMan falls back to the active view map's ViewMan, and with no active map the
        /// result is false. A foil counts as visible when it is not excluded, or when any foil
        /// nested under it is visible. For example, an excluded parent with one non-excluded
        /// subfoil reports true.
        /// </summary>
        private static bool IsFoilVisible(ViewMan paramVM, BFoil foil)
        {
            ViewMan viewMan = paramVM;
            if ( viewMan == null )
            {
                IViewMap activeViewMap = Application.ActiveViewMap;
                if ( activeViewMap == null )
                    return false;
                viewMan = activeViewMap.ViewMan;
            }
            return !viewMan.ViewVisibilities.ExcludedFoils.Contains( foil ) || DocumentViewer.AnyFoilVisible( foil.BaseObjectList, viewMan );
        }

        /// <summary>
        /// Recurses only through items that are BFoil, because OfType skips all others. An empty
        /// list, or one with no foils, gives false.
        /// </summary>
        private static bool AnyFoilVisible(BaseObjectCollList bocl, ViewMan paramVM)
        {
            foreach ( BFoil foil in bocl.OfType<BFoil>() )
            {
                if ( !paramVM.ViewVisibilities.ExcludedFoils.Contains( foil ) || DocumentViewer.AnyFoilVisible( foil.BaseObjectList, paramVM ) )
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Each later tag check overrides an earlier one: a foil's story building, then a story's
        /// building, then the building itself. For any building it returns the ViewMap of the
        /// document's first view. Otherwise it returns the ViewMap of a tagged IView, or null.
        /// </summary>
        private static IViewMap GetViewMap(UltraTreeNode node)
        {
            BBuilding building = null;
            BFoil bfoil = node.Tag as BFoil;
            if ( bfoil != null )
            {
                BStory storyFromFoil = AECManager.GetStoryFromFoil( bfoil.Document, bfoil );
                if ( storyFromFoil != null )
                {
                    building = storyFromFoil.Building;
                }
            }
            BStory story = node.Tag as BStory;
            if ( story != null )
            {
                building = story.Building;
            }
            if ( node.Tag is BBuilding )
            {
                building = (node.Tag as BBuilding);
            }
            if ( building != null )
            {
                return building.Document.Views[0].ViewMap;
            }
            IView view = node.Tag as IView;
            if ( view == null )
                return null;
            return view.ViewMap;
        }

        /// <summary>
        /// Prefers the building that owns the story of the active view's active foil. It falls back
        /// to env.CurrentBuilding when there is no active view or foil, or when no story is found
        /// for that foil.
        /// </summary>
        private static BBuilding GetCurrentBuilding(BEnvironment env)
        {
            IView activeView = Application.ActiveView;
            if ( activeView != null && activeView.ActiveFoil != null )
            {
                BStory storyFromFoil = AECManager.GetStoryFromFoil( activeView.ActiveFoil.Document, activeView.ActiveFoil );
                if ( storyFromFoil != null )
                {
                    return storyFromFoil.Building;
                }
            }
            return env.CurrentBuilding;
        }
        /// <summary>
        /// Returns null when there is no active view or active foil; otherwise it returns the story
        /// that AECManager resolves for that foil.
        /// </summary>
        private static BStory GetActiveStory()
        {
            IView activeView = Application.ActiveView;
            if ( activeView == null )
                return null;
            BFoil activeFoil = activeView.ActiveFoil;
            if ( activeFoil == null )
                return null;
            return AECManager.GetStoryFromFoil( activeFoil.Document, activeFoil );
        }

        /// <summary>
        /// The flag reads true for the whole of SetActive, and the finally block resets it even
        /// when SetActive throws.
        /// </summary>
        private void ActivateFoil(BFoil foil)
        {
            if ( foil == null )
                return;
            try
            {
                isUpdating = true;
                foil.SetActive();
            }
            finally
            {
                isUpdating = false;
            }
        }

        /// <summary>
        /// Makes the building current in its environment and makes sure it has a current story. It
        /// then lines up the active view's foil with that story and switches to the building's
        /// document if another document is active.
        /// </summary>
        private void ActivateBuilding(BBuilding building)
        {
            if ( building == null )
                return;
            BEnvironment environment = AECManager.GetEnvironment( building.Document );
            if ( environment == null )
                return;
            IView activeView = Application.ActiveView;
            environment.CurrentBuilding = building;
            if ( building.CurrentStory == null )
            {
                // The story chosen is the one holding the active view's active foil, if that story
                // belongs to this building. Otherwise it is the first story, or none when the
                // building has no stories.
                BStory activeStory = activeView != null ? AECManager.GetStoryFromFoil( building.Document, activeView.ActiveFoil ) : null;
                if ( activeStory != null && activeStory.Building == building )
                {
                    building.CurrentStory = activeStory;
                }
                else if ( building.Stories.Count > 0 )
                {
                    // The active foil is saved and restored around the assignment, so choosing
                    // Stories[0] leaves the active view map's foil as it was.
                    BFoil activeFoil = Application.ActiveViewMap.ActiveFoil;
                    building.CurrentStory = building.Stories[0];
                    Application.ActiveViewMap.ActiveFoil = activeFoil;
                }
            }
            // A view that draws on its own foil (a thermal bridge detail) keeps it.
            if ( activeView != null && activeView.ActiveFoil != activeView.ViewMap.ViewFoil )
            {
                // If the active foil lies outside this building, or in no story at all, the view
                // moves to the current story's current foil. If it already lies in this building,
                // the story instead records that foil as its current one.
                BStory storyFromFoil = AECManager.GetStoryFromFoil( building.Document, activeView.ActiveFoil );
                if ( building.CurrentStory != null && (storyFromFoil == null || storyFromFoil.Building != building) )
                {
                    activeView.ViewMap.ActiveFoil = building.CurrentStory.CurrentFoil;
                }
                else if ( building.CurrentStory != null )
                {
                    building.CurrentStory.CurrentFoil = activeView.ViewMap.ActiveFoil;
                }
            }
            // The document is switched through its first view only when another document is
            // active.
            if ( Application.ActiveDocument != building.Document || environment.CurrentBuilding != building )
            {
                Application.ActivateView( building.Document.Views[0] );
            }
        }

        /// <summary>
        /// Needs the story's parent to be a BBuilding whose parent is a BEnvironment; otherwise it
        /// returns without change. The document is activated first, so that the ActiveViewMap
        /// assigned below belongs to the story's document. Only then are the current story, the
        /// current building and the active foil set.
        /// </summary>
        private static void ActivateStory(BStory story, bool bLevelup)
        {
            if ( story == null )
                return;
            BBuilding building = story.Parent as BBuilding;
            if ( building == null )
                return;
            BEnvironment env = building.Parent as BEnvironment;
            if ( env == null )
                return;
            if ( Application.ActiveDocument != story.Document )
            {
                Application.ActivateView( story.CurrentFoil.Document.Views[0] );
            }
            building.CurrentStory = story;
            env.CurrentBuilding = building;
            Application.ActiveViewMap.ActiveFoil = story.CurrentFoil;
        }

        private static void DisableNode(UltraTreeNode node)
        {
            node.Enabled = false;
        }

        /// <summary>
        /// Active nodes are drawn in IndianRedColor, and collapsed building or story nodes are
        /// fully expanded. Inactive nodes are drawn in black. Either way the node is enabled.
        /// </summary>
        private static void ApplyNodeStyle(UltraTreeNode node, bool bActive)
        {
            if ( node != null )
            {
                node.Enabled = true;
            }
            if ( bActive )
            {
                node.Override.NodeAppearance.ForeColor = IndianRedColor;
                if ( !node.Expanded && (node.Tag is BBuilding || node.Tag is BStory) )
                {
                    node.ExpandAll();
                    return;
                }
            }
            else
            {
                node.Override.NodeAppearance.ForeColor = BlackColor;
            }
        }

        /// <summary>
        /// The target foil is the active view's active foil. Only when there is no active view does
        /// it fall back to the current building's current story's current foil, so an active view
        /// without an active foil ends the method.
        /// </summary>
        private static void ExpandToActiveFoil(Document doc, UltraTreeNode nodeDoc)
        {
            BEnvironment environment = AECManager.GetEnvironment(doc);
            if ( environment == null )
                return;
            BFoil bFoil = null;
            IView activeView = Application.ActiveView;
            if ( activeView != null )
            {
                bFoil = activeView.ActiveFoil;
            }
            else if ( environment.CurrentBuilding != null && environment.CurrentBuilding.CurrentStory != null )
            {
                bFoil = environment.CurrentBuilding.CurrentStory.CurrentFoil;
            }
            if ( bFoil == null )
                return;
            foreach ( UltraTreeNode ultraTreeNode in nodeDoc.Nodes )
            {
                // Nodes that are neither buildings nor foil shells are skipped. A foil-shell node
                // whose check does not match still goes on to the story scan below.
                if ( !(ultraTreeNode.Tag is BBuilding) )
                {
                    BFoilShell foilShell = ultraTreeNode.Tag as BFoilShell;
                    if ( foilShell == null )
                        continue;
                    foreach ( UltraTreeNode childNode in ultraTreeNode.Nodes )
                    {
                        // The shell is read as a BGroup, and only its direct items are compared,
                        // by reference. A match expands the shell node and the child node being
                        // visited; on the first pass that is the first child. The method then
                        // stops.
                        foreach ( object item in ((BGroup)foilShell).BaseObjectList )
                        {
                            if ( item == bFoil )
                            {
                                ultraTreeNode.Expanded = true;
                                childNode.Expanded = true;
                                return;
                            }
                        }
                    }
                }
                // Looks two levels down for a story node that holds a foil node tagged with the
                // target. A match expands the building and story nodes, and scanning continues
                // without returning.
                foreach ( UltraTreeNode storyNode in ultraTreeNode.Nodes )
                {
                    if ( storyNode.Tag is BStory )
                    {
                        foreach ( UltraTreeNode foilNode in storyNode.Nodes )
                        {
                            BFoil foil = foilNode.Tag as BFoil;
                            if ( foil != null && foil == bFoil )
                            {
                                ultraTreeNode.Expanded = true;
                                storyNode.Expanded = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The flag named expand only controls the checkbox: when true, the node shows a checked
        /// checkbox. Each call appends the image to LeftImages, so configuring the same node twice
        /// leaves two icons. The tag is always overwritten with obj.
        /// </summary>
        private static void ConfigureNode(UltraTreeNode node, bool expand, Image img, object obj, DefaultableBoolean defaultableBoolean)
        {
            if ( expand )
            {
                node.Override.NodeStyle = NodeStyle.CheckBox;
                node.CheckedState = System.Windows.Forms.CheckState.Checked;
            }
            node.LeftImages.Add( img );
            node.Override.LabelEdit = defaultableBoolean;
            node.Tag = obj;
        }
    }
}
