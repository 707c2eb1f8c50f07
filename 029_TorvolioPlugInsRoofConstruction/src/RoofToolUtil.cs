/*
 * Builds a roof from an outline, lets the user edit it in its dialog and, on OK, inserts the
 * edited roof into the document. First it asks event listeners whether an extended roof type is
 * wanted, then it raises BeforeRoofInserted. After the dialog it copies the edited settings into
 * the roof buffer, puts that buffer in place of the dialog roof, rebuilds it and adds it to the
 * story and the document. View updates are turned off during this work and back on afterwards.
 */
using System;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using FenviVan.MelvaTix;

namespace Torvolio.PlugIns.RoofConstruction
{

	/// <summary>
	/// Utility-Methoden für die Werkzeuge von Dacheditoren
	/// </summary>
	public sealed class RoofToolUtil
	{
		/// <summary>
		/// Raised with the new roof as sender and null arguments, before its dialog opens.
		/// </summary>
		public static EventHandler BeforeRoofInserted = null;

		private RoofToolUtil() {}

		public static void CreateAndInsertRoof(Document doc, BFoil foil, string undoText, Poly3 roofPoly, RoofShapeProperties defaultProperties)
		{
			bool unlockViewManEvents = false;
			try
			{
				Torvolio.CaltaRa.Model.BStory s = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(doc,foil);
				BaseRoofShape roof = null;
				// A listener that fills returnedData on this event makes the roof a
				// BaseRoofShapeEx; with no answer a plain BaseRoofShape is built.
				AECEventArgs ae2 = new AECEventArgs(null, eAECEventArgsDescription.AECREBARPROMPTALLOWED);
				AECEvents.FireOnInsertBaseObject("CreateAndInsertRoof.CheckRoofConsExPlugin", ae2);
				if (ae2.returnedData != null)
				{
					roof = new BaseRoofShapeEx(doc, s, roofPoly, defaultProperties);
				}
				else
				{
					roof = new BaseRoofShape(doc, s, roofPoly, defaultProperties);
				}

				if (BeforeRoofInserted != null)
					BeforeRoofInserted(roof, null);

				// Cancel disposes the roof and inserts nothing.
				if(System.Windows.Forms.DialogResult.OK == roof.ShowDialog(CyCore.Application.MDIWindow))
				{
					// Remembers whether view updates really were turned off, so the finally block
					// turns them on again only in that case.
					unlockViewManEvents = doc.DisableAllViewMans(ViewManEnableToggleFlags.IgnoreIsValidMode);

					// Writes the chosen materials back into the caller's properties, so the next
					// roof from the same tool starts with them.
					defaultProperties.Materials.CopyValuesFrom(roof.RoofProps.Materials);

					// The dialog edits are copied into the roof buffer, and the buffer becomes the
					// inserted roof. Its own buffer link is cleared and its document is set before
					// it is rebuilt.
					roof.ShapeProps.TheRoofBuffer.RoofProps.Materials.CopyValuesFrom(roof.RoofProps.Materials);
					roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultRafterDivideType = roof.RoofProps.DefaultRafterDivideType;
					roof.RoofProps.DefaultCrease.CopyValuesTo(roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultCrease);
					roof.ShapeProps.TheRoofBuffer.ShapeProps.IsHallConstruction = roof.ShapeProps.IsHallConstruction;
					roof = roof.ShapeProps.TheRoofBuffer;
					roof.UpdateVisuMaterials();
					roof.ShapeProps.TheRoofBuffer = null;
					roof.Document = doc;
					roof.RebuildSurfaces(true);

					// Fire baseobject inserted event
					AECEvents.FireOnInsertBaseObject(roof, new AECEventArgs(null, eAECEventArgsDescription.AECINSERTED));

					roof.ConstructSolidGeometryEx(true, true);

					// The roof is added to a story only when one was found for the foil; document
					// insertion happens either way.
					if(s!=null)
					{
						s.AddRoof(roof);
					}
			
					doc.Insert(roof, foil, undoText);
				}
				else
					roof.Dispose();
			}
			catch (Exception ex)
			{
				// Errors are logged and swallowed, so the calling tool still sees its own result.
				Logging.Log (null, ex);
			}
			finally
			{
				if (unlockViewManEvents)
					doc.EnableAllViewMans(true);
			}


		}
	}
}
