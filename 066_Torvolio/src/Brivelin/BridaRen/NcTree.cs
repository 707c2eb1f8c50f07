/*
 * Builds solids from a node tree and turns placement matrices into translations and rotation
 * angles. In the fast path, CreateSolids runs TurboTreeComputeMovements. That method computes
 * movements and parameters and gathers the nodes whose type lies in 10000 to 11000. It merges
 * equal nodes into a temporary redundant tree through CrossReference links, updates that tree and
 * positions the solid objects. It then clears the links and disposes of the tree.
 * SetAtLocalSpacePositioning stores the current node and its inverted global matrix for the later
 * local-coordinate queries. Static factories each build a one-node tree for a template part, and a
 * shared static filter list records generation-level elements by type.
 */
using System;

using Brivelin.CyMath;
using Brivelin.BridaRen.Solids;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.BridaRen;

namespace Brivelin.BridaRen
{
	/// <summary>
	/// NcTree 的摘要说明.
	/// </summary>
	public class NcTree : NcBaseTree
	{
		#region 构造，生成，以及静态方法
		/// <summary>
		/// Shared by every tree: filters keyed by type code, each Tag carrying an
		/// NcGenLevelElement. It stays null until the first GenLevelListAdd.
		/// </summary>
		internal static NcNodeFilterCollection NcTypIDList = null;

		// Node 和 Solid 放置时的只用参数
		protected NcBaseNode mCurrentNode = null;
		/// <summary>
		/// The global matrix of mCurrentNode and its inverse; both are null while placing in local
		/// space.
		/// </summary>
		protected Matrix34 mCurrentMatrix = null;
		protected Matrix34 mCurrentMatrixInv = null;
		protected NcBaseTree mRedundantTree = null;
		protected bool mPlacingLocal = true;	// to place in local coordinates flag

		public NcTree()
		{
			// Each new tree starts with one root parameter, named by A.EN.L(0x697), with the value
			// 10.0.
			NcPara newPara = new NcPara(A.EN.L(0x697), 10.0, null);
			int dum = Root.Parameter.Add(newPara);
		}

		/// <summary>
		/// 查找 redundant tree 中与 currNode 冗余的下层 node.
		/// 没找到则返回空 null. 方法找到符合坐标系一样，参数一样（Tree裁剪之后的空间中）的节点
		/// </summary>
		/// <param name="currNode">被查找的 Child Node 和 SolidObj</param>
		/// <returns>返回找到的 node</returns>
		protected NcNode FindRedundantNode(NcNode currNode)
		{
			try 
			{
				// A node that is already linked is skipped. The candidates are the redundant tree
				// root's direct clients, compared by TreeNodeEquals with a 0.0001 tolerance; the
				// first equal one is returned. Any exception gives null, for example when there is
				// no redundant tree.
				if(currNode.CrossReference != null) return null;
				double dAccuracy = 0.0001;
				foreach(NcNode node in mRedundantTree.Root.Clients)
				{
					if(node.TreeNodeEquals(currNode, dAccuracy, false))
					{
						return node;
					}
				}
			}
			catch
			{
			}
			return null;
		}
		/// <summary>
		/// 增加 currNode 到 redundant tree 中, 返回冗余添加成功与否
		/// </summary>
		/// <param name="currNode">要添加的节点</param>
		/// <returns>找到冗余替代节点，返回假；否则（新节点）添加到冗余 Tree 并返回真。</returns>
		protected bool AddRedundantNodeToRedundantTree(NcNode currNode)
		{
			try 
			{
				if(currNode.CrossReference != null) return false;

				// If an equal node is found, currNode links to it and joins its list of
				// represented nodes. Otherwise currNode is inserted as a new bough, and the
				// inserted node gets a fresh list holding currNode and has its movements cleared
				// and recomputed.
				NcNode retNcNode = FindRedundantNode(currNode);
				if(retNcNode != null) 
				{
					currNode.CrossReference = retNcNode;// a cross ref. node in redundant tree or other node.be referred.
					int nPos = retNcNode.mRedundancyParentList.Add(currNode);
				}
				else
				{
					retNcNode = mRedundantTree.Root.InsertBough(currNode);	// append a none redundant node
					if(retNcNode != null)
					{
						currNode.CrossReference = retNcNode;
						retNcNode.mRedundancyParentList = new NcBaseObjCollection();
						int nPos = retNcNode.mRedundancyParentList.Add(currNode);
						retNcNode.Movements.Clear();
						retNcNode.ComputeMovementsAndParameter_Internal();
					}
				}
				// Also returns true when InsertBough returns null; returns false only for an
				// already linked node or on an exception.
				return true;
			}
			catch
			{
				return false;
			}
		}

