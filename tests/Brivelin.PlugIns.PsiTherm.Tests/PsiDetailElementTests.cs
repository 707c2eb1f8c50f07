using System.Collections.Generic;
using Brivelin.PlugIns.PsiTherm;
using Brivelin.PlugIns.PsiTherm.Elements;
using DraraLio.Fem2DHeat;
using Torvolio.PrilaZo.Collections;
using Xunit;

namespace Brivelin.PlugIns.PsiTherm.Tests
{
	/// <summary>
	/// How a detail turns its heat boundaries into boundary conditions of the heat model and reads
	/// the boundary heat flows of a result back.
	/// </summary>
	public class PsiDetailElementTests
	{
		/// <summary>A surface resistance above 0.0051 gives convection with 1/Rs; a smaller one fixes the
		/// temperature in an f-value run and gives convection with 200 in a psi run.</summary>
		[Theory]
		[InlineData(ePsiThermTypeOfCalculation.psiValue, 0.25, 20.0, 3, 4.0, 20.0)]
		[InlineData(ePsiThermTypeOfCalculation.fValue, 0.0, -5.0, 1, -5.0, 0.0)]
		[InlineData(ePsiThermTypeOfCalculation.psiValue, 0.005, -5.0, 3, 200.0, -5.0)]
		public void SurfaceResistanceGivesTheBoundaryCondition(ePsiThermTypeOfCalculation calcType, double rs, double temp,
			int expectedTyp, double expectedValue, double expectedTemp)
		{
			int typ = 2;
			double value = 0.0;
			double bcTemp = 0.0;
			PsiDetailElement.ConvertPwertToObjects(calcType, rs, temp, ref typ, ref value, ref bcTemp);
			Assert.Equal(expectedTyp, typ);
			Assert.Equal(expectedValue, value, 9);
			Assert.Equal(expectedTemp, bcTemp, 9);
		}

		/// <summary>The boundary heat flows become result rows sorted by boundary number; type 2 rows are
		/// adiabatic.</summary>
		[Fact]
		public void BoundaryFlowsBecomeRowsSortedByNumber()
		{
			List<BoundaryFlowEntry> flows = new List<BoundaryFlowEntry>
			{
				new BoundaryFlowEntry(3, BCType.Temperature, -5.0, 0.04) { q = -12.5, len = 1.2 },
				new BoundaryFlowEntry(1, BCType.Temperature, 20.0, 0.13) { q = 12.5, len = 0.8 },
				new BoundaryFlowEntry(2, BCType.Adiabat, 0.0, 0.0),
			};
			BaseList<BoundaryItem> rows = new BaseList<BoundaryItem>();

			PsiDetailElement.GetNodeTemperatureListOfBoundaryFlowEntryO(flows, rows);

			Assert.Equal(new[] { 1, 2, 3 }, rows.ConvertAll(r => r.Number).ToArray());
			Assert.Equal(12.5, rows[0].HeatFlow_q);
			Assert.Equal(0.8, rows[0].Length);
			Assert.False(rows[0].IsAdiabat);
			Assert.True(rows[1].IsAdiabat);
			Assert.Equal(-5.0, rows[2].Temperature);
		}

		/// <summary>The outside and inside temperature are the lowest and highest temperature of the
		/// temperature and convection boundaries; adiabatic ones do not count.</summary>
		[Fact]
		public void TemperatureRangeComesFromTemperatureBoundariesOnly()
		{
			List<BoundaryFlowEntry> flows = new List<BoundaryFlowEntry>
			{
				new BoundaryFlowEntry(1, BCType.Temperature, 20.0, 0.13),
				new BoundaryFlowEntry(2, BCType.Adiabat, 99.0, 0.0),
				new BoundaryFlowEntry(3, BCType.fvalue02_Flow, -5.0, 0.04),
			};
			bool first = true;
			double te = 0.0;
			double ti = 0.0;

			PsiDetailElement.GetTemperaturValuesFromBoundaryFlowEntryOList(flows, ref first, ref te, ref ti);

			Assert.False(first);
			Assert.Equal(-5.0, te);
			Assert.Equal(20.0, ti);
		}
	}
}
