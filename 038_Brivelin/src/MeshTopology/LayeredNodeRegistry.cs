/*
 * Registers mesh nodes for a stack of horizontal layers, so that a point requested several times
 * yields one node, and later emits them all as MeshNode objects. A point at a layer's height is
 * matched by x and y in that layer's planar list. Any other point is matched on all three axes in
 * a spatial list of the requested layer. Each new node takes the next index in creation order and
 * an entry in a shared list, which AppendNodesTo walks in that order.
 */
using System.Collections.Generic;
using Brivelin.CyMath;
using Brivelin.PrilaZo.Collections;
using Brivelin.PlugIns.PsiTherm3D.Mesh;

namespace MeshTopology {
	class LayeredNodeRegistry {
		public const double Tolerance=1e-5;

		/// <summary>
		/// layers[i] holds the nodes at height layerHeights[i]; the constructor gives both arrays
		/// the same length.
		/// </summary>
		private NodeLayer[] layers;
		/// <summary>
		/// Holds one entry per created node in creation order, so an entry's Index equals its
		/// position here.
		/// </summary>
		private List<NodeEntry> entries;
		private double[] layerHeights;
		public LayeredNodeRegistry(double[] heights) {
			this.layerHeights=heights;
			this.layers=new NodeLayer[heights.Length];
			for(int i=0; i<this.layers.Length; i++) {
				this.layers[i]=new NodeLayer();
			}
			this.entries=new List<NodeEntry>();
		}

		/// <summary>
		/// Looks up (x, y) within ±1e-5 per axis among the layer's planar nodes. A miss creates a
		/// node at the layer's height. A hit keeps its first owner, and every request from a
		/// different owner raises ForeignOwnerCount, so repeated requests from the same foreign
		/// owner count again. layerIndex must be in range.
		/// </summary>
		public LayerNode GetOrAddNode(int layerIndex, double x, double y, MeshSuperElement owner) {
			NodeLayer layer=this.layers[layerIndex];
			LayerNode node=layer.Find(x, y);
			if(node==null) {
				int count=this.entries.Count;
				LayerNode newNode=new LayerNode(count, x, y, this.layerHeights[layerIndex], owner);
				// PlanarNodes.Count is read before the Add, so it is the slot the new node is
				// about to take.
				NodeReference reference=new NodeReference(count, layerIndex, layer.PlanarNodes.Count);
				layer.PlanarNodes.Add(newNode);
				this.entries.Add(reference);
				return newNode;
			}
			if(!node.Owner.Equals(owner)) {
				node.ForeignOwnerCount++;
			}
			return node;
		}

		/// <summary>
		/// Tries layers layerIndex-1, layerIndex and layerIndex+1 in that order, and delegates to
		/// the planar overload for the first whose height is within 1e-5 of z. For example, with
		/// heights {0, 1, 2}, layerIndex 1 and z = 0.000004, layer 0 is picked. If none matches,
		/// the point becomes a spatial node of layer layerIndex.
		/// </summary>
		public LayerNode GetOrAddNode(int layerIndex, Vector3 position, MeshSuperElement owner) {
			NodeLayer layer=null;
			int foundIndex=-1;
			for(int i=-1; i<2; i++) {
				int candidate=i+layerIndex;
				if(candidate>=0&&candidate<this.layers.Length) {
					if(System.Math.Abs(this.layerHeights[candidate]-position.z)<1E-05) {
						layer=this.layers[candidate];
						foundIndex=candidate;
						break;
					}
				}
			}
			if(layer!=null) {
				return this.GetOrAddNode(foundIndex, position.x, position.y, owner);
			}
			layer=this.layers[layerIndex];
			LayerNode node=layer.Find(position);
			if(node==null) {
				LayerNode newNode=new LayerNode(this.entries.Count, position.x, position.y, position.z, owner);
				layer.SpatialNodes.Add(newNode);
				// A spatial node is its own entry, while a planar node is reached through a
				// NodeReference.
				this.entries.Add(newNode);
				return newNode;
			}
			if(!node.Owner.Equals(owner)) {
				node.ForeignOwnerCount++;
			}
			return node;
		}

