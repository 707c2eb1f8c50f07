using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;

namespace Torvolio.CaltaRa
{
	/// <summary>Result of foil updates.</summary>
	[Serializable]
	public class FoilAECUpdateResult : FoilUpdateResult
	{
		#region Declarations

		/// <summary>
		/// Records whether the Initialize call found clipping enabled and therefore must re-enable
		/// it later.
		/// </summary>
		private bool enableClipping;

		#endregion

		#region Constructors and Destructors

		/// <summary>Initializes a new instance of the <see cref="FoilAECUpdateResult" /> class.</summary>
		/// <param name="baseResult">Base result.</param>
		/// <param name="enableClipping">True if clipping shall be enabled, otherwise false.</param>
		public FoilAECUpdateResult( FoilUpdateResult baseResult, bool enableClipping ) : base( baseResult )
		{
			// The base state is copied from baseResult. Only the clipping flag is added here.
			this.enableClipping = enableClipping;
		}

		/// <summary>Initializes a new instance of the <see cref="FoilAECUpdateResult" /> class.</summary>
		/// <param name="source">The source result.</param>
		public FoilAECUpdateResult( FoilAECUpdateResult source ) : base( source )
		{
			if ( source == null )
				throw new BaseArgumentNullException( "source" );

			this.enableClipping = source.enableClipping;
		}

		#endregion

		#region Serialization and Deserialization

		/// <summary>Deserialization Constructor.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected FoilAECUpdateResult( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
			// The flag is read without a version check, so the stream must contain
			// "enableClipping".
			enableClipping = info.GetBoolean( "enableClipping" );
		}

		#endregion

		#region Methods

		/// <summary>Performs a clone of this foil update result.</summary>
		/// <returns>Clone.</returns>
		public override object Clone()
		{
			return new FoilAECUpdateResult( this );
		}

		/// <summary>This member overrides <see cref="FoilUpdateResult.GetObjectData"/>.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue ("enableClipping", enableClipping);
		}

		#endregion

		#region Properties

		/// <summary>Gets the true if clipping shall be enabled, otherwise false.</summary>
		public bool EnableClipping
		{ get { return enableClipping; } }

		#endregion

		#region Public Method

		/// <summary>Copies the update result specific values from a given source.</summary>
		/// <param name="source">Source result.</param>
		public override void CopyValuesFrom( FoilUpdateResult source )
		{
			if ( source == null )
				throw new BaseArgumentNullException( "source" );
			// Copying from itself is a no-op.
			if ( source == this )
				return;

			base.CopyValuesFrom( source );

			FoilAECUpdateResult updateResult = source as FoilAECUpdateResult;
			// A plain FoilUpdateResult source copies only the base values. This result's clipping
			// flag is kept.
			if ( updateResult == null )
				return;

			enableClipping = updateResult.enableClipping;
		}

		#endregion
	}
}
