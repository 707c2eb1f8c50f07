using System;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyNcStruct.NcNodeTypes;

namespace Torvolio.CyNcStruct.CAM
{
	/// <summary>
	/// 	 class contains basic constructs for CNC-Machine-splits.
	/// </summary>
	public class CncBase
	{
		/// <summary>
		/// 	 main structure for a CNC-Machine-split.
		/// </summary>
		/// <returns></returns>
		static public NcNode New_CNC()
		{
			NcNode cnc = new NcNode();
			// WY and HZ start at zero and take their values from the expressions "&GetWY(0.01)"
			// and "&GetHZ(0.02)"; the saw bodies below read &WY and &HZ to place themselves on the
			// beam section.
			cnc.Parameter.Add(new NcPara("WY", 0, "&GetWY(0.01)"));
			cnc.Parameter.Add(new NcPara("HZ", 0, "&GetHZ(0.02)"));
			// Every machining node built here removes material from the beam.
			cnc.BooleanOperation = eBooleanOperation.eDifference;

			return cnc;
		}
	}

	/// <summary>
	/// 	 base parameters for CNC-Machine-splits.
	/// </summary>
	public class CncBasePara
	{
		string error;

		/// <summary>
		/// 	 location point.
		/// </summary>
		public Vector3 locPt = new Vector3();

		/// <summary>
		/// 	 constructor.
		/// </summary>
		public CncBasePara() { }

		/// <summary>
		/// Only this assembly can create an error result; callers must check Error before placing,
		/// as CNC_PlaceSawValleyHipRidge does.
		/// </summary>
		internal CncBasePara(string error) { this.error = error; }

		/// <summary>
		/// 	 error text, or null.
		/// </summary>
		public string Error { get { return error; } }
	}

	/// <summary>
	/// 	 class contains basic constructs for CNC-Machine-splits.
	/// </summary>
	public class CncSaws : CncBase
	{
		/// <summary>
		/// 
		/// </summary>
		public class ParaBaseSaw : CncBasePara
		{
			/// <summary>
			/// 	 rotation CNC-split before insert.
			/// </summary>
			public int RL = 0;
		}

		/// <summary>
		/// 	 structure parameters saw cut.
		/// </summary>
		public class ParaSawCut : ParaBaseSaw
		{
            /// <summary>
            /// length
            /// </summary>
            public double Length
            {
                // Length and locPt.x are one value, so setting either moves the placement point
                // passed to CNC_PlaceMachineOperation.
                get { return locPt.x; }
                set { locPt.x = value; }
            }

            /// <summary>
			/// 	 cross angle.
			/// </summary>
			public double angle = 90.0;

			/// <summary>
			/// 	 bevel angle.
			/// </summary>
			public double bevel = 90.0;

            /// <summary>
            /// cross
            /// </summary>
			public double crossZ;

			/// <summary>
			/// cross
			/// </summary>
			public double crossY;
        }

		/// <summary>
		/// 
		/// </summary>
		public class ParaSawProfile : CncBasePara
		{
			/// <summary>
			/// 
			/// </summary>
			public int RL;

            /// <summary>
            /// position
            /// </summary>
            public double Length
            {
                get { return locPt.x; }
                set { locPt.x = value; }
            }
			/// <summary>
			/// position
			/// </summary>
			public double crossY
			{
				// crossY and crossZ here share storage with locPt, unlike ParaSawCut, where they
				// are separate fields that leave locPt alone.
				get { return locPt.y; }
				set { locPt.y = value; }
			}

			/// <summary>
			/// position
			/// </summary>
			public double crossZ
			{
				get { return locPt.z; }
				set { locPt.z = value; }
			}

			/// <summary>
			/// reference-side
			/// </summary>
			public eRefPageTyp refPage = eRefPageTyp.eTop;

			/// <summary>
			/// allowance
			/// </summary>
			public double dDepth = 0.02;

			/// <summary>
			/// trimming-back
			/// </summary>
			public double dBackCut = 0.03;

			/// <summary>
			/// Radius
			/// </summary>
			public double dRadius = 0.1;
		}

