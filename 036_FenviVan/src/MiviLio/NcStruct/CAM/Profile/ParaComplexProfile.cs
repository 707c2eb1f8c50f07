/*
 * Turns the complex-profile settings into a single NC node with no child. Each field is copied
 * into a named node parameter, and integer flags are cast to double on the way. One
 * complex-profile solid is attached and set to subtract. The solid reads its sizes back through
 * '&' references to those parameter names.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Profile
{
	public class ParaComplexProfile : ParaBaseProfile
	{		
			/// <summary>
			/// Exported as Wi and read by the solid through &amp;Wi, beside the four depths TA,
			/// MaxT, MinT and TE.
			/// </summary>
			public double dAngle = 120;
			public double dStrtngDepth = 0.02;
			public double dMaxDepth = 0.04;
			public double dMinDepth = 0.01;
			public double dEndDepth = 0.03;
			public double dEndDepthLength = 0.25;
			// type of preliminary milling
			// 0 = no preliminary 1 = between 2 = before
			public int iPreMill = 0;
			public int splinterFree = 0;
			// devide through the middle, before it is manufactured ...
			public int iDevide = 0;
			/// <summary>
			/// Builds the complex profile node. Every exception is logged and null is returned.
			/// </summary>
			public Torvolio.CyNcStruct.NcNode New_CNC()
			{
				// ****************************************************
				// ********************* COMPLEX PROFILE **************
				// ****************************************************
				try {
					// ********
					// NODE *** CNC-DEF
					// ********
					Torvolio.CyNcStruct.NcNode csNod0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
					csNod0.Name = "ComplexProfile";

					// ********
					// NODE *** PARAMETER
					// ********
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RL", (double)RL ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Wi", dAngle ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("TA", dStrtngDepth ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("MaxT", dMaxDepth ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("MinT", dMinDepth ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("TE", dEndDepth ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("ETL", dEndDepthLength ));
					// Integer settings are cast to double because each parameter here is built
					// from a double, so VOR carries 0, 1 or 2 as listed above.
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("VOR", (double)iPreMill ));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Arf", (double)splinterFree));
					csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("AUFT", (double)iDevide ));

					csNod0.Typ = 902;

					csNod0.RefPageTyp = refPage;


					// ******
					// SOLID * COMPLEXPROFILE
					// ******
					FenviVan.MiviLio.NcStruct.Solids.SolidComplexProfile solidComplex = new FenviVan.MiviLio.NcStruct.Solids.SolidComplexProfile(csNod0, "COMPLEXPROF", "&DSize", "&ETL", "&TE", "&MinT", "&MaxT", "&TA", "&Wi", "16");
					// Movements are added in this order: a -90 rotation about the first axis, then
					// a shift by the starting depth along the third axis, then a mirror driven by
					// RL.
					solidComplex.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("-90", "0", "0"));
					solidComplex.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "&TA"));
                    solidComplex.Movements.Add(new Torvolio.CyNcStruct.NcMovementMirrow("&RL", "0", "0"));
					// Minus makes the solid a body removed from the part rather than added to it.
					solidComplex.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Minus;
					csNod0.Solids.Add(solidComplex);
					return csNod0;
				}
				catch (System.Exception ex)
				{
					Torvolio.PrilaZo.Logging.Log(this, ex);
					return null;
				}
			}
	}
}
