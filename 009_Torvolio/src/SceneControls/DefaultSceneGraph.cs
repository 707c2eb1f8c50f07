using System;

using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;
using Torvolio.CyMath;

namespace SceneControls
{
	/// <summary>
	/// A basic scene graph class.
	/// </summary>
	[Serializable]
	internal class DefaultSceneGraph : ISceneGraph
	{
		#region Member vars


		/// <summary>
		/// A list of the scene's root nodes.
		/// </summary>
		private SceneNodeList mObjects;

		/// <summary>
		/// A list of the scene's light nodes.
		/// </summary>
		private SceneNodeList mLights;

		/// <summary>
		/// A list of the scene's measures.
		/// </summary>
		private Measurement3DList mMeasures;

		/// <summary>
		/// List of lines.
		/// </summary>
		private ColoredLine3List mLines;

		/// <summary>
		/// A list of all the nodes that serve as snap targets.
		/// </summary>
		private SceneNodeList mSnapTargets;


		/// <summary>
		/// A list of the scene's drawable objects in hierarchical order.
		/// </summary>
		private DisplayListList mDrawableObjects;

		/// <summary>
		/// Collection of objects with snap points.
		/// </summary>
		private SceneNodeList mObjectsWithSnapPoints;

		/// <summary>
		/// Determines whether the global world bounding volume should be updated.
		/// </summary>
		private bool mUpdateBounds = true;

		/// <summary>
		/// Determines whether cleanup of the scene graph is locked.
		/// </summary>
		private bool mLockDispose;

		/// <summary>
		/// Holds the global world space bounding volume.
		/// </summary>
		private IBounds mWorldBounds = new BoundingBox();


		#endregion


		#region Constructors
		#region Initialization

		/// <summary>
		/// Constructs an empty scene graph.
		/// </summary>
		public DefaultSceneGraph()
		{
			mLights = new SceneNodeList();
			mObjects = new SceneNodeList();
			mDrawableObjects = new DisplayListList();

			mMeasures = new Measurement3DList();
			mLines = new ColoredLine3List();

			mSnapTargets = new SceneNodeList();
			mObjectsWithSnapPoints = new SceneNodeList();
		}

		/// <summary>
		/// Constructs a scene graph by performing a deep copy on another graph.
		/// </summary>
		/// <param name="source">Scene graph to copy.</param>
		public DefaultSceneGraph(DefaultSceneGraph source)
		{
			mLights = new SceneNodeList();
			mObjects = new SceneNodeList();
			mDrawableObjects = new DisplayListList();

			mMeasures = new Measurement3DList();
			mLines = new ColoredLine3List();

			mSnapTargets = new SceneNodeList();
			mObjectsWithSnapPoints = new SceneNodeList();

			CopyValuesFrom(source);
		}

		#endregion
		#endregion


		#region Lists and properties
		#region Node list properties

		/// <summary>
		/// Collection of light sources.
		/// </summary>
		public ISceneNodeList Lights
		{
			get { return mLights; }
		}

		/// <summary>
		/// Collection of root nodes.
		/// </summary>
		public ISceneNodeList Objects
		{
			get { return mObjects; }
		}

		/// <summary>
		/// Collection of displayable objects.
		/// </summary>
		public IDisplayListList DrawableObjects
		{
			get { return mDrawableObjects; }
		}

		/// <summary>
		/// Collection of measurements.
		/// </summary>
		public IMeasurement3DList Measures
		{
			get { return mMeasures; }
		}

		/// <summary>
		/// Collection of lines.
		/// </summary>
		public IColoredLine3List Lines3D
		{
			get { return mLines; }
		}

		public ISceneNodeList SnapTargets
		{
			get { return mSnapTargets; }
		}

		public ISceneNodeList ObjectsWithSnapPoints
		{
			get { return mObjectsWithSnapPoints; }
		}

		#endregion


		#region General node list properties

		/// <summary>
		/// Indicates whether cleanup of the scene graph is locked or allowed.
		/// </summary>
		public virtual bool LockDispose
		{
			get { return mLockDispose; }
			set { mLockDispose = value; }
		}

		#endregion
		#endregion


		#region Node list methods
		#region Bounds collections methods