		// for crossing check
		internal NcBaseTree RedundantTree
		{
			get { return mRedundantTree; }
		}

		/// <summary>
		/// Decomposes lastGlobalMat * globalMatByLast, or a copy of lastGlobalMat when the first is
		/// null, into the image of the origin and three angles. The z angle comes from the x axis
		/// direction in the xy plane, the y angle from its elevation, and the x angle from the y
		/// axis after undoing z and y. Two null matrices give zero vectors. The method returns
		/// false when the x axis maps to almost zero length.
		/// </summary>
		internal static bool ComputeLocalCrd(Matrix34 globalMatByLast, Matrix34 lastGlobalMat, out Vector3 retTrans, out Vector3 retRot)
		{
			Matrix34 g_crd = null;
			if(globalMatByLast != null)
				g_crd = lastGlobalMat * globalMatByLast;
			else
			{
				if(lastGlobalMat != null)
					g_crd = (Matrix34)lastGlobalMat.Clone();
				else
				{
					retTrans = new Vector3();
					retRot = new Vector3();
					return true;
				}
			}

			retRot = new Vector3();

			// trans
			retTrans = g_crd.MultPoint(new Vector3(0,0,0));
			Matrix34 t_t2o_matrix = Matrix34.Translation(-retTrans.x, -retTrans.y, -retTrans.z);
			g_crd = g_crd * t_t2o_matrix;

			// rot
			Vector3 rotVec_x = g_crd.MultPoint(new Vector3(1,0,0));
			Vector3 rotVec_y = g_crd.MultPoint(new Vector3(0,1,0));

			double dHypotenuse = CyMath.Util.Sqrt(rotVec_x.x*rotVec_x.x + rotVec_x.y*rotVec_x.y);
			// When the x axis is almost vertical, the z angle stays 0 and the y angle is ±π/2 from
			// Atan2(z, 0), so z=1 gives π/2. The x angle then comes from the y axis after undoing
			// that y turn.
			if(dHypotenuse < 1e-10)
			{
				if(CyMath.Util.Abs(rotVec_x.z) < 1e-10) 
				{
					return false;	// degradation
				}

				retRot.y = CyMath.Util.Atan2(rotVec_x.z, 0.0);
				Matrix34 tm_m2o = Matrix34.RotationY(CyMath.Util.Cos(-retRot.y), CyMath.Util.Sin(-retRot.y));
				rotVec_y = tm_m2o.MultPoint(rotVec_y);
				retRot.x = -CyMath.Util.Atan2(rotVec_y.z, rotVec_y.y);

				return true;
			}
			
			// xrot
			retRot.y = CyMath.Util.Atan2(rotVec_x.z, dHypotenuse);
			retRot.z = -CyMath.Util.Atan2(rotVec_x.y, rotVec_x.x);
			Matrix34 tm_t2m2 = Matrix34.RotationZ(CyMath.Util.Cos(-retRot.z), CyMath.Util.Sin(-retRot.z));
			g_crd *= tm_t2m2;

			Matrix34 tm_m2m = Matrix34.RotationY(CyMath.Util.Cos(-retRot.y), CyMath.Util.Sin(-retRot.y));
			g_crd *= tm_m2m;

			// y_rot
			rotVec_y = g_crd.MultPoint(new Vector3(0,1,0));
			// When the y axis image has almost no y or z part, the x angle stays 0 rather than
			// taking Atan2 of two near-zero values.
			if(CyMath.Util.Abs(rotVec_y.z) > 1e-8 || CyMath.Util.Abs(rotVec_y.y) > 1e-8) 
				retRot.x = -CyMath.Util.Atan2(rotVec_y.z, rotVec_y.y);

			return true;
		}

