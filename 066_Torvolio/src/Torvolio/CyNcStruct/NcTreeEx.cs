/*
 * Records links between NcNode objects, each marked as a parent link or a client link, and keeps
 * them in a typed list built on CollectionBase.
 */
using System;
using System.Collections;


namespace Torvolio.CyNcStruct
{
	//---------------------------------------------------------------------------
	/// <summary>
	/// Element for parent/client connections.
	/// </summary>
	internal class NcParentClientConnection
	{
		public Torvolio.CyNcStruct.NcNode mParent;
		public Torvolio.CyNcStruct.NcNode mOwner;
		/// <summary>
		/// 0 means no role yet, 1 parent, 2 client; the last Set call wins, and both Is properties
		/// are false until one is made.
		/// </summary>
		private int m_iConnectPartner			=	0;

		public NcParentClientConnection()	{ }

		//-------------------------------------------------------------------
		public void SetAsParent()	{ m_iConnectPartner	= 1;	}
		public void SetAsClient()	{ m_iConnectPartner	= 2;	}


		//-------------------------------------------------------------------
		public bool IsParentTyp	{ get { return m_iConnectPartner==1; } }
		public bool IsClientTyp	{ get { return m_iConnectPartner==2; }  }
	}
	//end class NcParentClientConnection


	//---------------------------------------------------------------------------
	/// <summary>
	/// Collection for parent/client connections.
	/// </summary>
	internal class NcParentClientConnectionCollection : CollectionBase 
	{
		public int Add(NcParentClientConnection obj)
		{
			return List.Add(obj);
		}

		public int IndexOf( NcParentClientConnection obj )
		{
			return(List.IndexOf(obj));
		}

		public void Remove( NcParentClientConnection obj )
		{
			List.Remove( obj );
		}

		public void Insert( NcParentClientConnection obj, int iPos )
		{
			List.Insert( iPos, obj );
		}


		/// <summary>
		/// The getter casts the stored entry back to NcParentClientConnection; the setter writes
		/// through CollectionBase's List.
		/// </summary>
		public NcParentClientConnection this[ int i ]
		{
			get{ return( (NcParentClientConnection) List[i] ); }
			set{ List[i] = value; }
		}
	}

}//end namespace Torvolio.CyNcStruct
