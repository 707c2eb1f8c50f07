/*
 * Provides an interactive polyline tool that places an evaluation line from three clicked points.
 * When the second point arrives, it looks up the PsiDetailElement on the start view's foil, builds
 * temperature scale points between the first two points, and keeps their outline in smallBoarder
 * as a preview. On the completing point it builds the same scale points again, creates an
 * EvaluationLineElement with all three points and the tool's properties, labels it, and inserts it
 * into the document. The properties come from the application's stored base properties, or from
 * fresh defaults when none are stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	/// <summary>
	/// Summary description for ToolEvaluationLine.
	/// </summary>
	public class ToolEvaluationLine : Torvolio.CyCore.Tools.ToolPolygon
	{
		/// <summary>
		/// The number of points after which TransferPoint creates the element.
		/// </summary>
		private int iSegments = 3;

		private EvaluationLineProperties evaProps;

		/// <summary>
		/// Cleared on every transferred point and rebuilt only when the second point arrives.
		/// </summary>
		internal Torvolio.CyMath.Geo2D.Poly2 smallBoarder = new Poly2();

		public ToolEvaluationLine(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Exclusive, PolyType.Polyline)
		{
			this.restrictToWorkingPlane = false;
			// When no stored properties exist for the element type, a new instance with the class
			// defaults is used instead.
			evaProps = (EvaluationLineProperties)Application.BaseProps.FindBaseProperties(typeof(EvaluationLineElement), 0, typeof(EvaluationLineProperties));
			if (evaProps == null)
			{
				evaProps = new EvaluationLineProperties(typeof(EvaluationLineElement), 0);
			}

			cursor = new CursorStandard(this, CursorStandard.CursorType.CrossWire);
		}

		#region Overridden methods and properties

		/// <summary>
		/// Gets the properties of the current tool to create a new object.
		/// </summary>
		public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
		{
			get
			{
				// Builds a new list on each get that holds only the tool's single evaProps
				// instance.
				Torvolio.CyCore.Collections.BasePropertiesCollList properties = new Torvolio.CyCore.Collections.BasePropertiesCollList();
				properties.Add(evaProps);
				return properties;
			}
		}

		public EvaluationLineProperties EvaProps
		{
			get
			{
				return this.evaProps;
			}
		}

		/// <summary>
		/// Adds a text describing what has to be done to the statusbar panel.
		/// </summary>
		public override void SetStatusbarText()
		{
			string stringEvaluationLine = Resources.Strings.strEvaluationLineSingular;

			// Prompts differ for zero, one and two points; with three or more points the status
			// text is left unchanged.
			if (Count == 0)
			{
				string stringStart = Resources.Strings.strLineStartPoint;
				Application.StatusbarText = string.Format("{0} {1}", stringEvaluationLine, stringStart);
			}
			else if (Count == 1)
			{
				string stringEnd = Resources.Strings.strLineEndPoint;
				Application.StatusbarText = string.Format("{0} {1}", stringEvaluationLine, stringEnd);
			}
			else if (Count == 2)
			{
				string stringEnd = Resources.Strings.strEvaluationLinePoint3;
				Application.StatusbarText = string.Format("{0} {1}", stringEvaluationLine, stringEnd);
			}
		}

		protected override Result TransferPoint(Vector3 point)
		{
			try
			{
				Result retVal = base.TransferPoint(point); //ToolPolygon
				smallBoarder.Points.Clear();
				if (Count == 2)
				{
					// Without a detail element on the start view's foil, no preview is built and
					// the tool keeps waiting.
					PsiDetailElement detail = PsiDetailElement.Find(this.startViewMap.ViewFoil);

					if (detail == null)
					{
						return Result.NotFinished;
					}

					Vector2 p1 = new Vector2(Poly.Points[0]);
					Vector2 p2 = new Vector2(Poly.Points[1]);

					List<EvaluationScalePoint> scalePoints = EvaluationLineElement.CreateTemperatureCurvePoints(detail, p1, p2, evaProps);

					smallBoarder = EvaluationLineElement.GetScaleBorder(scalePoints, evaProps.MaxAmplitudeHeight);
				}
				else if (Torvolio.CyCore.Tools.ToolStack.Kind(retVal) == Torvolio.CyCore.Tools.ToolStack.Kind(Result.NotFinished) || Count == iSegments)
				{
					// If the view has changed since the first point, the points are discarded and
					// the tool finishes without creating an element.
					if (!this.currentViewMap.Equals(this.startViewMap))
					{
						Poly.Points.Clear();
						return Result.Finished;
					}

					Torvolio.CyCore.BFoil foil = this.startViewMap.ViewFoil;
					PsiDetailElement detail = PsiDetailElement.Find(foil);

					if (detail == null)
					{
						return Result.NotFinished;
					}

					// Numbers the new line by counting existing evaluation lines on the foil and
					// adding 1; with two already present the label becomes "L3".
					int lineNumber = foil.BaseObjectList.ToArray().ToList().FindAll(o => o is EvaluationLineElement).Count + 1;

					Vector2 p1 = new Vector2(Poly.Points[0]);
					Vector2 p2 = new Vector2(Poly.Points[1]);

					// The curve uses only the first two points; the third point is passed to the
					// element itself.
					List<EvaluationScalePoint> scalePoints = EvaluationLineElement.CreateTemperatureCurvePoints(detail, p1, p2, evaProps);

					bool localViewVisiblity = currentViewMap.ViewMan.PrefersViewSpecific;

					EvaluationLineElement evaluationLine = new EvaluationLineElement(this.document, localViewVisiblity, Poly.Points[0], Poly.Points[1], Poly.Points[2], evaProps);
					evaluationLine.SetCurvePoints(scalePoints);
					evaluationLine.ParentObj = detail;

					evaluationLine.EvaProps.SectionNumber = String.Format("L{0}", lineNumber);

					currentViewMap.ViewMan.ViewVisibilities.SetBaseObjectTypeVisible(typeof(EvaluationLineElement));

					// View-specific elements are inserted into the current view map only; the
					// others go onto the tool's foil.
					if (evaluationLine.IsViewSpecific)
					{
						document.InsertExclusively(evaluationLine, currentViewMap, undoText);
					}
					else
					{
						document.Insert(evaluationLine, this.foil, undoText);
					}
					Poly.Points.Clear();
					retVal = Result.Finished;
				}
				return retVal;
			}
			catch (Exception exception)
			{
				// Any exception is logged with its stack trace, and the tool reports Error instead
				// of passing the exception on.
				Torvolio.PrilaZo.Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return Result.Error;
			}
		}

		public override void SetCurrentPoint(Torvolio.CyMath.Vector3 newPos, bool doSnapping)
		{
			base.SetCurrentPoint(newPos, doSnapping);
		}

		protected override void CustomizeSnapInfo()
		{
			base.CustomizeSnapInfo();
		}

		#endregion Overridden methods and properties
	}
}