		/// <summary>
		/// Update bounding volume information.
		/// </summary>
		private void UpdateBounds()
		{
			// Do not to anything if no updating is required
			if (!mUpdateBounds)
			{
				// mUpdateBounds is a dirty flag. It is set by AddObject, RemoveObject, ClearScene
				// and by node BoundsChanged events, and cleared only at the end of this method.
				return;
			}

			// Reset bounding volume
			mWorldBounds.Reset();

			// Add all objects to the bounds
			foreach (ISceneNode node in mObjects)
			{
				if (node == null)
				{
					continue;
				}
				if (node.WorldBounds == null)
				{
					continue;
				}

				mWorldBounds.AddBounds(node.WorldBounds);
			}
			// Measurement endpoints are local to their nodes, so they are moved to world space
			// before being added. An endpoint with no node contributes nothing.
			foreach (Measurement3D m in mMeasures)
			{
				if (m.Node1 != null)
				{
					Vector3 pos1 = m.Position1.Transformed(m.Node1.WorldTransform.Matrix);
					mWorldBounds.AddPoint(pos1.x, pos1.y, pos1.z);
				}
				if (m.Node2 != null)
				{
					Vector3 pos2 = m.Position2.Transformed(m.Node2.WorldTransform.Matrix);
					mWorldBounds.AddPoint(pos2.x, pos2.y, pos2.z);
				}
			}

			// This is cleared only after the rebuild. An exception thrown above leaves the flag
			// set, so the next read tries again.
			mUpdateBounds = false;
		}

		/// <summary>
		/// Gets the bounding volume of the scene graph.
		/// </summary>
		public IBounds WorldBounds
		{
			get
			{
				if (mUpdateBounds)
				{
					UpdateBounds();
				}

				// The live instance is returned, not a copy. A caller that changes it alters the
				// scene bounds until the next rebuild.
				return mWorldBounds;
			}
		}

		/// <summary>
		/// Indicates whether the scene graph is empty.
		/// </summary>
		public bool Empty
		{
			get
			{
				foreach (ISceneNode node in mObjects)
				{
					if (node == null)
					{
						continue;
					}
					// Internal nodes do not count toward content, so a scene that holds only
					// internal nodes reports itself as Empty.
					if (!node.IsInternal)
					{
						return false;
					}
				}

				// No visible elements - scene is empty
				return true;
			}
		}


		#endregion


		#region ICloneable methods

		/// <summary>
		/// Create a copy of the scene graph.
		/// Since this method returns a copy of the created instance, derived types have to override this method
		/// and create copies of their own type.
		/// </summary>
		/// <returns>Copy of scene graph.</returns>
		public virtual ISceneGraph Clone()
		{
			var clone = new DefaultSceneGraph(this);

			return clone;
		}

		#endregion


		#region IAssignable


		/// <summary>
		/// Copies the properties of another instance to the current one.
		/// </summary>
		/// <param name="source">Other instance of scene graph.</param>
		public void CopyValuesFrom(ISceneGraph source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (ReferenceEquals(this, source))
			{
				// Copying a graph onto itself would clear it first, so that case returns early.
				return;
			}

			// Copy scene's components
			ClearScene();
			foreach (ISceneNode sn in source.Objects)
			{
				// The same node instances are added here, not clones, so the two graphs share
				// nodes. Lights, measures, lines and snap data are rebuilt by AddObject.
				AddObject(sn);
			}
		}

		/// <summary>
		/// Copies the properties of this instance to the specified destination instance.
		/// </summary>
		/// <param name="destination">Destination instance that will receive copy.</param>
		public virtual void CopyValuesTo(ISceneGraph destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (ReferenceEquals(this, destination))
			{
				return;
			}

			// Copy scene's components
			destination.ClearScene();
			foreach (ISceneNode sn in Objects)
			{
				destination.AddObject(sn);
			}
		}


		#endregion


		#region Node list helper methods


		/// <summary>
		/// Retrieves the list of light nodes that need to be added/removed, when a scene node is
		/// added/removed from/to the system.
		/// </summary>
		/// <param name = "node">The node that was added/removed</param>
		/// <param name = "list">Query buffer in which to write one node per scene-node object that needs to be changed</param>
		private void GetSceneUpdateList(ISceneNode node, SceneNodeList list)
		{
			// Invalid
			if (node == null)
			{
				return;
			}

			// What's that? Is it a light?
			if (node is ILightNode)
			{
				// A light that has children is still searched further below.
				list.Add(node);
			}

			// No references, for obvious circumstances
			if (!(node is ISceneNodeReference))
			{
				// Recursion of child nodes
				for (int n = 0; n < node.ChildCount; ++n)
				{
					GetSceneUpdateList(node.GetChild(n), list);
				}
			}
		}

