namespace DortaRo.Elements.BarTools {
	using System;
	using System.Diagnostics;
	using CyCore	= Torvolio.CyCore;
	using CyMath	= Torvolio.CyMath;
	using CyAEC	= Torvolio.CaltaRa;
	using CyNcStruct = Torvolio.CyNcStruct;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyNcStruct.Lib3D;
	using Torvolio.CyRoof;
	using Torvolio.CyCore.Collections;
	using global::DortaRo.Elements.BarElements;
	using global::DortaRo.Common.Tools;
	using FenviVan.MelvaTix.Elements.Roof;
	using System.Windows.Forms;
	using Torvolio.CyMath;
	using Torvolio.CyCore.Tools;
	using Torvolio.PrilaZo;
	using Torvolio.CaltaRa.Elements;

	/// <summary>
	/// Tool for placing a timber bar along a reference edge; the placement positions and cant are
	/// static, so they carry over from one use of the tool to the next and are shared by every
	/// instance.
	/// </summary>
	public class BarToolBase : TorvolioTool3dUniversal {
		private Vector3 mPlumbDir;
		protected static ePlacePosHeightTyp mPlacePosHeight	= ePlacePosHeightTyp.bottom;
		protected static ePlacePosTyp mPlacePosBegin			= ePlacePosTyp.center;
		protected static ePlacePosTyp mPlacePosEnd				= ePlacePosTyp.center;
		protected static double mRotationX = 0.0;
		protected CyAEC.Elements.AECProperties mProperties;
		protected BarBaseProperties mBarProps;
		protected double mSuppHeight = 0.0;
		protected CyAEC.Elements.AECElement mAecParent;
		protected int clickStep;
		private double mMinPlumbDist = 0.01;

		/// <summary>
		/// construction
		/// </summary>
		/// <param name="doc">current document</param>
		/// <param name="foil">current foil</param>
		/// <param name="undoText">Undo text</param>
		/// <param name="cursor">The cursor used is used by the tool</param>
		/// <param name="exclusiveMode">define the mouse curser mode.</param>
		/// <param name="barProps">Properties used when creating a burshy instance.</param>
		public BarToolBase(CyCore.Document doc,CyCore.BFoil foil,string undoText,CyCore.Cursors.Cursor cursor, CyCore.Tools.Tool.ExclusiveMode exclusiveMode, BarBaseProperties barProps)
			: base(doc,foil,undoText,cursor,exclusiveMode,default(CyCore.Tools.ToolPolygon.PolyType)) {
			  
			// We receive the attributes of the bars
			mProperties = barProps;

			// we check if it has the format of barbase properties.
			mBarProps = mProperties as BarBaseProperties;
			// A null or non-bar property set falls back to a fresh default bar so that Width and
			// Height below can always be read.
			if(mBarProps == null) {
				mBarProps = new BarBaseProperties(typeof(BarBaseElement), 0, true);
			}
			CrossSectionWidth = mBarProps.Width;
			CrossSectionHeight = mBarProps.Height; 
	  }

		protected override bool SetReferencePlane(Vector3 point) {
			bool retVal = base.SetReferencePlane(point);
			if(retVal == true) {
				// The parent is looked up only after the base class has accepted the plane; if
				// that fails, the previous parent stays as it was.
				mAecParent = FindParent();
			}
			return retVal;    
		}

		/// <summary>
		/// A method calculate the direction line from two points.
		/// </summary>
		protected void SetPlumbDirection() {
			try	{
				//convert to local coordinat
				Vector3 localp1 = ReferenceplaneMatrixInvers.MultPoint(refEdge.p1);
				Vector3 diff = ReferenceplaneMatrixInvers.MultPoint(refEdge.p2) - localp1;
				Trace.WriteLine("LocalDir: " + diff.ToString());
				// Swapping x and y and negating the new x gives a vector in the plane across the edge:
				// a local edge direction (3, 1) yields (-1, 3) before normalising. A zero-length
				// edge makes Normalize fail, which lands in the catch below.
				Vector3 dirLoc = Vector3.Normalize(new Vector3(-diff.y, diff.x, 0.0));
            
				mPlumbDir = ReferenceplaneMatrix.MultNormalNotNormalize(dirLoc);
			}
			catch {
				// With no usable edge, the tool falls back to one-point input without an edge.
				refEdge = null;
				clickStep = 1; // one point without edge
			}
   	}

