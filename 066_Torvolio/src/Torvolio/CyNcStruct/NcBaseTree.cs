namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// Owns a root node that always exists, named "root", and optionally a parent tree.
	/// </summary>
	public class NcBaseTree
	{
		#region == Privates ================================================================

		private NcNode		mRoot				= null;
		
		private NcBaseTree	mParent				= null;

		#endregion

		internal NcBaseTree()
		{
			Init(null);
		}

		public NcBaseTree(NcBaseTree parentTree)
		{
			mParent = parentTree;
			Init(null);
		}
		
		private void Init(NcParaCollection parLst)
		{
			mRoot = new NcNode(this);
			mRoot.Name = "root";

			if (parLst != null)
			{
                foreach (NcPara p in parLst)
                {
                    mRoot.Parameter.Add(p);
                }
			}
		}

		/// <summary>
		/// A null root means the whole tree. Any exception is swallowed and reported as false.
		/// </summary>
		protected bool ComputeMovementsAndParameter(NcNode root)
		{
			try
			{
				if (root == null)
				{
					root = Root;
				}

				return root.ComputeMovementsAndParameter();
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// Order matters: movements and parameters are evaluated first, then the solids are reset,
		/// and only then are the bodies computed from the resulting placements.
		/// </summary>
		internal bool ConstructTree(NcNode root)
		{
			try
			{
				if (root == null)
				{
					root = Root;
				}

				if (ComputeMovementsAndParameter(root))
				{
					root.InitAllSolidObjects();

					if (root.ComputeSolidObjs())
					{
						return true;
					}
				}

				return false;
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// Marks every node of the branch (null: the whole tree) as not built, keeping the bodies
		/// they hold.
		/// </summary>
		internal bool ResetInitFlagAtAllNodes(NcNode root)
		{
			try
			{
				if (root == null)
				{
					root = Root;
				}
				root.ResetInitFlag();
				return true;
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// The tree this one was made from (a redundant tree's source tree), whose root parameters
		/// references fall back to; null for a tree of its own.
		/// </summary>
		internal NcBaseTree LoadedTree
		{
			get{ return mParent; }
		}

		internal NcBaseTree ParentTree
		{
			get{ return mParent; }
		}

		/// <summary>
		/// Depth-first, parent before children. An exception in a subtree returns false only from
		/// that recursive call; the caller ignores it and keeps scanning the remaining siblings.
		/// </summary>
		public bool FindNodes(NcNode root, NcNodeFilterCollection filter, ref NcBaseObjCollection nodeList)
		{
			try
			{
				if (root == null)
				{
					root = Root;
				}

				// add filtered items to list
				if (root.IsFiltered(filter))
				{
					nodeList.Add(root);
				}

				// recursiv scan sub nodes
				for (int childIndex = 0; childIndex < root.SubItems; childIndex++)
				{
					FindNodes(root.SubItem(childIndex), filter, ref nodeList);
				}
				
				return true;
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// Collects every node first with a null filter and then disposes them; this relies on
		/// IsFiltered accepting null as "match all".
		/// </summary>
		public void Dispose()
		{
			NcBaseObjCollection nodeLst = new NcBaseObjCollection();
			FindNodes(null, null, ref nodeLst);
			
			foreach (NcBaseNode n in nodeLst)
			{
				n.Dispose();
			}
		}

		public NcNode Root
		{
			get{ return mRoot; }
		}
	}
}