		/// <summary>
		/// Fetch measurements recursivly from sub-nodes.
		/// </summary>
		/// <param name="node">Node with scene children</param>
		/// <param name="list">Empty list to fill.</param>
		private void GetSceneMeasurementUpdateList(ISceneNode node, Measurement3DList list)
		{
			if (node == null)
			{
				return;
			}

			// Evaluate current node
			if (node.HasMeasures)
			{
				foreach (Measurement3D m in node.Measures)
				{
					list.Add(m);
				}
			}

			// Recursion
			for (int i = 0; i < node.ChildCount; ++i)
			{
				GetSceneMeasurementUpdateList(node.GetChild(i), list);
			}
		}

		/// <summary>
		/// Fetch lines recursivly from sub-nodes.
		/// </summary>
		/// <param name="node">Node with scene children</param>
		/// <param name="list">Empty list to fill.</param>
		private void GetSceneLineUpdateList(ISceneNode node, ColoredLine3List list)
		{
			if (node == null)
			{
				return;
			}

			// Evaluate current node
			if (node.HasLines3D)
			{
				foreach (ColoredLine3 m in node.Lines3D)
				{
					// Set this node as the parent
					m.ParentNode = node;
					list.Add(m);
				}
			}

			// Recursion
			for (int i = 0; i < node.ChildCount; ++i)
			{
				GetSceneLineUpdateList(node.GetChild(i), list);
			}
		}


		/// <summary>
		/// Retrieves the set of displayable objects updated when a displayable object is
		/// added/removed from/to the scene graph.
		/// This recursive method collects all drawable objects below or at the specified node.
		/// </summary>
		/// <param name="node">The node that contains the displayable object</param>
		/// <param name="list">Query buffer that is filled with the display list(s)</param>
		private void GetDrawableObjectUpdateList(ISceneNode node, DisplayListList list)
		{
			// Invalid
			if (node == null)
			{
				return;
			}

			// Can add a display list?
			if (node.DisplayList != null)
			{
				list.Add(node.DisplayList);
			}

			// Recursion into child nodes
			for (int n = 0; n < node.ChildCount; ++n)
			{
				GetDrawableObjectUpdateList(node.GetChild(n), list);
			}
		}

		/// <summary>
		/// Recursively collects all nodes at or below the specified node that have snap points.
		/// </summary>
		/// <param name="node">Node to start the search at.</param>
		/// <param name="list">List that receives the nodes with snap points.</param>
		private void GetNodesWithSnapPoints(ISceneNode node, SceneNodeList list)
		{
			// Invalid
			if (node == null)
			{
				return;
			}

			// Add object
			if (node.HasSnapPoints)
			{
				list.Add(node);
			}

			// Recursion ...
			for (int n = 0; n < node.ChildCount; ++n)
			{
				GetNodesWithSnapPoints(node.GetChild(n), list);
			}
		}

		/// <summary>
		/// Determines, if a given node as some snapping capabilities.
		/// Does a recursive search.
		/// </summary>
		/// <param name="node">The node to check for snapping capabilities</param>
		/// <returns>True, if this node has some snap capacity</returns>
		private bool CheckSnapTargetCapability(ISceneNode node)
		{
			// Invalid
			if (node == null)
			{
				return false;
			}

			// Object has some snap points - OK
			if (node.HasSnapPoints)
			{
				return true;
			}

			// Recursion ...
			for (int n = 0; n < node.ChildCount; ++n)
			{
				if (CheckSnapTargetCapability(node.GetChild(n)))
				{
					return true;
				}
			}

			return false;
		}


		#endregion


		#region General node list methods

