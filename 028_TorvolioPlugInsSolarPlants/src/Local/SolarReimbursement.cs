using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Local 
{
	/// <summary>
	/// Four tiers: the base is created with four levels and boundaries.
	/// </summary>
	[Serializable]
	public class SolarReimbursement : SolarReimbursementData
	{
		private string _locale = "DE";
		/// <param name="identifier">
		/// An indentifier to access the instance.
		/// </param>
		public SolarReimbursement(string identifier) : base(identifier, 4)
		{

		}

		/// <summary>
		/// copy constructor
		/// </summary>
		/// <param name="source"></param>
		protected SolarReimbursement(SolarReimbursement source):base(source)
		{}

		/// <summary>
		/// Constructor.  Used for deserialization support
		/// </summary>
		/// <param name="info">Serialized object information.</param>
		/// <param name="context">Streaming context information.</param>
		protected SolarReimbursement(SerializationInfo info, StreamingContext context) 
			: base(info, context)
		{}

        /// <summary>
        /// Creates a clone of this instance.
        /// </summary>
        /// <returns>
        /// A clone of this object.
        /// </returns>
        public override object Clone()
        {
            return new SolarReimbursement(this);
        }

        public override string Locale 
		{
			get { return _locale; }
			set { _locale = value; }
		}

        /// <summary>
        /// Peak power comes in kW and is compared with boundaries in MW. Each tier gets the share
        /// of the yearly energy that its power band takes of the total. Boundaries must ascend, or
        /// shares turn negative. Boundaries[3] is not used: all power above Boundaries[2] is paid
        /// at Levels[3]. Example: 30 kW against boundaries of 0.01 and 0.04 MW, with 9000 energy
        /// and levels 0.127 and 0.1236: 3000 * 0.127 + 6000 * 0.1236 = 1122.6 before the final
        /// division.
        /// </summary>
        public override double ComputeReimbursementPerYear(double sumPeakPower , double energyPerYear)
        {
            if (Levels.Count != 4)
                throw new BaseInvalidOperationException("Invalid number of solar reimbursement levels!");

            sumPeakPower /= 1000; // scale to MW;
            double reimbursementPerYear;

            // Zero peak power lands here when Boundaries[0] is positive, so no division by zero
            // occurs.
            if (sumPeakPower < Boundaries[0])
            {
                reimbursementPerYear = energyPerYear * Levels[0];
            }
            else if (sumPeakPower < Boundaries[1])
            {
                reimbursementPerYear = Boundaries[0] / sumPeakPower * energyPerYear * Levels[0];
                reimbursementPerYear += (sumPeakPower - Boundaries[0]) / sumPeakPower * energyPerYear * Levels[1];
            }
            else if (sumPeakPower < Boundaries[2])
            {
                reimbursementPerYear = Boundaries[0] / sumPeakPower * energyPerYear * Levels[0];
                reimbursementPerYear += (Boundaries[1] - Boundaries[0]) / sumPeakPower * energyPerYear * Levels[1];
                reimbursementPerYear += (sumPeakPower - Boundaries[1]) / sumPeakPower * energyPerYear * Levels[2];
            }
            else // sumPeakPower >= Boundaries[2] 
            {
                reimbursementPerYear = Boundaries[0] / sumPeakPower * energyPerYear * Levels[0];
                reimbursementPerYear += (Boundaries[1] - Boundaries[0]) / sumPeakPower * energyPerYear * Levels[1];
                reimbursementPerYear += (Boundaries[2] - Boundaries[1]) / sumPeakPower * energyPerYear * Levels[2];
                reimbursementPerYear += (sumPeakPower - Boundaries[2]) / sumPeakPower * energyPerYear * Levels[3];
            }

            reimbursementPerYear /= 1000; //Scale unit to € /kWh

            return reimbursementPerYear;
        }

        /// <summary>
        /// Creates a params control.
        /// </summary>
        /// <returns></returns>
        public override ISolarParamsControl CreateParamsControl()
        {
            return new SolarParams();
        }
    }
}
