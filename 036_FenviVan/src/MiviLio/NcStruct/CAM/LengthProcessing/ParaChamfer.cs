/*
 * Builds the NC node tree for a chamfer along a length: a parent node that carries the chamfer
 * parameters, and one child node whose solids are subtracted from the part. The edge flags choose
 * which of four longitudinal edges get a 45-degree chamfer brick, and iFeed chooses how each
 * chamfer ends: cylinders, wedges or no end pieces. The shortened length Lae is computed once in
 * C# and stored as a parameter. Every brick and end piece then refers to it as &Lae, so the
 * chamfer span and the end-piece positions stay consistent. If any exception occurs, the error is
 * logged and null is returned.
 */
using System;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using SolidZylinder = FenviVan.MiviLio.NcStruct.Solids.SolidZylinder;

namespace FenviVan.MiviLio.NcStruct.CAM.LengthProcessing
{
	public class ParaChamfer : ParaBaseLengthProcessing
	{
		/// <summary>
		/// Edge flags, passed on as Eck12 to Eck41: only the value 1 adds a chamfer for that edge,
		/// and any other value leaves that edge untouched.
		/// </summary>
		public int iEdge12 = 1;
		public int iEdge23 = 1;
		public int iEdge34 = 1;
		public int iEdge41 = 1;
		/// <summary>
		/// Chooses both the end shape and how Lae is shortened: 0 gives cylinder ends, 1 gives
		/// wedge ends, and any other value keeps Lae equal to L with no end pieces.
		/// </summary>
		public int iFeed = 1;

		public ParaChamfer()
		{

		}