		/// <summary>
		/// Method to alert the edge.
		/// </summary>
		/// <returns></returns>
		protected virtual bool SetPlumbPoints() {
			try	{
				if(refEdge != null) {
					if(clickStep == 2) {
						Vector3 perpP1 = TorvolioTool3dUniversal.PerpendicularPoint(refEdge.p1,refEdge.p2,targetPoint);
						if(perpP1 != (Vector3)null)	{
							// A target closer than mMinPlumbDist to the edge is pushed out along
							// the plumb direction to exactly that distance, which keeps the depth
							// from collapsing to zero.
							if(perpP1.GetDistanceTo(targetPoint) < mMinPlumbDist) {
								targetPoint.CopyValuesFrom(perpP1 + mPlumbDir * mMinPlumbDist);
							}
							P1 = new Vector3(perpP1);
							P3 = new Vector3(targetPoint);
						}
						else		{
							P1 = new Vector3(refEdge.p1);
							P3 = new Vector3(targetPoint);
						}
					}
					else if(clickStep == 3) { // second half of depth
						Vector3 perpP1 = TorvolioTool3dUniversal.PerpendicularPoint(refEdge.p1,refEdge.p2,targetPoint);
						Vector3 perpP3 = TorvolioTool3dUniversal.PerpendicularPoint(refEdge.p1,refEdge.p2,P3);
						if(perpP1 != (Vector3)null && perpP3 != (Vector3)null)	{
							Vector3 difPerp	= P3 - perpP3;
							P1	= perpP1;
							targetPoint = perpP1 + difPerp;
						}
						else		{
							P3 = new Vector3(refEdge.p1);
						}
					}
					else if(clickStep > 3) {
						// only copy targetpoint
						P2 = new Vector3(targetPoint);
					}
				}
				return true;
			}
			catch(Exception e) {
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Method to switch the position of the timber elevation (default = lower edge)
		/// If it was not up it is set to middle
		/// If it was middle it is set to top.
		/// Otherwise it will set to bottom! Circle !!
		/// </summary>
		protected bool MoveZ() {
			// Cycles bottom, center, top, then back to bottom. Any value outside these also
			// restarts at bottom.
			switch(mPlacePosHeight) {
				case ePlacePosHeightTyp.bottom:
					mPlacePosHeight = ePlacePosHeightTyp.center;
					break;
				case ePlacePosHeightTyp.center:
					mPlacePosHeight = ePlacePosHeightTyp.top;
					break;
				default:
					mPlacePosHeight = ePlacePosHeightTyp.bottom;
					break;
			}
			return true;
		}

		/// <summary>
		/// Method to switch to the next placing position.
		/// </summary>
		/// <param name="placePoint"></param>
		protected bool ChangePlacePoint(ref ePlacePosTyp placePoint) {
			// Steps through the enum order and wraps after right back to left. This relies on
			// right being the last member, following left and center.
			if(placePoint == ePlacePosTyp.right) {
				placePoint = ePlacePosTyp.left;
			}
			else
			{
				int nextP = (int)placePoint;
				nextP++;
				placePoint = (ePlacePosTyp)nextP;
			}
			return true;
		}

		/// <summary>
		/// Method to change the cant rotation. (360 Degree)
		/// </summary>
		/// <param name="dAngleGRAD"></param>
		protected bool Canting(double dAngleGRAD) {
			// The angle is added in radians, and the value drops back to zero once it passes about
			// 2π. With 90° steps this gives 0, 90, 180, 270, then 0.
			mRotationX = mRotationX + (dAngleGRAD) * System.Math.PI / 180.0;
			if(mRotationX > (1.999 * System.Math.PI)) {
				mRotationX = 0.0;
			}
			return true;
		}

		/// <summary>
		/// A bar is inserted into the document.
		/// </summary>
		/// <param name="lenXEditable">Must be lenX be Editoralbe</param>
		/// <param name="propsExList">additional informations for the bar as list.</param>
		protected virtual AECElement InsertBar(bool lenXEditable, BasePropertiesCollList propsExList)	{
			// P2 must already be set by the click steps before this runs.
			Line3 barAxis = new Line3(P1, P2);
			Matrix34 barMat = GetBarMatrix(barAxis);

			// The bar is built from a copy of the properties, so mBarProps only takes values back
			// after a confirmed insert.
			BarBaseProperties currProps = new BarBaseProperties(mBarProps);
			currProps.lenXEditable = lenXEditable;
			currProps.AxisPosture = CyNcStruct.eAxisPosture.Horizontale;

			BarBaseElement newBarElem = NewBarElement(barMat, currProps);

			if(newBarElem != null) {
				//add other properties
				if(propsExList!=null && propsExList.Count>0) {
					for(int i=0;i<propsExList.Count;i++) {
						newBarElem.Properties.Add(propsExList[i].Clone() as CyCore.BaseProperties);
					}
				}

				newBarElem.universalTool3D	= this;
				// The dialog can move P1 and P2 through universalTool3D, which is why the matrix
				// is rebuilt after OK.
				if(newBarElem.ShowDialog(CyCore.Application.MDIParent as IWin32Window) == DialogResult.OK) {

					// Update the geometry.
					barAxis = new Line3(P1, P2);
					barMat = GetBarMatrix(barAxis);
					//---
					//avoid double matrix multiplication from DLG result
					//doubleMat has to reset
					CyNcStruct.NcAttributeCollection attr = currProps.Bough.Attributes.Clone();
					newBarElem = newBarElem.Clone() as BarBaseElement;
					newBarElem.Bough.Attributes.CopyValuesFrom(attr);
					newBarElem.Bough.TransformCoordinates(true, barMat);
					newBarElem.ConstructSolidGeometry();
					//---
					OnBeforeInsertToDocument(newBarElem);
					// The insert sits between the before and after hooks; keep this order for
					// derived tools.
					Document.Insert(newBarElem, foil, UndoTextRef);
					OnAfterInsertToDocument(newBarElem);

					ResetElementEdgeBuffer();
					// Settings from the dialog are kept as the defaults for the next bar.
					mBarProps.CopyValuesFrom(newBarElem.BarProperties);

					return newBarElem;
				}
			}
			// Returns null when no element was created or the dialog was not confirmed.
			return null;
		}

		protected virtual BarBaseElement NewBarElement(Matrix34 barEleMat, BarBaseProperties currProps) {
			// Derived tools must override this method; the base version always throws.
			throw new Exception("Code is not implement.");
		}

		/// <summary>
		/// A method to move the placing plane.
		/// </summary>
		/// <param name="distance">Moving distance</param>
		public bool DistanceToPlane(double distance) {
			// Both P1 and the target point shift along the plane normal, so the bar moves parallel
			// to the plane.
			Vector3 localZ = (Vector3)Referenceplane.Normal * (distance);
			P1.Translate(localZ);
			TargetPoint.Translate(localZ);
			return true;
		}

    public static Line3 GetRefEdgeFromRoofSurface(FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface rSurface) {
      try {
        BaseRoofCrease creaseBase = rSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if(creaseBase != null) {
          RoofCreaseProperties creaseProps = creaseBase.BaseProps as RoofCreaseProperties;
          if(creaseProps == null) return null;
          double z;

          if(creaseProps.Data.CreaseReference is CyDormerCreaseTrapezoidal) {
            BaseRoofShape shape = creaseBase.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
            z = shape.GetLevelZ();
            // Edge index 4 of the surface is taken as the reference edge for trapezoidal dormer
            // creases.
            CyRoofEdge edge = rSurface.RoofSurface.FindEdge(4);
            Matrix34 m34 = creaseBase.GetGlobalMatrix();
            Matrix34 m34Invers = Matrix34.Invert(m34);
            Line3 l3 = new Line3((Vector3)edge, edge.P2);
            // The line is oriented so that it runs from its lower end to its higher end.
            if(edge.P2.z < ((Vector3)edge).z) {
              l3 = new Line3(edge.P2, (Vector3)edge);
            }
            l3.Translate(0.0, 0.0, z);
            RayXYZ ray1 = new RayXYZ(true, l3.p1, l3.p2);
            ray1 = RayXYZ.TransCoordinates(ray1, m34Invers);
            // In crease-local coordinates the direction is turned 90° about Z, (x, y) to (-y, x),
            // and then transformed back to world.
            RayXYZ ray2 = new RayXYZ(false, ray1.Org, new Vector3(-ray1.Dir.y, ray1.Dir.x, 0.0));
            ray2 = RayXYZ.TransCoordinates(ray2, m34);
            return new Line3(ray2.Org, ray2.End);
          }
          else {
            Matrix34 m34 = creaseBase.GetGlobalMatrix();
            double ratioX = 1;
            BaseRoofSection section = creaseBase.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
            if(section != null) {
              // The length of the section's reference edge scales the crease X axis; with no
              // section the line is one unit long.
              ratioX = section.SectionProperties.Data.ReferenceEdge.Length;
            }
            Line3 tmpLine = new Line3(m34.Origin, m34.MultPointX(ratioX));
            return tmpLine;
          }
        }
      }
      catch(Exception e) {
        Logging.Log(null, e.StackTrace, LoggingType.Error);
      }
      return null;
    }

		/// <summary>
		/// Method to calculate the position (matrix) of the timber.
		/// </summary>
		public override Matrix34 GetBarMatrix(Line3 axis) {
			// Das berechnen der Referenzmatrix ist notwendig, weil die Methode GetBarMatrix() von einer unbekannten Stelle in der Bibliothek aufgerufen wird.

			if(referencePlane == null) {
        // Matrix der Referenzebene.
				ReferenceplaneMatrix = Matrix34.FromTwoPoints(axis.p1, axis.p2);
				// With no reference plane, a plane is built from the axis itself so that callers
				// outside the tool still get a valid matrix.
				ReferenceplaneMatrixInvers = Matrix34.Invert(ReferenceplaneMatrix);
			}

      // X-Verschiebung an den Enden.
			double offsetX0 = 0;  // Offset für die Kante 0.
			double offsetX1 = 0;  // Offset für die Kante 1.
			switch(mPlacePosBegin) {
			case ePlacePosTyp.left:
				// Left and right move each end by half the cross-section width, for example ±0.06
				// for a width of 0.12; center leaves it unmoved.
				offsetX0 = -CrossSectionWidth / 2;  // Verschiebung unten links (innen) aliniert
				break;
			case ePlacePosTyp.right:
				offsetX0 = +CrossSectionWidth / 2;  // Verschiebung unten rechts (aussen) aliniert
				break;
			}
			switch(mPlacePosEnd) {
			case ePlacePosTyp.left:
				offsetX1 = -CrossSectionWidth / 2;  // Verschiebung unten links (innen) aliniert
				break;
			case ePlacePosTyp.right:
				offsetX1 = +CrossSectionWidth / 2;  // Verschiebung unten rechts (aussen) aliniert
				break;
			}

			// Die Staebe werden hier als Rechtecke im Raum betrachtet: Das ist komplanar. Bedingung ist, das wir einen Normalenvektor bekommen.
			// Die Grossen:
			// xOffset0 = Verschiebung nach innen/aussen in der Normalen.
			// xOffset1 = Verschiebung nach innen/aussen in der Normalen.

			Matrix34	retMat = null;  // Ergebnis-Matrix

			// Die ReferenceEbeneMit ist Ihrerseits und vor dem Aufruf dieser Methode aus p1 und p2 intern ermittelt worden oder von aussen vorgegeben.
			Vector3 localp1 = ReferenceplaneMatrixInvers.MultPoint(axis.p1);
			Vector3 localp2 = ReferenceplaneMatrixInvers.MultPoint(axis.p2);
			Vector3 localDir = localp2 - localp1;

			// Werte ermitteln, die benoetigt werden.
			double localDirLen = System.Math.Sqrt(localDir.x * localDir.x + localDir.y * localDir.y);
			// An axis that is vertical in the plane, with an XY length of 1E-8 or less, skips the
			// offset step, because its direction is undefined.
			if(localDirLen > 1E-8)	{
				localp1.z = 0;  // Höhenversatz rausnehmen.
				localp2.z = 0;  // Höhenversatz rausnehmen.

				double angle	= 0.0;
				double rotationLocal;
				double cosAngle;
				double sinAngle;
				Vector3	OffX;	// Verschubung der YZ Ebene.
				Vector3	OffY;	// Verschiebung der XZ Ebene.
				Matrix34 transToWorldCS;
				Line3 newLine;

				// Berechnung des Winkels zum rotieren.
				if(mPlacePosBegin != mPlacePosEnd) // wenn die Versätze auf der Länge unterschiedlich sind, muss die Balkenlänge neu berechnet werden.
				{
					// Different end offsets tilt the bar by asin(Δoffset / length). For example,
					// an offset of -0.06 at one end and +0.06 at the other over a length of 2.4
					// gives asin(0.05), about 2.87°. Once |m| reaches 1, the tilt is capped at
					// 90°.
					double m = (offsetX1 - offsetX0)/localDirLen;
					if(Math.Abs(m) < 1)
						angle = Util.ASin(m);
					else
						angle = Math.PI/2;
				}
				else // Für die Referenz immer 0.
					angle = 0.0; 

				// Anstellwinkel des Balken erhalten wir über die Differenz der Y-Komponenten.
				rotationLocal = Util.Atan2(localDir.y, localDir.x);

				// Erstellung einer Transformationsmatrix zu den Weltkoordinaten.
				transToWorldCS = Matrix34.RotationZ(System.Math.Cos(-rotationLocal), System.Math.Sin(-rotationLocal));
				cosAngle = Util.Cos(angle);
				sinAngle = Util.Sin(angle);

				//Offset des Stabes an den Anfangs und Endpunkten. (die Verschiebung ist senkrecht zur Stabachse)
				OffX = new Vector3(offsetX0 * -sinAngle, offsetX0 * cosAngle, 0);
				// The end offset uses the opposite sign and is subtracted below, so both ends
				// shift toward the same side.
				OffY = new Vector3(-offsetX1 * -sinAngle, -offsetX1 * cosAngle, 0);

				//  Verschiebungen müssen auch noch in Bezug auf das Koordinatensystem der Staebe transformiert werden.
				OffX = transToWorldCS.MultNormalNotNormalize(OffX); // Nicht normalisiert, wegen der doppeldeutigkeit.
				OffY = transToWorldCS.MultNormalNotNormalize(OffY);

				// Die Länge des Staben wird jetzt neu berechnet.
				newLine = new Line3(localp1 + OffX, localp2 - OffY);
				retMat = Matrix34.FromTwoPoints(newLine.p1, newLine.p2);
				// The length of the shifted line replaces the original axis length.
				axisLenght = newLine.Length;
			}
			else {
				retMat = Matrix34.FromTwoPoints(localp1, localp2);
				axisLenght = axis.Length;
			}

			// Umrechnung des Versatzes in den selbstgewählten Platz.
			// Es muss aber auch die Rotation um die eigene X-Achse berücksichtigt werden.
			if((Math.Abs(mRotationX) > 1E-8) ||	(mPlacePosHeight > 0))
      {
        // Berechnung des Versatzes in Z-Richtung.
        double offsetXR = 0.5 * CrossSectionHeight * (int)mPlacePosHeight;

				Matrix34 transPlaneToWorld = Matrix34.FromTwoPoints(localp1, localp2);
				Matrix34 transWorldToPlane = Matrix34.Invert(transPlaneToWorld);

				// ---<
				retMat *= transWorldToPlane;
				retMat *= Matrix34.Translation(0.0, 0.0, offsetXR); // Der Balken wird in Z-Richtung verschoben.
				retMat *= Matrix34.RotationX(-mRotationX);			// Rotation wird nachgerückt.
				retMat *= transPlaneToWorld;
			}
			// The support height is added last, before mapping from the plane to world
			// coordinates.
			return retMat * Matrix34.Translation(0.0, 0.0, mSuppHeight) * ReferenceplaneMatrix;
		}


		public override bool ChangeCursorStyle(Keys keyCode ) {
			bool retValue = false;
			Trace.WriteLine("Crtl - " + keyCode.ToString());
		
			switch(keyCode) {
				case Keys.Q:
					// strg - q for the first timber side.
					retValue = ChangePlacePoint(ref mPlacePosBegin);
					break;
				case Keys.E:
					// strg - e for the second timber side.
					retValue = ChangePlacePoint(ref mPlacePosEnd);
					break;
				case Keys.W:
					// strg - w for the timber sides.
					retValue = ChangePlacePoint(ref mPlacePosBegin);
					// W sets both ends to the same position, taken from the next value of the
					// begin position.
					mPlacePosEnd = mPlacePosBegin;
					break;
				case Keys.U:
					// strg - u for cant
					retValue = Canting(90.0);
					break;
				case Keys.Z:
					// strg - z for the timber height.
					retValue = MoveZ();
					break;
			}
			return retValue;
		}

		/// <summary>
		/// ´Cancel the method/tool.
		/// </summary>
		public override void Menu_CancelClick(object sender, EventArgs e) {
			UpdateAllViews(CyCore.ViewUpdateReason.Finish);
			document.ToolStack.Pop(CyCore.Tools.Tool.Result.Abort);
		}

		/// <summary>
		/// Keyboard events.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <param name="viewMap"></param>
		/// <returns></returns>
		public override Tool.Result OnKeyDown(object sender, KeyEventArgs e,CyCore.IViewMapGeo viewMap) {
			Tool.Result retVal = base.OnKeyDown(sender,e,viewMap);
			// Besondere Tasten bedeutten nichts!

			// Escape-Taste ist immer eine Abbruch-Taste.
			if(e.KeyCode == Keys.Escape) {
				return Tool.Result.Canceled;
			}
			else {
				// Hotkeys work only once at least one point has been placed.
				if(Count > 0) {
					// Ab dem ersten Punkt können Sonderbefehle ausgeführt werden.
					if(Count >= 1) {
						if(ChangeCursorStyle(e.KeyCode) == true) {
							ShowCursorInAllViews();
						}
					}
				}
			}
			return retVal;
		}

		#region // ********************* Eigenschaften ************

		/// <summary>
		/// Homeposition start
		/// </summary>
		public ePlacePosTyp PlacePosBegin {
			get { return mPlacePosBegin; }
			set { mPlacePosBegin = value; }
		}

		/// <summary>
		/// Heimposition Ende
		/// </summary>
		public ePlacePosTyp PlacePosEnd {
			get { return mPlacePosEnd; }
			set { mPlacePosEnd = value; }
		}

		/// <summary>
		/// Position in Z-Richtung
		/// </summary>
		public ePlacePosHeightTyp PlacePosHeight {
			get { return mPlacePosHeight; }
			set { mPlacePosHeight = value; }
		}

		public double SuppHeight {
			get { return mSuppHeight; }
			set { mSuppHeight = value; }
		}
		#endregion
	}
}
