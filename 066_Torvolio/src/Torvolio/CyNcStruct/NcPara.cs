using System;
using System.Runtime.Serialization; 
using System.Collections;


namespace Torvolio.CyNcStruct
{
	//---------------------------------------------------------------------------
	/// <summary>
	/// Parameters ([H], [W] or ...) for a NcNode.
	/// The values can be dependent upon other values.
	/// Eg: &H = 1/2 * &W
	/// </summary>
	[Serializable]
	public class NcPara :
		ISerializable
	{
		/// <summary>
		/// Never null after construction or deserialization through the shown paths; ComputeValues
		/// and Clone dereference it without a check.
		/// </summary>
		public NcParaValue mVal = null;
		public string mName = "";


		//-------------------------------------------------------------------
		/// <summary>
		/// Constructs a new parameter.
		/// </summary>
		public NcPara()
		{
			// The default constructor leaves the name empty, so Find with an empty name would
			// match this parameter.
			mVal = new NcParaValue();
		}


		//-------------------------------------------------------------------		
		/// <summary>
		/// Constructs a new parameter.
		/// </summary>
		/// <param name="name">Name of parameter.</param>
		/// <param name="doubleVal">Double value</param>
		/// <param name="stringVal">String value</param>
		public NcPara(string name, double doubleVal, string stringVal)
		{
			mVal = new NcParaValue(doubleVal, stringVal);
			mName = name;
		}

		/// <summary>
		/// Constructs a parameter with a fixed value (no expression).
		/// </summary>
		public NcPara(string name, double doubleVal) : this(name, doubleVal, null)
		{
		}


		//--------------------------------------------------------
		/// <summary>
		/// Get the data during the serialization.
		/// </summary>
		/// <param name="info">Serialisazion info.</param>
		/// <param name="context">Streaming context.</param>
		protected NcPara(SerializationInfo info, StreamingContext context) 
		{
			// Keys "val" and "name" must stay in step with GetObjectData, or saved files no longer
			// load.
			mVal = (NcParaValue) info.GetValue("val", typeof(NcParaValue));
			mName = (string) info.GetValue("name", typeof(string));
		}


		//--------------------------------------------------------
		/// <summary>
		/// Gets the data during the serialization.
		/// </summary>
		/// <param name="info">SerializationInfo </param>
		/// <param name="context">StreamingContext </param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context) 	
		{
			info.AddValue("val", mVal);
			info.AddValue("name", mName);
		}


		//-------------------------------------------------------------------
		// Function : ComputeValues
		// Purpose  : Compute value of string with parameter start with '&' 
		// Parms    : baseObj		-> owner object
		// 			  parentParaList -> parameters to search first
		// Return   : void
		public void ComputeValues(NcBaseObj baseObj, NcParaCollection parentParaList)
		{
			try 
			{
				// Any failure while resolving the expression is swallowed, and the previous double
				// value stays in place.
				mVal.ComputeValues(baseObj, parentParaList); 
			}
			catch{}
		}


		//-------------------------------------------------------------------
		// make a clone
		public NcPara Clone()	
		{	
			NcPara objTo				=	new NcPara();
			// Deep copy of the value, so later edits of the clone do not change this parameter.
			objTo.mVal					=	mVal.Clone();
			objTo.mName					=	mName;
			return objTo;
		}

	}//end class NcPara


	//---------------------------------------------------------------------------
	// Summary:
	//		Parameter collection.
	//
	[Serializable]
	public class NcParaCollection : CollectionBase 
	{
		/// <summary>
		/// Deep copy: every parameter is cloned, not shared.
		/// </summary>
		public NcParaCollection Clone()	
		{	
			NcParaCollection objTo		=	new NcParaCollection();
			foreach(NcPara c in this)		objTo.Add ( c .Clone() );
			return objTo;
		}

		public void SetCapacity(int i)			{ InnerList.Capacity = i;	}


		/// <summary>
		/// Adds an entry to the end of the ArrayList.
		/// </summary>
		/// <param name="obj">The object to add to the ArrayList.</param>
		/// <returns>The ArrayList index at which the obj has been added.</returns>
		public int Add(NcPara obj)
		{
			return List.Add(obj);
		}


		/// <summary>
		/// Upsert by name, compared case-insensitively. An existing entry keeps its identity and
		/// receives a copy of the value, while a new one is added by reference, so the caller's
		/// object becomes part of the collection only in that case.
		/// </summary>
		public NcPara Set(NcPara obj)				
		{ 
			foreach(NcPara c in this)
				if( String.Compare(c.mName, obj.mName, StringComparison.OrdinalIgnoreCase)==0 )
				{
					c.mVal = obj.mVal.Clone();
					return c;
				}
			Add(obj); 
			return obj; 
		}		


		/// <summary>
		/// Determines the index of a specific entry in the collection.
		/// </summary>
		/// <param name="obj">The object to locate in the ArrayList. </param>
		/// <returns>The index of value if found in the list; otherwise, -1.</returns>
		public int IndexOf( NcPara obj )
		{
			return(List.IndexOf(obj));
		}


		/// <summary>
		/// Removes the first occurrence of a specific entry from the collection.
		/// </summary>
		/// <param name="obj">The object to remove from the ArrayList.</param>
		public void Remove( NcPara obj )
		{
			List.Remove( obj );
		}


		/// <summary>
		/// Inserts an element into the collection at the specified index
		/// </summary>
		/// <param name="obj">The object to insert.</param>
		/// <param name="iPos">The zero-based index at which obj should be inserted.</param>
		public void Insert( NcPara obj, int iPos )
		{
			List.Insert( iPos, obj );
		}


		public NcPara this[int i]
		{
			get { return((NcPara) List[i]); }
			set	{ List[i] = value; }
		}


		//--------------------------------------------------------
		public NcPara Find(string name)
		{
			// Case-insensitive; with duplicate names the first one wins.
			foreach(NcPara c in this)
				if( String.Compare(c.mName, name, StringComparison.OrdinalIgnoreCase)==0 ) return c;
			return null;
		}


		//--------------------------------------------------------
		public double FindDouble(string name)
		{
			NcPara p =Find(name);
			// A missing name yields 0.0, the same as a parameter whose value is zero, so callers
			// cannot tell the two apart.
			if(p!=null)	return p.mVal.dVal;
			return 0.0;
		}
	}
	//end class NcParaCollection

}// end namespace Torvolio.CyNcStruct
