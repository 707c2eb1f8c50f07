namespace FenviVan.MiviLio.NcStruct.CAM.Profile
{
	public class ParaConcaveProfile :ParaBaseProfile
	{
		/// <summary>
		/// Builds the concave profile by combining bricks and a cylinder inside a child node that
		/// is subtracted. Returns null after logging if any step throws.
		/// </summary>
		public Torvolio.CyNcStruct.NcNode New_CNC()
		{
			// ***************************************
			// ********* CONCAVE PROFILE *************
			// ***************************************
			try
			{
				// ********
				// NODE *** CNC-DEF
				// ********
				Torvolio.CyNcStruct.NcNode csNod0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
				csNod0.Name = "ConcaveProfile";

				// ********
				// NODE *** CNC_DIFF_1
				// ********
				Torvolio.CyNcStruct.NcNode csNod1 = new Torvolio.CyNcStruct.NcNode(csNod0);
				csNod1.Name = "CNC_DIFF_1";

                // 1. brick
				// ******
				// SOLID * BRICK
				// ******
				Torvolio.CyNcStruct.Solids.SolidBrick csSolidNewPart = new Torvolio.CyNcStruct.Solids.SolidBrick(csNod1, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
				csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0.5*&DSize", "0", "-0.5*&DSIZE"));
                
				csNod1.Solids.Add(csSolidNewPart);

				// 2nd brick
				// ******
				// SOLID * BRICK
				// ******
				Torvolio.CyNcStruct.Solids.SolidBrick csSolidElmntBrick = new Torvolio.CyNcStruct.Solids.SolidBrick(csNod1, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
				// corner moving to axis origen
				csSolidElmntBrick.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("-0.5*&DSize", "0", "0.5*&DSIZE"));
				// then move to the origen of the radius minus offeset
				csSolidElmntBrick.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("&Radius+&Absatz", "0", "-&Radius-&Absatz"));
				
				// Removing the second brick from the first leaves an L-shaped region around the
				// centre of the radius.
				csSolidElmntBrick.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Minus;
				csNod1.Solids.Add(csSolidElmntBrick);

				// 3rd brick
				// ******
				// SOLID * BRICK
				// ******
				Torvolio.CyNcStruct.Solids.SolidBrick csSolidElmntTri = new Torvolio.CyNcStruct.Solids.SolidBrick(csNod1, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
				
				// corner moving to the point of radius
				csSolidElmntTri.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0.5*&DSize", "0", "0" ));
				// then moving to the point of offeset
				csSolidElmntTri.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("&Radius+2*&Absatz", "0", "0" ));
				
				// The third brick and the cylinder are added back. Their union with the remainder
				// forms the concave outline that the subtracted node cuts out.
				csSolidElmntTri.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Plus;
				csNod1.Solids.Add(csSolidElmntTri);
				
				// 4th aka cylinder
				// ******
				// SOLID * ZYLINDER
				// ******
				FenviVan.MiviLio.NcStruct.Solids.SolidZylinder csSolidElmntInner = new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(csNod1, "ZYLINDER", "&DSize", "&Radius", "32");
				//Axis of the cylinder is parallel to the node axis
				// Cylinder direction leg z
				csSolidElmntInner.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("90", "0", "0" ));
				// moving origen to the point of radius minus offeset
				csSolidElmntInner.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("&Radius+&Absatz", "0", "-&Radius-&Absatz" ));

				csSolidElmntInner.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Plus;
				csNod1.Solids.Add(csSolidElmntInner);

				// ********
				// NODE *** PARAMETER
				// ********
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RL", (double)RL ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("R", 	dRadius ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Abs", dBackCut ));
                csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Tie", dDepth ));

				csNod0.Typ = 900;
				csNod0.RefPageTyp = refPage;

				// ********
				// NODE *** CNC_DIFF_1
				// ********
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Radius", (double)0, "&R" ));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Absatz", (double)0, "&Abs" ));
                // Shifts the whole node by the radius and offsets and lowers it by Tie. The mirror
                // comes after, so RL flips the node once it is placed.
                csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("-&R-2*&Abs", "0", "&R+&Abs+&Tie" ));
                csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementMirrow("&RL", "0", "0"));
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
