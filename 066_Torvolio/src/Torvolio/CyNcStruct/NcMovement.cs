/*
 * Describes movement steps, each made of three parameter values and kept in order in an
 * NcMovementCollection. Each value has a text form (cVal) and a number (dVal). ComputeValues
 * evaluates the values against the object and its parent's parameters, and it has to run before
 * Matrix is read, because Matrix uses only the numbers. Subclasses turn the numbers into a
 * translation, a rotation in radians, or a mirror on the axes whose value is 1. The GRAD rotation
 * scales its numbers by π/180 first. Clone builds an empty instance of the concrete type and fills
 * it through Copy.
 */
using System;
using Torvolio.CyMath;
using System.Collections;
using System.Runtime.Serialization;

namespace Torvolio.CyNcStruct
{
	#region == NcMovementCollection ========================================================
	
	[Serializable]
	public class NcMovementCollection : CollectionBase
	{
		/// <summary>
		/// Returns the index at which the item was stored, as given by List.Add.
		/// </summary>
		public int Add(NcMovementBase obj)
		{
			return List.Add(obj);
		}

		/// <summary>
		/// x, y and z are text forms; their numbers start at 0.0 until ComputeValues runs.
		/// </summary>
		public int AddTranslation(string x, string y, string z)
		{
			return Add(new NcMovementTranslation(x, y, z));
		}

		/// <summary>
		/// After evaluation, NcMovementRotationGRAD multiplies these values by π/180 before its
		/// Matrix uses them.
		/// </summary>
		public int AddRotationGRAD(string rx, string ry, string rz)
		{
			return Add(new NcMovementRotationGRAD(rx, ry, rz));
		}

		public int IndexOf(NcMovementBase obj)
		{
			return List.IndexOf(obj);
		}

		public void Remove(NcMovementBase obj)
		{
			List.Remove(obj);
		}

		/// <summary>
		/// The argument order differs from IList.Insert here: the object comes first, then the
		/// position.
		/// </summary>
		public void Insert(NcMovementBase obj, int iPos)
		{
			List.Insert(iPos, obj);
		}

		public NcMovementBase this[int i]
		{
			get
			{
				return (NcMovementBase) List[i];
			}
			set
			{
				List[i] = value;
			}
		}
	}
	
	#endregion

	#region == NcMovementBase ==============================================================

	/// <summary>
	/// On its own the base type acts as an identity movement: Matrix is identity, Typ is -1,
	/// Dimension is 0 and Clone returns null.
	/// </summary>
	[Serializable()]
	public class NcMovementBase : ISerializable
	{
		protected NcParaValue mValX;
		protected NcParaValue mValY;
		protected NcParaValue mValZ;

		/// <summary>
		/// Leaves all three values null; each subclass's Clone relies on Copy to fill them
		/// afterwards.
		/// </summary>
		public NcMovementBase()
		{
		}

		/// <summary>
		/// The vector components become numbers with no text form attached.
		/// </summary>
		public NcMovementBase(Vector3 val)
		{
			mValX = new NcParaValue(val.x, null);
			mValY = new NcParaValue(val.y, null);
			mValZ = new NcParaValue(val.z, null);
		}

		public NcMovementBase(string x, string y, string z)
		{
			mValX = new NcParaValue(0.0, x);
			mValY = new NcParaValue(0.0, y);
			mValZ = new NcParaValue(0.0, z);
		}

		#region == Serializable ==================================================================
		
		// The special constructor is used to deserialize values.
		protected NcMovementBase(SerializationInfo d, StreamingContext i)
		{
			mValX = (NcParaValue)d.GetValue("valX", typeof(NcParaValue));
			mValY = (NcParaValue)d.GetValue("valY", typeof(NcParaValue));
			mValZ = (NcParaValue)d.GetValue("valZ", typeof(NcParaValue));
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("valX", mValX);
			info.AddValue("valY", mValY);
			info.AddValue("valZ", mValZ);
		}
		
		#endregion

		/// <summary>
		/// Takes each value's Clone instead of sharing the source's NcParaValue references.
		/// </summary>
		protected void Copy(NcMovementBase src)
		{	
            mValX = src.mValX.Clone();
            mValY = src.mValY.Clone();
            mValZ = src.mValZ.Clone();
		}

		#region == Parameter Access ==============================================================

