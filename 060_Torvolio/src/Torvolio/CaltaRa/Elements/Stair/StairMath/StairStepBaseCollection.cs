/*
 * Typed, assembly-internal wrapper over CollectionBase for StairStepBase items. Add ignores null
 * and returns -1 for it. AddRange ignores a null collection but appends every item of a given one
 * as it is. The indexer casts each stored item back.
 */
using Torvolio.PrilaZo;
using System.Collections;
using System.Drawing.Design;
using System.Collections.Generic;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	/// <summary>
	/// Represents a collection of stair steps
	/// </summary>
	public class StairStepBaseCollection :  System.Collections.CollectionBase
	{
		internal int Add(StairStepBase p)
		{
			if(p == null)
				return -1;
			return List.Add(p);
		}

		internal void AddRange(StairStepBaseCollection pcol)
		{
			if(pcol == null)
				return;
			foreach(StairStepBase sp in pcol)
			{
				List.Add(sp);
			}
		}

		internal StairStepBase this[int i]
		{
			get
			{
				return (StairStepBase)List[i];
			}
			set
			{
				List[i] = value;
			}
		}
	}
}
