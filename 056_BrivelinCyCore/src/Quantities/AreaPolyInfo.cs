using System.Security.Permissions;
using Torvolio.PrilaZo;
using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Object informing about a polygon/polyline.
	/// </summary>
	[Serializable]
	public abstract class AreaPolyInfo : ICloneable, ISerializable
	{
		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Constructor, initializing new instance with given data.
		/// </summary>
		/// <param name="polyFactor">polygon/polyline contribution</param>
		public AreaPolyInfo(double polyFactor)
		{
			// The factor is not range-checked here; the values 1 and -1 are a convention for
			// adding and subtracting.
			this.contributionFactor = polyFactor;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="srcInfo">source object</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public AreaPolyInfo (AreaPolyInfo srcInfo)
        {
			// Subclasses call this from their copy constructors to implement Clone.
			if (srcInfo == null)
			{
				throw new BaseArgumentNullException("srcInfo");
			}
			contributionFactor = srcInfo.contributionFactor;
        }
		#endregion ---- Constructor ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// Constructor, initializing new instance with stored data.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		protected AreaPolyInfo(SerializationInfo info, StreamingContext context)
		{
			// Uses the "contributionFactor" key written by GetObjectData; renaming either key
			// breaks stored data.
			contributionFactor = info.GetDouble("contributionFactor");
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Implementation of ICloneable ------------------------------------------------

		/// <summary>
		/// See <see cref="ICloneable.Clone"/>.
		/// </summary>
		/// <returns>instance clone</returns>
		public abstract object Clone();

		#endregion ---- Implementation of ICloneable ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// See <see cref="ISerializable.GetObjectData"/>.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Subclasses that override this must call the base method so the factor is stored.
			info.AddValue("contributionFactor", contributionFactor);
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// Polygon/polyline contribution - between 1 (add) and -1 (subtract).
		/// </summary>
		public double ContributionFactor
		{
			// AreaResult multiplies a polygon's area by this value; values near zero make the
			// formula skip the polygon.
			get { return this.contributionFactor; }
		}
		#endregion ---- Public properties ------------------------------------------------

		#region ---- Public methods ------------------------------------------------

		/// <summary>
		/// Copies the properties' values of the current instance to the given destination object.
		/// </summary>
		/// <param name="destination">Destination object to copy properties' values to.</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public virtual void CopyValuesTo(AreaPolyInfo destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is a no-op.
			if (destination == this)
			{
				return;
			}
			// Delegates to the destination so that an override of CopyValuesFrom in a subclass is
			// honoured.
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies the properties' values of the specified source object to the current instance.
		/// </summary>
		/// <param name="source">Source object to copy properties' values from</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public virtual void CopyValuesFrom(AreaPolyInfo source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			// Copying from itself is a no-op.
			if (source == this)
			{
				return;
			}

			this.contributionFactor = source.contributionFactor;
		}

		#endregion ---- Public methods ------------------------------------------------

		#region ---- Member variables ------------------------------------------------

		/// <summary>
		/// Polygon/polyline contribution.
		/// </summary>
		private double contributionFactor;

		#endregion ---- Member variables ------------------------------------------------
	}
}