		public string cValX
		{
			set	{ mValX.cVal = value; }
			get { return mValX.cVal; }
		}

		public string cValY
		{
			set	{ mValY.cVal = value; }
			get { return mValY.cVal; }
		}
		
		public string cValZ
		{
			set	{ mValZ.cVal = value; }
			get { return mValZ.cVal; }
		}
		
		public double dValX
		{
			set	{ mValX.dVal = value; }
			get { return mValX.dVal; }
		}

		public double dValY
		{
			set	{ mValY.dVal = value; }
			get { return mValY.dVal; }
		}
		
		public double dValZ
		{
			set	{ mValZ.dVal = value; }
			get { return mValZ.dVal; }
		}

		#endregion
		
		/// <summary>
		/// Returns null here; every concrete subclass below overrides it to return its own type.
		/// </summary>
		public virtual NcMovementBase Clone()
		{
			return null;
		}

		public virtual Matrix34 Matrix
		{
			get
			{
				return new Matrix34();
			}
		}
		
		public virtual int Typ
		{
			get
			{
				return -1;
			}
		}
		
		/// <summary>
		/// Gives the number of axes a movement mirrors; only NcMovementMirrow overrides the 0
		/// returned here.
		/// </summary>
		internal virtual int Dimension
		{
			get
			{
				return 0;
			}
		}

        /// <summary>
        /// Exceptions are swallowed. If X fails, Y and Z are skipped and keep their earlier
        /// numbers.
        /// </summary>
        public virtual void ComputeValues(NcBaseObj baseObj, NcParaCollection parentParaList)
        {
            try
            {
                mValX.ComputeValues(baseObj, parentParaList);
                mValY.ComputeValues(baseObj, parentParaList);
                mValZ.ComputeValues(baseObj, parentParaList);
            }
            catch 
            {
            }
        }

	}
	#endregion
	#region == NcMovementTranslation =======================================================

	[Serializable()]
	public class NcMovementTranslation : NcMovementBase
	{
		public NcMovementTranslation()
		{
		}

		public NcMovementTranslation(Vector3 trans) : base(trans)
		{
		}

		public NcMovementTranslation(string x, string y, string z) : base(x, y, z)
		{
		}

		#region == Serializable ==================================================================
		
		// The special constructor is used to deserialize values.
		protected NcMovementTranslation(SerializationInfo d, StreamingContext i) : base(d, i)
		{
		}

		// Serializer
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		
		#endregion

		public override NcMovementBase Clone()
		{
			NcMovementTranslation res = new NcMovementTranslation();
			res.Copy(this);
			return res;		
		}

		public override Matrix34 Matrix
		{
			get
			{
				// Reads only the computed numbers, so the result reflects the text forms only
				// after ComputeValues has run.
				return Matrix34.Translation(mValX.dVal, mValY.dVal, mValZ.dVal);
			}
		}
		
		public override int Typ
		{
			get
			{
				return 1;
			}
		}
	}
	#endregion
	#region == NcMovementRotation ==========================================================

	[Serializable()]
	public class NcMovementRotation : NcMovementBase
	{
		public NcMovementRotation()
		{
		}

		public NcMovementRotation(Vector3 rotRad) : base(rotRad)
		{
		}

		public NcMovementRotation(string x, string y, string z) : base(x, y, z)
		{
		}

		#region == Serializable ==================================================================
		
		// The special constructor is used to deserialize values.
		protected NcMovementRotation(SerializationInfo d, StreamingContext i) : base(d, i)
		{
		}

		// Serializer
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		
		#endregion

		public override NcMovementBase Clone()
		{
			NcMovementRotation res = new NcMovementRotation();
			res.Copy(this);
			return res;		
		}

		public override Matrix34 Matrix
		{
			get
			{
				Matrix34 res = new Matrix34();

				// Angles within 1e-10 of zero are skipped, and the rest are multiplied onto res in
				// X, Y, Z order. For example, values (0, π/2, 0) apply only RotationY with cosine
				// 0 and sine 1.
				if (Util.Abs(mValX.dVal) > 1e-10)
				{
					res *= Matrix34.RotationX(Util.Cos(mValX.dVal), Util.Sin(mValX.dVal));
				}
				if (Util.Abs(mValY.dVal) > 1e-10)
				{
					res *= Matrix34.RotationY(Util.Cos(mValY.dVal), Util.Sin(mValY.dVal));
				}
				if (Util.Abs(mValZ.dVal) > 1e-10)
				{
					res *= Matrix34.RotationZ(Util.Cos(mValZ.dVal), Util.Sin(mValZ.dVal));
				}

				return res;
			}
		}