		/// <summary>
		/// Inserts a new node into the scene.
		/// </summary>
		/// <param name="node">The node that is inserted.</param>
		public void AddObject(ISceneNode node)
		{
			// Lock renderer
			SceneManager.GetRenderLock();
			try
			{


			// Get a list of objects that are added due to the added base node
			var objectsToAdd = new SceneNodeList();
			GetSceneUpdateList(node, objectsToAdd);

			// Add these nodes to the list of all light sources
			foreach (ISceneNode l in objectsToAdd)
			{
				mLights.Add(l);
			}


			// Add measurements in hierarchy
			var newMeasurements = new Measurement3DList();
			GetSceneMeasurementUpdateList(node, newMeasurements);
			foreach (Measurement3D m in newMeasurements)
			{
				mMeasures.Add(m);
			}


			// Add lines in hierarchy
			var newLines = new ColoredLine3List();
			GetSceneLineUpdateList(node, newLines);
			// mLines is locked as well as the render lock, which implies that some code reads the
			// line list without holding the render lock.
			lock (mLines)
			{
				foreach (ColoredLine3 m in newLines)
				{
					mLines.Add(m);
				}
			}


			// Snap target?
			if (CheckSnapTargetCapability(node))
			{
				// Only the root is stored as the snap target. Its descendants that actually carry
				// snap points go into mObjectsWithSnapPoints.
				mSnapTargets.Add(node);

				// Add these nodes to the list of objects with snap points
				var objectsWithSnapPointsToAdd = new SceneNodeList();
				GetNodesWithSnapPoints(node, objectsWithSnapPointsToAdd);
				foreach (ISceneNode l in objectsWithSnapPointsToAdd)
				{
					mObjectsWithSnapPoints.Add(l);
				}
			}


			// ... and, finally, add the base node
			mObjects.Add(node);


			// Get a list of display lists
			var displayListsToAdd = new DisplayListList();
			GetDrawableObjectUpdateList(node, displayListsToAdd);


			// Add new objects to the drawable list
			foreach (IDisplayList dl in displayListsToAdd)
			{
				mDrawableObjects.Add(dl);
			}


			// Listen to bounds change events
			node.BoundsChanged += NodeBoundsChanged;
			mUpdateBounds = true;


			// Notify all renderers that new objects are added
			foreach (IRenderer r in SceneManager.Renderers)
			{
				// Renderers receive only the display lists of this subtree, not the whole drawable
				// list.
				r.ObjectAddedToSceneGraph(displayListsToAdd);
			}
			}
			finally
			{
			// Release renderer
			SceneManager.ReleaseRenderLock();
			}
		}

		/// <summary>
		/// Removes a scene node from the scene graph (but not from memory).
		/// </summary>
		/// <param name="node">The node that is removed.</param>
		public void RemoveObject(ISceneNode node)
		{
			// Lock renderer
			SceneManager.GetRenderLock();
			try
			{


			// Get a list of objects that are removed
			var objectsToRemove = new SceneNodeList();
			GetSceneUpdateList(node, objectsToRemove);

			// Remove objects from the list of lights
			foreach (ISceneNode l in objectsToRemove)
			{
				mLights.Remove(l);
			}


			// Remove measurements in hierarchy
			var newMeasurements = new Measurement3DList();
			GetSceneMeasurementUpdateList(node, newMeasurements);
			foreach (Measurement3D m in newMeasurements)
			{
				mMeasures.Remove(m);
			}


			// Remove lines in hierarchy
			var newLines = new ColoredLine3List();
			GetSceneLineUpdateList(node, newLines);
			lock (mLines)
			{
				foreach (ColoredLine3 m in newLines)
				{
					// This matches on the parent node rather than the line instance, and removes
					// the most recently added line that has that parent, once for each line
					// collected.
					for (int n = mLines.Count - 1; n >= 0; --n)
					{
						if (ReferenceEquals(mLines[n].ParentNode, m.ParentNode))
						{
							mLines.RemoveAt(n);
							break;
						}
					}
				}
			}


			// Check snap targets
			if (CheckSnapTargetCapability(node))
			{
				// This relies on the node's snap capability being the same as when it was added.
				// If it has changed, mSnapTargets may keep a stale entry.
				mSnapTargets.Remove(node);

				// Remove objects from the list of objects that have snap points
				var objectsWithSnapPointsToRemove = new SceneNodeList();
				GetNodesWithSnapPoints(node, objectsWithSnapPointsToRemove);
				foreach (ISceneNode l in objectsWithSnapPointsToRemove)
				{
					mObjectsWithSnapPoints.Remove(l);
				}
			}


			// ... and, finally, remove the base node
			mObjects.Remove(node);


			// Get a list of display lists
			var displayListsToRemove = new DisplayListList();
			GetDrawableObjectUpdateList(node, displayListsToRemove);


			// Remove objects from the list of drawable objects
			foreach (IDisplayList dl in displayListsToRemove)
			{
				mDrawableObjects.Remove(dl);
			}


			// Notify all renderers that objects should be removed
			foreach (IRenderer r in SceneManager.Renderers)
			{
				// Renderers are notified before the measures that refer to the node are removed.
				// Those measures are removed under the same render lock.
				r.ObjectRemovedFromSceneGraph(displayListsToRemove);
			}


			// Remove measurements referring to the node
			for (int i = mMeasures.Count - 1; i >= 0; i--)
			{
				// Measures that are attached to the node from elsewhere in the scene are removed
				// too, since their endpoints would refer to a node that is gone.
				if (mMeasures[i].Node1 == node || mMeasures[i].Node2 == node)
				{
					mMeasures.RemoveAt(i);
				}
			}


			// Don't listen to bounds change events
			node.BoundsChanged -= NodeBoundsChanged;
			mUpdateBounds = true;
			}
			finally
			{
			// Release renderer
			SceneManager.ReleaseRenderLock();
			}
		}

