using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyNcStruct
	{
	/// <summary>
	///  is the base object for all NcObjs in this namespace
	/// </summary>
	[Serializable]
	public class NcBaseObj : ISerializable
		{
		#region protected
		/// <summary>
		/// our parent holds object or is Tree -> we cant use this, 
		/// because on serialization all children will be serialized too
		/// so we want to use mParent to hold only the real parent that is NcBaseObj
		/// so we handle it by ourselfes!
		/// </summary>
		internal Object  mParent;
     
		// our transformation matrix
		protected Matrix34			mMatrix;
		// 0 = no Mirrow, 1 = one Mirrow 
		// Mirrows influence pHole geometries
		protected int				mCntMirrows = 0;
		// our list of movements
		protected NcMovementCollection mMovements = new NcMovementCollection();
		// our list of parameters
		protected NcParaCollection mParameter = new NcParaCollection(); 
		// our Name
		protected String			mName = "";
		// our id of Material 
		protected int				mMatID = 1;
		// see eNcTypes
		protected int				mTyp = -1;

		#endregion

		protected NcBaseObj(NcBaseTree cTreeRoot)
			{
			mParent = (Object)cTreeRoot;
			}

		protected NcBaseObj(NcBaseObj cParent)
			{
			mParent = (Object)cParent;
			}

		public virtual void Dispose()
			{
			mMovements.Clear();
			mParameter.Clear();
			}

		#region serialize support
		/// <summary>
		/// Parameters and movements are deep cloned so the copy can be changed alone; the parent is
		/// set by the constructor, not copied.
		/// </summary>
		protected virtual void Copy(NcBaseObj src)
			{
			if(src.mMatrix != null)
				{
				mMatrix = (Matrix34)src.mMatrix.Clone();
				}
			mCntMirrows =  src.mCntMirrows;

			if(src.mMovements != null)
				{
				this.mMovements = new NcMovementCollection();
				foreach (NcMovementBase movEntry in src.mMovements)
					{
					mMovements.Add(movEntry.Clone());
					}
				}
			if (src.mParameter != null)
				{
				this.mParameter = new NcParaCollection();
				foreach (NcPara para in src.mParameter)
					{
					mParameter.Add(para.Clone());
					}
				}
			this.mName = src.mName;	
			this.mMatID = src.mMatID;	
			this.mTyp = src.mTyp;
			}

		/// <summary>
		/// Matrix, mirror count and material id are not serialized; after reading, the matrix is
		/// computed again on first use and the material id returns to 1.
		/// </summary>
		protected NcBaseObj(SerializationInfo info, StreamingContext context)
			{
			mName = (String)info.GetValue("name", typeof(System.String));		
			mTyp = (int)info.GetValue("typ", typeof(int));	
			mParameter = (NcParaCollection)info.GetValue("para", typeof(NcParaCollection));
			mMovements = (NcMovementCollection)info.GetValue("move", typeof(NcMovementCollection)); 
			}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
			{
			info.AddValue("name", mName);
			info.AddValue("typ", mTyp);
			info.AddValue("para", mParameter);
			info.AddValue("move", mMovements); 
			}
		#endregion
		
		#region public properties
		/// <summary>
		/// Material Id
		/// </summary>
		public int MaterialID
			{
			get
				{
				return mMatID;
				}
			set
				{
				mMatID = value;
				}
			}

		/// <summary>
		/// Name of this obj
		/// </summary>
		public String Name
			{
			get
				{
				return mName;
				}
			set
				{
				mName = value;
				}
			}
		
		/// <summary>
		/// ID, always -1
		/// </summary>
		public int Id
			{
			get
				{
				return -1;
				}
			}

		/// <summary>
		/// Type of this obj see eNcTypes
		/// </summary>
		public int Typ
			{
			get
				{
				return mTyp;
				}
			set
				{
				mTyp = value;
				}
			}
		
		/// <summary>
		/// Matrix of Node can be used as read only
		/// </summary>
		public Matrix34 Matrix
			{
			// The matrix is computed lazily on first read; it may still be null if there are no
			// movements.
			get
				{
				if ( mMatrix == null)
					{
					ComputeMatrix(); 
					}
				return mMatrix;
				}
			}
		
		/// <summary>
		/// Collection of Parameters
		/// </summary>
		public NcParaCollection Parameter
			{
			get
				{
				return mParameter;
				}
			}
		
		/// <summary>
		/// Collection of Movements
		/// </summary>
		public NcMovementCollection Movements
			{
			get
				{
				return mMovements;
				}
			}
		
		public NcBaseObj ParentBaseObj
			{
			get
				{
				return mParent as NcBaseObj;
				}
			}
		
		/// <summary>
		/// returns the Tree which is the parent of this node
		/// </summary>
		/// <returns></returns>
		public NcBaseTree GetParentTree()
			{
			NcBaseObj node = this;
			// Walks up until the parent is no longer a node; returns null if the top has no tree.
			while(node.mParent is NcBaseObj)
				{
				if(node.mParent is NcBaseTree)
					{
					return node.mParent as NcBaseTree;
					}
				node = node.mParent as NcBaseObj;
				}
			return node.mParent as NcBaseTree;
			}

		/// <summary>
		///  computes the global matrix of this NcBaseNode
		/// </summary>
		/// <returns>global matrix</returns>
		public Matrix34 ComputeGlobalMatrix()
			{
			int cntMirrow;
			return ComputeGlobalMatrix(out cntMirrow);
			}

		/// <summary>
		///  computes the global matrix of this NcBaseNode
		/// </summary>
		/// <returns>NOT NULL</returns>
		public Matrix34 ComputeGlobalMatrix(out int cntMirrow)
			{
			cntMirrow = 0;
			try 
				{
				Matrix34 matrix = new Matrix34();
				NcBaseObj node = this;
				while(node.mParent is NcBaseObj)
					{
					if(node.mMatrix == null)
						{
						node.ComputeMatrix();
						}
					if(node.mMatrix != null)
						{
						matrix = matrix * node.mMatrix;
						cntMirrow += node.mCntMirrows;
						}
					node = node.mParent as NcBaseObj; // get next root
					}
				return matrix;
				}
			catch 
				{
				// Despite the summary, null is returned if any step throws.
				return null;
				}
			}

		/// <summary>
		///  gets the actual Parameter value of this NcBaseNode; based on Parameter string array
		/// </summary>
		/// <returns>NOT NULL</returns>
		public double GetParaDouble(String name)
			{
			try
				{
				// A missing name throws; the error is logged and thrown again with the parameter
				// name.
				return mParameter.Find(name).mVal.dVal;
				}
			catch (Exception e)
				{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				throw new Exception(String.Format("NcBaseObj.GetParaDouble: cant read Parameter: {0}", name));
				}
			}

		/// <summary>
		///  sets the actual Parameter value of this NcBaseNode; based on Parameter string array
		/// </summary>
		/// <returns>NOT NULL</returns>
		public void SetParaDouble(String name, double val)
			{
			try
				{
				NcPara para = mParameter.Find(name);
				para.mVal.dVal = val;
				// The text form is cleared so the new number is not overwritten from an old
				// expression.
				para.mVal.cVal = "";
				}
			catch (Exception e)
				{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				throw new Exception(String.Format("NcBaseObj.SetParaDouble: cant set Parameter: {0}", name));
				}
			}

		public double GetParaDouble(int index)
			{
			try
				{
				return mParameter[index].mVal.dVal;
				}
			catch (Exception e)
				{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				throw new Exception(String.Format("NcBaseObj.GetParaDouble: cant read Parameter with index: {0}", index));
				}
			}

		#endregion

		#region internal
		internal virtual bool CheckEqual(NcBaseObj obj)
			{
			return(true);
			}

		/// <summary>
		/// Parameters are compared by position, so both objects must list them in the same order.
		/// </summary>
		internal virtual bool CheckEqual(NcBaseObj obj, double tightness)
			{
			if(this.mParameter.Count != obj.mParameter.Count)
				{
				return false;
				}
			for(int i=0; i< this.mParameter.Count; i++)
				{
				if(Math.Abs( this.mParameter[i].mVal.dVal-obj.mParameter[i].mVal.dVal) > tightness)
					{
					return false;
					}
				}
			return true;
			}

		internal bool CheckEqualMovements(NcBaseObj obj, double tightness)
			{
			if(this.mMovements.Count != obj.mMovements.Count)
				{
				return false;
				}
			NcMovementBase move1;
			NcMovementBase move2;
			for(int i=0; i< this.mMovements.Count; i++)
				{
				move1 = this.mMovements[i];
				move2 = obj.Movements[i];

				if(move1.Typ !=move2.Typ)
					{
					return false;
					}
				if(Math.Abs(move1.dValX-move2.dValX) > tightness)
					{
					return false;
					}
				if(Math.Abs(move1.dValY-move2.dValY) > tightness)
					{
					return false;
					}
				if(Math.Abs(move1.dValZ-move2.dValZ) > tightness)
					{
					return false;
					}
				}
			return true;
			}


		/// <summary>
		/// Only the base fields are copied here; subclasses must override to keep their own data.
		/// </summary>
		public virtual NcBaseObj Clone(Object parentObj)
			{
			NcBaseObj newObj = null;
			if(parentObj is NcBaseObj)
				{
				newObj = new NcBaseObj(parentObj as NcBaseObj);
				newObj.Copy(this);
				}
			else if(parentObj is NcBaseTree)
				{
				newObj = new NcBaseObj(parentObj as NcBaseTree);
				newObj.Copy(this);
				}
			else
				{
				throw new Torvolio.PrilaZo.BaseNotSupportedException("wrong parentObj");
				}
			return newObj;
			}
		
		#endregion

		internal bool ComputeMovements()
			{
			try
				{
				NcBaseObj parent = this.mParent as NcBaseObj;
				NcParaCollection pCol = null;
				if(parent != null)
					{
					pCol = parent.Parameter;
					}
				foreach(NcMovementBase movement in this.mMovements)
					{
					movement.ComputeValues(this, pCol);
					}
				return true;
				}
			catch
				{
				return false;
				}
			}

		// own internals
		internal virtual bool ComputeValues()
			{
			try
				{
				NcBaseObj parent = this.mParent as NcBaseObj;
				NcParaCollection fatherPara = null;
				if(parent != null)
					{
					fatherPara = parent.Parameter;
					}
				foreach (NcPara para in this.mParameter)
					{
					para.ComputeValues(this, fatherPara);
					}
				foreach(NcMovementBase movement in this.mMovements)
					{
					movement.ComputeValues(this, fatherPara);
					}
				return true;
				}
			catch
				{
				return false;
				}
				
			}
		
		internal void CheckForMirrow(out Matrix34 matrix, out int cntMirror)
			{
			matrix = null;
			cntMirror = 0;
			try
				{
				// Without movements the matrix stays null and the mirror count 0; the movement
				// matrices are multiplied in list order.
				if(this.mMovements.Count > 0)
					{
					matrix = new Matrix34();
					foreach(NcMovementBase move in mMovements)
						{
						matrix = matrix * move.Matrix;
						cntMirror += move.Dimension;
						}
					}
				}
			catch
				{
				}
			}

		// description of this:
		// compute operators that can be used to compute the object size and
		// position of this object as a result of the previous object and this
		// pvious object and basic input param of this object
		internal virtual void ComputeMatrix()
			{
			CheckForMirrow(out this.mMatrix, out this.mCntMirrows);
			}
		}
	}