		/// <summary>
		/// 
		/// </summary>
		public class ParaSawConvexProfile : ParaSawProfile
		{
			/// <summary>
			/// 
			/// </summary>
			/// <returns></returns>
			public NcNode New_CNC()
			{
				try
				{
					NcNode newCNC = CncBase.New_CNC();
					newCNC.Name = "ConvexProfile";
					// The brick and cylinder live in a child node so their difference forms the
					// profile shape, which the parent then removes from the beam.
					NcNode nDiff = new NcNode(newCNC);
					nDiff.Name = "CNC_DIFF_1";
					// The brick, shifted by half a DSIZE in x and down by half in z, covers the
					// corner region; the cylinder of diameter 2*&Radius is taken out of it,
					// leaving the rounded part that is removed.
					SolidBrick newBrick = new SolidBrick(nDiff, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
					newBrick.Movements.Add(new NcMovementTranslation("0.5*&DSize", "0", "-0.5*&DSIZE"));
					nDiff.Solids.Add(newBrick);
					SolidCylinder newCylinder = new SolidCylinder(nDiff, "CYLINDER", "&DSize", "&Radius*2", "0", "0", "36");
					newCylinder.Movements.Add(new NcMovementRotationGRAD("0", "0", "90"));
					newCylinder.BooleanOperation = eBooleanOperation.eDifference;
					nDiff.Solids.Add(newCylinder);
					newCNC.Parameter.Add(new NcPara("RL", RL));
					newCNC.Parameter.Add(new NcPara("R", dRadius));
					newCNC.Parameter.Add(new NcPara("Abs", dBackCut));
					newCNC.Parameter.Add(new NcPara("Tie", dDepth));
					// 901 is the value of CNCMachineTyp.ePROFILE_CONVEX.
					newCNC.Typ = 901;
					newCNC.RefPageTyp = refPage;

					nDiff.Parameter.Add(new NcPara("Radius", 0, "&R"));
					// The child moves back by radius plus back-cut and down by radius plus depth,
					// so with R 0.1, Abs 0.03 and Tie 0.02 the offset is (-0.13, 0, 0.12).
					nDiff.Movements.Add(new NcMovementTranslation("-&R-&Abs", "0", "+&R+&Tie"));
					nDiff.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
					nDiff.BooleanOperation = eBooleanOperation.eDifference;
					newCNC.Clients.Add(nDiff);
					return newCNC;
				}
				catch (Exception e)
				{
					Logging.Log(this, e);
					return null;
				}

			}

		}

		/// <summary>
		/// 
		/// </summary>
		public class ParaVCut : ParaBaseSaw
		{
            /// <summary>
            /// position
            /// </summary>
            public double Length
            {
                get { return locPt.x; }
                set { locPt.x = value; }
            }

            /// <summary>
			/// position
			/// </summary>
			public double crossY
			{
				get { return locPt.y; }
				set { locPt.y = value; }
			}

			/// <summary>
			/// position
			/// </summary>
			public double crossZ
			{
				get { return locPt.z; }
				set { locPt.z = value; }
			}

			/// <summary>
			/// angle right-hand
			/// </summary>
			public double anR = 60;

			/// <summary>
			/// deviation right-hand
			/// </summary>
			public double piR = 45;

			/// <summary>
			/// angle left-hand
			/// </summary>
			public double anL = 60;

			/// <summary>
			/// deviation left-hand
			/// </summary>
			public double piL = 45;

			/// <summary>
			/// 
			/// </summary>
			public eRefPageTyp refPage = eRefPageTyp.eBottom;
		}

		/// <summary>
		/// 
		/// </summary>
		public class ParaValleyRidgeCut : ParaBaseSaw
		{
			/// <summary>
			/// 
			/// </summary>
			public int range;	// Bereich
            /// <summary>
            /// position
            /// </summary>
            public double Length
            {
                get { return locPt.x; }
                set { locPt.x = value; }
            }

            /// <summary>
			/// position
			/// </summary>
			public double crossY
			{
				get { return locPt.y; }
				set { locPt.y = value; }
			}

			/// <summary>
			/// 
			/// </summary>
			public int reliefCut;	// Freistichschnitt 
			
			/// <summary>
			/// 
			/// </summary>
			public eValleyRidgeCutTyp typ;
			
			/// <summary>
			/// angle left page
			/// </summary>
			public double angle1 = 30.0;
			
			/// <summary>
			/// angle right page
			/// </summary>
			public double angle2 = 30.0;
			
			/// <summary>
			/// height
			/// </summary>
			public double height = 0.17;
			
			/// <summary>
			/// 
			/// </summary>
			public eRefPageTyp refPage = eRefPageTyp.eTop;
		}

		/// <summary>
		/// cut out type
		/// </summary>
		public enum eValleyRidgeCutTyp
		{
			/// <summary>nothing</summary>
			nothing, 
			/// <summary>valley</summary>
			valley, 
			/// <summary>hip ridge</summary>
			hipRidge
		}