		/// <summary>
		/// Creates the parent node, fills its parameters, and builds the child difference node with
		/// one brick, plus optional end pieces, for each enabled edge. The child is attached under
		/// Clients and the parent is returned, or null after a logged exception.
		/// </summary>
		public NcNode New_CNC()
		{
			try
			{
				var oCNC = CncBase.New_CNC();
				oCNC.Name = "Chamfer";
				// Worked example: with L = 100 and T = 5, iFeed 0 gives Lae = 100 - 10 = 90.
				double dL = dProcessingLength;
				if (iFeed == 0)
					dL -= 2.0 * dDepth;
				// 0.7853981633974483 is π/4 in radians, so cos gives about 0.7071. With L = 100
				// and T = 5, iFeed 1 gives Lae ≈ 100 - 7.07 = 92.93.
				if (iFeed == 1)
					dL -= 2.0 * dDepth * Math.Cos(0.7853981633974483);

				// Parameter names here are the ones the string expressions below refer to with a
				// leading &, such as &L, &Lae and &T.
				oCNC.Parameter.Add(new NcPara("RL", RL));
				oCNC.Parameter.Add(new NcPara("Eck12", iEdge12));
				oCNC.Parameter.Add(new NcPara("Eck23", iEdge23));
				oCNC.Parameter.Add(new NcPara("Eck34", iEdge34));
				oCNC.Parameter.Add(new NcPara("Eck41", iEdge41));

				oCNC.Parameter.Add(new NcPara("L", dProcessingLength));
				oCNC.Parameter.Add(new NcPara("Lae", dL));

				oCNC.Parameter.Add(new NcPara("T", dDepth));
				oCNC.Parameter.Add(new NcPara("Eint", iFeed));
				oCNC.Typ = 1502;
				// The child holds every subtracted solid and is added to oCNC.Clients only after
				// all solids and parameters are set.
				var cnc_diff = new NcNode(oCNC);
				cnc_diff.Name = "CNC_DIFF_1";

				if (iEdge12 == 1)
				{
					// The length term is Lae when L is nonzero. When L is 0, (&L==0) adds 20*DSIZE
					// to it, so a zero-length chamfer still gets a long brick instead of a length
					// taken only from Lae.
					var oBrick = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*20*(&L==0)+&Lae", "&DSIZE", "&DSize");
					// Steps run in order: tilt 45 degrees about X, centre the brick at 0.5*L along
					// X, shift it half a DSize along the tilted diagonal, then move it to the
					// corner at +0.5*WY and -0.5*HZ+T. Reordering them changes where the brick
					// lands.
					oBrick.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0.5*&L", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "(0.5*&DSize)*sin(45)", "-(0.5*&DSize)*cos(45)"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "-0.5*&HZ+&T"));
					// The X term of the mirror is (&RL==0), so the solid is mirrored along X only
					// when RL is 0.
					oBrick.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
					oBrick.BooleanOperation = eBooleanOperation.Difference;
					cnc_diff.Solids.Add(oBrick);

					// End pieces are skipped when L is effectively zero, which is the case where
					// the brick uses the 20*DSIZE length instead.
					if (iFeed == 0 && dProcessingLength > 0.00001)
					{
						var oZyl = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						// For iFeed 0, T and T+Lae equal 0.5*L ∓ 0.5*Lae, the two ends of a span
						// of length Lae centred at 0.5*L. With L = 100 and T = 5 the cylinders sit
						// at X = 5 and X = 95.
						oZyl.Movements.Add(new NcMovementTranslation("&T", "&T*sin(45)", "-&T*cos(45)"));
						oZyl.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "-0.5*&HZ+&T"));
						oZyl.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl);

						var oZyl2 = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl2.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						oZyl2.Movements.Add(new NcMovementTranslation("&T+&Lae", "&T*sin(45)", "-&T*cos(45)"));
						oZyl2.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "-0.5*&HZ+&T"));
						oZyl2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl2);
					}

					if (iFeed == 1 && dProcessingLength > 0.00001)
					{
						// The wedge is a DSIZE*cos45 × DSIZE × DSize*cos45 brick. It is shifted,
						// turned 45 degrees about Y and shifted back, then tilted about X to face
						// this edge.
						var oKeil = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						// For iFeed 1, T*cos45 and T*cos45+Lae again equal 0.5*L ∓ 0.5*Lae. With L
						// = 100 and T = 5 the wedges sit at X ≈ 3.54 and X ≈ 96.46.
						oKeil.Movements.Add(new NcMovementTranslation("&T*cos(45)", "0.5*&WY", "-0.5*&HZ+&T"));
						oKeil.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil);

						var oKeil2 = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil2.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("&T*cos(45)+&Lae", "0.5*&WY", "-0.5*&HZ+&T"));
						oKeil2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil2);
					}
				}

				// Same construction as the first edge, but with the Y offsets negated, so the
				// corner is at -0.5*WY with Z still at -0.5*HZ+T.
				if (iEdge23 == 1)
				{
					var oBrick = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*20*(&L==0)+&Lae", "&DSIZE", "&DSize");
					oBrick.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0.5*&L", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "-(0.5*&DSize)*sin(45)", "-(0.5*&DSize)*cos(45)"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-0.5*&HZ+&T"));
					oBrick.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
					oBrick.BooleanOperation = eBooleanOperation.Difference;
					cnc_diff.Solids.Add(oBrick);

					if (iFeed == 0 && dProcessingLength > 0.00001)
					{
						var oZyl = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						// Compared with the first edge, the cylinder tilt and its Y offset change
						// sign to follow the corner on the negative Y side.
						oZyl.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						oZyl.Movements.Add(new NcMovementTranslation("&T", "-&T*sin(45)", "-&T*cos(45)"));
						oZyl.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-0.5*&HZ+&T"));
						oZyl.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl);

						var oZyl2 = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl2.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						oZyl2.Movements.Add(new NcMovementTranslation("&T+&Lae", "-&T*sin(45)", "-&T*cos(45)"));
						oZyl2.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-0.5*&HZ+&T"));
						oZyl2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl2);
					}

					if (iFeed == 1 && dProcessingLength > 0.00001)
					{
						var oKeil = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						// The final X tilt of the wedge differs for each edge (-45, 45, 135, -135
						// degrees), so each wedge faces its own corner.
						oKeil.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("&T*cos(45)", "-0.5*&WY", "-0.5*&HZ+&T"));
						oKeil.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil);

						var oKeil2 = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil2.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("&T*cos(45)+&Lae", "-0.5*&WY", "-0.5*&HZ+&T"));
						oKeil2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil2);
					}
				}

				// This edge sits at -0.5*WY and 0.5*HZ-T, so both the Z offset and the corner
				// height change sign compared with the lower edges.
				if (iEdge34 == 1)
				{
					var oBrick = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*20*(&L==0)+&Lae", "&DSIZE", "&DSize");
					oBrick.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0.5*&L", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "-(0.5*&DSize)*sin(45)", "(0.5*&DSize)*cos(45)"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0.5*&HZ-&T"));
					oBrick.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
					oBrick.BooleanOperation = eBooleanOperation.Difference;
					cnc_diff.Solids.Add(oBrick);


					if (iFeed == 0 && dProcessingLength > 0.00001)
					{
						var oZyl = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						oZyl.Movements.Add(new NcMovementTranslation("&T", "-&T*sin(45)", "&T*cos(45)"));
						oZyl.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0.5*&HZ-&T"));
						oZyl.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl);

						var oZyl2 = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl2.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
						oZyl2.Movements.Add(new NcMovementTranslation("&T+&Lae", "-&T*sin(45)", "&T*cos(45)"));
						oZyl2.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0.5*&HZ-&T"));
						oZyl2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl2);
					}

					if (iFeed == 1 && dProcessingLength > 0.00001)
					{
						var oKeil = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("135", "0", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("&T*cos(45)", "-0.5*&WY", "0.5*&HZ-&T"));
						oKeil.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil);

						var oKeil2 = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil2.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("135", "0", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("&T*cos(45)+&Lae", "-0.5*&WY", "0.5*&HZ-&T"));
						oKeil2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil2);
					}

				}

				// The last edge sits at +0.5*WY and 0.5*HZ-T. Its Y and Z offsets are both
				// positive, and its cylinders tilt -45 degrees.
				if (iEdge41 == 1)
				{
					var oBrick = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*20*(&L==0)+&Lae", "&DSIZE", "&DSize");
					oBrick.Movements.Add(new NcMovementRotationGRAD("45", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0.5*&L", "0", "0"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "(0.5*&DSize)*sin(45)", "(0.5*&DSize)*cos(45)"));
					oBrick.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "0.5*&HZ-&T"));
					oBrick.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
					oBrick.BooleanOperation = eBooleanOperation.Difference;
					cnc_diff.Solids.Add(oBrick);

					if (iFeed == 0 && dProcessingLength > 0.00001)
					{
						var oZyl = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						oZyl.Movements.Add(new NcMovementTranslation("&T", "&T*sin(45)", "&T*cos(45)"));
						oZyl.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "0.5*&HZ-&T"));
						oZyl.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl);

						var oZyl2 = new SolidZylinder(oCNC, "ZYLINDER", "&DSize", "&T", "8");
						oZyl2.Movements.Add(new NcMovementRotationGRAD("-45", "0", "0"));
						oZyl2.Movements.Add(new NcMovementTranslation("&T+&Lae", "&T*sin(45)", "&T*cos(45)"));
						oZyl2.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "0.5*&HZ-&T"));
						oZyl2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oZyl2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oZyl2);
					}

					if (iFeed == 1 && dProcessingLength > 0.00001)
					{
						var oKeil = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil.Movements.Add(new NcMovementRotationGRAD("-135", "0", "0"));
						oKeil.Movements.Add(new NcMovementTranslation("&T*cos(45)", "0.5*&WY", "0.5*&HZ-&T"));
						oKeil.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil);

						var oKeil2 = new SolidBrick(cnc_diff, "BRICK", "&DSIZE*cos(45)", "&DSIZE", "&DSize*cos(45)");
						oKeil2.Movements.Add(new NcMovementTranslation("0", "-&DSize*0.5", "0"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("0", "45", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("0", "&DSize*0.5", "-&DSize*0.5"));
						oKeil2.Movements.Add(new NcMovementRotationGRAD("-135", "0", "0"));
						oKeil2.Movements.Add(new NcMovementTranslation("&T*cos(45)+&Lae", "0.5*&WY", "0.5*&HZ-&T"));
						oKeil2.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
						oKeil2.BooleanOperation = eBooleanOperation.Difference;
						cnc_diff.Solids.Add(oKeil2);
					}

				}

				// Each child parameter gets the value 0 and the expression &Name of the same name.
				// HZ and WY are bound here too, because the corner offsets of every solid above
				// use them.
				cnc_diff.Parameter.Add(new NcPara("RL", 0, "&RL"));
				cnc_diff.Parameter.Add(new NcPara("Eck12", 0, "&Eck12"));
				cnc_diff.Parameter.Add(new NcPara("Eck23", 0, "&Eck23"));
				cnc_diff.Parameter.Add(new NcPara("Eck34", 0, "&Eck34"));
				cnc_diff.Parameter.Add(new NcPara("Eck41", 0, "&Eck41"));

				cnc_diff.Parameter.Add(new NcPara("L", 0, "&L"));
				cnc_diff.Parameter.Add(new NcPara("Lae", 0, "&Lae"));

				cnc_diff.Parameter.Add(new NcPara("T", 0, "&T"));
				cnc_diff.Parameter.Add(new NcPara("Eint", 0, "&Eint"));
				cnc_diff.Parameter.Add(new NcPara("HZ", 0, "&HZ"));
				cnc_diff.Parameter.Add(new NcPara("WY", 0, "&WY"));

				// The child node is itself marked Difference, like each of its solids.
				cnc_diff.BooleanOperation = eBooleanOperation.Difference;

				oCNC.Clients.Add(cnc_diff);
				return oCNC;

			}
			catch (System.Exception ex)
			{
				// Exceptions are not rethrown, so callers must handle a null result.
				Torvolio.PrilaZo.Logging.Log(this, ex);
				return null;
			}

		}


	}
}
