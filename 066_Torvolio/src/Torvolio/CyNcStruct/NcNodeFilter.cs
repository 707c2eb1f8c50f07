using System;
using System.Collections;

namespace Torvolio.CyNcStruct
{
	//---------------------------------------------------------------------------
	// Summary:
	//		Base class for global node filter
	public class NcNodeFilterBase
	{
		/// <summary>
		/// Opaque payload for the owner of the filter; GenLevelListAdd stores an NcGenLevelElement
		/// here. Never read by the filter itself.
		/// </summary>
		private object mTag = null;

		//-------------------------------------------------------------------
		// NcNodeFilterBase constructor
		public NcNodeFilterBase()
		{
		}

        //-------------------------------------------------------------------	
        /// <summary>
        /// Is node in filter.
        /// </summary>
        /// <param name="n">Node</param>
        /// <returns>True, when node is in filter.</returns>
		public virtual bool IsIn(NcBaseNode n)
		{
			// The base filter matches nothing, so a bare NcNodeFilterBase in a collection never
			// makes IsIn true.
			return false;
		}

		//-------------------------------------------------------------------
		/// <summary>
		/// Gets/Sets tag element.
		/// </summary>
		public object Tag
		{
			get { return mTag; } 
			set { mTag = value; }
		}
	}


	//---------------------------------------------------------------------------
	// Summary:
	//		Global node filter for a single node
	public class NcNodeFilterSingle : NcNodeFilterBase
	{
		/// <summary>
		/// Type id the node must equal exactly; -1 is only the field default before the constructor
		/// overwrites it.
		/// </summary>
		private int typID = -1;

		//-------------------------------------------------------------------
		/// <summary>
		/// Constructed a single node filter.
		/// </summary>
		/// <param name="id">Node type</param>
		public NcNodeFilterSingle(int id)
		{
			typID = id;
		}

        //-------------------------------------------------------------------	
		/// <summary>
		/// Is node in filter.
		/// </summary>
		/// <param name="n">Node</param>
		/// <returns>True, when node is in filter.</returns>
		public override bool IsIn(NcBaseNode n)
		{
			// Throws on a null node; callers must pass a real node.
			return n.Typ == typID;
		}
	}


    //---------------------------------------------------------------------------
    // Summary:
    //		Global node filter for an pair of nodes
    public class NcNodeFilterPair : NcNodeFilterBase
    {
        /// <summary>
        /// Inclusive range of node types. If begin is greater than end, no node ever matches.
        /// </summary>
        private int mBegin = -1;
        private int mEnd = -1;
    
        //-------------------------------------------------------------------
        /// <summary>
        /// Constructed a node filter for a range of node types.
        /// </summary>
        /// <param name="begin">Start node type</param>
        /// <param name="end">End node type</param>
        public NcNodeFilterPair(int begin, int end)
        {
            mBegin = begin;
            mEnd = end;
        }

        //-------------------------------------------------------------------	
        /// <summary>
        /// Is node in filter.
        /// </summary>
        /// <param name="n">Node</param>
        /// <returns>True, when node is in filter.</returns>
        public override bool IsIn(NcBaseNode n)
        {
            int typ = n.Typ;
            // Both bounds are inclusive, so a pair (10000, 11000) accepts types 10000 and 11000 as
            // well as everything between.
            return (typ >= mBegin) && (typ <= mEnd);
        }
    }


	//---------------------------------------------------------------------------
	// Summary:
	//		Collection of global node filter
	public class NcNodeFilterCollection	: CollectionBase 
	{
        //-------------------------------------------------------------------
        /// <summary>
        /// Is node in filter.
        /// </summary>
        /// <param name="n">Node</param>
        /// <returns>True, when node is in filter.</returns>
		public bool IsIn(NcBaseNode n)
		{
			// Filters are OR-combined: the first match wins and an empty collection accepts no
			// node.
			foreach(NcNodeFilterBase f in this)
			{
				if(f.IsIn(n)) return true;
			}
			return false;
		}


        //-------------------------------------------------------------------
        /// <summary>
        /// Find and return first successful global node element.
        /// </summary>
        /// <param name="n">Node to test</param>
        /// <returns>Node element or null if failed</returns>
		public NcNodeFilterBase FindEntry(NcBaseNode n)
		{
			// Order of entries matters here: when several filters match, the earliest added or
			// inserted one is returned.
			foreach(NcNodeFilterBase f in this)
			{
				if(f.IsIn(n)) return f;
			}
			return null;
		}


		/// <summary>
		/// Adds an entry to the end of the ArrayList.
		/// </summary>
		/// <param name="obj">The object to add to the ArrayList.</param>
		/// <returns>The ArrayList index at which the obj has been added.</returns>
		public int Add(NcNodeFilterBase obj)
		{
			// No duplicate check is made; the same filter may be added twice.
			return List.Add(obj);
		}


		/// <summary>
		/// Determines the index of a specific entry in the collection.
		/// </summary>
		/// <param name="obj">The object to locate in the ArrayList. </param>
		/// <returns>The index of value if found in the list; otherwise, -1.</returns>
		public int IndexOf( NcNodeFilterBase obj )
		{
			return(List.IndexOf(obj));
		}


		/// <summary>
		/// Removes the first occurrence of a specific entry from the collection.
		/// </summary>
		/// <param name="obj">The object to remove from the ArrayList.</param>
		public void Remove( NcNodeFilterBase obj )
		{
			List.Remove( obj );
		}


		/// <summary>
		/// Inserts an element into the collection at the specified index
		/// </summary>
		/// <param name="obj">The object to insert.</param>
		/// <param name="iPos">The zero-based index at which obj should be inserted.</param>
		public void Insert( NcNodeFilterBase obj, int iPos )
		{
			// Argument order is (object, index), the reverse of IList.Insert.
			List.Insert( iPos, obj );		
		}


		/// <summary>
		/// Gets/Sets an element at the specified index.
		/// </summary>
		public NcNodeFilterBase this[ int i ]
		{
			get{ return( (NcNodeFilterBase) List[i] ); }
			set{ List[i] = value; }
		}

	}// end class NcNodeFilterCollection


}// end namespace
