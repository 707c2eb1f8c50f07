/*
 * Describes a saw cut between a start point, held in the inherited location point, and an end
 * point given by dEndXMeas and dEndLenMeas. New_CNC writes the settings as parameters on a root
 * node. It then adds one subtracting child node that holds a thin brick. The child derives the cut
 * length and its horizontal angle from the start and end values. It tilts the brick by the bevel
 * and sinks it by the depth, either after or before tilting depending on iMeasurement.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Saw
{
	public class ParaDadoWithSaw : Torvolio.CyNcStruct.CAM.CncSaws.ParaBaseSaw
    {
		/// <summary>
		/// Copied into the root node's RefPageTyp.
		/// </summary>
		public Torvolio.CyNcStruct.eRefPageTyp refPage = Torvolio.CyNcStruct.eRefPageTyp.Front;
		
		// 0 = by width
		public int iMeasurement = 0;
		
		// bevel
		public double dBevel = 10;
		// depth of cut
		public double dDepth = 0.08;
		
		// if saw blade is at the beam end = -1
		// if saw blade is at the beam beginning = 1
		// if saw blade is between it's 0
		public int iSawBladeLoc;
		// End Measurement of X, Y
		public double dEndXMeas = 0.12;
		public double dEndLenMeas = 0.1;

		//COFFCUT
		public int iOffcut;
		
		/// <summary>
		/// Alias for locPt.x, so setting Length moves the start point; exported as LaeA.
		/// </summary>
		public double Length
		{
			get
			{
				return this.locPt.x;
			}
			set
			{
				this.locPt.x = value;
			}
		}
		
		// ZLEG = VORNE
		// YLEG = UNTEN
		// XLEG = LÄNGE
		public double crossY
		{
			get
			{
				return this.locPt.y;
			}
			set
			{
				this.locPt.y = value;
			}
		}
		
		/// <summary>
		/// Builds the dado tree. Every exception is logged and null is returned.
		/// </summary>
		public Torvolio.CyNcStruct.NcNode New_CNC()
		{		
			// *******************************************************
			// ********************* DADO WITH SAW********************
			// *******************************************************			
			try {
				// ********
				// NODE *** CNC-DEF
				// ********
				Torvolio.CyNcStruct.NcNode csNod0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
				csNod0.Name = "DadoWithSaw";

				// ********
				// NODE *** PARAMETER
				// ********
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Bem", (double)iMeasurement ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Tie", dDepth ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Nei", dBevel ));
				// The child reads Lage back as La and shifts the brick sideways by 0.003, half its
				// 0.006 thickness. A value of 0 shifts it one way, 1 the other way, and -1 not at
				// all.
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Lage", (double)iSawBladeLoc ));
				csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("QmE", dEndXMeas ));
                csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("LaeE", dEndLenMeas ));
                // The start comes from locPt through crossY and Length, and the end from the two
                // fields above. The child only uses the differences between them.
                csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("QmA", crossY ));
                csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("LaeA", Length ));
                csNod0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Kl", (double)iOffcut ));
				
				csNod0.Typ = 109;
				csNod0.RefPageTyp = refPage;

				// ********
				// NODE *** CNC_DIFF_1
				// ********
				Torvolio.CyNcStruct.NcNode csNod1 = new Torvolio.CyNcStruct.NcNode(csNod0);
				csNod1.Name = "CNC_DIFF_1";

				// ******
				// SOLID * BRICK
				// ******
				Torvolio.CyNcStruct.Solids.SolidBrick csSolidNewPart = new Torvolio.CyNcStruct.Solids.SolidBrick(csNod1, "BRICK", "&L", "0.006", "&DSIZE");
				
				// With iMeasurement 0 the brick is rotated first and then moved by &T. Any other
				// value adds the depth before rotating, scaled as &T/cos(&Wix).
				if (iMeasurement == 0) {
					csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0.5*&L", "0.003*(&La==0)-0.003*(&La==1)", "-0.5*&DSize"));
					csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("-&Wix", "0", "-&Wiz"));
					csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "&T"));
				} else {
					csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0.5*&L", "0.003*(&La==0)-0.003*(&La==1)", "-0.5*&DSize+&T/cos(&Wix)"));
					csSolidNewPart.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("-&Wix", "0", "-&Wiz"));
				}
				
				csNod1.Solids.Add(csSolidNewPart);
				
				// ********
				// NODE *** CNC_DIFF_1
				// ********
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("L", (double)0, "SQRT((&LaeE-&LaeA)*(&LaeE-&LaeA)+(&QmE-&QmA)*(&QmE-&QmA))"));
                csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Wix", (double)0, "&Nei" ));
				// Wiz is the angle of that line against the length axis. The expression divides by
				// LaeE-LaeA, which is zero when start and end share a length value.
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Wiz", (double)0, "atan((&QmE-&QmA)/(&LaeE-&LaeA))" ));

                csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T", (double)0, "&Tie"));
				csNod1.Parameter.Add(new Torvolio.CyNcStruct.NcPara("La", (double)0, "&Lage"));
				
				// The whole child is moved back by half of WY along the second axis.
				csNod1.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0" ,"-0.5*&WY" ,"0"));
				
				// Minus makes the child remove its brick from the part.
				csNod1.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.Minus;
				csNod0.Clients.Add(csNod1);

				return csNod0;
			}
			catch (System.Exception ex) {
				Torvolio.PrilaZo.Logging.Log(this, ex);
				return null;
			}
		}
	}
}
