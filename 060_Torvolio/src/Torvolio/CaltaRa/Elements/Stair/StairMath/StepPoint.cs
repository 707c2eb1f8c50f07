using System.Drawing.Design;
using System.Collections;
using System.Collections.Generic;
using Torvolio.PrilaZo;
using System.Xml.Schema;
using System.Xml.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	/// <summary>
	/// This object has generated a support point for a stair
	/// </summary>
	public class StepPoint
	{
		/// <summary>
		/// Distance of the given supporting point to the origin.
		///</summary>
		public double mDistance;
		/// <summary>
		/// Dimension of the computed division section, for the stair-steps (order) is it.
		///</summary>
		public double mGoing;
		/// <summary>
		/// True = The corresponding supporting point is a kayos edge.
		///</summary>
		public bool mIsDiv;
		/// <summary>
		/// A vector-list to the computed supporting point. There are front and behind saved in the list. This points are interpolated by a rung in arise.
		///</summary>
		public Vector3List mInvolutePts;
		/// <summary>
		///	A dock is with this Nr. The be accomplished step is marked. (float Nr. from 1 on)
		///</summary>
		public int mStepNum = -1;
		/// <summary>
		///	Nr. Of the visible edge (1..n)
		///</summary>
		public int mNumOfDisEle = -1;
		/// <summary>
		/// Coordinate of the computed supporting point
		///</summary>
		public Vector3 mKoord = new Vector3();

		public StepPoint()
		{		
		}

		/// <summary>
		/// Create a step point
		/// </summary>
		public StepPoint(bool IsDiv, double dGoing, double dDistance, double dZ, int stepNum)
		{		
			// Only the z coordinate is set here; x and y stay at the values of a new Vector3 until
			// set through X and Y.
			mGoing = dGoing;
			mDistance = dDistance;
			mIsDiv = IsDiv;
			mStepNum = stepNum;
			mKoord.z = dZ;
		}

		/// <summary>
		/// Copies the coordinate into a new vector so the clone can be moved without moving the
		/// source; mInvolutePts is not copied and stays null in the clone.
		/// </summary>
		internal StepPoint(StepPoint b)
		{
			this.mKoord = new Vector3(b.mKoord);
			this.mGoing = b.mGoing;
			this.mDistance=b.mDistance;
			this.mIsDiv=b.mIsDiv;
			this.mStepNum = b.mStepNum;
			this.mNumOfDisEle = b.mNumOfDisEle;
		}

		/// <summary>
		/// virtual object clone 
		/// </summary>
		public virtual object Clone()
		{
			return new StepPoint(this);
		}

		/// <summary>
		/// A property, which gives back the x-coordinate of the supporting point to back or returns.
		/// </summary>
		public double X
		{
			get
			{
				return this.mKoord.x;
			}
			set
			{
				this.mKoord.x = value;
			}
		}

		/// <summary>
		/// A property, which gives back the y-coordinate of the supporting point to back or returns.
		/// </summary>
		public double Y
		{
			get
			{
				return this.mKoord.y;
			}
			set
			{
				this.mKoord.y = value;
			}
		}

		/// <summary>
		/// A property, which gives back the z-coordinate of the supporting point to back or returns.
		/// </summary>
		public double Z
		{
			get
			{
				return this.mKoord.z;
			}
			set
			{
				this.mKoord.z = value;
			}
		}
	}

	/// <summary>
	/// Represents a collection of step points
	/// </summary>
	public class StepPointCollection : System.Collections.CollectionBase
	{
		/// <summary>
		/// Add a steppoint to the collection
		/// </summary>
		public int Add(StepPoint p)
		{
			// Unlike StairStepBaseCollection.Add, a null point is not rejected here.
			return List.Add(p);
		}

		/// <summary>
		/// Add a given pointcollection to this steppoint-collection.
		/// </summary>
		/// <param name="pcol">pointcollection</param>
		public void AddRange(StepPointCollection pcol)
		{
			// A null pcol throws, because foreach runs over it without a check.
			foreach(StepPoint sp in pcol)
			{
				List.Add(sp);
			}
		}

		/// <summary>
		/// index
		/// </summary>
		public StepPoint this[int i]
		{
			get
			{
				return (StepPoint)List[i];
			}
			set
			{
				List[i] = value;
			}
		}
	}
}