		/// <summary>
		/// Same decomposition for a single matrix, but the translation comes from its Origin and
		/// the degeneracy threshold is 1e-12 instead of 1e-10.
		/// </summary>
		internal static bool ComputeLocalCrd(Matrix34 crdSys, out Vector3 retTrans, out Vector3 retRot)
		{
			retTrans = crdSys.Origin;
			retRot = new Vector3();
			Matrix34 trans_m = Matrix34.Translation(-retTrans.x, -retTrans.y, -retTrans.z);
			Matrix34 whole_crdTransMtrx = crdSys * trans_m;

			// x rot
			Vector3 rotVec_x = whole_crdTransMtrx.MultPoint(new Vector3(1,0,0));
			Vector3 rotVec_y = whole_crdTransMtrx.MultPoint(new Vector3(0,1,0));

			double dHypotenuse = CyMath.Util.Sqrt(rotVec_x.x*rotVec_x.x + rotVec_x.y*rotVec_x.y);

			if(dHypotenuse < 1e-12)
			{
				if(CyMath.Util.Abs(rotVec_x.z) < 1e-12) 
				{
					return false;	// degradation
				}

				retRot.y = CyMath.Util.Atan2(rotVec_x.z, 0.0);
				Matrix34 tm_m2o = Matrix34.RotationY(CyMath.Util.Cos(-retRot.y), CyMath.Util.Sin(-retRot.y));
				rotVec_y = tm_m2o.MultPoint(rotVec_y);
				retRot.x = -CyMath.Util.Atan2(rotVec_y.z, rotVec_y.y);
			
				return true;
			}
			
			// xrot
			retRot.y = CyMath.Util.Atan2(rotVec_x.z, dHypotenuse);
			retRot.z = -CyMath.Util.Atan2(rotVec_x.y, rotVec_x.x);
			Matrix34 tm_t2m2 = Matrix34.RotationZ(CyMath.Util.Cos(-retRot.z), CyMath.Util.Sin(-retRot.z));
			whole_crdTransMtrx *= tm_t2m2;

			Matrix34 tm_m2m = Matrix34.RotationY(CyMath.Util.Cos(-retRot.y), CyMath.Util.Sin(-retRot.y));
			whole_crdTransMtrx *= tm_m2m;

			// y_rot
			rotVec_y = whole_crdTransMtrx.MultPoint(new Vector3(0,1,0));
			if(CyMath.Util.Abs(rotVec_y.z) > 1e-8 || CyMath.Util.Abs(rotVec_y.y) > 1e-8) 
				retRot.x = -CyMath.Util.Atan2(rotVec_y.z, rotVec_y.y);

			return true;
		}

		internal bool TurboComputeMovements(NcNode root)
		{
			if(root == null) 
				root = Root;
			return ComputeMovementsAndParameter(root);
		}

