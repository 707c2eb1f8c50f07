using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyNcStruct
	{
	/// <summary>
	/// NcBaseMultiNode is a node of the general tree structure NcBaseTree, and holds a NcBaseSolid
	/// a Group of geometric objects representing a big construction like: wall, whole stand ...
	/// </summary>
	[Serializable()]
	public class NcBaseNode : NcBaseSolid
		{
		// our base NcBaseNode can contain more than 1 NcBaseSolids
		protected NcBaseObjCollection mSolids = new NcBaseObjCollection();
		
		// our Children NcBaseNodes
		protected NcBaseObjCollection mClients = new NcBaseObjCollection();

		// our attributes
		protected NcAttributeCollection mAtts = new NcAttributeCollection();
		
		// reference page of this node
		protected eRefPageTyp mRefpage = eRefPageTyp.eNULL;
		// indicate if this is logical NcBaseNode -> wont be written to NgeFiles
		protected bool	mLogical = false;

		// helps during creating of node and children
		// only valid during creating of children
		// if param2NcTree was TRUE (default) and an entry in NcTree was found
		protected NcBaseNode mCrossReference;
		/// <summary>
		/// Stays null unless filled from outside; CountRedundancy then reports 0.
		/// </summary>
		internal NcBaseObjCollection mRedundancyParentList;
		protected Object mTag;	// user specific tag

		public NcBaseNode(NcBaseNode parent) : base(parent, null )
			{
			}

		// serialize runtime functions
		protected NcBaseNode(SerializationInfo info, StreamingContext context) : base(info, context)
			{
			mSolids = (NcBaseObjCollection)info.GetValue("solids", typeof(NcBaseObjCollection));
			mClients = (NcBaseObjCollection) info.GetValue("clients",typeof(NcBaseObjCollection));
			mAtts = (NcAttributeCollection)info.GetValue("atts", typeof(NcAttributeCollection));
			mLogical = (bool) info.GetValue("isLogical",typeof(System.Boolean));
			mRefpage = (eRefPageTyp)info.GetValue("refPage", typeof(eRefPageTyp));
			}
		
		public override void GetObjectData(SerializationInfo info, StreamingContext context) 
			{
			base.GetObjectData(info, context);
			info.AddValue("solids",mSolids);
			info.AddValue("clients",mClients);
			info.AddValue("atts", mAtts);
			info.AddValue("isLogical",mLogical);
			info.AddValue("refPage", mRefpage);
			}
		#region public
		/// <summary>
		/// our Tag: is user specific and can set and read from outside
		/// </summary>
		public Object Tag
			{
			get
				{
				return mTag;
				}
			set
				{
				mTag = value; 
				}
			}

		/// <summary>
		/// after we Clone this object we must be yet our children
		/// and only children could be part of our tree
		/// so we must find our parent in our new Tree 
		/// </summary>
		/// <param name="src"></param>
		protected override void Copy(NcBaseObj src)
			{
			base.Copy (src);
			NcBaseNode cChild = src as NcBaseNode;
			if(cChild !=null)
				{
				mLogical = cChild.mLogical;
				mRefpage = cChild.mRefpage;
				// The tag is copied by reference, so both nodes share the same tag object.
				mTag = cChild.mTag;
				if(cChild.mAtts != null)
					{
					mAtts = cChild.mAtts.Clone();
					}
				}
			}

		/// <summary>
		/// Type 20002 marks a rotation part and always uses its centre as reference page.
		/// </summary>
		public eRefPageTyp GetRefPage()
			{
			if(mTyp == 20002) // rotation part
				{
				return eRefPageTyp.eCenter;
				}
			NcBaseNode Rotkoerper;
			Rotkoerper = ParentBaseObj as NcBaseNode;
			if(Rotkoerper == null)
				{
				return mRefpage;
				}
			if(Rotkoerper.Typ != 20002)
				{
				return mRefpage;
				}
			// Reference pages 1 to 4 are combined as quarter turns: the parent's and own values
			// are added and wrapped, e.g. 3 + 2 = 5 becomes 1.
			int rot1 = (int)Rotkoerper.mRefpage;
			if(rot1 < 1 || rot1 >4)
				{
				return mRefpage;
				}
			int rot2 = (int)mRefpage;
			if(rot2 < 1 || rot2 > 4)
				{
				return mRefpage;
				}
			rot1 = rot1+rot2;
			if(rot1 >4) 
				{
				rot1 = rot1 -4;
				}
			// The switch maps the combined value back to a page, so this order must follow the
			// numbering of eLeft, eBottom, eRight and eTop.
			switch (rot1)
				{
				case 1: return eRefPageTyp.eLeft;
				case 2: return eRefPageTyp.eBottom;
				case 3: return eRefPageTyp.eRight;
				case 4: return eRefPageTyp.eTop;
				}
			return eRefPageTyp.eNULL;
			}



		public bool Logical
			{
			get
				{
				return mLogical;
				}
			}

		/// <summary>
		/// returns Collection of all our children NcNodes
		/// </summary>
		public NcBaseObjCollection Clients
			{
			get
				{
				return mClients;
				}
			}
		
		/// <summary>
		/// return our attributens collection
		/// </summary>
		public NcAttributeCollection Attributes
			{
			get
				{
				return mAtts;
				}
			}
		
		/// <summary>
		/// mRefpage determines if this node is locally defined from its father
		/// or if its defined globally from global cooridnate system
		/// </summary>
		public eRefPageTyp RefPageTyp
			{
			get
				{
				return mRefpage;
				}
			set
				{
				mRefpage = value;
				}
			}

		public NcBaseObjCollection RedundancyParentList
			{
			get
				{
				return mRedundancyParentList;
				}
			}

		public int CountRedundancy
			{
			get
				{
				if (mRedundancyParentList != null)
					{
					return mRedundancyParentList.Count;
					}
				return 0;
				}
			}

		#endregion

		#region internal

		/// <summary>
		/// mCrossReference is just a helper object during reading and
		/// creating of a BauNcBaseNode and its children -> should by handled from outside
		/// </summary>
		internal NcBaseNode CrossReference
			{
			get
				{
				return mCrossReference;
				}
			set
				{
				mCrossReference = value;
				}
			}

		/// <summary>
		///		new our method of getting solids for node parts
		///		if node is empty our mSolid is set to our new built solid
		///		if node is not empty we add our new solid as node
		///		mBoolOp determines if there are boolean operations within a node
		///		<br></br>
		///		our source mSolid is zeroed
		/// </summary>
		/// <param name="solid"></param>
		/// <returns></returns>
		internal override bool ApplyBooleanOperation(NcBaseSolid solid)
			{
			try
				{
				if(this.mSolid == null)
					{
					// first solid is the same
					if(mBoolOp == eBooleanOperation.eAddNode || this.mSolids.Count < 1)
						{
						this.mSolid = new CyNcStruct.Solids.SolidObj(solid.Matrix, this, solid.SolidObject.mCySolid, null);
						solid.SolidObject = null;
						return true;
						}
					else
						{
						return false;
						}
					}
				return base.ApplyBooleanOperation (solid);
				}
			catch(Exception e)
				{
				// Errors are logged and turned into false, so a failed operation does not stop the
				// caller.
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				}
			return false;
			}

		internal eRefPageTyp GetRefPage(bool withWorldPortToo)
			{
			if(!withWorldPortToo)
				{
				return mRefpage;
				}
			return this.GetRefPage();
			}

		/// <summary>
		/// does all our child objects pass the filter Conditions
		/// </summary>
		/// <param name="filter"></param>
		/// <returns></returns>
		internal bool IsIn(NcNodeFilterCollection filter)
			{
			if(filter==null)
				{
				return true;
				}
			return filter.IsIn(this);
			}

		internal NcNode GetClient(int i)
			{
			try
				{
				return mClients[i] as NcNode;
				}
			catch
				{
				}
			return null;
			}

		internal NcBaseSolid GetSolid(int i)
			{
			try
				{
				return mSolids[i] as NcBaseSolid;
				}
			catch
				{
				}
			return null;
			}

		/// <summary>
		/// Builds the offset of a reference page from the parent's centre line, e.g. eBottom with
		/// height 0.2 moves down by 0.1; unknown pages give the identity.
		/// </summary>
		internal static Matrix34 GetRefMatrix(eRefPageTyp rp, Vector3 pt, double breite, double hoehe)
			{
			Matrix34 mat = null;
			switch(rp)
				{
					// do nothing here
				default: 
					mat = new Matrix34(); 
					break;
				case eRefPageTyp.eLeft: 
					// local origin
					// bottom left corner * pt means global position
					// pt is given in node coordinates
					// height: transform coordinate origin to left side of obj
					// depth : mirror local x to left local y -> translate by height, 
					// rotation of 90 degree around local woldcoordsys: mat.RotatY = RotY,
					mat = Matrix34.RotationX(0,-1)* Matrix34.Translation( 0, pt.y+ 0.5*breite, pt.z);
					break;
				case eRefPageTyp.eBottom: 
					// local origin
					// bottom left corner * pt means global position
					// pt is given in node coordinates
					// width: transform coordinate origin to bottom of obj
					mat = Matrix34.Translation(0, pt.y,pt.z- 0.5*hoehe);
					break;
				case eRefPageTyp.eRight:
					// local origin
					// bottom right corner * pt means global position
					// pt is given in node coordinates
					// height: transform coordinate origin to right side of obj
					// width : mirror local y to local -x ->translate by -height
					// RotaZ 90 degree around localworldcoords.z - > mat.RotaZ = RotZ
					mat = Matrix34.RotationX(0, 1) * Matrix34.Translation(0, pt.y-0.5*breite, pt.z);
					break;
				case eRefPageTyp.eTop:
					// local origin
					// bottom left corner * pt means global position
					// pt is given in node coordinates
					// width: transform coordinate origin to top of obj
					// height : local -x to local z -> translate by  -width
					mat = Matrix34.RotationX(-1, 0) * Matrix34.Translation(0, pt.y, pt.z+0.5*hoehe);
					break;

				case eRefPageTyp.eFront: // front side of obj = plane XZ
					// local origin
					// bottom left corner * pt means global position
					// pt is given in node coordinates
					// d: transform point d to local node common reference:
					mat = Matrix34.RotationX(0,-1) * Matrix34.RotationZ(0, -1) * Matrix34.Translation(pt.x,0, 0);
					break;
				case eRefPageTyp.eBack: // front side of obj = plane XZ
					// local origin
					// bottom left corner * Vector3(0,0,0)= bottom left corner; (0,0,0)
					// d: transform point d to local node common reference:
					// d = -b
					mat =	Matrix34.RotationX(0,-1) * Matrix34.RotationZ(0, 1)* Matrix34.Translation(pt.x, 0, 0);
					break;
				}
			return mat;
			}

		/// <summary>
		/// The parent's offset is applied after the movements, so the reference page adds to, not
		/// replaces, the movement matrix.
		/// </summary>
		internal override void ComputeMatrix()
			{
			try
				{
				base.ComputeMatrix ();
				if(mRefpage == eRefPageTyp.eNULL)
					{
					return; // use default
					}
				NcBaseNode parent = this.mParent as NcBaseNode;
				if(parent == null)
					{
					return; // use default -> no parents
					}

				#region get parent's solid
				NcBaseSolid parentSolid;
				double bx;
				double bh;
				// For a rotation part the grandparent's solid and sizes are used, since the
				// rotation part has none of its own for this.
				if(parent.Typ == 20002)
					{
					// special handling RotationKoerper with RefPage
					NcBaseNode node = parent.mParent as NcBaseNode;
					if(node != null)
						{
						parent = node; // use parent node
						}
					}

				parentSolid = parent.GetSolid(0);
				if(parentSolid == null)
					{
					return; // use default -> no parent solid
					}
				// Parameters 1 and 2 are read as width and height, so at least three parameters
				// are needed.
				if(parent.Parameter.Count < 3)
					{
					return; // use default -> wrong parent solid Params
					}
				bx = parent.Parameter[1].mVal.dVal;
				bh = parent.Parameter[2].mVal.dVal;
				#endregion
				Vector3 pt = new Vector3();
				if(parentSolid.Matrix != null)
					{
					pt.y = parentSolid.Matrix.Origin.y;
					pt.z = parentSolid.Matrix.Origin.z;	
					}

				if(this.mMatrix == null)
					{
					mMatrix = GetRefMatrix(mRefpage, pt, bx, bh);
					}
				else
					{
					// use this entension as origin of our parent
					mMatrix = mMatrix * GetRefMatrix(mRefpage, pt, bx, bh);	
					}
				}
			catch(Exception e)
				{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				}
			}
				
		// returns the result of the NcGenLevel 
		internal eNcGenlevelResult GenType()
			{
			if(NcTree.m_colGenLevel != null) 
				{
				// search for our Node in NcGenLevel
				NcNodeFilterBase filter = NcTree.m_colGenLevel.FindEntry(this);
				if(filter != null) // found -> check if this NcGenLevel changes the standart behavior
					{
					NcGenLevelElement element = filter.Tag as NcGenLevelElement;
					if(element != null)
						{
						switch (element.genType)
							{
							case eNcGenLevelType.eChangeParameter: // only change Parameter
								break;
							case eNcGenLevelType.eSolidsNoGenerate: 
								return eNcGenlevelResult.eAbort; // dont generate this NcBaseNode and children
							}
						}
					}
				}
			return eNcGenlevelResult.eContinue;
			}

		internal bool AddNcNodes()
			{
			// A node with a cross reference already exists in the tree and is not built again.
			if(this.mCrossReference != null)
				{
				return true;
				}
			if(this.GenType() == eNcGenlevelResult.eAbort)
				{
				return true;
				}

			#region check Solids in node
			// geometry handling:
			// if node doesnt contain a mSolid but mSolids
			// then mSolids are only used for booleanOperations
			for(int i=0; i < this.mSolids.Count; i++) // loop through all cutting solids
				{
				NcBaseSolid solid = this.mSolids[i] as NcBaseSolid;
				if(solid != null)
					{
					if(solid.SolidObject != null)
						{
						if(this.SolidObject == null) // clear our solid because there is no current Operation
							{
							this.SolidObject = solid.SolidObject;
							solid.SolidObject = null;	// we must make sure that solid is equal this
							}
						else if(ApplyBooleanOperation(solid))
							{
							solid.SolidObject = null;	// we must make sure that solid is equal this
							}
						}
					}
				}
			#endregion
			return true;
			}

		/// <summary>
		/// Only attributes marked for compare on both nodes are checked, without case; an attribute
		/// missing on this node does not make the nodes differ.
		/// </summary>
		internal override bool CheckEqual(NcBaseObj  obj)
			{
			NcBaseNode node = obj as NcBaseNode ;
			if(node != null)
				{
				foreach(NcAttribute att2 in node.mAtts)
					{
					if(att2.mIsForCompare)
						{
						NcAttribute att1 = this.mAtts.Find(att2.mName);
						if(att1 != null && att1.mIsForCompare)
							{
							if (String.Compare(att1.mVal, att2.mVal, true) != 0)
								{
								return false;
								}
							}
						}
					}
				}
			return(true);
			}

		#endregion

		public override void Dispose()
			{
			// Assumes every entry is a NcBaseSolid; base disposal of movements and parameters is
			// not called here.
			for(int i=0; i< mSolids.Count; i++) // loop through all solids
				{
				NcBaseSolid solid = mSolids[i] as NcBaseSolid; 
				solid.Dispose();
				}
			}

		/// <summary>
		/// Types must match exactly; subclasses of the type are not found.
		/// </summary>
		public void FindObjects(ref NcBaseObjCollection objList, System.Type objType, bool recursive)
			{
			foreach(NcBaseObj thisObj in this.Clients)
				{
				if(thisObj.GetType() == objType)
					{
					objList.Add(thisObj);
					}
				}
			foreach (NcBaseObj thisObj in this.mSolids)
				{
				if(thisObj.GetType() == objType)
					{
					objList.Add(thisObj);
					}
				}
			// Recursion casts every child to NcBaseNode, so any other kind of child throws here.
			if(recursive)
				{
				foreach(NcBaseNode node in Clients)
					{
					node.FindObjects(ref objList, objType, recursive);
					}
				}
			}

		/// <summary>
		/// Search attribute of node and gives back this or EmptyString 
		/// uses NO case sensitive string compare
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		public String GetAttributeVal(String name)
			{
			try
				{
				NcAttribute att = mAtts.Find(name);
				return att != null ? att.mVal : "";
				}
			catch
				{
				return "";
				}
			}
		}
	}
