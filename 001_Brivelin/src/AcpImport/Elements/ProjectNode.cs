using System;
using System.Collections.Generic;

namespace AcpImport.Elements
{
	/// <summary>
	/// Data about an AcpProject.
	/// </summary>
	internal abstract class ProjectNode : ICloneable, IDisposable
	{
		#region Public constructor

		/// <summary>
		/// Initializes a new instance of the ProjectNode class.
		/// </summary>
		/// <param name="parent">Parent info object.</param>
		/// <param name="name">The item name.</param>
		/// <param name="isLeaf">Specifies whether this instance is a leaf.</param>
		public ProjectNode(ProjectNode parent, string name, bool isLeaf)
		{
			// Leaves get null Children, so callers must test Children before iterating over it.
			this.parent = parent;
			
			// Only non leafes have children.
			this.children = (isLeaf ? null : new List<ProjectNode>());

			// New nodes start out chosen, so the whole project is selected by default.
			this.chosen = true;
			this.name = name;
		}

		public ProjectNode(ProjectNode source)
		{
			// The copy keeps the source's parent reference. Its children are new clones whose
			// parent is the copy.
			this.parent = source.parent;

			this.InitInstance(source);
		}
		#endregion

		/// <summary>
		/// Implementations must return a ProjectNode, because InitInstance casts the result and
		/// reparents it.
		/// </summary>
		public abstract object Clone();

		/// <summary>
		/// Only records disposal; derived classes override this to release their own resources.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposed)
			{
				return;
			}

			disposed = true;
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#region Public properties

		/// <summary>
		/// Gets the parent info object.
		/// </summary>
		public ProjectNode Parent
		{
			get
			{
				return this.parent;
			}
		}

		/// <summary>
		/// Gets the children info objects.
		/// </summary>
		public List<ProjectNode> Children
		{
			get
			{
				return this.children;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is chosen to use.
		/// </summary>
		public bool Chosen
		{
			get
			{
				return this.chosen;
			}
			set
			{
				this.chosen = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of this element.
		/// </summary>
		public string Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
			}
		}
		#endregion

		#region Public methods

		/// <summary>
		/// Checks whether the child with the given index is chosen.
		/// </summary>
		/// <param name="childIndex">Index of an child.</param>
		/// <returns>True, if the child with the desired index exists and is chosen, otherwise false.</returns>
		public bool IsChildChosen(int childIndex)
		{
			// A leaf or an out-of-range index gives false instead of throwing.
			if ((children == null) || (childIndex < 0) || (childIndex >= children.Count))
			{
				return false;
			}
			return children[childIndex].Chosen;
		}
		#endregion

		#region Private methods

		/// <summary>
		/// Creates this instance from an existing instance.
		/// </summary>
		/// <param name="source">Source instance.</param>
		private void InitInstance(ProjectNode source)
		{
			// Create a copy of each child object.

			this.chosen = source.chosen;
			this.name = source.name;

			if (source.children != null)
			{
				this.children = new List<ProjectNode>(source.children.Count);
				foreach (ProjectNode pi in source.children)
				{
					ProjectNode childCopy = (ProjectNode)pi.Clone();
					// Reparenting makes the copied subtree point at this copy, not at the source
					// tree.
					childCopy.parent = this;

					this.children.Add(childCopy);
				}
			}
			else
			{
				this.children = null;
			}
		}
		#endregion

		#region Private fields

		private ProjectNode parent;
		private List<ProjectNode> children;

		private bool chosen;
		private string name;

		private bool disposed;
		#endregion
	}
}