		/// <summary>
		/// 
		/// </summary>
		public enum eVCutTyp
		{
			/// <summary>automaticslly</summary>
			automatic, 
			/// <summary>concave</summary>
			concave, 
			/// <summary>convex</summary>
			convex,
			/// <summary>named by the roof cladder; its own value</summary>
			VT_Left
		}

		#region main-structures

		/// <summary>
		/// 	 <para>main-structure "cross-cut"-machining.</para>
		/// 	 <para>- Name "CNC_SawCut".</para>
		/// 	 <para>
		/// 		 - Win(&angle)|
		/// 		 - Nei(&bevel)|
		/// 		 - Qm1(&crossZ)|
		/// 		 - Qm2(&crossY)|
		/// 		 - RL(&RL).
		/// 	</para>
		/// </summary>
		/// <param name="para">
		/// 	 - properties for new structure.<see cref="CncSaws.ParaSawCut"/>
		/// </param>
		/// <returns>new structure</returns>
		static public NcNode New_SawCut(ParaSawCut para)
		{
			NcNode cnc = CncBase.New_CNC();
			cnc.Name = "CNC_SawCut";
			cnc.Parameter.Add(new NcPara("Win", para.angle));
			cnc.Parameter.Add(new NcPara("Nei", para.bevel));
			cnc.Parameter.Add(new NcPara("Qm1", para.crossZ));
			cnc.Parameter.Add(new NcPara("Qm2", para.crossY));
			cnc.Parameter.Add(new NcPara("RL", para.RL));
			cnc.Typ = CNCMachineTyp.eSAW_CUT;

			SolidBrick body = new SolidBrick(cnc, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
			// The movements apply in list order, so the rotations by &Nei and &Win act on the
			// brick after it has been shifted half a DSIZE in -x; changing their order changes the
			// cut.
			body.Movements.Add(new NcMovementTranslation("-0.5*&DSize", "0", "0"));
			body.Movements.Add(new NcMovementRotationGRAD("0", "0", "90"));
			body.Movements.Add(new NcMovementRotationGRAD("0", "0", "-&Nei"));
			body.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));
			body.Movements.Add(new NcMovementRotationGRAD("0", "&Win", "0"));
			body.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
			// The final translation puts the cut relative to the section: -0.5*WY+Qm2 across,
			// 0.5*HZ-Qm1 in height.
			body.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY+&Qm2", "0.5*&HZ-&Qm1"));

			cnc.Solids.Add(body);

			return cnc;
		}

		/// <summary>
		/// 	 <para>main-structure "V-Cut"-machining.</para>
		/// 	 <para>- Name "CNC_VCut".</para>
		/// 	 <para>
		/// 		 - RL(&RL)|
		/// 		 - WR(&anR)|
		/// 		 - NR(&piR)|
		/// 		 - WL(&anL)|
		/// 		 - NL(&piL).
		/// 	</para>
		/// </summary>
		/// <param name="para">
		/// 	 - properties for new structure.<see cref="CncSaws.ParaVCut"/>
		/// </param>
		/// <returns>new structure</returns>
		static public NcNode New_V_Cut(ParaVCut para)
		{
			NcNode cnc = CncBase.New_CNC();
			cnc.Name = "CNC_VCut";
			cnc.Parameter.Add(new NcPara("RL", para.RL));
			cnc.Parameter.Add(new NcPara("WR", para.anR));
			cnc.Parameter.Add(new NcPara("NR", para.piR));
			cnc.Parameter.Add(new NcPara("WL", para.anL));
			cnc.Parameter.Add(new NcPara("NL", para.piL));
			cnc.Typ = CNCMachineTyp.eVCUT;
			cnc.RefPageTyp = para.refPage;

			SolidVCut body = new SolidVCut(cnc, "V-CUT", "&DSIZE", "&DSIZE", "&DSIZE", "&WR", "&NR", "&WL", "&NL");
			// The mirror flag is the expression (&RL==0), the opposite of the saw cut, which
			// mirrors when &RL itself is set.
			body.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
			body.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&HZ"));

			cnc.Solids.Add(body);

			return cnc;
		}

