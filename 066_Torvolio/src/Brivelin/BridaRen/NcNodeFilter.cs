/*
 * Decides whether a node passes by its Typ code. The base filter rejects every node,
 * NcNodeFilterSingle accepts one exact code and NcNodeFilterPair accepts an inclusive range.
 * NcNodeFilterCollection keeps filters in insertion order and combines them as an OR, so a node is
 * in when any one filter accepts it. FindEntry returns the first accepting filter, so a caller can
 * read the payload kept in that filter's Tag.
 */
using System;
using System.Collections;

namespace Brivelin.BridaRen
{
	/// <summary>
	///  基类.
	/// </summary>
	public class NcNodeFilterBase
	{
		private object mTag = null;
		public NcNodeFilterBase()
		{
		}

		/// <summary>
		/// The default rejects every node; subclasses override this to accept by type.
		/// </summary>
		public virtual bool IsIn(NcBaseNode n)
		{
			return false;
		}

		public object Tag 
		{
			get { return mTag; }
			set { mTag = value; }
		}

	}

	/// <summary>
	/// 单个类型过滤, 例如只过滤 NcNode 的 xxx
	/// </summary>
	public class NcNodeFilterSingle : NcNodeFilterBase
	{
		private int mNcTyp = -1;
		public NcNodeFilterSingle(int id)
			:base()
		{
			mNcTyp = id;
		}

		public override bool IsIn(NcBaseNode n)
		{
			return n.Typ == mNcTyp;
		}
	}

	/// <summary>
	/// 两个类型区间过滤, e.g.: 比如只过滤 NcNode 的全体支架元素
	/// </summary>
	public class NcNodeFilterPair : NcNodeFilterBase
	{
		private int mNcTypMin = -1;
		private int mNcTypMax = -1;
		public NcNodeFilterPair(int begin, int end)
			:base()
		{
			mNcTypMin = begin;
			mNcTypMax = end;
		}

		public override bool IsIn(NcBaseNode n)
		{
			// Both bounds are inclusive: with 10000 and 11000, types 10000 and 11000 both pass. If
			// begin exceeds end, no node passes.
			if(n.Typ >= mNcTypMin && n.Typ <= mNcTypMax) return true;
			return false;
		}
	}

	/// <summary>
	/// 过滤器组合
	/// </summary>
	public class NcNodeFilterCollection : CollectionBase
	{
		public NcNodeFilterCollection()
		{
		}

		public bool IsIn(NcBaseNode n)
		{
			foreach(NcNodeFilterBase filter in this)
			{
				if(filter.IsIn(n))
					return true;
			}
			return false;
		}

		/// <summary>
		/// 找一个过滤这个 node 的过滤器
		/// </summary>
		public NcNodeFilterBase FindEntry(NcBaseNode n)
		{
			foreach(NcNodeFilterBase filter in this)
			{
				if(filter.IsIn(n))
					return filter;
			}
			return null;
		}

		public int Add(NcNodeFilterBase obj)
		{
			return List.Add(obj);
		}

		public int IndexOf(NcNodeFilterBase obj)
		{
			return List.IndexOf(obj);
		}

		public void Remove(NcNodeFilterBase obj)
		{
			List.Remove(obj);
		}

		public void Insert(NcNodeFilterBase obj, int iPos)
		{
			List.Insert(iPos, obj);
		}

		public NcNodeFilterBase this[int i]
		{
			get{return (NcNodeFilterBase)List[i];}
			set{List[i] = value;}
		}

	}

}