		public override int Typ
		{
			get
			{
				return 2;
			}
		}
	}
	#endregion
	#region == NcMovementRotationGRAD ======================================================

	[Serializable()]
	public class NcMovementRotationGRAD : NcMovementRotation
	{
		public NcMovementRotationGRAD()
		{
		}

		public NcMovementRotationGRAD(Vector3 rotRad) : base(rotRad)
		{
		}

		public NcMovementRotationGRAD(string x, string y, string z) : base(x, y, z)
		{
		}

		#region == Serializable ==================================================================
		
		// The special constructor is used to deserialize values.
		protected NcMovementRotationGRAD(SerializationInfo d, StreamingContext i) : base(d, i)
		{
		}

		// Serializer
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		
		#endregion

		public override NcMovementBase Clone()
		{
			NcMovementRotationGRAD res = new NcMovementRotationGRAD();
			res.Copy(this);
			return res;		
		}

		public override void ComputeValues(NcBaseObj baseObj, NcParaCollection parentParaList)
		{
			try
			{
                // Example: an entered 90 is evaluated to 90 and then becomes 90·π/180 ≈ 1.5708,
                // which the inherited Matrix uses as the angle.
                double dPi180 = Math.PI/180;

                mValX.ComputeValues(baseObj, parentParaList);
				mValX.dVal *= dPi180;

				mValY.ComputeValues(baseObj, parentParaList);
				mValY.dVal *= dPi180;

				mValZ.ComputeValues(baseObj, parentParaList);
				mValZ.dVal *= dPi180;
			}
			catch 
			{
			}
		}
	}
	#endregion

	#region == NcMovementMirrow ============================================================

	/// <summary>
	/// Mirrors across the axes whose value is 1; any other value leaves that axis unchanged.
	/// </summary>
	[Serializable()]
	public class NcMovementMirrow : NcMovementBase
	{
		public NcMovementMirrow()
		{
		}

		public NcMovementMirrow(Vector3 trans) : base(trans)
		{
		}

		public NcMovementMirrow(string x, string y, string z) : base(x, y, z)
		{
		}

		#region == Serializable ==================================================================
		
		// The special constructor is used to deserialize values.
		protected NcMovementMirrow(SerializationInfo d, StreamingContext i) : base(d, i)
		{
		}

		// Serializer
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		
		#endregion

		public override NcMovementBase Clone()
		{
			NcMovementMirrow res = new NcMovementMirrow();
			res.Copy(this);
			return res;		
		}

		public override Matrix34 Matrix
		{
			get
			{
				Matrix34 res = new Matrix34();

				// An axis counts only when its value is within 1e-8 of 1. Values (1, 0, 1) give
				// Scaling(-1,1,1) multiplied by Scaling(1,1,-1).
				if (Util.Abs(mValX.dVal - 1) < 1e-8)
				{
					res *= Matrix34.Scaling(-1, 1, 1);
				}
				if (Util.Abs(mValY.dVal - 1) < 1e-8)
				{
					res *= Matrix34.Scaling(1, -1, 1);
				}
				if (Util.Abs(mValZ.dVal - 1) < 1e-8)
				{
					res *= Matrix34.Scaling(1, 1, -1);
				}

				return res;
			}
		}

		/// <summary>
		/// Counts the same axes that Matrix mirrors, so values (1, 0, 1) give 2.
		/// </summary>
		internal override int Dimension
		{
			get
			{
				int dim = 0;
				if (Util.Abs(mValX.dVal - 1) < 1e-8)
				{
					dim++;
				}
				if (Util.Abs(mValY.dVal - 1) < 1e-8)
				{
					dim++;
				}
				if (Util.Abs(mValZ.dVal - 1) < 1e-8)
				{
					dim++;
				}

				return dim;
			}
		}

		/// <summary>
		/// The type codes are 1 for translation, 2 for rotation (which the GRAD variant inherits)
		/// and 3 for mirror.
		/// </summary>
		public override int Typ
		{
			get
			{
				return 3;
			}
		}
	}
	#endregion
}