		/// <summary>
		/// 	 <para>main-structure "valley cut" machining.</para>
		/// 	 <para>- Name "CNC_ValleyCut".</para>
		/// 	 <para>
		/// 		 - Wi1(&angle1)|
		/// 		 - Wi2(&angle2)|
		/// 		 - Hoe(&height)|
		/// 		 - Ber(&range).
		/// 	</para>
		/// </summary>
		/// <param name="para">- properties for new structure.<see cref="CncSaws.ParaValleyRidgeCut"/></param>
		/// <returns></returns>
		static public NcNode New_Valley_Cut(ParaValleyRidgeCut para)
		{
			NcNode cnc = CncBase.New_CNC();
			cnc.Name = "CNC_ValleyCut";
			cnc.Parameter.Add(new NcPara("Wi1", para.angle1));
			cnc.Parameter.Add(new NcPara("Wi2", para.angle2));
			cnc.Parameter.Add(new NcPara("Hoe", para.height));
			cnc.Parameter.Add(new NcPara("Ber", para.range));
			cnc.Parameter.Add(new NcPara("Fr", para.reliefCut));
			cnc.Typ = CNCMachineTyp.eVALLEY_CUT;
			cnc.RefPageTyp = para.refPage;

			// Valley and hip-ridge differ only in the signs of the trapezium angles: the valley
			// passes -&Wi2 and -&Wi1.
			SolidTrapezium body = new SolidTrapezium(cnc, "ValleyCut", "30*&DSIZE", "&DSize", "&DSize", "-&Wi2", "-&Wi1");
			// Ber shifts the 30*DSIZE-long body along x by 15*DSIZE per unit, so Ber 1 moves it
			// half its length.
			body.Movements.AddTranslation("&Ber*15*&DSIZE", "-0.5*&WY", "&HZ-&Hoe");

			cnc.Solids.Add(body);

			return cnc;
		}

		/// <summary>
		/// 	 <para>main-structure "hip ridge cut" machining.</para>
		/// 	 <para>- Name "CNC_HipRideCut".</para>
		/// 	 <para>
		/// 		 - Wi1(&angle1)|
		/// 		 - Wi2(&angle2)|
		/// 		 - Hoe(&height)|
		/// 		 - Ber(&range).
		/// 	</para>
		/// </summary>
		/// <param name="para">properties for new structure.<see cref="CncSaws.ParaValleyRidgeCut"/></param>
		/// <returns></returns>
		static public NcNode New_Hip_Ridge_Cut(ParaValleyRidgeCut para)
		{
			NcNode cnc = CncBase.New_CNC();
			cnc.Name = "CNC_HipRideCut";
			cnc.Parameter.Add(new NcPara("Wi1", para.angle1));
			cnc.Parameter.Add(new NcPara("Wi2", para.angle2));
			cnc.Parameter.Add(new NcPara("Hoe", para.height));
			cnc.Parameter.Add(new NcPara("Ber", para.range));
			cnc.Parameter.Add(new NcPara("Fr", para.reliefCut));
			cnc.Typ = CNCMachineTyp.eHIP_RIDGE_CUT;
			cnc.RefPageTyp = para.refPage;

			SolidTrapezium body = new SolidTrapezium(cnc, "RidgeCut", "30*&DSIZE", "&DSize", "&DSize", "&Wi2", "&Wi1");
			body.Movements.AddTranslation("&Ber*15*&DSIZE", "-0.5*&WY", "&HZ-&Hoe");

			cnc.Solids.Add(body);

			return cnc;
		}

		/// <summary>
		/// 	 <para>Insert structure "valley cut" or "hip ridge cut", in free room.</para>
		/// 	 <para>Uses the root-plane of the beam to determine the workplane of the surface to remove.</para>
		/// </summary>
		/// <param name="beam">
		/// 	 reference NC-component 
		/// </param>
		/// <param name="RefPoint">
		/// 	 pointer characteristic for cutting-operation<see cref="Vector3"/>
		/// </param>
		/// <param name="Target1">
		/// 	 first cutplane<see cref="PlanePN"/>
		/// </param>
		/// <param name="Target2">
		/// 	 second cutplane<see cref="PlanePN"/>
		/// </param>
		/// <returns></returns>
		static public NcNode CNC_PlaceSawValleyHipRidge(NcNode beam, Vector3 RefPoint, PlanePN Target1, PlanePN Target2)
		{
			try
			{
				if (beam != null)
				{
					CncBasePara para = beam.CNC_RequestSawValleyHipRidge(RefPoint, Target1, Target2);
					if (para != null)
					{
						// A result carrying an error text is logged and nothing is placed.
						if (para.Error != null)
						{
							Logging.Log(beam, para.Error, LoggingType.eERROR);
							return null;
						}
						return CNC_PlaceSaw(para, beam);
					}
				}
				return null;
			}
			catch (Exception e)
			{
				Logging.Log(beam, e.StackTrace, LoggingType.eERROR);
				return null;
			}
		}

