using System;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.NcNodeTypes;

namespace Torvolio.CyNcStruct.Lib3D
{
	/// <summary>
	/// side of coordinates
	/// 
	/// There are functions for content initialisation surface planes and creating vertical and horizontal planes
	/// projection lines.
	/// </summary>
	public class NcPage
	{
		NcNode node;
		double dX;
		double dY;
		double dZ;
		double dY0;
		double dZ0;
		Matrix34 mMatrix;
		Matrix34 mMatrixInvers;
		eRefPageTyp mPage;
		object tag;


		/// <summary>
		/// convert number to enum type
		/// </summary>
		/// <param name="num"></param>
		public static eRefPageTyp Page(int num)
		{
			eRefPageTyp e = eRefPageTyp.eNULL;
			switch (num)
			{
			    case 0:
			        e = eRefPageTyp.eCenter;
			        break;
			    case 1:
			        e = eRefPageTyp.eLeft;
			        break;
			    case 2:
				    e = eRefPageTyp.eBottom;
				    break;
			    case 3:
				    e = eRefPageTyp.eRight;
				    break;
			    case 4:
				    e = eRefPageTyp.eTop;
				    break;
			    case 5:
				    e = eRefPageTyp.eFront;
				    break;
			    case 6:
				    e = eRefPageTyp.eBack;
				    break;
			    default:
							break;
			}
			return e;
		}

		
		/// <summary>
		/// Gets bottom page.
		/// </summary>
		/// <param name="node">node</param>
		/// <returns></returns>
		public static eRefPageTyp GetBottomPage(NcNode node)
		{
			eRefPageTyp ret = eRefPageTyp.eNULL;
			Matrix34 matrix = node.Matrix;
			Vector3 v1 = matrix.MultNormalNotNormalize(new Vector3(0, 1, 0));	// dy
			Vector3 v2 = matrix.MultNormalNotNormalize(new Vector3(0, 0, 1));	// dz
			if(Math.Abs(v2.z) < 0.00001 && Math.Abs(v1.z) < 0.00001)
			{
				// Front or back visible
				if(matrix.MultNormal(new Vector3(1, 0, 0)).z < 0.0)
					ret = eRefPageTyp.eFront;
				else
					ret = eRefPageTyp.eBack;
			}
			else if(Math.Abs(v2.z) > Math.Abs(v1.z) - 0.00001)
				if(v2.z > 0)
					ret = eRefPageTyp.eBottom;
				else
					ret = eRefPageTyp.eTop;
			else
				if(v1.z > 0)
				ret = eRefPageTyp.eRight;
			else
				ret = eRefPageTyp.eLeft;
			return ret;
		}

		/// <summary>
		/// 	 CyNcStruct.Lib3D.NcPage constructor.
		/// </summary>
		/// <param name="node">reference component</param>
		/// <param name="page">side of coordinates<see cref="eRefPageTyp"/></param>
		public NcPage(NcNode node, eRefPageTyp page)
		{
			init(node, page, false);
		}

		/// <summary>
		/// 	 CyNcStruct.Lib3D.NcPage constructor.
		/// </summary>
		/// <param name="node">reference component</param>
		/// <param name="page">side of coordinates<see cref="eRefPageTyp"/></param>
		/// <param name="middel">true: at middle</param>
		public NcPage(NcNode node, eRefPageTyp page, bool middel)
		{
			init(node, page, middel);
		}

		void init(NcNode node, eRefPageTyp page, bool middel)
		{
			this.node = node;
			//
			// Groesse des beams feststellen
			//
			dX = node.Parameter[0].mVal.dVal;
			// A length below 1E-8 is replaced by 1.0 so later frames are not built from a zero
			// length.
			if(dX < 1E-8)
				dX = 1.0;
			double dy = node.Parameter.FindDouble("Wy");
			double dz = node.Parameter.FindDouble("Hz");
			double tY = 0;
			double tZ = 0;
			// Only spline axes carry offsets DeviY and DeviZ; for other beams both stay zero.
			if (node.Typ == AxisTyp.eSPLINE) {
				tY = node.Parameter.FindDouble("DeviY");
				tZ = node.Parameter.FindDouble("DeviZ");
			}
			this.mPage = page;
			this.mMatrix = InitMatrix34();
			if (this.mPage != eRefPageTyp.eNULL)
			{
				double x = 0;
				switch (this.mPage)
				{
					case eRefPageTyp.eFront:
					case eRefPageTyp.eBack:
						this.dZ = dz;
						this.dY = dy;
						this.dY0 = tY;
						this.dZ0 = tZ;
						Vector3 vLlo = null;
						Vector3 vRup = null;
						Matrix34 am = null;
						// For end sides the x position comes from the beam's local box when it can
						// be found; otherwise front stays at 0 and back goes to dX.
						if (node.BeamGetLocalBox(node.SolidObject == null, ref vLlo, ref vRup, ref am))
							switch (this.mPage)
							{
								case eRefPageTyp.eFront:
									x = vLlo.x;
									break;
								case eRefPageTyp.eBack:
									x = vRup.x;
									break;
								default:
									break;
							}
						else
						{
							if (this.mPage == eRefPageTyp.eBack)
								x = dX;
						}
						break;
					case eRefPageTyp.eLeft:
					case eRefPageTyp.eRight:
						this.dZ = dz;
						this.dY = dy;
						// On the left and right sides the two offsets swap, as the side's own y
						// and z axes lie along the beam's other section axes.
						this.dY0 = tZ;
						this.dZ0 = tY;
						break;
					// Top, bottom and centre swap width and height, so sizeY gives the beam height
					// and sizeZ its width on these sides.
					default:
						this.dZ = dy;
						this.dY = dz;
						this.dY0 = tY;
						this.dZ0 = tZ;
						break;
				}
				if (middel)
				{
					Matrix34 n = NcBaseNode.GetRefMatrix(this.mPage, new Vector3(x, 0, 0), dy, dz);
					this.mMatrix = n * this.mMatrix;
				}
				else
				{
					// Without middel the frame is shifted by half of dZ so its origin sits on the
					// side's edge instead of its middle.
					Matrix34 a = Matrix34.Translation(0, -0.5 * this.dZ, 0) *
																NcBaseNode.GetRefMatrix(this.mPage, new Vector3(x, 0, 0), dy, dz);
					this.mMatrix = a * this.mMatrix;
				}
			}
			else
			{
				this.dY = dz;
				this.dZ = dy;
				this.dY0 = tY;
				this.dZ0 = tZ;
			}
			// The inverse is worked out once here; a later change to the node's matrix is not
			// reflected until a new NcPage is built.
			this.mMatrixInvers = Matrix34.Invert(this.mMatrix);
		}