		/// <summary>
		/// Updates the scene graph after an object has been reparented.
		/// This does not update the world transforms, but updates the
		/// list of root objects.
		/// </summary>
		/// <param name="node">The root node of the reparented hierarchy.</param>
		public void ObjectReparented(ISceneNode node)
		{
			// Continue only, if the node is listed
			// as root node. This is not the case if the
			// node has been reparented to a non-root node.
			if (!mObjects.Contains(node))
			{
				// Only root nodes are handled. A node that has already been reparented under
				// another node is no longer in mObjects.
				return;
			}

			// Remove node
			if (!node.IsInternal)
			{
				// The node is removed from the roots only. Its lights, measures, lines and display
				// lists stay registered.
				mObjects.Remove(node);
			}
		}

		/// <summary>
		/// Removes all scene nodes from the scene graph (but not from memory).
		/// </summary>
		public void ClearScene()
		{
			// Manually remove/dispose any root node
			for (int i = mObjects.Count - 1; i >= 0; --i)
			{
				// Iterating backwards keeps the indices valid while entries are removed.
				ISceneNode node = mObjects[i];
				if (node == null)
				{
					mObjects.RemoveAt(i);
					continue;
				}

				if (!node.IsInternal)
				{
					mObjects.RemoveAt(i);
					// Non-internal roots are disposed through SceneManager, not only dropped.
					// Internal roots stay in the scene.
					SceneManager.DisposeSceneNode(node);
				}
			}

			// Manually remove any non-internal light node
			for (int i = mLights.Count - 1; i >= 0; --i)
			{
				if ((mLights[i] == null) || (!mLights[i].IsInternal))
				{
					mLights.RemoveAt(i);
				}
			}


			// Reset measurements
			foreach (Measurement3D m in mMeasures)
			{
				// Each measure's links are cleared before the list is emptied, so other holders of
				// a Measurement3D do not keep the nodes alive through it.
				m.Node1 = null;
				m.Node2 = null;
				m.Position1 = null;
				m.Position2 = null;
				m.LabelPosition = null;
				m.ShowSimpleAngleMeasurement = false;
			}
			mMeasures.Clear();


			// Reset lines
			mLines.Clear();


			// Reset snap targets
			mSnapTargets.Clear();
			mObjectsWithSnapPoints.Clear();


			// Clear renderable objects
			mDrawableObjects.Clear();
			foreach (ISceneNode root in mObjects)
			{
				GetDrawableObjectUpdateList(root, mDrawableObjects);
			}


			// Update bounds
			mUpdateBounds = true;
		}


		#endregion
		#endregion


		#region Node function methods