		/// <summary>
		/// Appense all meshNodes created in this object to the given list
		/// </summary>
		public void AppendNodesTo(BaseList<MeshNode> nodes) {
			// Emits nodes in creation order, so the node with Index i lands at the list's previous
			// count plus i. parentObject and type are set at this point, so they reflect the owner
			// counts at the time of the call.
			using(List<NodeEntry>.Enumerator enumerator=this.entries.GetEnumerator()) {
				while(enumerator.MoveNext()) {
					NodeEntry entry=enumerator.Current;
					((List<MeshNode>)nodes).Add(entry.CreateMeshNode(this));
				}
			}
		}

		#region internal classes creating mesh node/nodes for topology mesh

		internal abstract class NodeEntry {
			public int Index;
			public NodeEntry(int index) {
				this.Index=index;
			}

			public virtual MeshNode CreateMeshNode(LayeredNodeRegistry registry) {
				return null;
			}
		}

		internal class NodeReference:NodeEntry {
			public int LayerIndex;
			public int PositionInLayer;
			public NodeReference(int index, int layerIndex, int positionInLayer):base(index) {
				this.LayerIndex=layerIndex;
				this.PositionInLayer=positionInLayer;
			}

			public override MeshNode CreateMeshNode(LayeredNodeRegistry registry) {
				// Resolves the node through its layer and slot, then applies the same owner and
				// type update as LayerNode.CreateMeshNode.
				LayerNode node=registry.layers[this.LayerIndex].PlanarNodes[this.PositionInLayer];
				node.Node.parentObject=node.Owner;
				node.UpdateType();
				return node.Node;
			}
		}

		internal class LayerNode:NodeEntry {
			public MeshNode Node;
			public MeshSuperElement Owner;
			public int ConnectionCount;
			public int ForeignOwnerCount;
			public LayerNode(int index, double x, double y, double z, MeshSuperElement owner):base(index) {
				this.Node=new MeshNode(x, y, z, 0);
				this.Owner=owner;
			}

			public override MeshNode CreateMeshNode(LayeredNodeRegistry registry) {
				this.UpdateType();
				this.Node.parentObject=this.Owner;
				return this.Node;
			}

			/// <summary>
			/// Rebuilds the type from zero: bit 1 is set when ConnectionCount is at least 24, and
			/// bit 4 when ForeignOwnerCount is above zero. For example, counts of 30 and 2 give
			/// type 5.
			/// </summary>
			public void UpdateType() {
				this.Node.type=0;
				if(this.ConnectionCount>=24) {
					this.Node.type|=1;
				}
				if(this.ForeignOwnerCount>0) {
					this.Node.type|=4;
				}
			}

			public Vector3 Position {
				get {
					return this.Node.coord;
				}
			}
		}
		#endregion

		internal class NodeLayer {
			public List<LayerNode> PlanarNodes=new List<LayerNode>();
			public List<LayerNode> SpatialNodes=new List<LayerNode>();
			public NodeLayer() {
			}

			/// <summary>
			/// Scans linearly and returns the first node, in insertion order, whose x and y each
			/// lie within 1e-5 of the query; the accepted region is a square box.
			/// </summary>
			public LayerNode Find(double x, double y) {
				using(List<LayerNode>.Enumerator enumerator=this.PlanarNodes.GetEnumerator()) {
					while(enumerator.MoveNext()) {
						LayerNode node=enumerator.Current;
						if(x>=node.Node.coord.x-1E-05&&y>=node.Node.coord.y-1E-05) {
							if(x<=node.Node.coord.x+1E-05&&y<=node.Node.coord.y+1E-05) {
								return node;
							}
						}
					}
				}
				return null;
			}

			/// <summary>
			/// Works the same way in 3D over the spatial nodes, with a cube-shaped tolerance box.
			/// </summary>
			public LayerNode Find(Vector3 position) {
				using(List<LayerNode>.Enumerator enumerator=this.SpatialNodes.GetEnumerator()) {
					while(enumerator.MoveNext()) {
						LayerNode node=enumerator.Current;
						if(position.x>=node.Node.coord.x-1E-05&&position.y>=node.Node.coord.y-1E-05&&position.z>=node.Node.coord.z-1E-05) {
							if(position.x<=node.Node.coord.x+1E-05&&position.y<=node.Node.coord.y+1E-05&&position.z<=node.Node.coord.z+1E-05) {
								return node;
							}
						}
					}
				}
				return null;
			}
		}
	}
}