		/// <summary>
		/// 	 main-structure "saw cut" machining.
		/// </summary>
		/// <param name="basePara"></param>
		/// <param name="beam"></param>
		/// <returns></returns>
		static public NcNode CNC_PlaceSaw(CncBasePara basePara, NcNode beam)
		{
			
				try {
					if (beam != null)
					{
						NcNode mac;
						// The checks are tried in turn; a parameter type that matches none falls
						// through to null.
						if (basePara is ParaSawCut)
						{
							ParaSawCut p = basePara as ParaSawCut;
							mac = CncSaws.New_SawCut(p);
							if (mac != null)
								return beam.CNC_PlaceMachineOperation(mac, p.locPt);
						}
						if (basePara is ParaVCut)
						{
							ParaVCut p = basePara as ParaVCut;
							mac = CncSaws.New_V_Cut(p);
							if (mac != null)
								return beam.CNC_PlaceMachineOperation(mac, p.locPt);
						}
						if (basePara is ParaValleyRidgeCut)
						{
							ParaValleyRidgeCut p = basePara as ParaValleyRidgeCut;
							// A typ of nothing gives no operation and null.
							switch (p.typ)
							{
								case eValleyRidgeCutTyp.valley:
									mac = CncSaws.New_Valley_Cut(p);
									break;
								case eValleyRidgeCutTyp.hipRidge:
									mac = CncSaws.New_Hip_Ridge_Cut(p);
									break;
								default:
								return null;
							}
							return beam.CNC_PlaceMachineOperation(mac, p.locPt);
						}
						
					}
					return null;
				}
				catch(Exception e) {
					Logging.Log(beam,e.StackTrace, LoggingType.eERROR);
						return null;
				}
		}

		/// <summary>
		/// 	 Insert structure "saw cut", in free room.
		/// 	 Uses the root-plane of the beam to determine the workplane of the surface to remove.
		/// </summary>
		/// <param name="beam">reference NC-component </param>
		/// <param name="refPoint">pointer characteristic for cutting-operation</param>
		/// <param name="cut1">first cutplane</param>
		/// <param name="cut2">second cutplane</param>
		/// <param name="distance">height</param>
		/// <param name="addCut">additional cut</param>
		/// <param name="typ">automatically, or concave and convex-machining</param>
		/// <returns></returns>
		static public NcNode CNC_PlaceSaw(NcNode beam, Vector3 refPoint, PlanePN cut1, PlanePN cut2, double distance, bool addCut,eVCutTyp typ)
		{
			try
			{
				if (beam != null)
				{
					CncBasePara para = beam.CNC_RequestSaw(new Vector3(refPoint), cut1, cut2, distance, typ);
					if (para != null)
					{
						// Unless addCut is set, the beam gets CNC_AddCut with the side from RL
						// before the operation is placed; parameters not derived from ParaBaseSaw
						// skip this step.
						if (!addCut)
						{
							ParaBaseSaw p = para as ParaBaseSaw;
							if (p != null)
								beam.CNC_AddCut(p.RL);
						}
						return CNC_PlaceSaw(para, beam);
					}
				}
				return null;
			}
			catch (Exception e)
			{
				Logging.Log(beam, e.StackTrace, LoggingType.eERROR);
				return null;
			}

		}

		/// <summary>
		/// 	 Insert structure "saw cut", in free room.
		/// 	 Uses the root-plane of the beam to determine the workplane of the surface to remove.
		/// </summary>
		/// <param name="beam">reference NC-component</param>
		/// <param name="refPoint">pointer characteristic for cutting-operation</param>
		/// <param name="cut1">first cutplane</param>
		/// <param name="cut2">second cutplane</param>
		/// <param name="distance">height</param>
		/// <param name="addCut">additional cut</param>
		/// <returns></returns>
		static public NcNode CNC_PlaceSaw(NcNode beam, Vector3 refPoint, PlanePN cut1, PlanePN cut2, double distance, bool addCut)
		{
			try
			{
				if (beam != null)
				{
					CncBasePara para = beam.CNC_RequestSaw(new Vector3(refPoint), cut1, cut2, distance, eVCutTyp.automatic);
					if (para != null)
					{
						if (!addCut)
						{
							ParaBaseSaw p = para as ParaBaseSaw;
							if (p != null)
								beam.CNC_AddCut(p.RL);
						}
						return CNC_PlaceSaw(para, beam);
					}
				}
				return null;
			}
			catch (Exception e)
			{
				Logging.Log(beam, e.StackTrace, LoggingType.eERROR);
				return null;
			}
		}
		#endregion


	}
}