		/// <summary>
		/// 计算相对于上一节点到当前节点复合运动的局部坐标系(相对值)
		/// </summary>
		/// <param name="globalMatByLast">上一节点的全局配置</param>
		/// <param name="retTrans">返回的平移</param>
		/// <param name="retRot">返回的旋转</param>
		/// <returns>计算正确返回真，否则返回假</returns>
		internal bool ComputeLocalCrdByLastNextTree(Matrix34 globalMatByLast, ref Vector3 retTrans, ref Vector3 retRot)
		{
			try 
			{
				// Uses the inverse matrix set by SetAtLocalSpacePositioning. The decomposition's
				// own result is ignored, so true only means that no exception occurred.
				bool b_crex = ComputeLocalCrd(mCurrentMatrixInv, globalMatByLast, out retTrans, out retRot);

				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// used for target query. computer target from global to current local
		/// </summary>
		/// <param name="globalTrans">in/out</param>
		/// <param name="globalRot">in/out</param>
		internal bool ComputeLocalCrdByGlobal(ref Vector3 globalTrans, ref Vector3 globalRot)
		{
		#region do the inverse transformation to solve local crd
			// Works only in global mode. It builds a matrix from the x, y and z rotations,
			// skipping angles below 1e-8, then adds the translation. It combines that matrix with
			// the stored inverse and writes back the local translation and angles. In local mode
			// it returns false and leaves both inputs unchanged.
			if(!mPlacingLocal)
			{
				Matrix34 tm_l2g_solid = new Matrix34();
			
				if(CyMath.Util.Abs(globalRot.x) > 1e-8) 
					tm_l2g_solid *= Matrix34.RotationX(CyMath.Util.Cos(globalRot.x), CyMath.Util.Sin(globalRot.x));
				if(CyMath.Util.Abs(globalRot.y) > 1e-8) 
					tm_l2g_solid *= Matrix34.RotationY(CyMath.Util.Cos(globalRot.y), CyMath.Util.Sin(globalRot.y));
				if(CyMath.Util.Abs(globalRot.z) > 1e-8) 
					tm_l2g_solid *= Matrix34.RotationZ(CyMath.Util.Cos(globalRot.z), CyMath.Util.Sin(globalRot.z));

				tm_l2g_solid *= Matrix34.Translation(globalTrans.x, globalTrans.y, globalTrans.z);

				Vector3 _localRot = new Vector3();

				bool b_crex = ComputeLocalCrd(mCurrentMatrixInv, tm_l2g_solid, out globalTrans, out _localRot);
				globalRot = new Vector3(_localRot);
				
				return true;
			}
			else
				return false;
			#endregion
		}

		/// <summary>
		/// will call FindNodes() to find child nodes actually in the tree. ignore invalid nodes
		/// </summary>
		/// <param name="root">Tree 起始节点</param>
		/// <returns>计算具有坐标约束的 Tree 成功返回真，否则返回假。</returns>
		internal bool TurboTreeComputeMovements(NcNode root)
		{
			NcNodeFilterCollection ncNodeTypFilterList;
			NcBaseObjCollection ncNodeList;

			try 
			{
				if (root == null) 
				{
					root = Root;
				}

				// all clients movements and parameter list
				if(!ComputeMovementsAndParameter(root)) return false;

				//
				// create turbo tree
				//
				mRedundantTree = null;
				ncNodeTypFilterList = new NcNodeFilterCollection();
				// Only nodes with a type from 10000 to 11000 take part in redundancy merging.
				int nDummy = ncNodeTypFilterList.Add( new NcNodeFilterPair(10000, 11000) );
				ncNodeList = new NcBaseObjCollection();
				if( FindNodes(root, ncNodeTypFilterList, ref ncNodeList) )
				{
					mRedundantTree = new NcBaseTree(this);	// new tree without node and solid
					foreach(NcNode node in ncNodeList)
					{
						bool bDummy = AddRedundantNodeToRedundantTree(node);
					}
				}

				//
				// Turbo movement and Para
				//
				bool bRedundantTreeComputing = (mRedundantTree == null) || mRedundantTree.Update(null);

				// call all SolidObj positioning
				root.InitAllSolidObjects();
				bool bRet = root.ComputeSolidObjs();
				// CrossReference links are cleared on every gathered node before the redundant
				// tree is disposed of, so after a normal return no node points into it.
				foreach(NcNode node in ncNodeList)
				{
					node.CrossReference = null;
				}
				if(mRedundantTree != null)
					mRedundantTree.Dispose();
				mRedundantTree = null;
				return bRet;
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// 如果是默认空间则为真，否则是全局空间
		/// </summary>
		/// <param name="l">当前节点</param>
		/// <param name="flag">是否为默认空间</param>
		/// <returns>空间设置成功返回真，否则返回假。</returns>
		internal bool SetAtLocalSpacePositioning(NcBaseNode l, bool flag)
		{
			try 
			{
				// With the same mode and the same node, nothing is recomputed. Any change
				// recomputes the global matrix and its inverse in global mode, or clears both in
				// local mode. An exception clears the node and both matrices and returns false.
				if(mPlacingLocal == flag)
				{
					if(l.Equals(mCurrentNode))
						return true;
				}

				mPlacingLocal = flag;

				mCurrentNode = l;

				if(flag == false)// not local space and this is new node
				{
					mCurrentMatrix     = l.ComputeGlobalMatrix();
					mCurrentMatrixInv = Matrix34.Invert(mCurrentMatrix);
				}
				else
				{
					mCurrentMatrix = null;
					mCurrentMatrixInv = null;
				}
				return true;
			}
			catch
			{
				mCurrentNode     = null;
				mCurrentMatrix = null;
				mCurrentMatrixInv = null;
				return false;
			}
		}

		public static void GenLevelListClear()
		{
			NcTypIDList = null;
		}

		public static void GenLevelListAdd(int ncTypID, NcGenLevelElement ncEle)
		{
			// The first call only creates the list and adds the filter. Later calls skip a type
			// that any filter already accepts, checked through a throwaway node with that Typ.
			if(NcTypIDList == null) 
			{
				NcTypIDList = new NcNodeFilterCollection();
			}
			else
			{
				NcBaseNode baseNode = new NcBaseNode((NcBaseNode)null);
				baseNode.Typ = ncTypID;
				if( NcTypIDList.IsIn(baseNode) ) return;	// is already there
			}
			NcNodeFilterSingle newFilter = new NcNodeFilterSingle(ncTypID);
			newFilter.Tag = ncEle;
			int dum = NcTypIDList.Add(newFilter);
		}

		/// <summary>
		/// 产生实体, 默认采用快速法
		/// </summary>
		/// <param name="root">节点树的根节点</param>
		/// <returns>得到包含实体的列表，否则为空</returns>
		public SolidObjCollection CreateSolids(NcNode root)
		{
			return CreateSolids(root, true);
		}
		/// <summary>
		/// turbo picks TurboTreeComputeMovements, otherwise the base Update. On success, each node
		/// that FindNodes returns for a null filter adds its solid if it has one. Null means the
		/// computation or the node search failed, or an exception was logged.
		/// </summary>
		public SolidObjCollection CreateSolids(NcNode root, bool turbo)
		{
			try 
			{
				if (root == null) 
				{
					root = Root;
				}

				bool bRet = false;
				if(turbo)
					bRet = TurboTreeComputeMovements(root);
				else
					bRet = base.Update(root);

				if(bRet)
				{
					NcBaseObjCollection nodeList = new NcBaseObjCollection();
					if(FindNodes(root, null, ref nodeList))
					{
						SolidObjCollection solids = new SolidObjCollection();
						foreach(NcNode node in nodeList)
						{
							if(node.SolidObject!=null)
							{
								int dum = solids.Add(node.SolidObject);
							}
						}
						return solids;
					}
				}
				return null;
			}
			catch(Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// A leftOrRight of 0 gives type 10303; any other value gives 10304. The tile gets four
		/// parameters through Set, a tile solid moved by a translation, and node movements of a
		/// rotation plus a translation of (0, thickness, thickness). Movements are computed before
		/// the node joins its new tree's root clients.
		/// </summary>
		public static NcNode CreateTemplateVergeTile(string name, int leftOrRight, double width, double height
			, double thickness, int materialID)	// leftofright == 0 left side
		{
			try 
			{
			NcTree aTree = new NcTree();

			//
			// add node
			//
			NcNode templateTile = new NcNode(aTree.Root);
			templateTile.Name = name;
			templateTile.MaterialID = materialID;

			NcPara para_dbl    = templateTile.Parameter.Set(new NcPara(A.EN.L(0x333), 0.0, null) );
			NcPara para_width  = templateTile.Parameter.Set(new NcPara(A.EN.L(0x3C1), width, null) );
			NcPara para_height = templateTile.Parameter.Set(new NcPara(A.EN.L(0x3C6), height, null) );
			NcPara para_dicksse= templateTile.Parameter.Set(new NcPara(A.EN.L(0x3CB), thickness, null) );

			SolidTile testSolid = new SolidTile(templateTile, A.EN.L(0x666),
				A.EN.L(0x3D7), A.EN.L(0x3DE), A.EN.L(0x3E5), A.EN.L(0x3EC),
				A.EN.L(0x417), A.EN.L(0x417)
				);
			testSolid.MaterialID = materialID;
			int nUp1 = testSolid.Movements.AddTranslation(A.EN.L(0x408), A.EN.L(0x47A), A.EN.L(0x44B));
			
			int nID  = templateTile.Solids.Add(testSolid);

			int nTileOrig = templateTile.Movements.AddRotationGRAD(A.EN.L(0x669), A.EN.L(0x417), A.EN.L(0x417));
			templateTile.Movements.Add( new NcMovementTranslation( new Vector3(0, thickness, thickness) ) );

			((NcBaseObj)templateTile).ComputeMovementsAndParameter_External();

			if(leftOrRight == 0)
			{
				templateTile.Typ = 10303;
			}
			else
			{
				templateTile.Typ = 10304;
			}
			aTree.Root.Clients.Add(templateTile);
			return templateTile;
			}
			catch(Exception e)
			{
				Logging.Log(null, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Builds a cylinder node of type 10302 whose two sized parameters both take the diameter.
		/// </summary>
		public static NcNode CreateTemplateRidgeTile(string name, double diameter, int materialID)
		{
			try 
			{
				NcTree aTree = new NcTree();

				//
				// add node
				//
				NcNode templateTile = new NcNode(aTree.Root);
				templateTile.Name = name;
				templateTile.Typ = 10302;
				templateTile.MaterialID = materialID;

				NcPara para_dbl    = templateTile.Parameter.Set(new NcPara(A.EN.L(0x333), 0.0, null) );
				NcPara para_width  = templateTile.Parameter.Set(new NcPara(A.EN.L(0x3C1), diameter, null) );
				NcPara para_height = templateTile.Parameter.Set(new NcPara(A.EN.L(0x3C6), diameter, null) );

				SolidCylinder testSolid = new SolidCylinder(templateTile, A.EN.L(0x670),
					A.EN.L(0x3D7), A.EN.L(0x3DE), A.EN.L(0x417), A.EN.L(0x417)
					);
				testSolid.MaterialID = materialID;
				int nUp1 = testSolid.Movements.AddTranslation(A.EN.L(0x408), A.EN.L(0x417), A.EN.L(0x417) );
			
				int nID  = templateTile.Solids.Add(testSolid);

				bool bValue = ((NcBaseObj)templateTile).ComputeMovementsAndParameter_External();

				int i = aTree.Root.Clients.Add(templateTile);
				return templateTile;
			}
			catch(Exception e)
			{
				Logging.Log(null, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Wraps a clone of theSolid in a fixed solid, with no parameters, movements or type set. A
		/// null solid gives null before any tree is built.
		/// </summary>
		public static NcNode CreateTemplateCySolid(string name, Solid theSolid)
		{
			try 
			{
				if(theSolid == null) return null;
				NcTree aTree = new NcTree();

				//
				// add node
				//
				NcNode templateTile = new NcNode(aTree.Root);
				templateTile.Name = name;

				SolidFix testSolid = new SolidFix(templateTile, A.EN.L(0x683), theSolid.Clone() as Solid);
			
				int nID  = templateTile.Solids.Add(testSolid);

				int i = aTree.Root.Clients.Add(templateTile);
				return templateTile;
			}
			catch(Exception e)
			{
				Logging.Log(null, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Builds a gutter node of type 10301 whose height parameter is half the diameter, so a
		/// diameter of 0.2 gives 0.1. Unlike the tile and cylinder factories, it computes movements
		/// before the solid is attached.
		/// </summary>
		public static NcNode CreateTemplateRaingutter(string name, double diameter, double thickness, int materialID)
		{
			try 
			{
				NcTree aTree = new NcTree();

				//
				// add node
				//
				NcNode templateTile = new NcNode(aTree.Root);
				templateTile.Name = name;
				templateTile.Typ = 10301;
				templateTile.MaterialID = materialID;

				NcPara para_dbl    = templateTile.Parameter.Set( new NcPara(A.EN.L(0x333), 0.0, null) );
				NcPara para_width  = templateTile.Parameter.Set( new NcPara(A.EN.L(0x3C1), diameter, null) );
				NcPara para_height = templateTile.Parameter.Set( new NcPara(A.EN.L(0x3C6), 0.5*diameter, null) );
				NcPara para_dicksse= templateTile.Parameter.Set( new NcPara(A.EN.L(0x3CB), thickness, null) );

				SolidArcGutter testSolid = new SolidArcGutter(templateTile, A.EN.L(0x68A),
					A.EN.L(0x3D7), A.EN.L(0x3DE), A.EN.L(0x3EC), 
					A.EN.L(0x417), A.EN.L(0x417)
					);
				testSolid.MaterialID = materialID;
				int nUp1 = testSolid.Movements.AddTranslation(A.EN.L(0x408), A.EN.L(0x417), A.EN.L(0x417));

				((NcBaseObj)templateTile).ComputeMovementsAndParameter_External();
				int nID  = templateTile.Solids.Add(testSolid);

				int i = aTree.Root.Clients.Add(templateTile);
				return templateTile;
			}
			catch(Exception e)
			{
				Logging.Log(null, e.StackTrace, LoggingType.Error);
				return null;
			}
		}
		#endregion

	}
}
