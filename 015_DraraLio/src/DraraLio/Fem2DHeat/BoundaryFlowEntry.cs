namespace DraraLio.Fem2DHeat
{
	/// <summary>
	/// Result of one boundary of the 2D model: its heat flow (W/m, positive into the body), length,
	/// surrounding temperature, surface resistance and the coldest node on it.
	/// </summary>
	public class BoundaryFlowEntry
	{
		public int sec;

		public int typ;

		public double q;

		public double len;

		public double tem;

		public double rs;

		public double minFaceTemp = double.MaxValue;

		public int minFaceTempNode = -1;

		public BoundaryFlowEntry(int sec, int typ, double tem, double rs)
		{
			this.sec = sec;
			this.typ = typ;
			this.tem = tem;
			this.rs = rs;
		}

		public string GetTypName()
		{
			switch (typ)
			{
			case BCType.Temperature:
				return "Temperature";
			case BCType.Adiabat:
				return q == 0.0 ? "Adiabatic" : "Heat flux";
			case BCType.fvalue02_Flow:
				return "Temperature (f-value)";
			case BCType.HeatGenerator:
				return "Heat source";
			default:
				return typ.ToString();
			}
		}
	}
}
