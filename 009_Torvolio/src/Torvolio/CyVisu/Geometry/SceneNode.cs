/*
 * Defines a scene-graph node that keeps a parent link and a child list, a local transform, and
 * lazily cached world transform and world bounds. Changes to the local transform mark the node and
 * its subtree dirty and mark ancestor bounds dirty; reading WorldTransform or WorldBounds rebuilds
 * the caches by walking up to the parent and down over the children. Rendering and ray picking
 * recurse depth first over the children. Geometry edits (translating, baking transforms, welding,
 * normals, texcoords, materials) apply to this node's display list and then recurse into every
 * non-null child. Flags such as visibility, selection, transparency, ghosting and dispose locking
 * combine the node's own value with its ancestors'.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.IO;
using Torvolio.CyMath;

#endregion

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Represents a node inside a SceneGraph.
	/// A node supports transformation and can hold other nodes as children.
	/// </summary>
	[Serializable]
	public class SceneNode : Public.ISceneNode, System.ICloneable
	{
		/// <summary>
		/// Points the transform control at this node, subscribes to the local transform's Changed
		/// event so edits invalidate cached world data, and registers the node's name key with an
		/// empty string.
		/// </summary>
		public SceneNode(Public.ISceneNodeFactory creator)
		{
			_factory = creator;
			_tcontrol.Target = this;
			_transform.Changed += new EventHandler(transformValidCallback);
			Torvolio.PrilaZo.Globalization.Dictionary.AddEntry(_nameGUID, "");
		}

		protected SceneNode(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
		}

		/// <summary>
		/// Removes the name entries under whatever NameGUID holds at finalization time.
		/// </summary>
		~SceneNode()
		{
			Torvolio.PrilaZo.Globalization.Dictionary.RemoveEntries(_nameGUID);
		}

		public virtual object Clone()
		{
			return Clone(false, false);
		}

		#region ISceneNode Members

		/// <summary>
		/// Key for the node's text in the globalization dictionary; Name reads and writes the entry
		/// under the current key, so assigning NameGUID switches to another entry without moving
		/// the text.
		/// </summary>
		private Guid _nameGUID = System.Guid.NewGuid();

		public virtual string Name
		{
			get
			{
				return Torvolio.PrilaZo.Globalization.Dictionary.GetEntry(_nameGUID);
			}
			set
			{
				Torvolio.PrilaZo.Globalization.Dictionary.SetEntry(_nameGUID, value);
			}
		}

		public virtual Guid NameGUID
		{
			get
			{
				return _nameGUID;
			}
			set
			{
				_nameGUID = value;
			}
		}

		private Public.ISceneNode _parent;

		public virtual Public.ISceneNode Parent
		{
			get
			{
				return _parent;
			}
			// Parent and AddChild/RemoveChild call each other; the early return on an unchanged
			// parent, together with FindChild in AddChild and RemoveChild, is what ends that
			// mutual recursion.
			set
			{
				if (value == _parent)
					return;

				if (this == value)
					throw new Torvolio.PrilaZo.BaseArgumentException("ISceneNode: Self assignment is not allowed!!!");

				// Special case: Moving the entire scenegraph into the inner one
				if (_parent == null && value != null)
				{
					// Tell all scenegraphs that we are newly parented
					foreach (Public.ISceneGraph graph in Public.SceneManager.SceneGraphs)
						graph.ObjectReparented(this);

					// Tell all renderers that the structure (format) of the node has changed
					// As we set sending as untransformed (null node) as well,
					// this should be enough to tell everything
					foreach(Public.IRenderer r in Public.SceneManager.Renderers)
						r.ObjectTransformed(null);
				}

				// Remove from old parent
				if (_parent != null)
				{
					// _parent is cleared before calling RemoveChild so that RemoveChild's own
					// "node.Parent = null" hits the early return instead of recursing back here.
					Public.ISceneNode temp = _parent;
					_parent = null;

					temp.RemoveChild(this);
				}

				_parent = value;

				// Insert into new parent
				if (_parent != null)
					_parent.AddChild(this);
			}
		}

		/// <summary>
		/// Walks the parent chain recursively; a node without a parent is its own root.
		/// </summary>
		public virtual Public.ISceneNode Root
		{
			get
			{
				if (_parent == null)
					return this;

				return _parent.Root;
			}
		}

		private CyVisu.Collections.SceneNodeList _children =
			new CyVisu.Collections.SceneNodeList();

		public virtual int ChildCount
		{
			get
			{
				return _children.Count;
			}
		}

		private bool _internal = false;

		public virtual bool IsInternal
		{
			get
			{
				// Equivalent to _internal || (_parent != null && _parent.IsInternal): for example,
				// a node with _internal false under an internal parent still reports true.
				return !(!_internal && ((_parent == null) || !_parent.IsInternal));
			}
			set
			{
				_internal = value;
			}
		}

		private bool _visible = true;

		public virtual bool Visible
		{
			get
			{
				if (_parent != null && !_parent.Visible)
					return false;

				return _visible;
			}
			// Renderers are notified with a null node, the same signal used when a node is newly
			// parented.
			set
			{
				if (_visible == value)
					return;

				_visible = value;

				// Tell all renderers that visiblility has changed (test for graph invisible)
				foreach (Public.IRenderer r in Public.SceneManager.Renderers)
					r.ObjectTransformed(null);
			}
		}

		private Transform3D _transform = new Transform3D();

		public virtual Transform3D LocalTransform
		{
			get
			{
				return _transform;
			}
		}

		private Transform3D _cachedWorldTransform = new Transform3D();
		private bool _worldTransformDirty = true;

		private Transform3D _textureTransform = new CyMath.Transform3D();

		public virtual Transform3D TextureTransform
		{
			get
			{
				return _textureTransform;
			}
		}

		/// <summary>
		/// The world transform is recomputed only when flagged dirty; the flag is set by
		/// InvalidateTransform and cleared by CalcWorldTransform.
		/// </summary>
		public virtual Transform3D WorldTransform
		{
			get
			{
				if (_worldTransformDirty)
					CalcWorldTransform();

				return _cachedWorldTransform;
			}
		}

		private Public.ITransformControl _tcontrol = new SceneControls.SceneTransformControl();

		public virtual Public.ITransformControl TransformControl
		{
			get
			{
				return _tcontrol;
			}
		}

		public virtual Public.IBounds LocalBounds
		{
			get
			{
				return null;
			}
		}

		private Public.IBounds _cachedWorldBounds = null;
		private bool _worldBoundsDirty = true;

		/// <summary>
		/// The transform is refreshed first because CalcWorldBounds reads _cachedWorldTransform
		/// directly rather than through WorldTransform.
		/// </summary>
		public virtual Public.IBounds WorldBounds
		{
			get
			{
				if (_worldTransformDirty)
					CalcWorldTransform();

				if (_worldBoundsDirty)
					CalcWorldBounds();

				return _cachedWorldBounds;
			}
		}

		public virtual bool Drawable
		{
			get
			{
				return false;
			}
		}

		private Public.ISceneNodeFactory _factory;

		public virtual Public.ISceneNodeFactory Factory
		{
			get
			{
				return _factory;
			}
		}

		public virtual Public.IDisplayList DisplayList
		{
			get
			{
				return null;
			}
		}

		private bool _selectable = true;

		public virtual bool Selectable
		{
			get
			{
				return _selectable;
			}
			set
			{
				_selectable = value;
			}
		}

		private bool _selected = false;

		public virtual bool Selected
		{
			get
			{
				return _selected;
			}
			set
			{
				// A node that is not selectable can never become selected: with Selectable false,
				// assigning true stores false.
				_selected = value && Selectable;
			}
		}

		private bool _transparent = false;

		public virtual bool Transparent
		{
			get
			{
				return _transparent;
			}
			set
			{
				_transparent = value;
			}
		}

		private bool _highlighted = false;

		public virtual bool Highlighted
		{
			get
			{
				return _highlighted;
			}
			set
			{
				_highlighted = value;
			}
		}

		private bool _customized = false;

		public virtual bool Customized
		{
			get
			{
				return _customized;
			}
			set
			{
				_customized = value;
			}
		}

		private bool _moveable = false;

		public virtual bool Moveable
		{
			get
			{
				return _moveable;
			}
			set
			{
				_moveable = value;
			}
		}

		public virtual Public.IMaterial Material
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		private double _defaultZ = 0.0;

		public virtual double DefaultZ
		{
			get
			{
				return _defaultZ;
			}
			set
			{
				_defaultZ = value;
			}
		}

		private Public.DropMode _dropMode;

		public virtual Public.DropMode DropMode
		{
			get
			{
				return _dropMode;
			}
			set
			{
				_dropMode = value;
			}
		}

		private System.Guid _guid = System.Guid.NewGuid();

		public virtual System.Guid GUID
		{
			get
			{
				return _guid;
			}
			// SceneManager receives both the old and new GUID so it can update whatever is keyed
			// by the old value.
			set
			{
				Guid old = _guid;

				_guid = value;

				Public.SceneManager.OnSceneNodeGuidChanged(this, old, _guid);
			}
		}

		public virtual string GuidString
		{
			get
			{
				return _guid.ToString();
			}
			// Parses the text with the Guid constructor, so a malformed string throws a
			// FormatException and the GUID stays unchanged.
			set
			{
				GUID = new Guid(value);
			}
		}

		private Torvolio.CyMath.Collections.Vector3List _snapPoints;

		public virtual bool HasSnapPoints
		{
			get
			{
				return _snapPoints != null && _snapPoints.Count > 0;
			}
		}

		public virtual Torvolio.CyMath.Collections.IVector3List SnapPoints
		{
			get
			{
				if (_snapPoints == null)
					_snapPoints = new Torvolio.CyMath.Collections.Vector3List();

				return _snapPoints;
			}
		}

		private bool _snapSource = false;

		public virtual bool SnapSource
		{
			get
			{
				return _snapSource;
			}
			set
			{
				_snapSource = value;
			}
		}

		private bool _snapTarget = false;

		public virtual bool SnapTarget
		{
			get
			{
				return _snapTarget;
			}
			set
			{
				_snapTarget = value;
			}
		}

		private bool _hasGhost = false;

		public virtual bool HasGhost
		{
			// A ghosted ancestor makes the whole subtree report a ghost, whatever this node's own
			// flag holds.
			get
			{
				if ((this.Parent != null) && (this.Parent.HasGhost))
					return true;

				return _hasGhost;
			}
			set
			{
				_hasGhost = value;
			}
		}

		private CyMath.Vector3 _ghostOffset = new Torvolio.CyMath.Vector3();

		public virtual CyMath.Vector3 GhostOffset
		{
			get
			{
				// While an ancestor has a ghost, its offset is returned instead of this node's
				// own.
				if ((Parent != null) && (Parent.HasGhost))
					return Parent.GhostOffset;

				return _ghostOffset;
			}
			set
			{
				// Copies the components into the existing vector, so references handed out by the
				// getter keep seeing the current offset.
				_ghostOffset.CopyValuesFrom(value);
			}
		}

		/// <summary>
		/// True if this node or any ancestor is selected; the three properties below combine their
		/// flags with ancestors the same way.
		/// </summary>
		public virtual bool IsSelected
		{
			get
			{
				return Selected || (_parent != null && _parent.IsSelected);
			}
		}

		public virtual bool IsTransparent
		{
			get
			{
				return Transparent || (_parent != null && _parent.IsTransparent);
			}
		}

		public virtual bool IsHighlighted
		{
			get
			{
				return Highlighted || (_parent != null && _parent.IsHighlighted);
			}
		}

		public virtual bool IsCustomized
		{
			get
			{
				return Customized || (_parent != null && _parent.IsCustomized);
			}
		}

		private Torvolio.PrilaZo.IO.FileChunkList _nonVisualChunks;

		public virtual Torvolio.PrilaZo.IO.IFileChunkList NonVisualChunks
		{
			get 
			{
				if (_nonVisualChunks == null)
					_nonVisualChunks = new Torvolio.PrilaZo.IO.FileChunkList();

				return _nonVisualChunks;
			}
		}

		/// <summary>
		/// Depth-first search that stops at the first light node found in this subtree.
		/// </summary>
		public virtual bool HasLightSource
		{
			get
			{
				if (this is Public.ILightNode)
					return true;

				for (int idx = 0; idx < _children.Count; ++idx)
                {
					if (_children[idx] != null && _children[idx].HasLightSource)
						return true;
                }

				return false;
			}
		}

		private object _userObject;

		public virtual object Tag
		{
			get
			{
				return _userObject;
			}
			set
			{
				_userObject = value;
			}
		}

		private bool _lockDispose;

		public virtual bool LockDispose
		{
			get
			{
				// Locking is inherited: a locked ancestor locks every descendant, while unlocking
				// a child does not override a locked parent.
				if (_lockDispose == true)
					return true;

				if (_parent != null && _parent.LockDispose == true)
					return true;

				return false;
			}
			set
			{
				_lockDispose = value;
			}
		}

		/// <summary>
		/// -1 is the value until something assigns an index.
		/// </summary>
		private int _materialIndex = -1;

		public virtual int SolidMaterialIndex
		{
			get
			{
				return _materialIndex;
			}
			set
			{
				_materialIndex = value;
			}
		}

		private Collections.Measurement3DList _measures;

		public virtual bool HasMeasures
		{
			get
			{
				return _measures != null && _measures.Count > 0;
			}
		}

		public virtual Collections.IMeasurement3DList Measures
		{
			get
			{
				if (_measures == null)
					_measures = new CyVisu.Collections.Measurement3DList();

				return _measures;
			}
		}

		private Collections.ColoredLine3List _lines3d;

		public virtual bool HasLines3D
		{
			get
			{
				return _lines3d != null && _lines3d.Count > 0;
			}
		}

		public virtual Collections.IColoredLine3List Lines3D
		{
			get
			{
				if (_lines3d == null)
					_lines3d = new CyVisu.Collections.ColoredLine3List();

				return _lines3d;
			}
		}

		public List<Public.Text3DData> TextData
		{
			get { return _textData; }
		}

		public bool HasText { get; set; } = false;

		public Vector3 TextPosition
		{
			get { return _textPosition; }
			set { _textPosition = value; }
		}

		public virtual event EventHandler BoundsChanged;

		#endregion

		#region Public Methods
		/// <summary>
		/// Builds a fresh node from the same factory name and then copies this node into it, so the
		/// clone starts unparented.
		/// </summary>
		public virtual Public.ISceneNode Clone(bool cloneMaterials, bool cloneTextures)
		{
			Public.ISceneNode result = Public.SceneManager.CreateSceneNode(Factory.Name);
			result.CopyFrom(this, cloneMaterials, cloneTextures);

			return result;
		}

		/// <summary>
		/// Replaces this node's state with a copy of sourceNode: it detaches this node from its
		/// parent, disposes its current children, clones each source child, and copies transforms,
		/// flags, snap points, ghost data and non-visual chunks; the material and texture flags are
		/// only passed on to the child clones.
		/// </summary>
		public virtual void CopyFrom(Public.ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			if (sourceNode == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("sourceNode");

			Name = sourceNode.Name;

			// First let's remove all current children
			Parent = null;

			// Each slot is set to null before its node is disposed, so the list no longer
			// references a node that is being torn down.
			if (_children != null)
			{
				for (int idx = 0; idx < _children.Count; ++idx)
				{
					Public.ISceneNode node = _children[idx];
					_children[idx] = null;
					Public.SceneManager.DisposeSceneNode(node);
				}

				_children.Clear();
			}

			// Now add the source children
			for (int idx = 0; idx < sourceNode.ChildCount; ++idx)
			{
				Public.ISceneNode child = sourceNode.GetChild(idx);
				if (child != null)
				{
					child = child.Clone(cloneMaterials, cloneTextures);
					// Setting Parent goes through AddChild, so the clones end up in source order.
					child.Parent = this;
				}
			}

			_visible = sourceNode.Visible;
			_worldTransformDirty = true;
			_worldBoundsDirty = true;
			_cachedWorldBounds = null;

			_transform.CopyValuesFrom(sourceNode.LocalTransform);
			_textureTransform.CopyValuesFrom(sourceNode.TextureTransform);
			
			// IsInternal, HasGhost and GhostOffset are the effective values including inherited
			// ones, so a copy taken from a child of an internal or ghosted parent stores them as
			// its own flags.
			_internal = sourceNode.IsInternal;
			_selected = sourceNode.Selected;
			_moveable = sourceNode.Moveable;
			_selectable = sourceNode.Selectable;
			_defaultZ = sourceNode.DefaultZ;

			// Existing points are cleared and the source's points are cloned one by one, so the
			// two nodes never share Vector3 instances.
			if (_snapPoints != null)
				_snapPoints.Clear();

			foreach (Torvolio.CyMath.Vector3 snapPoint in sourceNode.SnapPoints)
			{
				if (_snapPoints == null)
					_snapPoints = new CyMath.Collections.Vector3List();

				_snapPoints.Add(snapPoint.Clone() as CyMath.Vector3);
			}

			_snapSource = sourceNode.SnapSource;
			_snapTarget = sourceNode.SnapTarget;
			_hasGhost = sourceNode.HasGhost;
			_ghostOffset = sourceNode.GhostOffset.Clone() as CyMath.Vector3;

			// Chunks are copied only when the source list is a FileChunkList; any other list type
			// leaves this node with no chunks.
			Torvolio.PrilaZo.IO.FileChunkList nvList = sourceNode.NonVisualChunks as Torvolio.PrilaZo.IO.FileChunkList;
			if (nvList != null)
				_nonVisualChunks = nvList.Copy();
			else
				_nonVisualChunks = null;
		}

		public virtual void CopyTo(Public.ISceneNode targetNode, bool cloneMaterials, bool cloneTextures)
		{
			if (targetNode == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("targetNode");

			targetNode.CopyFrom(this, cloneMaterials, cloneTextures);
		}

		public virtual Public.ISceneNode GetChild(int index)
		{
			if (index < 0 || index >= _children.Count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index");

			return _children[index];
		}

		/// <summary>
		/// Adding a node that is already a child returns its existing index instead of adding it
		/// twice.
		/// </summary>
		public virtual int AddChild(Public.ISceneNode node)
		{
			if (node == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("node");

			int result = FindChild(node);
			if (result >= 0)
				return result;

			result = _children.Add(node);
			// Setting Parent detaches the node from any previous parent and calls back into
			// AddChild, where FindChild now finds it and returns at once.
			node.Parent = this;

			InvalidateBounds(true);

			return result;
		}

		/// <summary>
		/// A node that is not a child is ignored silently.
		/// </summary>
		public virtual void RemoveChild(Public.ISceneNode node)
		{
			if (node == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("node");

			int index = FindChild(node);
			if (index < 0)
				return;

			_children.RemoveAt(index);
			node.Parent = null;

			InvalidateBounds(true);
		}

		/// <summary>
		/// Detaches and empties the whole subtree, then makes every scene graph that holds this
		/// node's root drop and re-add that root so it picks up the new structure.
		/// </summary>
		public virtual void RemoveChildren()
		{
			for (int index = 0; index < _children.Count; ++index)
			{
				Public.ISceneNode node = _children[index];
				// Nulling the slot first means the child's Parent setter, when it calls back into
				// RemoveChild, does not find the node and does not shift the list while this loop
				// walks it.
				_children[index] = null;

				if (node != null)
				{
					node.Parent = null;
					node.RemoveChildren();
				}
			}

			_children.Clear();

			// Also remove from all the graphs we're included in
			foreach (Public.ISceneGraph graph in Public.SceneManager.SceneGraphs)
			{
				// Root is evaluated after the children were cleared; only graphs that hold that
				// root refresh it.
				if (graph.Objects.IndexOf(this.Root) >= 0)
				{
					graph.RemoveObject(this.Root);
					graph.AddObject(this.Root);
				}
			}
		}

		public virtual int FindChild(Public.ISceneNode node)
		{
			if (node == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("node");

			return _children.IndexOf(node);
		}

		/// <summary>
		/// Only this node's own _visible is checked, because an invisible ancestor has already
		/// stopped the traversal before it reaches here.
		/// </summary>
		public virtual void Render(Public.IRenderer target)
		{
			if (_visible == false)
				return;

			//Check for custom rendering
            if ((_textData?.Count ?? 0) > 0)
                target.RenderText(this);

            // Text is rendered before the cull test, so a culled node still draws its text.
            if (!target.CullMe(this))
			{
				// The local transform is pushed around this node and its children, so nested calls
				// compose the transforms on the renderer's stack and pop them again on the way
				// out.
				Transform3D transform = LocalTransform;
				if (transform != null)
				{
					target.PushTransform();
					target.SetTransform(transform);
				}

				// Nodes without drawable geometry are still sent to the renderer when selected or
				// when they carry snap points or 3D lines to show.
				if (this.Drawable || this.Selected || HasSnapPoints || HasLines3D)
					target.RenderMe(this);

				if (_children.Count > 0)
				{
					for (int idx = 0; idx < _children.Count; ++idx)
						if (_children[idx] != null)
							_children[idx].Render(target);
				}

				if (transform != null)
					target.PopTransform();
			}
		}
		#endregion

		#region Serialization
		/// <summary>
		/// Writes the 16 texture matrix entries that ReadChunk reads back as doubles and returns
		/// the number of bytes written; on any failure the stream is rewound to its start position
		/// and 0 is returned.
		/// </summary>
		public virtual int WriteChunk(Stream inStream)
		{
			BinaryWriter bw = new BinaryWriter(inStream);

			long oldPos = inStream.Position;
			try
			{
				Matrix4 m = _textureTransform.Matrix;
				for (int idx = 0; idx < 16; ++idx)
				{
					bw.Write(m[idx]);
				}
			}
			catch
			{
				inStream.Position = oldPos;
				return 0;
			}

			return (int)(inStream.Position - oldPos);
		}

		/// <summary>
		/// A zero or negative length reads nothing and succeeds; the texture transform is replaced
		/// only after all 16 values were read, so a failed read leaves it unchanged and returns
		/// false.
		/// </summary>
		bool Public.ISceneNode.ReadChunk(Stream inStream, int dataLen)
		{
			if (dataLen > 0)
			{
				try
				{
					BinaryReader br = new BinaryReader(inStream);
					Matrix4 m = new Matrix4();
					for (int idx = 0; idx < 16; ++idx)
					{
						m[idx] = br.ReadDouble();
					}

					_textureTransform.Matrix = m;
				}
				catch
				{
					return false;
				}
			}

			return true;
		}
		#endregion

		/// <summary>
		/// Cheap rejection test against the world bounding box, then a test of each child, then of
		/// the own display list in local space.
		/// </summary>
		public virtual bool IntersectsRay(Ray r)
		{
			if (!Visible)
				return false;

			// The world transform and the bounds are refreshed here, as the ray test relies on
			// _cachedWorldTransform being current.
			if (_worldTransformDirty)
				CalcWorldTransform();

			if (_worldBoundsDirty)
				CalcWorldBounds();

			// Test 'main' bounding box first
			if (_cachedWorldBounds == null || !_cachedWorldBounds.IntersectsRay(r))
				return false;

			// Test children
			for (int childIdx = 0; childIdx < _children.Count; ++childIdx)
			{
				if (_children[childIdx].IntersectsRay(r))
					return true;
			}

			// Test our own display list
			Public.IDisplayList dlist = this.DisplayList;
			if (dlist != null)
			{
				// Convert the ray
				Ray resultRay = r * _cachedWorldTransform.InverseMatrix;
				if (dlist.Intersects(resultRay))
					return true;
			}

			return false;
		}

		/// <summary>
		/// Finds the nearest hit in this subtree; r.length serves as the current nearest distance
		/// and is shortened with every accepted hit, so on return it holds the hit distance. node,
		/// pos and face receive the winning hit, and face stays -1 when nothing is hit.
		/// </summary>
		public virtual bool GetRayIntersection(
			Ray r, ref Public.ISceneNode node,
			Vector3 pos,
			Vector3 nrm,
			Vector2 tex,
			out int face)
		{
			bool result = false;
			face = -1;
			if (!Visible)
				return false;

			if (_worldTransformDirty)
				CalcWorldTransform();

			if (_worldBoundsDirty)
				CalcWorldBounds();

			if (_cachedWorldBounds == null ||
				!_cachedWorldBounds.IntersectsRay(r))
				return false;

			// Test children
			for (int childIdx = 0; childIdx < _children.Count; ++childIdx)
			{
				// We have to make a copy, as the ray could get shorter and shorter
				// with every child
				// For example: ghostIcon child can be protentially selected because it is in front of the camera
				// but not trough the whole object!
				// We need to find the object with the shortest distance to the ray origin!
				Ray r2 = new Ray(r);

				Public.ISceneNode resultNode = null;
				Vector3 resultPos = new Vector3();
				int resultFace = -1;

				// Each child gets a fresh copy of the current ray; a child hit replaces the
				// current best when its shortened length is less than or equal to it, so on a tie
				// the later child wins.
				if (_children[childIdx].GetRayIntersection(r2, ref resultNode, resultPos, nrm, tex, out resultFace))
				{
					if (resultNode != null)
					{
						// Test if this intersection is closer than the one we had so far... if so, take it
						if (r2.length <= r.length)
						{
							// For example, with r.length at 10 and a child hit at 4, r.length
							// becomes 4 and later children and the own geometry must beat 4.
							r.length = r2.length;
							node = resultNode;
							if (pos != null)
								pos.CopyValuesFrom(resultPos);

							result = true;
							face = resultFace;
						}
					}
				}
			}

			// Test our own display list
			Public.IDisplayList dlist = this.DisplayList;
			if (dlist != null)
			{
				// Convert the ray
				Ray resultRay = r * _cachedWorldTransform.InverseMatrix;

				// The display list reports its hit in local space; it is transformed into world
				// space and measured from the ray origin in world units.
				Vector3 realPos = new Vector3();
				int realFace = -1;

				if (dlist.Intersection(resultRay, realPos, nrm, tex, out realFace))
				{
					// Transform point to world coordinate space
					realPos.Transform(_cachedWorldTransform.Matrix);

					// New distance
					double distance = realPos.GetDistanceTo(r.origin);
					// Strictly less, so a child hit at exactly the same distance is kept in
					// preference to this node's own geometry.
					if (distance < r.length)
					{
						// Take this one
						if (pos != null)
							pos.CopyValuesFrom(realPos);

						if (nrm != null)
						{
							// Transform normal to world coordinate space
							nrm.TransformNormal(_cachedWorldTransform.InverseMatrix);
						}

						result = true;
						node = this;
						face = realFace;

						r.length = distance;
					}
				}
			}

			return result;
		}

		/// <summary>
		/// The out values are set before throwing because C# requires every out parameter to be
		/// assigned.
		/// </summary>
		public virtual void GetFaceBorderInfo(int face, out bool aSharp, out bool bSharp, out bool cSharp)
		{
			aSharp = bSharp = cSharp = true;

			throw new Torvolio.PrilaZo.BaseNotImplementedException("This class has no geometry to test!");
		}

		/// <summary>
		/// Moves the vertices of this node and every descendant by trans in their local
		/// coordinates, rebuilding the local bounds from the moved vertices; light positions are
		/// translated too, while transforms are left untouched.
		/// </summary>
		public virtual void HardTranslate(Vector3 trans)
		{
			Public.IDisplayList dlist = DisplayList;
			if (dlist != null)
			{
				// Also extend our bounding box
				LocalBounds.Reset();

				for (int idx = 0; idx < dlist.VertexCount; ++idx)
				{
					Vertex v = dlist.Vertices.GetItem(idx);

					v.x += trans.x;
					v.y += trans.y;
					v.z += trans.z;

					dlist.Vertices.PutItem(idx, ref v);

					LocalBounds.AddPoint(v.x, v.y, v.z);
				}
			}

			if (this is Public.ILightNode)
			{
				Public.ILightNode lnode = this as Public.ILightNode;
				if (lnode.HasPosition)
				{
					lnode.Position.Translate(trans);
				}
			}

			// Notify all children (we don't want to insert geometry twice...)
			for (int idx = 0; idx < _children.Count; ++idx)
			{
				if (_children[idx] != null)
					_children[idx].HardTranslate(trans);
			}

			InvalidateBounds(true); // Note that we call it no matter whether we had a geometry or not
		}

		/// <summary>
		/// Bakes each node's world transform into its vertices, and the texture transform into its
		/// texcoords, then resets its transforms to identity, so the scene looks the same while all
		/// geometry sits in world coordinates.
		/// </summary>
		public virtual void ApplyTransformToGeometry()
		{
			Public.IDisplayList dlist = DisplayList;
			if (dlist != null)
			{
				// Also extend our bounding box
				LocalBounds.Reset();

				for (int idx = 0; idx < dlist.VertexCount; ++idx)
				{
					Vertex v = dlist.Vertices.GetItem(idx);

					// WorldTransform includes all ancestors, which is correct only because each
					// parent resets its own transforms after its children have been processed.
					v.Transform(this.WorldTransform, this.TextureTransform.Matrix);

					dlist.Vertices.PutItem(idx, ref v);

					LocalBounds.AddPoint(v.x, v.y, v.z);
				}
			}

			if (this is Public.ILightNode)
			{
				Matrix4 wmat = WorldTransform.Matrix;

				Public.ILightNode lnode = this as Public.ILightNode;
				if (lnode != null)
				{
					// Entries [3,0] to [3,2] are zeroed before the inverse-transpose is built, and
					// directions are renormalized afterwards because scaling changes their length.
					Matrix4 m = new Matrix4(wmat);

					m[3, 0] = 0.0;
					m[3, 1] = 0.0;
					m[3, 2] = 0.0;

					Matrix4 normalMat = (m.Inverse().Transposed());

					if (lnode.HasPosition)
					{
						lnode.Position.Transform(wmat);
					}

					if (lnode.HasDirection)
					{
						lnode.Direction.Transform(normalMat);
						lnode.Direction.Normalize();
					}
				}
			}

			// Notify all children (we don't want to insert geometry twice...)
			for (int idx = 0; idx < _children.Count; ++idx)
			{
				// Children run before the reset below, so each child still reads its parent's
				// world transform while computing its own.
				if (_children[idx] != null)
					_children[idx].ApplyTransformToGeometry();
			}

			// Invalidate all transforms
			TransformControl.Reset();
			// The local transform is reset last; the cached world transform is reset as well so
			// nothing stale remains before the bounds are invalidated.
			_textureTransform.Reset();
			_cachedWorldTransform.Reset();
			_transform.Reset();

			InvalidateBounds(true); // Note that we call it no matter whether we had a geometry or not
		}

		/// <summary>
		/// Collects display-list materials in pre-order (node first, then children), with one entry
		/// per node, so a shared material appears once for each node that uses it.
		/// </summary>
		public virtual void ExtractMaterials(Collections.IMaterialList mats)
		{
			if (DisplayList != null && DisplayList.Material != null)
				mats.Add(DisplayList.Material);

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.ExtractMaterials(mats);
			}
		}

		/// <summary>
		/// Walks in the same pre-order as ExtractMaterials and CountMaterials, taking the next
		/// material from mats for each node that has one; for example, a root and two children with
		/// materials receive mats[0], mats[1] and mats[2].
		/// </summary>
		public virtual void ReassignMaterials(Collections.IMaterialList mats, ref int curID)
		{
			if (DisplayList != null && DisplayList.Material != null)
				DisplayList.Material = mats[curID++];

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.ReassignMaterials(mats, ref curID);
			}
		}

		/// <summary>
		/// Does nothing unless mats holds at least as many entries as the subtree has materials,
		/// which keeps the index in the overload above within range.
		/// </summary>
		public virtual void ReassignMaterials(Collections.IMaterialList mats)
		{
			if (mats == null || mats.Count < CountMaterials())
				return;

			int curID = 0;
			ReassignMaterials(mats, ref curID);
		}

		public virtual int CountMaterials()
		{
			int dmCount = 0;

			if (DisplayList != null && DisplayList.Material != null)
				dmCount++;

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					dmCount += node.CountMaterials();
			}

			return dmCount;
		}


		public virtual void WeldMaterials()
		{
			WeldMaterials(false);
		}

		/// <summary>
		/// Merges materials in this subtree that compare equal, passing ignoreName through to
		/// IsEqualTo: each node ends up pointing at one representative per equal group, and
		/// replaced materials lose one reference count per node that used them.
		/// </summary>
		public virtual void WeldMaterials(bool ignoreName)
		{
			// First extract the materials

			Collections.MaterialList allMaterials = new Collections.MaterialList();
			Collections.SceneNodeList allNodes = new Collections.SceneNodeList();

			// The static overload reads node.Material rather than the display list's material, and
			// fills both lists in parallel, so index i in allMaterials belongs to node i in
			// allNodes.
			ExtractMaterials(this, allMaterials, allNodes);

			// Parallel to allMaterials: entry i will hold the representative that allMaterials[i]
			// maps to.
			Collections.MaterialList allMaterialsMixed = new Collections.MaterialList(allMaterials.Count);

			for (int idx = 0; idx < allMaterials.Count; ++idx)
				allMaterialsMixed.Add(null);

			// Now make a list of separate ones
			Collections.MaterialList separateList = new Collections.MaterialList();

			// First go and search for pointer duplicates
			// Mixed material list will contain references to their
			// equal partner
			for (int idx = 0; idx < allMaterials.Count; ++idx)
			{
				// Take this material
				Public.IMaterial mat = allMaterials[idx];

				// A reference that is already a representative maps to itself; otherwise the first
				// equal representative is used, and a material with no equal becomes a new
				// representative. For example, A, B, A2 with A2 equal to A gives representatives
				// [A, B] and the mapping [A, B, A].
				Public.IMaterial resultMat = null;

				// We are already in the separate list
				if (separateList.IndexOf(mat) >= 0)
				{
					resultMat = mat;
				}
				else
				{
					// Test all existing materials...
					foreach (Public.IMaterial existingMat in separateList)
					{
						// Same material
						if (mat.IsEqualTo(existingMat, ignoreName))
						{
							resultMat = existingMat;
							break;
						}
					}

					// Not found, so this one becomes the new standard
					if (resultMat == null)
					{
						separateList.Add(mat);
						resultMat = mat;
					}
				}

				// Now assign the ptr to the mixed list
				allMaterialsMixed[idx] = resultMat;
			}

			// Now assign the materials to their respective nodes
			// - Materials are still in their respective nodes
			//   cause we needed the index until now.
			//   Now we can safely assign new materials
			foreach (Public.ISceneNode node in allNodes)
			{
				// IndexOf finds the first occurrence, which is enough because every occurrence of
				// the same reference maps to the same representative.
				int nodeIdx = allMaterials.IndexOf(node.Material);
				if (nodeIdx >= 0)
				{
					node.Material = allMaterialsMixed[nodeIdx];
				}
			}

			// Finally we need to decrease the ref count of all materials not in the new list
			foreach (Public.IMaterial mat in allMaterials)
			{
				// Runs once per entry, so a non-representative material held by two nodes is
				// decremented twice, matching the two nodes that dropped it.
				if (separateList.IndexOf(mat) < 0)
					mat.ReferenceCount--;
			}
		}

		/// <summary>
		/// Flattens the subtree: every descendant is detached, group nodes are dropped,
		/// material-less nodes become direct children, and nodes whose material matches an existing
		/// direct geometry child are merged into its display list and then disposed.
		/// </summary>
		public virtual void WeldGeometry()
		{
			Collections.SceneNodeList allNodes = new Collections.SceneNodeList();
			Collections.SceneNodeList toDispose = new Collections.SceneNodeList();
			ExtractNodes(this, allNodes);

			// ExtractNodes includes the start node itself, which would otherwise be reparented
			// under itself.
			allNodes.Remove(this);  // No self welding!

			// The list is cleared without detaching, so when a former direct child sets Parent to
			// null, RemoveChild finds nothing here and returns.
			_children.Clear();

			foreach (Public.ISceneNode n in allNodes)
			{
				// Move node at least once
				n.Parent = null;

				// Our own group node? Taking it out is enough
				if (n is Public.IGroupNode)
				{
					// Disposal is deferred until the loop ends so the walk over allNodes works on
					// nodes that are all still alive.
					toDispose.Add(n);
				}
				else
				{
					// Material-less guys directly go under us
					if (n.Material == null)
					{
						n.Parent = this;
					}
					else
					{
						// Search if we have a geometry node with the same material
						// If so, just go and merge the display lists

						bool found = false;
						for (int idx = 0; idx < _children.Count; ++idx)
						{
							// The material match compares references, so only nodes sharing the
							// very same material instance are merged; WeldMaterials beforehand can
							// make equal materials share one instance.
							if (_children[idx].Material == n.Material &&
								_children[idx] is Public.IGeometryNode &&
								n.DisplayList != null)
							{
								(_children[idx] as Public.IGeometryNode).AddDisplayList(n.DisplayList);
								found = true;

								toDispose.Add(n);

								break;
							}
						}

						// Nothin' fo', so copy us as a child
						if (!found)
						{
							n.Parent = this;
						}
					}
				}
			}

			// These are the removed group nodes and the nodes whose geometry was merged into a
			// child.
			foreach (Public.ISceneNode n in toDispose)
				Public.SceneManager.DisposeSceneNode(n);
		}

		public virtual void RevertFaces()
		{
			RevertFaces(false);
		}

		/// <summary>
		/// Reverses the winding of every triangle by swapping its first and third index, for
		/// example face (0, 1, 2) becomes (2, 1, 0); with revertNormals set, face and vertex
		/// normals are negated as well.
		/// </summary>
		public virtual void RevertFaces(bool revertNormals)
		{
			Public.IDisplayList target = DisplayList;
			if (target != null)
			{
				for (int idx = 0; idx < target.FaceCount * 3; idx += 3)
				{
					int temp = target.Faces[idx];

					target.Faces[idx] = target.Faces[idx + 2];
					target.Faces[idx + 1] = target.Faces[idx + 1];
					target.Faces[idx + 2] = temp;
				}

				if (revertNormals == true)
				{
					// FaceNormals is walked for three entries per face, matching one x, y, z
					// triple per triangle.
					for (int idx = 0; idx < target.FaceCount * 3; ++idx)
						target.FaceNormals[idx] *= -1;

					VertexArray vertices = target.Vertices;
					for (int idx = 0; idx < vertices.Count; ++idx)
					{
						Vertex v = vertices.GetItem(idx);

						v.nx *= -1;
						v.ny *= -1;
						v.nz *= -1;

						vertices.PutItem(idx, ref v);
					}
				}
			}

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.RevertFaces(revertNormals);
			}
		}

		/// <summary>
		/// With transformed set, each point is mapped by this node's world matrix; otherwise the
		/// node's own Vector3 instances are added, so changing them through the output list changes
		/// the node's snap points.
		/// </summary>
		public virtual void ExtractSnapPoints(Torvolio.CyMath.Collections.IVector3List points, bool transformed)
		{
			if (HasSnapPoints)
			{
				Torvolio.CyMath.Matrix4 m = WorldTransform.Matrix;

				foreach (Torvolio.CyMath.Vector3 v in SnapPoints)
				{
					points.Add(transformed ? v.Transformed(m) : v);
				}
			}

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.ExtractSnapPoints(points, transformed);
			}
		}

		/// <summary>
		/// Recomputes smooth vertex normals: vertices at the same position are merged in a
		/// temporary sorted copy, face normals are summed per merged vertex and normalized, and the
		/// result is written back into every geometry slot at that position with each slot keeping
		/// its own texcoords.
		/// </summary>
		public virtual void RecalcNormals()
		{
			Public.IDisplayList dlist = DisplayList;
			if (dlist != null)
			{
				// First reset each vertex normal
				VertexArray coll = new VertexArray();
				for (int idx = 0; idx < dlist.VertexCount; ++idx)
				{
					Vertex v = dlist.Vertices.GetItem(idx);

					// Normals and texcoords are zeroed in the copy so that entries at the same
					// position carry identical values before sorting and de-duplication.
					v.nx = 0.0;
					v.ny = 0.0;
					v.nz = 0.0;

					// Reset texcoords as well
					v.u = 0.0;
					v.v = 0.0;

					coll.Add(ref v);
				}

				coll.Sort();
				coll.UniqueSorted();

				// Go to each face, add the normal to each of its vertex normals
				int[] tIdx = new int[3];
				tIdx[0] = tIdx[1] = tIdx[2] = 0;

				Torvolio.CyMath.Vector3 v1 = new Torvolio.CyMath.Vector3();
				Torvolio.CyMath.Vector3 normal = new Torvolio.CyMath.Vector3();
				for (int faceIdx = 0; faceIdx < dlist.FaceCount; ++faceIdx)
				{
					// Fetch face indices
					dlist.GetFace(faceIdx, ref tIdx[0], ref tIdx[1], ref tIdx[2]);

					// Retrieve current face normal
					dlist.GetFaceNormal(faceIdx, normal);

					for (int vIdx = 0; vIdx < 3; ++vIdx)
					{
						// Search for this vertex in global list
						dlist.GetVertex(tIdx[vIdx], v1);
						// NearestVertex maps each face corner onto its merged entry; for a cube
						// corner touched by faces with normals (1,0,0), (0,1,0) and (0,0,1), the
						// sum becomes (1,1,1).
						int curIdx = coll.NearestVertex(v1);
						if (curIdx >= 0)
						{
							Vertex vert = coll.GetItem(curIdx);

							vert.nx += normal.x;
							vert.ny += normal.y;
							vert.nz += normal.z;

							coll.PutItem(curIdx, ref vert);
						}
					}
				}

				// Now go through all vertex normals and normalize them
				for (int idx = 0; idx < coll.Count; ++idx)
				{
					Vertex v = coll.GetItem(idx);

					double length = Math.Sqrt(v.nx* v.nx + v.ny* v.ny + v.nz * v.nz);
					// The sum (1,1,1) from the example above normalizes to about (0.577, 0.577,
					// 0.577); a sum of zero, as when opposite normals cancel, is left at zero
					// instead of dividing by zero.
					if (length > double.Epsilon)
					{
						v.nx /= length;
						v.ny /= length;
						v.nz /= length;
					}

					coll.PutItem(idx, ref v);
				}

				// Write the merged vertices back to the source geometry
				Torvolio.CyMath.Vector2 tex = new Torvolio.CyMath.Vector2();
				// Written back per face corner, so every slot at a merged position receives the
				// same normal while its texcoord is restored from the original slot.
				for (int faceIdx = 0; faceIdx < dlist.FaceCount; ++faceIdx)
				{
					// Fetch face indices
					dlist.GetFace(faceIdx, ref tIdx[0], ref tIdx[1], ref tIdx[2]);

					for (int vIdx = 0; vIdx < 3; ++vIdx)
					{
						dlist.GetVertex(tIdx[vIdx], v1);
						int curIdx = coll.NearestVertex(v1);

						if (curIdx >= 0)
						{
							Vertex vert = coll.GetItem(curIdx);

							// Copy texture back in correct geometry slot
							dlist.GetTexcoord(tIdx[vIdx], tex);
							vert.u = tex.x;
							vert.v = tex.y;

							// Copy normals back in correct geometry slot
							dlist.Vertices.PutItem(tIdx[vIdx], ref vert);
						}
					}
				}
			}

			// Then go through the children
			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.RecalcNormals();
			}
		}

		#region Texture Mapping
		/// <summary>
		/// Replaces the texcoords of this node and all descendants with a planar, cylinder or
		/// sphere projection computed from the local vertex positions; any other mode leaves the
		/// texcoords as they are.
		/// </summary>
		public virtual void RecalcTexcoords(Public.TextureMode mode)
		{
			Public.IDisplayList dlist = DisplayList;
			if (dlist != null)
			{
				VertexArray vertices = dlist.Vertices;

				if (mode == Public.TextureMode.Planar)
				{
					for (int idx = 0; idx < vertices.Count; ++idx)
					{
						Vertex v = vertices.GetItem(idx);

						// Planar picks the axis the vertex normal points along most; ties between
						// |nx| and |ny| fall through to the y branch. For example, vertex (-2, 3,
						// 5) with normal (-1, 0, 0) gets u = -3 and v = 5.
						if (Math.Abs(v.nx) > Math.Abs(v.ny) && Math.Abs(v.nx) > Math.Abs(v.nz))
						{
							v.u = v.x < 0.0 ? -v.y : v.y;
							v.v = v.z;
						}
						else if (Math.Abs(v.ny) > Math.Abs(v.nz))
						{
							v.u = v.y < 0.0 ? -v.x : v.x;
							v.v = v.z;
						}
						else
						{
							v.u = v.z < 0.0 ? -v.x : v.x;
							v.v = v.z < 0.0 ? -v.y : v.y;
						}

						vertices.PutItem(idx, ref v);
					}
				}
				else if (mode == Public.TextureMode.Cylinder)
				{
					// Directions are taken from the local bounding sphere's center, so the
					// projection follows where the geometry actually sits.
					Torvolio.CyMath.Vector3 center = LocalBounds.SphereCenter;
					Torvolio.CyMath.Vector3 normal = new Torvolio.CyMath.Vector3();

					for (int idx = 0; idx < vertices.Count; ++idx)
					{
						Vertex v = vertices.GetItem(idx);

						normal.x = v.x - center.x;
						normal.y = v.y - center.y;
						normal.z = v.z - center.z;

						normal.Normalize();

						// asin of the x part of the unit direction maps -1..1 onto 0..1: direction
						// (1,0,0) gives u = 1, and (0,1,0) gives u = 0.5; v keeps the raw z
						// coordinate.
						v.u = Math.Asin(normal.x) / Math.PI + 0.5;
						v.v = v.z;

						vertices.PutItem(idx, ref v);
					}
				}
				else if (mode == Public.TextureMode.Sphere)
				{
					Torvolio.CyMath.Vector3 center = LocalBounds.SphereCenter;
					Torvolio.CyMath.Vector3 normal = new Torvolio.CyMath.Vector3();

					for (int idx = 0; idx < vertices.Count; ++idx)
					{
						Vertex v = vertices.GetItem(idx);

						normal.x = v.x - center.x;
						normal.y = v.y - center.y;
						normal.z = v.z - center.z;

						normal.Normalize();

						v.u = Math.Asin(normal.x) / Math.PI + 0.5;
						// Sphere mode maps z the same way, so a direction of (0,0,1) gives v = 1.
						v.v = Math.Asin(normal.z) / Math.PI + 0.5;

						vertices.PutItem(idx, ref v);
					}
				}
			}

			for (int idx = 0; idx < ChildCount; ++idx)
			{
				Public.ISceneNode node = GetChild(idx);
				if (node != null)
					node.RecalcTexcoords(mode);
			}
		}

		/// <summary>
		/// Only scales the texture transform; the vertex texcoords change when that transform is
		/// baked in by ApplyTransformToGeometry.
		/// </summary>
		public virtual void ScaleTexcoords(double su, double sv)
		{
			_textureTransform.Scale(su, sv);
		}
		#endregion

		/// <summary>
		/// Centers the subtree's geometry on its local origin by moving all vertices by the negated
		/// center of their combined bounds.
		/// </summary>
		public virtual void HardCenterObject()
		{
			Public.IBounds bounds = new SceneGraph.BoundingBox();
			bounds.Reset();

			// CalcSubBounds adds raw vertex coordinates and ignores every node transform.
			CalcSubBounds(this, bounds);

			// Find center and translate
			Torvolio.CyMath.Vector3 trans = bounds.SphereCenter;
			// A center already at the origin, within double.Epsilon, leaves the vertices
			// untouched.
			if (trans.Length < double.Epsilon)
				return;

			HardTranslate(trans.Inverted());
		}

		/// <summary>
		/// Marks the world transform dirty and, with recurse, every descendant, then marks bounds
		/// dirty up the parent chain.
		/// </summary>
		public virtual void InvalidateTransform(bool recurse)
		{
			// Stops at a node that is already dirty, which keeps repeated Changed events cheap.
			// Because the flag starts out true, a node whose world transform has never been read
			// passes nothing on to its children here.
			if (_worldTransformDirty)
				return;

			_worldTransformDirty = true;

			// Invalidate all children as well
			if (recurse)
			{
				for (int idx = 0; idx < _children.Count; ++idx)
				{
					if (_children[idx] != null)
						_children[idx].InvalidateTransform(true);
				}
			}

			// Also invalidates our bounding volumes
			InvalidateBounds(true);
		}

		/// <summary>
		/// Unlike InvalidateTransform, recurse here walks upward to the parents, because a parent's
		/// world bounds include its children's bounds.
		/// </summary>
		public virtual void InvalidateBounds(bool recurse)
		{
			// Stops at an already dirty node, so BoundsChanged fires only on the step from valid
			// to dirty; since the flag starts true, the first event can only follow a first read
			// of WorldBounds.
			if (_worldBoundsDirty)
				return;

			_worldBoundsDirty = true;

			// Also invalidate parent box
			if (_parent != null && recurse)
				_parent.InvalidateBounds(true);

			// Fire event
			if (BoundsChanged != null)
				BoundsChanged(this, new EventArgs());
		}

		/// <summary>
		/// Collects light nodes of this subtree in pre-order into outLights.
		/// </summary>
		public virtual void ExtractLights(Collections.ISceneNodeList outLights)
		{
			if (outLights == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("outLights");

			// Gather this node if we are one
			if (this is Public.ILightNode)
				outLights.Add(this);

			// Then all children
			foreach (Public.ISceneNode child in _children)
			{
				if (child != null)
					child.ExtractLights(outLights);
			}
		}

		/// <summary>
		/// Returns the center of the world bounds, which is not necessarily the origin of the world
		/// transform.
		/// </summary>
		public virtual Torvolio.CyMath.Vector3 GetWorldPosition()
		{
			return WorldBounds.SphereCenter;
		}

		public virtual void GetWorldPosition2(out double x, out double y, out double z)
		{
			Torvolio.CyMath.Vector3 vec = GetWorldPosition();
			x = vec.x;
			y = vec.y;
			z = vec.z;
		}

		/// <summary>
		/// Size of the world-space box on each axis, for example a box from (-1,0,0) to (3,2,1)
		/// gives (4,2,1).
		/// </summary>
		public virtual Torvolio.CyMath.Vector3 GetWorldExtends()
		{
			Public.IBounds bounds = WorldBounds;
			return bounds.BoxMax - bounds.BoxMin;
		}

		public virtual void GetWorldExtends2(out double x, out double y, out double z)
		{
			Torvolio.CyMath.Vector3 vec = GetWorldExtends();
			x = vec.x;
			y = vec.y;
			z = vec.z;
		}

		/// <summary>
		/// Combines the local transform with the parent's world transform, which may itself be
		/// recomputed lazily all the way up to the root.
		/// </summary>
		private void CalcWorldTransform()
		{
			if (_worldTransformDirty)
			{
				Transform3D local = LocalTransform;
				if (local != null)
				{
					// Clearing the local transform's Dirty flag records that its current values
					// are now part of the cache.
					_cachedWorldTransform.CopyValuesFrom(local);
					local.Dirty = false;
				}
				else
					_cachedWorldTransform.Reset();

				// Concat with parent
				if (_parent != null)
					_cachedWorldTransform.Transform(_parent.WorldTransform);

				// Cleared only after the parent's transform has been combined in, so the cache
				// never holds a half-finished value.
				_worldTransformDirty = false;
			}
		}

		/// <summary>
		/// Expects _cachedWorldTransform to be current, which both callers ensure first; it starts
		/// from the transformed local bounds, or from an empty box when there are none, and grows
		/// the result by every child's world bounds.
		/// </summary>
		private void CalcWorldBounds()
		{
			if (!_worldBoundsDirty)
				return;

			Public.IBounds local = LocalBounds;
			if (local != null)
			{
				// The local bounds are cloned before transforming so the node's own LocalBounds
				// stays in local space.
				_cachedWorldBounds = local.Clone() as Public.IBounds;
				_cachedWorldBounds.Transform(_cachedWorldTransform);
			}
			else
			{
				if (_cachedWorldBounds == null)
					_cachedWorldBounds = new SceneGraph.BoundingBox();
				else
					_cachedWorldBounds.Reset();
			}

			// Extend bounds by our children
			for (int idx = 0; idx < _children.Count; ++idx)
			{
				// Reading each child's WorldBounds refreshes that child's caches recursively, so
				// one call can rebuild the whole dirty subtree.
				if (_children[idx] != null)
					_cachedWorldBounds.AddBounds(_children[idx].WorldBounds);
			}

			_worldBoundsDirty = false;
		}

		#region Private methods
		/// <summary>
		/// Handler for the local transform's Changed event, subscribed in the constructor.
		/// </summary>
		void transformValidCallback(object sender, EventArgs e)
		{
			// Invalidate transform, but do it recursively!
			InvalidateTransform(true);
		}
		#endregion

		#region Static Methods
		/// <summary>
		/// Pre-order walk that records every node with a non-null Material together with that
		/// material, at matching indices.
		/// </summary>
		static void ExtractMaterials(
			Public.ISceneNode node,
			Collections.MaterialList materials,
			Collections.SceneNodeList nodes)
		{
			if (node == null)
				return;

			// Add our material of any
			if (node.Material != null)
			{
				materials.Add(node.Material);
				nodes.Add(node);
			}

			for (int idx = 0; idx < node.ChildCount; ++idx)
				ExtractMaterials(node.GetChild(idx),
					materials,
					nodes);
		}

		/// <summary>
		/// Pre-order walk that adds the start node and all its descendants.
		/// </summary>
		static void ExtractNodes(
			Public.ISceneNode node,
			Collections.SceneNodeList nodes)
		{
			if (node == null)
				return;

			// Add this node
			nodes.Add(node);

			for (int idx = 0; idx < node.ChildCount; ++idx)
				ExtractNodes(node.GetChild(idx), nodes);
		}

		/// <summary>
		/// Adds every vertex of the subtree to b in raw local coordinates, with no transforms
		/// applied.
		/// </summary>
		static void CalcSubBounds(Public.ISceneNode node, Public.IBounds b)
		{
			Public.IDisplayList dlist = node.DisplayList;
			if (dlist != null)
			{
				for (int idx = 0; idx < dlist.VertexCount; ++idx)
				{
					// Also extend our bounding box
					Vertex v = dlist.Vertices.GetItem(idx);
					b.AddPoint(v.x, v.y, v.z);
				}
			}

			for (int idx = 0; idx < node.ChildCount; ++idx)
				if (node.GetChild(idx) != null)
					CalcSubBounds(node.GetChild(idx), b);
		}

		/// <summary>
		/// Text entries drawn through RenderText; Render checks this list's count to decide whether
		/// to call it.
		/// </summary>
		private List<Public.Text3DData> _textData = new List<Public.Text3DData>();
		private Vector3 _textPosition;
		#endregion
	}
}