		Matrix34 InitMatrix34()
		{

			try
			{
				// Root feststellen
				NcBaseNode root = null;
				if (node.FlagPanel != null)
					root = node.FlagPanel;				// Root feststellen
				else
					root = node;						// Bezugs-node = Root

				// Daten vom Root ermitteln
				NcBaseSolid bSolid = root.GetSolid(0);					// erster Solid
				// The beam origin is moved from the end to the middle of the length: for dX 4.0
				// the shift is -2.0 in x.
				Matrix34 matrix = Matrix34.Translation(-0.5 * dX, 0, 0);	// "VS" Ursprung in Mitte beam 
				if (bSolid.Matrix != null)
					matrix = matrix * bSolid.Matrix;				// Solid aktiv (Poição)
				int nAchsen = 0;
				Matrix34 m2 = root.ComputeGlobalMatrix(out nAchsen);	// Massanker 
				m2 = matrix * m2;									// Achse mit Ursprung verknüpfen
				return m2;
			}
			catch (Exception e)
			{
				// On failure the error is logged and passed on to the caller.
				Logging.Log(this, e.StackTrace, LoggingType.eERROR);
				throw;
			}
		}

		/// <summary>
		/// 	 puts back a line.
		/// </summary>
		/// <param name="dy">base distance to the side of the plane</param>
		/// <param name="dz">base distance to the side of the height</param>
		/// <returns></returns>
		public RayXYZ GetRay(double dy, double dz)
		{
			return new RayXYZ(false, 
				matrix.MultPoint(new Vector3(0, dy, dz)), 
				matrix.MultNormalNotNormalize(new Vector3(dX, 0, 0)));
		}

		/// <summary>
		/// 	 the plane is returned.
		/// </summary>
		/// <param name="dy">base distance to the side of the plane</param>
		/// <returns>plane.<see cref="PlanePN"/></returns>
		public PlanePN    GetPlaneXZ(double dy)
		{
			return new PlanePN(matrix.MultPoint(new Vector3(0, dy, 0)), 
				matrix.MultNormalNotNormalize(new Vector3(0, 1, 0)));
		}

		/// <summary>
		/// 	 the plane is returned.
		/// </summary>
		/// <param name="dz">base distance to the side of the height</param>
		/// <returns>plane.<see cref="PlanePN"/></returns>
		public PlanePN    GetPlaneXY(double dz)
		{
			return new PlanePN(matrix.MultPoint(new Vector3(0, 0, dz)), 
				matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)));
		}

		/// <summary>
		/// 	 the plane is returned.
		/// </summary>
		/// <param name="dx">base distance to the side of the width</param>
		/// <returns>plane.<see cref="PlanePN"/></returns>
		public PlanePN  GetPlaneYZ(double dx)
		{
			return new PlanePN(matrix.MultPoint(new Vector3(dx, 0, 0)), 
				matrix.MultNormalNotNormalize(new Vector3(1, 0, 0)));
		}

		/// <summary>
		/// 	 width(value &#62; 0).
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public double sizeY { get { return dZ; } }

		/// <summary>
		/// 	 height.
		/// </summary>
		public double sizeZ { get { return dY; } }

		/// <summary>
		/// 	 length.
		/// </summary>
		public double sizeX { get { return dX; } }

		/// <summary>
		/// 	 relative side of 'matrix'.
		/// </summary>
		public double DeviationY { get { return dY0; } }

		/// <summary>
		/// 	 relative height of 'matrix'.
		/// </summary>
		public double DeviationZ { get { return dZ0; } }

		/// <summary>
		/// 	 coordinate system which excludes visibility.
		/// </summary>
		public Matrix34 matrix { get { return this.mMatrix; } }

		/// <summary>
		/// 	 coordinate system which includes visibility.
		/// </summary>
		public Matrix34 matrixInvers { get { return this.mMatrixInvers; } }

		/// <summary>
		/// 	 Name of the surface.<see cref="eRefPageTyp"/>
		/// </summary>
		public eRefPageTyp page { get { return this.mPage; } }

		/// <summary>
		/// 	 node, surface comes from.
		/// </summary>
		public NcNode Parent { get { return this.node; } }

		/// <summary>
		/// 	 object carrier.
		/// </summary>
		public object Tag { get { return this.tag; } set { this.tag = value; } }
	}
}
