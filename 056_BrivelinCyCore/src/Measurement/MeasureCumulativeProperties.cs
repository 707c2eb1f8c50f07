/*
 * Serializable properties for cumulative measures that add nothing to MeasureProperties; each
 * constructor, including the deserialization one, only passes its arguments to the base.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.Measurement
{
	[Serializable]
	public class MeasureCumulativeProperties : MeasureProperties
	{
		public MeasureCumulativeProperties(MeasureType measureType) : base(measureType)
		{
		}
		public MeasureCumulativeProperties(MeasureProperties source) : base(source)
		{
		}
		protected MeasureCumulativeProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