		/// <summary>
		/// Traverses the scene graph recursively and queries each node for a ray intersection.
		/// </summary>
		/// <param name="r"> Ray to be used for checking the hit.</param>
		/// <param name="ignoreNode">An instance of SceneNode that should not be checked for ray intersection.</param>
		/// <param name="node">If an intersection can be found, this parameter recieves the hit node.</param>
		/// <param name="pos">If an intersection is found, this parameter recieves the hit position in local coordinates.</param>
		/// <param name="nrm">If an intersection is found, this parameter recieves the local normal of the hit.</param>
		/// <param name="tex">If an intersection is found, this parameter recieves the local texture coords of the hit.</param>
		/// <param name="face">If an intersection is found, this parameter recieves the face of the hit.</param>
		/// <returns>TRUE if an intersection is found. Otherwise, FALSE.</returns>
		public virtual bool GetRayIntersection(Ray r, ISceneNode ignoreNode, ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, out int face)
		{
			bool ret = false;
			int lfaceHit;
			face = -1;

			// See if the ray hits the global world bounds, since there
			// is no point in checking the individual nodes, if not even
			// the world bounding box gets touched by the ray
			if (!WorldBounds.IntersectsRay(r))
			{
				return false;
			} // if

			// The scene graph uses a list to store its root objects.
			// We just need to check each root node for a ray intersection
			foreach (ISceneNode sceneNode in mObjects)
			{
				// Sanity - and the node the call did not want to check?
				if ((sceneNode == null) || (sceneNode == ignoreNode))
				{
					continue;
				}

				// See if the node is hit ..
				var lRay = new Ray(r);
				// Each root gets its own copy of the ray and its own output buffers, so a miss or
				// a farther hit never overwrites the caller's results.
				ISceneNode lNode = null;
				var lPos = new Vector3();
				// Normal and texture buffers are created only when the caller asked for them, and
				// are passed on as null otherwise.
				Vector3 lNrm = null;
				if (nrm != null)
				{
					lNrm = new Vector3();
				}
				Vector2 lTex = null;
				if (tex != null)
				{
					lTex = new Vector2();
				}
				if (sceneNode.GetRayIntersection(lRay, ref lNode, lPos, lNrm, lTex, out lfaceHit))
				{
					// ... yeah, node is hit, but might be hit further away ...
					if ((lNode != null) && (lRay.length < r.length))
					{
						// The length of r is shortened to the nearest hit, so later roots count
						// only if they are closer. The caller's ray changes as a side effect, and
						// its starting length sets the maximum pick distance.
						r.length = lRay.length;
						node = lNode;
						face = lfaceHit;
						pos.CopyValuesFrom(lPos);
						if (nrm != null)
						{
							nrm.CopyValuesFrom(lNrm);
						}
						if (tex != null)
						{
							tex.CopyValuesFrom(lTex);
						}

						ret = true;
					}
				}
			} // foreach

			return ret;
		}

		/// <summary>
		/// Traverses the scene graph recursively and queries each node for a ray intersection.
		/// </summary>
		/// <param name="r"> Ray to be used for checking the hit. </param>
		/// <param name="ignoreNodes">A list of nodes that should not be checked for ray intersection.</param>
		/// <param name="node">If an intersection can be found, this parameter recieves the hit node.</param>
		/// <param name="pos">If an intersection is found, this parameter recieves the hit position in local coordinates.</param>
		/// <param name="nrm">If an intersection is found, this parameter recieves the local normal of the hit.</param>
		/// <param name="tex">If an intersection is found, this parameter recieves the local texture coords of the hit.</param>
		/// <param name="face">If an intersection is found, this parameter recieves the face of the hit.</param>
		/// <returns>TRUE, if an intersection is found. Otherwise, FALSE.</returns>
		public virtual bool GetRayIntersection(Ray r, ISceneNodeList ignoreNodes, ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, out int face)
		{
			bool ret = false;
			int lfaceHit;
			face = -1;

			// See if the ray hits the global world bounds, since there
			// is no point in checking the individual nodes, if not even
			// the world bounding box gets touched by the ray
			if (!WorldBounds.IntersectsRay(r))
			{
				return false;
			} // if

			// The scene graph uses a list to store its root objects.
			// We just need to check each root node for a ray intersection
			foreach (ISceneNode sceneNode in mObjects)
			{
				// Sanity ..
				if (sceneNode == null)
				{
					continue;
				}

				// The nodes the call did not want to check ..
				if ((ignoreNodes != null) && (ignoreNodes.IndexOf(sceneNode) >= 0))
				{
					continue;
				}

				// See if the node is hit ..
				var lRay = new Ray(r);
				ISceneNode lNode = null;
				var lPos = new Vector3();
				Vector3 lNrm = null;
				if (nrm != null)
				{
					lNrm = new Vector3();
				}
				Vector2 lTex = null;
				if (tex != null)
				{
					lTex = new Vector2();
				}
				if (sceneNode.GetRayIntersection(lRay, ref lNode, lPos, lNrm, lTex, out lfaceHit))
				{
					// ... yeah, node is hit, but might be hit further away ...
					if ((lNode != null) && (lRay.length < r.length))
					{
						r.length = lRay.length;
						node = lNode;
						face = lfaceHit;
						pos.CopyValuesFrom(lPos);
						if (nrm != null)
						{
							nrm.CopyValuesFrom(lNrm);
						}
						if (tex != null)
						{
							tex.CopyValuesFrom(lTex);
						}

						ret = true;
					}
				}
			} // foreach

			return ret;
		}

