/*
 * Builds a girt shoulder as a root node holding the parameters and one subtracting child node. The
 * child starts from a brick as tall as the brace height and removes an angled shoulder solid. It
 * adds a tenon when iMorTen is 1. Its parameters re-export the root's values under names ending in
 * A. Its movements place the brace height within HZ, flip it, tilt it by the angle and, for RL 0,
 * turn it about the third axis.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Shoulders {
	public class ParaGirtShoulder : ParaBaseShoulder 	{
	
		/// <summary>
		/// Exported as Hoe. It is the brick's height and the span the child is placed in against
		/// HZ, so HZ 0.24 and Hoe 0.18 give a first lift of 0.03.
		/// </summary>
		public double dBraceHeigth = 0.18;
		
		public Torvolio.CyNcStruct.NcNode New_CNC()
		{
//*******************************************************
//********************* SHOULDER **********************
//*******************************************************
			try {
				// ********
				// NODE *** CNC-DEF
				// ********
				Torvolio.CyNcStruct.NcNode csNod0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
				csNod0.Name = "GirtShoulder";
				
				// ********
				// NODE *** CNC_DIFF_1
				// ********
		        Torvolio.CyNcStruct.NcNode csNod1 = new Torvolio.CyNcStruct.NcNode(csNod0); 
				csNod1.Name = "CNC_DIFF_1";
				
				// ******
				// SOLID * BRICK
				// ******
				Torvolio.CyNcStruct.Solids.SolidBrick csSolidRoughCut= new Torvolio.CyNcStruct.Solids.SolidBrick(csNod1, "BRICK", "&DSIZE", "&DSIZE", "&HoeA");
				// The brick is lifted by half its own height HoeA.
				csSolidRoughCut.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "(0.5*&HoeA)"));
                csNod1.Solids.Add(csSolidRoughCut);
				
                // ******
                // SOLID * SHOULDER
                // ******
                FenviVan.MiviLio.NcStruct.Solids.SolidShoulder csShoulderSolid = new FenviVan.MiviLio.NcStruct.Solids.SolidShoulder(csNod1, "SHOULDER", "&DSize", "&DSize", "&HoeA", "&WiA", "&T1A", "&T2A", "0");
                csShoulderSolid.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("0", "0", "90"));
                // The shoulder is shifted back by HoeA/tan(WiA). With HoeA 0.18 and WiA 30 in
                // degrees, that is about 0.312.
                csShoulderSolid.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("-(&HoeA/(tan(&WiA)))", "0", "0"));
                // The mirror takes a constant 1 rather than &RL, so this solid is always mirrored,
                // and RL acts only through the child's last rotation.
                csShoulderSolid.Movements.Add(new Torvolio.CyNcStruct.NcMovementMirrow("1", "0", "0"));

                csShoulderSolid.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Minus;
                csNod1.Solids.Add(csShoulderSolid);
				
				// ******
				// SOLID * TENON
				// ******
				if( iMorTen == 1 )
				{
					// The tenon length is HoeA/sin(WiA) minus T1A/tan((180-WiA)/2), so 0.18, 30
					// and 0.04 give 0.36-0.0107, about 0.349. Its third size is DSize only when
					// ZapA is 1 and T2A is 0, otherwise 0.
					FenviVan.MiviLio.NcStruct.Solids.SolidTenon csSolidTenon = new FenviVan.MiviLio.NcStruct.Solids.SolidTenon(csNod1, "TENON", "(&HoeA/sin(&WiA))-(&T1A/(tan((180-&WiA)/2)))", "0.04", "&DSize*(&ZapA==1)*(&T2A==0)", "5");
					csSolidTenon.Movements.Add		(new Torvolio.CyNcStruct.NcMovementTranslation	("0", "0", "(0.5*&DSize-0.04)"));
					
					csSolidTenon.Movements.Add		(new Torvolio.CyNcStruct.NcMovementRotationGRAD	("0", "-90", "0"   ));
					// Moves along the third axis by half of that tenon length.
					csSolidTenon.Movements.Add		(new Torvolio.CyNcStruct.NcMovementTranslation	("0", "0", "(((&HoeA/sin(&WiA))-(&T1A/(tan((180-&WiA)/2)))))*0.5"));
					
					// The tilt is 90-WiA plus atan(T1A over the tenon length), which with the
					// numbers above is 60 plus about 6.5.
					csSolidTenon.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD			("0", "(180-90-&WiA)+atan(&T1A/((&HoeA/sin(&WiA))-(&T1A/(tan((180-&WiA)/2)))))", "0"));
					
					// This is the same HoeA/tan(WiA) run used for the shoulder solid, here without
					// the minus sign.
					csSolidTenon.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation				("(&HoeA/tan(&WiA))", "0", "0"));
					csSolidTenon.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Plus;
					csNod1.Solids.Add(csSolidTenon);
				}
				
				// ********
				// NODE *** PARAMETER
				// ********
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RL", (double)RL));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Wi", dAngle));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T1", dDepth1));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T2", dDepth2));
				// Zap carries iMorTen, which already decided above whether a tenon exists, and the
				// tenon's third size reads it again as ZapA.
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Zap", (double)iMorTen));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Hoe", dBraceHeigth ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Arf", (double)splinterFree));			

				csNod0.Typ = 1000;
				csNod0.RefPageTyp = refPage;

				// Each child parameter starts at 0 and takes its value from the expression naming
				// the root parameter. The child's solids read these A names.
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("HZA", (double)0, "&HZ" ));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RLA", (double)0, "&RL"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("WiA", (double)0, "&Wi"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T1A", (double)0, "&T1"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T2A", (double)0, "&T2"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("ZapA", (double)0, "&Zap"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("HoeA", (double)0, "&Hoe"));
				// The child is lifted by (HZ-Hoe)/2, flipped 180 about the first axis, lifted by
				// (HZ-Hoe)/2+Hoe and tilted by -Wi. Last, (&RL==0)*180 turns it 180 about the
				// third axis for RL 0 and by 0 otherwise.
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "((&HZ-&Hoe)/2)"));
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("180", "0", "0"));
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "((&HZ-&Hoe)/2+&Hoe)"));
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("0", "-&Wi", "0"));
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("0", "0", "(&RL==0)*180"));	

				csNod1.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Minus;
				csNod0.Clients.Add(csNod1);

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
