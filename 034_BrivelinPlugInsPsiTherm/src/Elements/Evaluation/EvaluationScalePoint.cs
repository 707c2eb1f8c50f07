using System;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	/// <summary>
	/// One point of an evaluation line's temperature curve: its distance from the line's start and
	/// the temperature found there (HasTemperature is false where the line leaves the calculated area).
	/// </summary>
	[Serializable]
	public class EvaluationScalePoint
	{
		public EvaluationScalePoint()
		{
		}

		public EvaluationScalePoint(EvaluationScalePoint source)
		{
			Distance		= source.Distance;
			Temperature		= source.Temperature;
			HasTemperature	= source.HasTemperature;
		}

		/// <summary>Distance from the start of the evaluation line.</summary>
		public double	Distance		{ get; set; }

		/// <summary>Temperature at this point.</summary>
		public double	Temperature		{ get; set; }

		/// <summary>False where no calculated temperature lies under the point.</summary>
		public bool		HasTemperature	{ get; set; }
	}
}
