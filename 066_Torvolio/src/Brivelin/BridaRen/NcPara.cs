/*
 * Stores a named parameter that holds an NcParaValue, and a list of such parameters looked up by
 * name without regard to case. Names and values go through ISerializable under keys from A.EN.L.
 * Clone copies the value through NcParaValue.Clone, so a copy does not share the value object.
 * ComputeValues hands evaluation to the value and drops any exception.
 */
using System;
using System.Diagnostics;				// for debug
using System.Collections;	// for CollectionBase
using System.IO;						// for stream

using Brivelin.CyMath;

namespace Brivelin.BridaRen
{
	/// <summary>
	/// NcPara 的摘要说明.
	/// </summary>
	[Serializable]
	public class NcPara : System.Runtime.Serialization.ISerializable
	{
		public NcParaValue mVal;
		public string mName = "";

		public NcPara()
		{
			mVal = new NcParaValue();
		}

		public NcPara(string name, double doubleVal, string stringVal)
		{
			mVal = new NcParaValue(doubleVal, stringVal);
			mName = name;			
		}

		// for Serialization
		protected NcPara(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			mVal = (NcParaValue)info.GetValue(A.EN.L(0x144), typeof(NcParaValue));
			mName = (string)info.GetValue(A.EN.L(0x13B), typeof(string));
		}

		// for Serialization
		public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue(A.EN.L(0x144), mVal);
			info.AddValue(A.EN.L(0x13B), mName);
		}

		public void ComputeValues(NcBaseObj baseObj, NcParaCollection parentParaList)
		{
			try 
			{
				mVal.ComputeValues(baseObj, parentParaList);
			}
			catch 
			{}
		}

		public NcPara Clone()
		{
			NcPara retObj = new NcPara();
			retObj.mVal = this.mVal.Clone();
			retObj.mName = mName;

			return retObj;
		}
	}

	/// <summary>
	/// NcPara 的集合
	/// </summary>
	[Serializable]
	public class NcParaCollection : CollectionBase
	{
		public NcParaCollection()
		{
		}

		/// <summary>
		/// Deep copy: each parameter is cloned, so edits to the copy leave this list untouched.
		/// </summary>
		public NcParaCollection Clone()
		{
			NcParaCollection retObj = new NcParaCollection();
			IEnumerator ie = this.GetEnumerator();
			while( ie.MoveNext() )
			{
				NcPara para = (NcPara)ie.Current;
				int id = retObj.Add(para.Clone());
			}
			return retObj;
		}

		/// <summary>
		/// Only presizes the backing list; the count does not change.
		/// </summary>
		public void SetCapacity(int i)
		{
			InnerList.Capacity = i;
		}

		public int Add(NcPara obj)
		{
			return List.Add(obj);
		}

		/// <summary>
		/// 如果存在，则直接设置参数值，否则新建
		/// </summary>
		/// <param name="obj">参数</param>
		public NcPara Set(NcPara obj)
		{
			// The first case-insensitive name match gets a clone of obj's value and is returned;
			// obj itself is not stored. With no match, obj is appended and returned.
			foreach(NcPara para in this)
			{
				if(string.Compare(para.mName, obj.mName, true) == 0)
				{
					para.mVal = obj.mVal.Clone();
					return para;
				}
			}
			Add(obj);
			return obj;
		}

		public int IndexOf(NcPara obj)
		{
			return List.IndexOf(obj);
		}

		public void Remove(NcPara obj)
		{
			List.Remove(obj);
		}

		public void Insert(NcPara obj, int iPos)
		{
			List.Insert(iPos, obj);
		}

		public NcPara this[int i]
		{
			get{return (NcPara)List[i];}
			set{List[i] = value;}
		}

		/// <summary>
		/// 在数组中查找名称为指定名的参数
		/// </summary>
		/// <param name="name">参数名</param>
		public NcPara Find(string name)
		{
			// Returns the first case-insensitive match, so a duplicate added later through Add is
			// never found.
			foreach(NcPara para in this)
			{
				if(string.Compare(para.mName, name, true) == 0)
				{
					return para;
				}
			}
			return null;
		}

		/// <summary>
		/// 在数组中查找参数名为指定名的参数, 返回其 double 值
		/// </summary>
		/// <param name="name">参数名</param>
		public double FindDouble(string name)
		{
			// A missing name reads as 0.0, the same as a stored zero.
			NcPara var = Find(name);
			if(var != null) return var.mVal.dVal;
			return 0.0;
		}

	}
}
