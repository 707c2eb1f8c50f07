/*
 * Builds solid geometry for a node tree and converts placements between global and local frames.
 * PlaceGlobal stores a placement state (current node, its global matrix and that matrix's
 * inverse), which the two Transform methods read before they hand matrices to
 * MatrixToTranslationRotation to split them into a translation and three rotation angles. With
 * turbo on, CreateSolids runs BuildCurrentNodeSolidAll. While solids are computed, that method
 * groups equal nodes of types 10000 to 11000 under shared hub nodes in a temporary redundant tree.
 * A static filter list maps node type IDs to NcGenLevelElement tags, and static factories build
 * single-node template trees for tiles, gutters and fixed solids.
 */
using System;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyNcStruct
{
	//---------------------------------------------------------------------------
	/// <summary>
	/// Wrapper class for a generation node.
	/// </summary>
	public class NcGenLevelElement
	{
		/// <summary>
		/// Level type carried by this wrapper; GenLevelListAdd stores the wrapper as the Tag of a
		/// single-type filter, so it can be found again by node type.
		/// </summary>
		public eNcGenLevelType	genType;


		public NcGenLevelElement(eNcGenLevelType type)			
		{ 
			genType=type;
		}
	}


	//---------------------------------------------------------------------------
	/// <summary>
	/// Base 2 direction(bottom up) tree.
	/// </summary>
	public class NcTree : NcBaseTree
	{

		/// <summary>
		/// Contains all instance of class NcNodeFilterBase
		/// which contains all node type and its corresponding elements.
		/// </summary>
		internal static NcNodeFilterCollection m_colGenLevel;


		/// <summary>
		/// Node last passed to PlaceGlobal; it is set to null when placement fails, which makes the
		/// next PlaceGlobal call recompute.
		/// </summary>
		protected NcBaseNode		mCurrentNode;
		/// <summary>
		/// Global matrix of mCurrentNode; it and the inverse below are both null in local mode.
		/// </summary>
		protected Torvolio.CyMath.Matrix34		mCurrentMatrix;
		/// <summary>
		/// The Transform methods combine incoming placements with this inverse.
		/// </summary>
		protected Torvolio.CyMath.Matrix34		mCurrentMatrixInv;
		/// <summary>
		/// Set only inside BuildCurrentNodeSolidAll and null again when it ends, so RedundantTree
		/// and FindRedundantNode see a tree only while solids are being computed.
		/// </summary>
		protected NcBaseTree		mRedundantTree;
		/// <summary>
		/// Starts true, so TransformGlobalLocalTranslationRotation returns false until PlaceGlobal
		/// is called with local set to false.
		/// </summary>
		protected bool				mPlacingLocal = true; 



		//-------------------------------------------------------------------
		public NcTree()
		{
			// Every NcTree root gets DSIZE = 10.0; a parameter expression that names &DSIZE and
			// finds it neither locally nor on a loaded tree's root reads this value.
			Root.Parameter.Add(new NcPara("DSIZE", 10.0, null)) ;
		}
		


		//-------------------------------------------------------------------	
		/// <summary>
		/// Finds an already registered redundant node equal to the given node.
		/// </summary>
		protected NcNode FindRedundantNode(NcNode currNode)
		{
			// Returns null for a node that already has a hub parent, and also when any exception
			// occurs, for example when no redundant tree exists. Otherwise it returns the first
			// client of the redundant tree root that UnifiedCleanupCompare accepts against
			// currNode within 0.0001.
			try
			{
				///...break
				if(currNode.m_hubParent!=null)	return null;


				const double	kErrTrans=0.0001;
				foreach(NcNode s in mRedundantTree.Root.Clients)
					if(s.UnifiedCleanupCompare(currNode,kErrTrans,false)) return s;
				return null;
			}
			catch
			{
				return null;
			}
		}


		//-------------------------------------------------------------------	
		/// <summary>
		/// Adds the node to the redundant tree.
		/// </summary>
		protected bool AddRedundantNodeToRedundantTree(NcNode currNode)
		{
			// Returns false if currNode already has a hub or an exception occurs, and true
			// otherwise.
			try
			{
				///...break
				if(currNode.m_hubParent!=null)	return false;


				///..look for already existed redundant node
				NcNode s=FindRedundantNode(currNode);

				
				if(s!=null) 
				{
					// An equal node exists, so currNode joins its group; the hub link also makes
					// FindRedundantNode skip currNode later.
					currNode.m_hubParent=s;
					s.m_idsWatchingClients.Add(currNode);
				}
				else ///... append redundant node
				{
					// No equal node exists, so the inserted bough becomes the new group's hub. Its
					// movements are cleared and reset for turbo use, and a fresh watching-clients
					// list starts with currNode, so later equal nodes join this list.
					s = mRedundantTree.Root.InsertBough(currNode); 
					if(s!=null)
					{
						currNode.m_hubParent=s;
						s.m_idsWatchingClients=new NcBaseObjCollection();
						s.m_idsWatchingClients.Add(currNode);
						s.Movements.Clear();
						s.ResetMovementsForTurbos();
					}
				}

				return true;
			}
			catch
			{
				return false;
			}

		}//end AddRedundantNodeToRedundantTree


		//-------------------------------------------------------------------	
		internal NcBaseTree RedundantTree
		{
			get { return mRedundantTree; }
		}
 

		//-------------------------------------------------------------------	
		internal static bool MatrixToTranslationRotation( 
			Torvolio.CyMath.Matrix34 m1, 
			Torvolio.CyMath.Matrix34 m2, 
			out Torvolio.CyMath.Vector3 t,
			out Torvolio.CyMath.Vector3 r)
		{
			// Splits m2*m1 into translation t and angles r; a null m1 uses m2 alone, and if both
			// are null t and r are zero and the result is true. t is where the origin lands. After
			// t is removed, the X axis image gives r.z (negated heading in the XY plane) and r.y
			// (elevation), and the Y axis image, with those rotations undone, gives r.x. Example:
			// identity gives v1=(1,0,0), len 1, r.y=Atan2(0,1)=0, r.z=0, v2=(0,1,0), r.x=0.
			Torvolio.CyMath.Matrix34 m3=null;
			
			if(m1!=null)
				m3 = m2*m1;
			else if(m2!=null)
				m3=(Torvolio.CyMath.Matrix34)m2.Clone();
			else //identity matrix
			{
				t=new Torvolio.CyMath.Vector3();
				r = new Torvolio.CyMath.Vector3();
				return true;
			}

			r	=	new Torvolio.CyMath.Vector3();
			t	=	m3.MultPoint( new Torvolio.CyMath.Vector3(0,0,0) );

			Torvolio.CyMath.Matrix34 m4=Torvolio.CyMath.Matrix34.Translation( (-t.x), (-t.y), (-t.z) );

			m3 *= m4;

			Torvolio.CyMath.Vector3 v1=m3.MultPoint( new Torvolio.CyMath.Vector3(1,0,0) );
			Torvolio.CyMath.Vector3 v2=m3.MultPoint( new Torvolio.CyMath.Vector3(0,1,0) );

			double len=Torvolio.CyMath.Util.Sqrt(v1.x*v1.x + v1.y*v1.y);

			// X maps onto the Z axis, so there is no heading: r.z stays 0, r.y comes from
			// Atan2(v1.z, 0), and r.x is read from the Y axis after that Y rotation is undone. If
			// v1.z is also near zero there is no usable X direction, and the result is false.
			if(len<1e-10)	//x an den z-achsen!
			{
				if( Torvolio.CyMath.Util.Abs(v1.z) < 1e-10) 	return false; //error

				r.y = Torvolio.CyMath.Util.Atan2(v1.z, 0);
				m4  = Torvolio.CyMath.Matrix34.RotationY(Torvolio.CyMath.Util.Cos(-(r.y)), Torvolio.CyMath.Util.Sin(-(r.y)) );
				v2=m4.MultPoint(v2);
				r.x=  -Torvolio.CyMath.Util.Atan2(v2.z, v2.y);

					return true;
			}


			r.y = Torvolio.CyMath.Util.Atan2(v1.z, len);
			r.z = -Torvolio.CyMath.Util.Atan2(v1.y, v1.x);

			m4  = Torvolio.CyMath.Matrix34.RotationZ(Torvolio.CyMath.Util.Cos(-(r.z)), Torvolio.CyMath.Util.Sin(-(r.z)) );
			m3 *= m4;
			m4  = Torvolio.CyMath.Matrix34.RotationY(Torvolio.CyMath.Util.Cos(-(r.y)), Torvolio.CyMath.Util.Sin(-(r.y)) );
			m3 *= m4;


			v2=m3.MultPoint( new Torvolio.CyMath.Vector3(0,1,0) );


			// If the Y image has both z and y within 1e-8, r.x stays 0 instead of taking Atan2 of
			// two near-zero values.
			if(Torvolio.CyMath.Util.Abs(v2.z) > 1e-8 || Torvolio.CyMath.Util.Abs(v2.y) > 1e-8)
				r.x=-Torvolio.CyMath.Util.Atan2(v2.z, v2.y);

			
			return true;
		}


		//-------------------------------------------------------------------
		internal static bool MatrixToTranslationRotation(
			Torvolio.CyMath.Matrix34 m1, 
			out Torvolio.CyMath.Vector3 t,
			out Torvolio.CyMath.Vector3 r)
		{
			// Same decomposition for one matrix, but t is read from m1.Origin and the degenerate
			// test uses 1e-12 rather than 1e-10.
			t=	m1.Origin;
			r   =   new Torvolio.CyMath.Vector3();

			Torvolio.CyMath.Matrix34 m4=Torvolio.CyMath.Matrix34.Translation( (-t.x), (-t.y), (-t.z) );
			Torvolio.CyMath.Matrix34 m3 = m1 * m4; //subtract translation

			Torvolio.CyMath.Vector3 v1=m3.MultPoint( new Torvolio.CyMath.Vector3(1,0,0) );
			Torvolio.CyMath.Vector3 v2=m3.MultPoint( new Torvolio.CyMath.Vector3(0,1,0) );

			double len=Torvolio.CyMath.Util.Sqrt(v1.x*v1.x + v1.y*v1.y);

			if(len< 0.000000000001)	//x an den z-achsen!
			{
				if( Torvolio.CyMath.Util.Abs(v1.z) < 0.000000000001) 	return false; //error
				r.y = Torvolio.CyMath.Util.Atan2(v1.z, 0);

				m4  = Torvolio.CyMath.Matrix34.RotationY(Torvolio.CyMath.Util.Cos(-(r.y)), Torvolio.CyMath.Util.Sin(-(r.y)) );
				v2=m4.MultPoint(v2);

				r.x=  -Torvolio.CyMath.Util.Atan2(v2.z, v2.y);

				return true;
			}

			r.y = Torvolio.CyMath.Util.Atan2(v1.z, len);
			r.z = -Torvolio.CyMath.Util.Atan2(v1.y, v1.x);


			m4  = Torvolio.CyMath.Matrix34.RotationZ(Torvolio.CyMath.Util.Cos(-(r.z)), Torvolio.CyMath.Util.Sin(-(r.z)) );
			m3 *= m4;
			m4  = Torvolio.CyMath.Matrix34.RotationY(Torvolio.CyMath.Util.Cos(-(r.y)), Torvolio.CyMath.Util.Sin(-(r.y)) );
			m3 *= m4;

			v2=m3.MultPoint( new Torvolio.CyMath.Vector3(0,1,0) );


			if(Torvolio.CyMath.Util.Abs(v2.z) > 0.00000001 || Torvolio.CyMath.Util.Abs(v2.y) > 0.00000001)
				r.x=-Torvolio.CyMath.Util.Atan2(v2.z, v2.y);

			return true;
		}


		//-------------------------------------------------------------------
		internal bool ComputeMovementsAndParameterAllNodes(NcNode n)
		{
			// null stands for the whole tree, starting at Root.
			if(n==null) n=Root;
			return ComputeMovementsAndParameter(n);
		}	



		//-------------------------------------------------------------------
		internal bool TransformMatrixLocalGlobalTranslationRotation(
					Torvolio.CyMath.Matrix34 m3, 
					ref Torvolio.CyMath.Vector3 t_local, 
					ref Torvolio.CyMath.Vector3 r_local)
		{
			// Expresses m3 relative to the current placement by decomposing m3*mCurrentMatrixInv;
			// in local mode the inverse is null, so m3 is decomposed on its own. Returns true
			// whenever no exception occurs; the decomposition's own result is not passed on.
			try
			{
 
				MatrixToTranslationRotation(
					mCurrentMatrixInv,			//extern
					m3,
					out t_local,
					out r_local);
			
				return true;
			}
			catch
			{
				return false;
			}

		}



		//-------------------------------------------------------------------
		//(allow change on input.)
		internal bool TransformGlobalLocalTranslationRotation(
			ref Torvolio.CyMath.Vector3 t, 
			ref Torvolio.CyMath.Vector3 r)
		{
			// In global mode only, this rebuilds a matrix from r (X, then Y, then Z rotation,
			// skipping angles within 1e-8 of zero) and then t. It then overwrites t and r with
			// that matrix's decomposition relative to mCurrentMatrixInv. In local mode t and r
			// stay as given and the result is false.
			if(mPlacingLocal==false)
			{
				Torvolio.CyMath.Matrix34 m3=new Torvolio.CyMath.Matrix34();

				if(Torvolio.CyMath.Util.Abs(r.x)>1e-8) 
					m3				*=Torvolio.CyMath.Matrix34.RotationX(
					Torvolio.CyMath.Util.Cos(r.x), Torvolio.CyMath.Util.Sin(r.x));

				if(Torvolio.CyMath.Util.Abs(r.y)>1e-8) 
					m3				*=Torvolio.CyMath.Matrix34.RotationY(
					Torvolio.CyMath.Util.Cos(r.y), Torvolio.CyMath.Util.Sin(r.y));

				if(Torvolio.CyMath.Util.Abs(r.z)>1e-8) 
					m3				*=Torvolio.CyMath.Matrix34.RotationZ(
					Torvolio.CyMath.Util.Cos(r.z), Torvolio.CyMath.Util.Sin(r.z));

				m3 *= Torvolio.CyMath.Matrix34.Translation(t.x, t.y, t.z);

				Torvolio.CyMath.Vector3 a =new Torvolio.CyMath.Vector3();

				MatrixToTranslationRotation(
					mCurrentMatrixInv, //extern!
					m3, 
					out t,
					out a);


				r=new Torvolio.CyMath.Vector3(a);


				return true;
			}

			return false;
		}


		//-------------------------------------------------------------------	
		internal bool BuildCurrentNodeSolidAll(NcNode n)
		{
			// Computes movements and parameters and collects the nodes under n with types 10000 to
			// 11000. It then groups equal ones under hubs in a temporary redundant tree before
			// ComputeSolidObjs runs. Afterwards the hub links are cleared and the tree is disposed
			// and dropped. Any exception returns false.
			try
			{
				///--- default to root
				if(n==null)			n=Root;

				if( ComputeMovementsAndParameter(n)==false ) return false;

				mRedundantTree = null;
				
				NcNodeFilterCollection flt=new NcNodeFilterCollection();
				// Inclusive range; the template gutter and tiles (types 10301 to 10304) fall
				// inside it.
				flt.Add(new NcNodeFilterPair( 10000, 11000 ));


				NcBaseObjCollection ido=new NcBaseObjCollection();
				

				if( FindNodes(n, flt, ref ido) )
				{
					mRedundantTree = new NcBaseTree(this);

					foreach(NcNode nop in ido)
						AddRedundantNodeToRedundantTree(nop);
				}

				mRedundantTree.ResetInitFlagAtAllNodes(null);

				///..Init Arrays 
				n.InitAllSolidObjects();

				
				bool result=n.ComputeSolidObjs();
				
				// Clearing the hubs lets the next build regroup from scratch, since
				// AddRedundantNodeToRedundantTree skips nodes that still have a hub.
				foreach(NcNode h in ido)	h.m_hubParent = null;
				

				mRedundantTree.Dispose();
				mRedundantTree=null;

				return result;
			}
			catch
			{
				return false;
			}

		}	/// end: BuildCurrentNodeSolid..




		//-------------------------------------------------------------------
		internal bool PlaceGlobal(NcBaseNode n, bool local)
		{
			try
			{
				// A repeated call with the same node and mode returns at once and keeps the
				// earlier matrices. Changes to that node's global matrix made since then are not
				// picked up until a different node or mode is placed.
				if(mPlacingLocal==local && n.Equals(mCurrentNode))
					return true;

				mPlacingLocal = local;
				mCurrentNode=n;

				// Global mode keeps the node's global matrix and its inverse for the Transform
				// methods.
				if(!local)
				{
					mCurrentMatrix   = n.ComputeGlobalMatrix();
					mCurrentMatrixInv= Torvolio.CyMath.Matrix34.Invert(mCurrentMatrix);
				}
				else
				{
					mCurrentMatrix	=null;
					mCurrentMatrixInv=null;
				}

				return true;
			}
			catch
			{
				// On failure all placement state is cleared, and the null node makes the next call
				// recompute.
				mCurrentNode=null;
				mCurrentMatrix=null;
				mCurrentMatrixInv=null;
				return false;
			}

		}	///.. PlaceGlobal




		//-------------------------------------------------------------------
		// Clears the list of node objects.
		//
		public static void GenLevelListClear()
		{
			// The list is static and shared by all NcTree instances; the next GenLevelListAdd
			// starts a new empty one.
			m_colGenLevel=null;
		}


		//-------------------------------------------------------------------
		// Create a a list of node objects.
		//
		public static void GenLevelListAdd(
			int ncTypID,
			NcGenLevelElement ncEle)
		{
			// Registers ncEle for ncTypID unless that type is already present, so the first
			// element added for a type is the one kept.
			NcNodeFilterSingle ixFlt;

			if(m_colGenLevel ==null)
				m_colGenLevel=new NcNodeFilterCollection();
			else
			{
				// A throwaway node carrying only the type is built to test membership through the
				// filters.
				NcBaseNode n=new NcBaseNode(null);
				n.Typ=ncTypID;
				if( m_colGenLevel.IsIn(n) )return;
			}


			ixFlt=new NcNodeFilterSingle(ncTypID);
			ixFlt.Tag = ncEle;
			m_colGenLevel.Add(ixFlt);
		}


		//-------------------------------------------------------------------
		// Create/build Torvolio.Solid.Solids.
		public Torvolio.CyNcStruct.Solids.SolidObjCollection CreateSolids(NcNode root)
		{return CreateSolids(root, true); }


		//-------------------------------------------------------------------
		// Create/build Torvolio.Solid.Solids of the whole tree.
		public Torvolio.CyNcStruct.Solids.SolidObjCollection CreateSolids()
		{return CreateSolids(null, true); }


		//-------------------------------------------------------------------
		// Create/build Torvolio.Solid.Solids.
		public Torvolio.CyNcStruct.Solids.SolidObjCollection CreateSolids(
			NcNode root, 
			bool turbo)
		{
			try
			{
				// With turbo, solids are built through BuildCurrentNodeSolidAll; without it only
				// init flags are reset, so each node contributes the SolidObject it already has.
				// All nodes under root are then gathered with no filter, and their non-null solids
				// are collected. Failure, a false FindNodes result or an exception (logged with
				// its stack trace) returns null.
				if(root==null)	root=Root;

				bool suc=false;

				if(turbo)	suc=BuildCurrentNodeSolidAll(root);
				else		suc=ResetInitFlagAtAllNodes(root);


				if(suc)
				{
					NcBaseObjCollection ids=new NcBaseObjCollection();
					if( FindNodes(root, null, ref ids) )
					{
						Torvolio.CyNcStruct.Solids.SolidObjCollection c=new Torvolio.CyNcStruct.Solids.SolidObjCollection();
						foreach(NcNode h in ids)	if(h.SolidObject!=null) c.AddSolidObject(h.SolidObject);
						return c;
					}	
				}

				return null;
			}
			catch(Exception ex)
			{	
				Logging.Log( this, ex.StackTrace,LoggingType.Error); 
				return null;
			}
		}


		//-------------------------------------------------------------------
		public static NcNode CreateTemplateVergeTile(
			string name, 
			int leftOrRight, 
			double width, 
			double height, 
			double thickness,
			int materialID)
		{
			// Builds a one-node template in a new NcTree with parameters LX, WY, HZ and T. Its
			// single Solid_L is sized by expressions on those parameters and translated by half of
			// LX, WY and HZ; with LX at 0, "0.5*&LX" evaluates to 0. The node is then rotated 180
			// about its first axis and shifted by (0, thickness, thickness).
			try
			{
				///
				NcTree nc = new NcTree();
				// The node is parented to nc.Root and added to the root's clients at the end, so
				// it is returned inside its own tree.
				NcNode c = new NcNode(nc.Root);
				c.Name = name;
				c.MaterialID = materialID;

				// Set replaces a parameter with the same name, ignoring case, or appends it; on
				// this new node each call appends.
				c.Parameter.Set(new NcPara ("LX", 0.0, null)) ;
				c.Parameter.Set(new NcPara ("WY", width, null)) ;
				c.Parameter.Set(new NcPara ("HZ", height, null)) ;
				c.Parameter.Set(new NcPara ("T", thickness, null) ) ;


				///
				Torvolio.CyNcStruct.Solids.Solid_L 
					l = new Torvolio.CyNcStruct.Solids.Solid_L(c, 
					"L", 
					"&LX", 
					"&WY", 
					"&HZ", 
					"&T",
					"0", 
					"0");
				l.MaterialID = materialID;

				l.Movements.AddTranslation("0.5*&LX", "0.5*&WY", "0.5*&HZ");	
				c.Solids.Add(l);

				///
				c.Movements.AddRotationGRAD("180", "0", "0");
				c.Movements.Add(new NcMovementTranslation(new Torvolio.CyMath.Vector3(0,thickness,thickness)) );
				// Movements and parameters are computed before Typ is set: leftOrRight 0 gives
				// 10303, any other value 10304.
				c.ComputeMovementsAndParameters();

                //
                if (leftOrRight == 0)
                    c.Typ = 10303;
                else
                    c.Typ = 10304;


				///..
				nc.Root.Clients.Add(c);

				return c;
			}
			catch(Exception ex)
			{	
				Logging.Log( null, ex.StackTrace, LoggingType.Error);
				return null;
			}

		}	// end createTemplateVergeTile
		

		//-------------------------------------------------------------------
		public static NcNode CreateTemplateRidgeTile(
			string name, 
			double diameter, 
			int materialID)
		{
			// Ridge template of type 10302 whose WY and HZ both equal diameter; one SolidCylinder
			// built from &LX and &WY is translated by half of LX along the first axis.
			try
			{
				///
				NcTree nc = new NcTree();
				NcNode c = new NcNode(nc.Root);
				c.Name = name;
				c.Typ = 10302;
				c.MaterialID = materialID;

				c.Parameter.Set(new NcPara ("LX", 0.0, null)) ;
				c.Parameter.Set(new NcPara ("WY", diameter, null)) ;
				c.Parameter.Set(new NcPara ("HZ", diameter, null)) ;

				///
				Torvolio.CyNcStruct.Solids.SolidCylinder l = new Torvolio.CyNcStruct.Solids.SolidCylinder(
					c, "RidgeTile", "&LX", "&WY", "0", "0");
				l.MaterialID = materialID;
				l.Movements.AddTranslation("0.5*&LX", "0", "0");	
				c.Solids.Add(l);

				///
				c.ComputeMovementsAndParameters(); 

				///..
				nc.Root.Clients.Add(c);

				return c;
			}
			catch(Exception ex)
			{	
				Logging.Log( null, ex.StackTrace, LoggingType.Error);	
				return null;
			}

		}	// end createTemplateRidgeTile
		

        //-------------------------------------------------------------------
        public static NcNode CreateTemplateCySolid(
            string name,
            Torvolio.CySolid.Solid theSolid)
        {
            // Wraps the result of theSolid.Clone() in a SolidFix; no type, material or parameters
            // are set, and a null theSolid ends in the logged catch, which returns null.
            try
            {
                ///
                NcTree nc = new NcTree();
                NcNode c = new NcNode(nc.Root);
                c.Name = name;

                Solids.SolidFix l = new Solids.SolidFix(
                    c, "FIX", theSolid.Clone() as Torvolio.CySolid.Solid);
                c.Solids.Add(l);

                ///..
                nc.Root.Clients.Add(c);

                return c;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return null;
            }

        }	// end CreateTemplateCySolid

		//-------------------------------------------------------------------
		// Create/build template gutter.
		public static NcNode CreateTemplateRaingutter(
			string name, 
			double diameter, 
			double thickness,
			int materialID)
		{
			// Gutter template of type 10301 with HZ at half the diameter, for example diameter 0.2
			// gives HZ 0.1. Unlike the other templates, movements and parameters are computed
			// before the SolidArcGutter is added to c.Solids.
			try
			{
				///
				NcTree nc = new NcTree();
				NcNode c = new NcNode(nc.Root);
				c.Name = name;
				c.Typ = 10301;
				c.MaterialID = materialID;

				c.Parameter.Set(new NcPara ("LX", 0.0, null)) ;
				c.Parameter.Set(new NcPara ("WY", diameter, null)) ;
				c.Parameter.Set(new NcPara ("HZ", 0.5*diameter, null)) ;
				c.Parameter.Set(new NcPara ("T", thickness, null) ) ;

				///
				Torvolio.CyNcStruct.Solids.SolidArcGutter l = new Torvolio.CyNcStruct.Solids.SolidArcGutter(
					c, "Gutter", 
					"&LX", "&WY", "&T", "0", "0");
				l.MaterialID = materialID;
				l.Movements.AddTranslation("0.5*&LX", "0", "0");	
								

				c.ComputeMovementsAndParameters(); 

				///
				c.Solids.Add(l);

				///..
				nc.Root.Clients.Add(c);

				return c;
			}
			catch(Exception ex)
			{	
				Logging.Log( null, ex.StackTrace,LoggingType.Error);
				return null;
			}

		}	// end createTemplateGutter


	}	// end class NcTree
}