		/// <summary>
		/// Saves the scene to a file.
		/// </summary>
		/// <param name="filename">Name of the file to write.</param>
		/// <returns>True, if the scene was written; otherwise false.</returns>
		public virtual bool SaveAsObject(string filename)
		{
			// Count objects;
			int count = 0;
			foreach (ISceneNode node in mObjects)
			{
				if (node == null)
				{
					continue;
				}

				if (!node.IsInternal)
				{
					++count;
				}
			}
			// Only non-internal roots are saved. When there are none, nothing is written and false
			// is returned.
			if (count == 0)
			{
				// Signal an error if scene does not contain any object that can be saved as a file
				return false;
			}

			// If the scene only contains one node, that should be saved
			if (count == 1)
			{
				foreach (ISceneNode node in mObjects)
				{
					if (node == null)
					{
						continue;
					}

					if (!node.IsInternal)
					{
						// A single object is written as that node itself and not wrapped in a
						// list.
						return SceneManager.WriteSceneNode(node, filename);
					}
				}
			}

			// Otherwise write a list containing all
			// the objects in the scene
			var group = new SceneNodeList();
			foreach (ISceneNode node in mObjects)
			{
				if (node == null)
				{
					continue;
				}

				if (!node.IsInternal)
				{
					group.Add(node);
				}
			}
			return SceneManager.WriteSceneNode(group, filename);
		}

		/// <summary>
		/// A new measurement will be add to the list.
		/// </summary>
		public virtual Measurement3D NewMeasure()
		{
			var measure3d = new Measurement3D();

			// The new measurement has no nodes yet, so it adds nothing to the world bounds until
			// its nodes are set.
			mMeasures.Add(measure3d);

			return measure3d;
		}

		/// <summary>
		/// Removes the measurement with the specified index from the live measurement list.
		/// </summary>
		/// <param name="Index">Index of the measurement to remove. Index cannot be negative and must be less than the number of currently stored measurements.</param>
		public virtual void RemoveMeasure(int Index)
		{
			// An index out of range is ignored rather than causing an exception.
			if (Index < 0 || Index >= mMeasures.Count)
			{
				return;
			}

			mMeasures.RemoveAt(Index);
		}

		/// <summary>
		/// Updates the snapping collection.
		/// </summary>
		public virtual void UpdateSnapPoints()
		{
			// Clear both collections
			mSnapTargets.Clear();
			// Both collections are rebuilt from scratch, which drops any targets that AddObject
			// and RemoveObject have left out of step.
			mObjectsWithSnapPoints.Clear();

			// Iterate over root nodes
			foreach (ISceneNode node in mObjects)
			{
				if (CheckSnapTargetCapability(node))
				{
					mSnapTargets.Add(node);

					// Build sub-collection of objects with snap points
					var sub = new SceneNodeList();
					GetNodesWithSnapPoints(node, sub);
					foreach (ISceneNode n in sub)
					{
						mObjectsWithSnapPoints.Add(n);
					}
				}
			}
		}


		#endregion


		#region Event handling

		/// <summary>
		/// Updates specific values connected to a node.
		/// Is called when a single node has changed.
		/// </summary>
		/// <param name="sender">Object that triggers this event.</param>
		/// <param name="e">Argument specifying the event details.</param>
		private void NodeBoundsChanged(object sender, EventArgs e)
		{
			// This only marks the bounds as dirty. The rebuild waits until WorldBounds is next
			// read.
			mUpdateBounds = true;
		}


		#endregion
	}
}
