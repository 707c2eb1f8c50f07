/*
 * Builds the CNC node tree for a log home joint from the fields below and returns it, or returns
 * null if building throws. The root node gets a name, the machine type, the reference page and one
 * parameter for each field, and it owns a single child node that is set to cut. That child holds
 * four bricks in order: a top block, a bottom block unioned onto it, and two housing blocks
 * subtracted on either side in y. iShoulder picks the x offsets of the two housing blocks.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;


namespace FenviVan.MiviLio.NcStruct.CAM.LogJoinery
{
    public class ParaLogHome : ParaBaseLogJoinery
	{
	#region public fields
		public double dWidthTopBott = 0.15;		// wood width above/bottom
		public double dTopDepth	   = 0.04;		// milling depth above
		public double dBottDepth   = 0.04;		// milling depth bottom
		public double dSideWidth   = 0.17;		// wood width left/right
		public double dHouseDepth  = 0.015;		// depth of housing

		public int	  iShoulder;				// editor:  1 = left shoulder   2 = right shoulder   0 = no shoulder
	#endregion

	#region public methods
		public NcNode New_CNC()
		{
			try
			{
				NcNode NcNode_0 = CncBase.New_CNC();
					NcNode_0.Name		= "LogHome";
			
					NcNode NcNode_Diff1	= new NcNode(NcNode_0);
						NcNode_Diff1.Name	   = "CNC_DIFF_1";


					// The top block spans &B in x, three times &Wy in y and twice &To in z, and is
					// raised by &HZ in z.
					SolidBrick SolidBrick_1 = new SolidBrick(NcNode_Diff1, "BRICK", "&B",  "3*&Wy", "2*&To");
						SolidBrick_1.Movements.Add(new NcMovementTranslation("0", "0", "&HZ"));
					NcNode_Diff1.Solids.Add(SolidBrick_1);


					// The bottom block is unioned onto the top block, so the cut is the result of
					// their union.
					SolidBrick SolidBrick_2 = new SolidBrick(NcNode_Diff1, "BRICK", "&B",  "3*&Wy", "2*&Tu");
						SolidBrick_2.BooleanOperation = eBooleanOperation.eUnion;
					NcNode_Diff1.Solids.Add(SolidBrick_2);
				

					// SUP_1
					SolidBrick SolidBrick_3 = new SolidBrick(NcNode_Diff1, "BRICK", "&Bs", "2*&Ts", "&HZ+0.02");
						// With shoulder 1 the two housing blocks shift in opposite x directions by
						// half of Bs minus B, e.g. 0.5*(0.17-0.15) = 0.01 with the defaults.
						// Shoulder 2 mirrors that, and any value other than 0, 1 or 2 adds no
						// translation.
						if(iShoulder == 0)
						{
							SolidBrick_3.Movements.Add(new NcMovementTranslation("0", "-0.5*&Wy", "0.5*&HZ"));
						}
						else if(iShoulder == 1)
						{
							SolidBrick_3.Movements.Add(new NcMovementTranslation("0.5*(&Bs-&B)", "-0.5*&Wy", "0.5*&HZ"));
						}
						else if(iShoulder == 2)
						{
							SolidBrick_3.Movements.Add(new NcMovementTranslation("-0.5*(&Bs-&B)", "-0.5*&Wy", "0.5*&HZ"));
						}

						SolidBrick_3.BooleanOperation = eBooleanOperation.subtract;
					NcNode_Diff1.Solids.Add(SolidBrick_3);
				

					// SUP_2
					SolidBrick SolidBrick_4 = new SolidBrick(NcNode_Diff1, "BRICK", "&Bs", "2*&Ts", "&HZ+0.02");
						if(iShoulder == 0)
						{
							SolidBrick_4.Movements.Add(new NcMovementTranslation("0", "0.5*&Wy", "0.5*&HZ"));
						}
						else if(iShoulder == 1)
						{
							SolidBrick_4.Movements.Add(new NcMovementTranslation("-0.5*(&Bs-&B)", "0.5*&Wy", "0.5*&HZ"));
						}
						else if(iShoulder == 2)
						{
							SolidBrick_4.Movements.Add(new NcMovementTranslation("0.5*(&Bs-&B)", "0.5*&Wy", "0.5*&HZ"));
						}

						SolidBrick_4.BooleanOperation = eBooleanOperation.subtract;
					NcNode_Diff1.Solids.Add(SolidBrick_4);




					NcNode_0.Parameter.Add(new NcPara("B",  dWidthTopBott));		// width top/bottom
					NcNode_0.Parameter.Add(new NcPara("To", dTopDepth));
					NcNode_0.Parameter.Add(new NcPara("Tu", dBottDepth));	
					NcNode_0.Parameter.Add(new NcPara("Bs", dSideWidth));		// width left/right
					NcNode_0.Parameter.Add(new NcPara("Ts", dHouseDepth));	
					// V carries iShoulder as a number, so the shoulder choice is kept with the
					// root's other parameters.
					NcNode_0.Parameter.Add(new NcPara("V",  iShoulder));
					NcNode_0.Typ   = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eLOG_HOME;
					NcNode_0.RefPageTyp = refPage;
								

				NcNode_Diff1.Parameter.Add(new NcPara("HZ", 0, "&HZ"));
				NcNode_Diff1.Parameter.Add(new NcPara("WY", 0, "&WY"));
				NcNode_Diff1.Parameter.Add(new NcPara("B",  0, "&B"));
				NcNode_Diff1.Parameter.Add(new NcPara("To", 0, "&To"));
				NcNode_Diff1.Parameter.Add(new NcPara("Tu", 0, "&Tu"));
				NcNode_Diff1.Parameter.Add(new NcPara("Bs", 0, "&Bs"));
				NcNode_Diff1.Parameter.Add(new NcPara("Ts", 0, "&Ts"));
				NcNode_Diff1.Parameter.Add(new NcPara("V",  0, "&V"));

				// The child is marked as a cut only after its solids and parameters are in place,
				// and then it is attached under the root.
				NcNode_Diff1.BooleanOperation = eBooleanOperation.cut;
				NcNode_0.Clients.Add(NcNode_Diff1);

				
				return NcNode_0;
			}
			catch(Exception Exc)
			{
				// Errors are logged and the method falls through to return null, so callers must
				// check the result.
				Logging.Log(this, Exc );
			}

			return null;
		}
	#endregion
	}
}
