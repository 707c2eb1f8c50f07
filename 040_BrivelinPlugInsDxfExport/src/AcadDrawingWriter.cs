/*
 * Exports a list of 2D drawing objects into a DXF or DWG file through the DWGdirectX automation
 * objects. Write creates a document, registers the dashed linetypes, then walks the objects,
 * switching the current layer whenever the owning foil changes, and hands each object to
 * WriteV2DObject. WriteV2DObject dispatches on the runtime type to emit lines, blocks of mesh
 * lines, hatched polylines, points or MText. Small static Cast overloads translate vectors,
 * contours, colours, line weights, pen styles, fill styles and alignments into the library's
 * argument forms. The export data and batch data set through the public setters supply file type,
 * scale, view and options, and the single export data takes precedence over the batch data.
 */
#region using

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using Brivelin.CyCore;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.V2D;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using DWGdirectX;
using View = Brivelin.CyCore.ViewMan2D;
using Utilities = Brivelin.CyMath.Util;
using XmlConvert = System.Xml.XmlConvert;

#endregion using

namespace Brivelin.PlugIns.DxfExport
{
	public class AcadDrawingWriter : IWriter, IGraphics2DWriter
	{
		#region -- Data --

		/// <summary>
		/// Characters that RemoveBadChars turns into c_nBad in layer and block names; each entry is
		/// a one-character string.
		/// </summary>
		private static readonly string[] s_badChars = 
		      new string[] {"<",">","/","\\",":",";","?",",","*","|","=","'"};

      private const char c_nBad = '_';

      /// <summary>
      /// MText inline format codes: \A sets vertical alignment, \f the font, \H the height and \S a
      /// stacked fraction; the text Cast builds its markup from them.
      /// </summary>
      private const string c_strAbove = "\\A";
      private const string c_strFont = "\\f";
      private const string c_strHeight = "\\H";
      private const string c_strSuperscript = "\\S";

		/// <summary>
		/// Linetype names returned by Cast(PenStyle); SetupLineTypes defines the four dashed ones
		/// in each new document, so both places must use the same constants.
		/// </summary>
		private const string c_strContinuous = "CONTINUOUS";
		private const string c_strDash = "ACAD_ISO02W100";
		private const string c_strDot = "ACAD_ISO07W100";
		private const string c_strDashDot = "ACAD_ISO10W100";
		private const string c_strDashDotDot = "ACAD_ISO12W100";

		private readonly FileTypeDescriptionList m_fileTypes;
		private readonly WriterOptions m_options;

		private AcadExportData m_exportData;
		private BatchExportData m_batchExportData;

		/// <summary>
		/// Document and current layer of the export in progress; Write sets both, and
		/// WriteV2DObject does nothing while either is null.
		/// </summary>
		private IAcadDocument m_doc;
		private IAcadLayer m_layer;

		#endregion -- Data --

		#region -- Embedded Classes --

		/// <summary>
		/// One pending text modification: startIndex and length locate the run inside the formatted
		/// MText string, replaceString holds that run and tempString the markup that replaces it.
		/// </summary>
		internal class ChangeInfo
		{
			public int startIndex;
			public int length;
			public string replaceString;
			public string tempString;
		}

		#endregion -- Embedded Classes --

		#region -- Construction --

		/// <summary>
		/// Registers a single file type description carrying two extensions, .dxf first and .dwg
		/// second.
		/// </summary>
		public AcadDrawingWriter()
		{
			m_fileTypes = new FileTypeDescriptionList(1);

			m_fileTypes.Add(new FileTypeDescription(
			           ResourceHelper.GetString("strAcadFileDescription"), 2));
			m_fileTypes[0].Extensions[0] = @".dxf";
			m_fileTypes[0].Extensions[1] = @".dwg";
		}

		#endregion -- Construction --

		#region -- IWriter Members --

		#region -- Miscellaneous --

		string IWriter.Name { get { return "DXF/DWG File Writer"; } }

		FileTypeDescriptionList IWriter.SupportedFileTypes { get { return m_fileTypes; } }

    	WriterOptions IWriter.WriterOptions { get { return m_options; } }

		#endregion -- Miscellaneous --

		#region -- Write --

		/// <summary>
		/// Returns true only after SaveAs has run; an exception from creating, filling or saving
		/// the document is logged and yields false, while a failure on one object is logged and the
		/// loop goes on with the next.
		/// </summary>
		public virtual bool Write(V2DObjectList v2dObjects, string fileName)
		{
			try
			{
				m_doc = ((IAcadApplication)DxfExport.AcadApplication).Documents.Add(null);
				if (m_doc != null)
				{
					// Linetypes are registered before any entity is added, so the names that
					// Cast(PenStyle) hands out resolve in this document.
					SetupLineTypes(m_doc);

					BFoil currFoil = null;
					foreach (V2DObject v2dObject in v2dObjects)
					{
						// Hidden objects, objects drawn only when selected and objects without an
						// owner are left out of the file.
						if (v2dObject != null && v2dObject.Visible && 
						    !v2dObject.DrawSelectedOnly && v2dObject.Owner != null)
						{
							// The foil is taken from the owner, or is the owner itself when the
							// owner is a foil; objects with neither are skipped.
							BFoil foil = v2dObject.Owner.Foil;
							if (foil == null)
							{
								foil = v2dObject.Owner as BFoil;
							}

							if (foil != null)
							{
								// Layer lookup runs only when the foil differs from the previous
								// object's, so consecutive objects of one foil reuse m_layer;
								// names compare case-insensitively and a missing layer is created.
								if (!ReferenceEquals(currFoil, foil))
								{
									string foilName = foil.NameExtended;
									foilName = RemoveBadChars(foilName, FileType);

									m_layer = null;
									foreach (IAcadLayer layer in m_doc.Layers)
									{
										if (string.Compare(layer.Name, foilName, true) == 0)
										{
											m_layer = layer;
											break;
										}
									}

									if (m_layer == null)
									{
										m_layer = m_doc.Layers.Add(foilName);
									}

									currFoil = foil;
								}

								try
								{
									WriteV2DObject(v2dObject);
								}
								catch (Exception e2)
								{
									Logging.Log(this, "Write", e2, LoggingType.Error);
								}
							}
						}
					}

					// The file format follows FileType, converted to the save enum by its
					// underlying integer value.
					var acSaveType = SaveFileType;
					m_doc.SaveAs(fileName, acSaveType, Type.Missing);

					return true;
				}
			}
			catch (Exception e1)
			{
				Logging.Log(this, "Write", e1, LoggingType.Error);
			}
			finally
			{
				// Runs on success as well as on failure, so the document is closed after SaveAs
				// and also when an exception left it half written.
				if (m_doc != null)
					m_doc.Close(Type.Missing, Type.Missing);
			}
 
			return false;
		}

		#endregion -- Write --

		#region -- Helpers --
 
		/// <summary>
		/// The single export data wins over the batch data; with neither set the result is null.
		/// </summary>
		private ExportOptions Options 
		{ 
			get 
			{
				if (m_exportData != null)
				return m_exportData.ExportOptions;

				if (m_batchExportData != null)
				return m_batchExportData.ExportOptions;

				return null;
			} 
		}

		private AcSaveAsType SaveFileType { get { return (AcSaveAsType)FileType; } }

		private AcadFileType FileType
		{	
			get 
			{
				if (m_exportData != null)
				return m_exportData.FileType;

				if (m_batchExportData != null)
				return m_batchExportData.FileType;

				// Falls back to R14 DXF when neither export data object has been set.
				return AcadFileType.AcR14_dxf;
			}
		}

		/// <summary>
		/// When false, entities keep only their ByLayer colour and no TrueColor is written.
		/// </summary>
		private bool HaveColor
		{	
			get 
			{
				if (Options == null)
					return false;

				return Options.ExportColors;
			}
		}

		/// <summary>
		/// Scale applied to unscaled text in GetTextSize; it is 50 when no view scale is available.
		/// </summary>
		private double ViewScale
		{	
			get 
			{
				if (m_exportData != null)
					return m_exportData.ViewManScale;

				if (m_batchExportData != null && 
				    m_batchExportData.CurrentViewMan != null)
					return m_batchExportData.CurrentViewMan.Scale;

				return 50.0;
			}
		}

		/// <summary>
		/// View manager used to resolve text fields when a text object carries no IView in its Tag.
		/// </summary>
		private View View
		{	
			get 
			{
				if (m_exportData != null)
					return m_exportData.ViewMan;

				if (m_batchExportData != null)
					return m_batchExportData.CurrentViewMan;

				return null;
			}
		}

		#endregion -- Helpers --

		#endregion -- IWriter Members --

		#region -- IGraphics2DWriter Members --

		/// <summary>
		/// Set before calling Write; the properties above read these to pick options, file type,
		/// scale and view.
		/// </summary>
		public AcadExportData ExportData { set { m_exportData = value; } }

		public BatchExportData BatchExportData { set { m_batchExportData = value; } }

		#endregion -- IGraphics2DWriter Members --

		#region -- AutoTORVOLIO Writing --

		#region -- V2DObjects --

		/// <summary>
		/// Dispatches on the runtime type with successive as-casts and returns after the first
		/// match, so an object is written once; unknown types produce nothing. Every entity goes on
		/// m_layer with colour ByLayer, overridden by a true RGB colour only when colours are
		/// exported.
		/// </summary>
		private void WriteV2DObject(V2DObject obj)
		{
			if (m_doc == null || m_layer == null || obj == null)
				return;

			V2DLine line = obj as V2DLine;
			if (line != null)
			{
				// Lines with LineStyle.None are skipped entirely.
				if (line.LineProps.LineStyle != LineStyle.None)
				{
					IAcadLine acadLine =
					   m_doc.ModelSpace.AddLine(Cast(line.Line.p1), Cast(line.Line.p2));

					// Width maps to a lineweight through exact float matches, and the pen style
					// gives the linetype name registered by SetupLineTypes.
					acadLine.Lineweight = (ACAD_LWEIGHT)Cast(line.LineProps.Width);
					acadLine.Linetype = Cast(line.LineProps.PenStyle);
					acadLine.LinetypeScale = Options.ScaleLineType;
					acadLine.color = ACAD_COLOR.acByLayer;
					if (HaveColor)
						acadLine.TrueColor = Cast(line.LineProps.LineColor);
					acadLine.Layer = m_layer.Name;
				}

				return;
			}

			V2DMeshObject meshObj = obj as V2DMeshObject;
			if (meshObj != null)
			{
				if (meshObj.LineProps.LineStyle != LineStyle.None)
				{
					// Mesh lines are grouped in a block named from the owner's tooltip text, made
					// unique against existing blocks, e.g. Mesh, Mesh (1), Mesh (2).
					string blockName = RemoveBadChars(meshObj.Owner.GetToolTipInfoObjectText(),
					                                  FileType);
					blockName = GetUniqueBlockName(m_doc, blockName);

					// Cleaned again after the suffix is added; space and parentheses are not in
					// s_badChars, so the suffix stays intact.
					blockName = RemoveBadChars(blockName, FileType);

					IAcadBlock block = m_doc.Database.Blocks.Add(Cast(Vector3.zeroVector), blockName);

					AcLineWeight lw = Cast(meshObj.LineProps.Width);

					foreach (Line2 ln in meshObj.MeshLines)
					{
						IAcadLine acadLine = block.AddLine(Cast(ln.p1), Cast(ln.p2));
						acadLine.Lineweight = (ACAD_LWEIGHT)lw;
						acadLine.Linetype = Cast(meshObj.LineProps.PenStyle);
						acadLine.LinetypeScale = Options.ScaleLineType;
						acadLine.color = ACAD_COLOR.acByLayer;
						if (HaveColor)
							acadLine.TrueColor = Cast(meshObj.LineProps.LineColor);
						acadLine.Layer = m_layer.Name;
					}

			      // One insert at the origin with unit scale in X, Y and Z and zero rotation
			      // places the block exactly where its lines were defined.
			      m_doc.ModelSpace.InsertBlock(Cast(Vector3.zeroVector),
					                             block.Name, 1.0, 1.0, 1.0, 0.0,
					                             null);
				}

				return;
			}

			V2DPolygon poly = obj as V2DPolygon;
			if (poly != null)
			{
				IAcadHatch hatch = null;

				if (poly.FillProps.FillStyle != FillStyle.None)
				{
					// The hatch is created before the contours because each contour's polyline is
					// appended to it as a loop; the pattern name comes from Cast(FillProperties),
					// and SetupHatch then sets angle and scale.
					hatch = m_doc.ModelSpace.AddHatch(1, Cast(poly.FillProps), true, null);
					SetupHatch(hatch, poly.FillProps, Options);
					hatch.color = ACAD_COLOR.acByLayer;
					if (HaveColor)
						hatch.TrueColor = Cast(poly.FillProps.FillColor);
					hatch.Layer = m_layer.Name;
				}

				for (int i = 0; i < poly.Poly.ContourCount; i++)
				{
					IAcadPolyline lwPline = null;

					if (poly.LineProps.LineStyle != LineStyle.None)
					{
						lwPline = m_doc.ModelSpace.AddPolyline(Cast(poly.Poly.Contours[i]));
						// Closed is taken from contour i.
						lwPline.Closed = poly.Poly.Contours[i].Closed;
						lwPline.Lineweight = (ACAD_LWEIGHT)Cast(poly.LineProps.Width);
						lwPline.Linetype = Cast(poly.LineProps.PenStyle);
						lwPline.LinetypeScale = Options.ScaleLineType;
						lwPline.color = ACAD_COLOR.acByLayer;
						if (HaveColor)
							lwPline.TrueColor = Cast(poly.LineProps.LineColor);
						lwPline.Layer = m_layer.Name;
					}

					if (hatch != null)
					{
						// Without a visible outline the hatch still needs a boundary, so an
						// invisible closed polyline with zero lineweight is created for it.
						if (lwPline == null)
						{
							lwPline = m_doc.ModelSpace.AddPolyline(Cast(poly.Poly.Contours[i]));
							lwPline.Closed = true;
							lwPline.Lineweight = ACAD_LWEIGHT.acLnWt000;
							lwPline.Visible = false;
							lwPline.Layer = m_layer.Name;
						}
						
						// The first contour becomes the outer loop and every later one an inner
						// loop, e.g. a ring with two contours gets one hole.
						if (i == 0)
							hatch.AppendOuterLoop(lwPline);
						else
							hatch.AppendInnerLoop(lwPline);
					}
				}

				return;
			}

			V2DPoint point = obj as V2DPoint;
			if (point != null)
			{
				IAcadPoint acadPoint =
				   m_doc.ModelSpace.AddPoint(Cast(point.Point));

				acadPoint.color = ACAD_COLOR.acByLayer;
				if (HaveColor)
					acadPoint.TrueColor = Cast(point.MarkerProps.MarkerColor);
				acadPoint.Layer = m_layer.Name;
				return;
			}

			V2DText text = obj as V2DText;
			if (text != null)
			{
				if (!string.IsNullOrEmpty(text.Text))
				{
					double textHeight;
					double textWidth;
					// Height and width come from the world size of the text; see GetTextSize.
					GetTextSize(text, ViewScale, out textHeight, out textWidth);

					Vector2 textPos = new Vector2(text.Position);
					// The offset moves the anchor 0.2 text heights into the text box: with height
					// 10, left and top alignment give (2, -2) before rotation, while centre or
					// middle alignment leaves that axis at zero.
					Vector2 addVec = new Vector2();

					// Shift the text position horizontally depending upon the H-Alignment.
					if (text.HAlign == HAlignment.Left)
					{
						addVec.x += 0.2*textHeight;
					}
					else if (text.HAlign == HAlignment.Right)
					{
						addVec.x -= 0.2*textHeight;
					}

					// Shift the text position vertically depending upon the V-Alignment.
					if (text.VAlign == VAlignment.Top)
					{
						addVec.y -= 0.2*textHeight;
					}
					else if (text.VAlign == VAlignment.Bottom)
					{
						addVec.y += 0.2*textHeight;
					}

					// Rotate the text position offset
					addVec.Rotate(text.Angle);

					// Add the rotated text position offset to the text position.
					textPos += addVec;


					// Fields in the text are resolved through the view in the text's Tag, else
					// through the first view of the current view manager; with no view the raw
					// text is written.
					IView view = text.Tag as IView;
					if (view == null)
					{
						View v2dView = View;
						if (v2dView != null)
						{
							view = v2dView[0].View;
						}
					}

					string theText;
					if (view != null)
					{
						theText = V2DText.GetOutputText(text.Text, view.Document, view);
					}
					else
					{
						theText = text.Text;
					}

					IAcadMText acadText =
					   m_doc.ModelSpace.AddMText(Cast(textPos), textWidth, theText);

					acadText.color = ACAD_COLOR.acByLayer;
					if (HaveColor)
						acadText.TrueColor = Cast(text.FontColor);
					// Height, attachment and the formatted string are set after creation;
					// TextString replaces the plain text passed to AddMText with font and script
					// markup.
					acadText.Height = textHeight;
					acadText.AttachmentPoint = Cast(text.HAlign, text.VAlign);
					acadText.TextString = Cast(theText, text.TheFont, text.TextModifier);
					acadText.Rotation = text.Angle;
					acadText.Layer = m_layer.Name;
				}

				return;
			}
		}

		#endregion -- V2DObjects --

		#region -- Casting --

		/// <summary>
		/// Points are passed as three-element double arrays with z set to 0.
		/// </summary>
		private static object Cast(Vector2 vec2)
		{
			double[] ary = new double[3];
			ary[0] = vec2.x;
			ary[1] = vec2.y;
			ary[2] = 0.0;
			return ary;
		}

		private static object Cast(Vector3 vec3)
		{
			double[] ary = new double[3];
			ary[0] = vec3.x;
			ary[1] = vec3.y;
			ary[2] = vec3.z;
			return ary;
		}

		/// <summary>
		/// Flattens a contour into x, y, z triples; a closed contour repeats its first point at the
		/// end, so three closed points give four vertices and twelve doubles.
		/// </summary>
		private static object Cast(Poly2 poly2)
		{
			int length = poly2.PointCount;
			if (poly2.Closed)
				length += 1;

			double[] ary = new double[length*3];

			int n = 0;
			for (int i = 0; i < poly2.PointCount; i++)
			{
				ary[n++] = poly2.Points[i].x;
				ary[n++] = poly2.Points[i].y;
				ary[n++] = 0.0;
			}

			if (poly2.Closed)
			{
				ary[n++] = poly2.Points[0].x;
				ary[n++] = poly2.Points[0].y;
				ary[n] = 0.0;
			}

			return ary;
		}

		/// <summary>
		/// Creates a colour object through the application and sets it by RGB, dropping alpha; it
		/// returns null when the object cannot be obtained.
		/// </summary>
		private static IAcadAcCmColor Cast(Color color)
		{
			IAcadAcCmColor cmColor = 
				((IAcadApplication)DxfExport.AcadApplication).GetInterfaceObject("DWGdirectX.AcadAcCmColor") 
				as IAcadAcCmColor;
			if (cmColor != null)
			{
				cmColor.ColorMethod = AcColorMethod.acColorMethodByRGB;
				cmColor.SetRGB(color.R, color.G, color.B);
			}

			return cmColor;
		}

		/// <summary>
		/// Appends (1), (2) and so on to the base name until no block matches case-insensitively;
		/// the base name is returned unchanged when it is free.
		/// </summary>
		private static string GetUniqueBlockName(IAcadDocument doc, string blockName)
		{
			string name = blockName;

			int num = 1;
			while (DoesBlockExist(doc, name))
			{
				name = string.Format("{0} ({1})", blockName, num++);
			}

			return name;
		}

		private static bool DoesBlockExist(IAcadDocument doc, string blockName)
		{
			foreach (IAcadBlock block in doc.Database.Blocks)
			{
				if (string.Compare(block.Name, blockName, true) == 0)
					return true;
			}

			return false;
		}

		/// <summary>
		/// Picks the hatch pattern name: SOLID for solid fills, NET for grid-like hatches, DOTS for
		/// percentage hatches, LINE for other hatch styles, and an empty name for no fill or a null
		/// argument.
		/// </summary>
		private static string Cast(FillProperties fp)
		{
			if (fp == null)
				return string.Empty;

			switch (fp.FillStyle)
			{
				case FillStyle.None:
					return string.Empty;

				case FillStyle.Solid:
					return @"SOLID";

				case FillStyle.Hatch:
					switch(fp.HatchStyle)
					{
						default:
							return @"LINE";

						case HatchStyle.Cross:
						case HatchStyle.DiagonalCross:
						case HatchStyle.SmallGrid:
						case HatchStyle.OutlinedDiamond:
							return @"NET";

						case HatchStyle.Percent05:
						case HatchStyle.Percent10:
						case HatchStyle.Percent20:
						case HatchStyle.Percent25:
						case HatchStyle.Percent30:
						case HatchStyle.Percent40:
						case HatchStyle.Percent50:
						case HatchStyle.Percent60:
						case HatchStyle.Percent70:
						case HatchStyle.Percent75:
						case HatchStyle.Percent80:
						case HatchStyle.Percent90:
							return @"DOTS";
					}

				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Only hatch fills whose pattern is not SOLID are changed. Angles are in radians, 0.75π
		/// being 135 degrees and π/4 45 degrees; light and dark variants and SmallGrid use
		/// ScaleSmall, and other line styles use ScaleNormal.
		/// </summary>
		internal static void SetupHatch(IAcadHatch hatch, FillProperties fp, ExportOptions opts)
		{
			if (fp == null || fp.FillStyle != FillStyle.Hatch)
				return;

			if (string.Compare(hatch.PatternName, @"SOLID", true) == 0)
				return;

			switch (fp.HatchStyle)
			{
				case HatchStyle.Horizontal:
               hatch.PatternAngle = 0.0;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.Vertical:
               hatch.PatternAngle = Math.PI / 2.0;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.ForwardDiagonal:
               hatch.PatternAngle = 0.75 * Math.PI;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.LightDownwardDiagonal:
				case HatchStyle.DarkDownwardDiagonal:
               hatch.PatternAngle = 0.75 * Math.PI;
               hatch.PatternScale = opts.ScaleSmall;
					break;

				case HatchStyle.LightUpwardDiagonal:
				case HatchStyle.DarkUpwardDiagonal:
               hatch.PatternAngle = Math.PI / 4.0;
               hatch.PatternScale = opts.ScaleSmall;
					break;

				case HatchStyle.Cross:
               hatch.PatternAngle = 0.0;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.DiagonalCross:
               hatch.PatternAngle = Math.PI / 4.0;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.LightVertical:
				case HatchStyle.DarkVertical:
               hatch.PatternAngle = Math.PI / 2.0;
               hatch.PatternScale = opts.ScaleSmall;
					break;

				case HatchStyle.LightHorizontal:
				case HatchStyle.DarkHorizontal:
               hatch.PatternAngle = 0.0;
               hatch.PatternScale = opts.ScaleSmall;
					break;

				case HatchStyle.SmallGrid:
					hatch.PatternAngle = 0.0;
					hatch.PatternScale = opts.ScaleSmall;
					break;

				case HatchStyle.OutlinedDiamond:
               hatch.PatternAngle = Math.PI / 4.0;
               hatch.PatternScale = opts.ScaleNormal;
					break;

				// Percentage styles keep the pattern angle and scale the dots by density:
				// ScaleNormal divided by the percent over ten, e.g. Percent40 gives ScaleNormal/4,
				// while Percent05 is enlarged to 1.5 times ScaleNormal.
				case HatchStyle.Percent05:
	            hatch.PatternScale = 1.5 * opts.ScaleNormal;
					break;

				case HatchStyle.Percent10:
					hatch.PatternScale = opts.ScaleNormal;
					break;

				case HatchStyle.Percent20:
					hatch.PatternScale = opts.ScaleNormal / 2.0;
					break;

				case HatchStyle.Percent25:
					hatch.PatternScale = opts.ScaleNormal / 2.5;
					break;

				case HatchStyle.Percent30:
					hatch.PatternScale = opts.ScaleNormal / 3.0;
					break;

				case HatchStyle.Percent40:
					hatch.PatternScale = opts.ScaleNormal / 4.0;
					break;

				case HatchStyle.Percent50:
					hatch.PatternScale = opts.ScaleNormal / 5.0;
					break;

				case HatchStyle.Percent60:
					hatch.PatternScale = opts.ScaleNormal / 6.0;
					break;

				case HatchStyle.Percent70:
					hatch.PatternScale = opts.ScaleNormal / 7.0;
					break;

				case HatchStyle.Percent75:
					hatch.PatternScale = opts.ScaleNormal / 7.5;
					break;

				case HatchStyle.Percent80:
					hatch.PatternScale = opts.ScaleNormal / 8.0;
					break;

				case HatchStyle.Percent90:
					hatch.PatternScale = opts.ScaleNormal / 9.0;
					break;

				default:
					hatch.PatternAngle = Math.PI / 4.0;
					hatch.PatternScale = opts.ScaleNormal;
					break;
			}
		}

		/// <summary>
		/// Wraps the text in a font group {\fName|bB|iI|cC|p34;text} and then rewrites each script
		/// modification run in place. Example: Arial, not bold or italic, charset 0, text H2O gives
		/// {\fArial|b0|i0|c0|p34;H2O}, 26 characters, so the text starts at 22 and a modification
		/// on character 1 targets index 23.
		/// </summary>
		private static string Cast(string text, Font font, V2DTextModifier mods)
		{
			if (string.IsNullOrEmpty(text))
				return string.Empty;

			const string fmt = @"{{{0}{1}|b{2}|i{3}|c{4}|p34;{5}}}";

			string returnValue = string.Format(fmt,
			                                   c_strFont, font.Name, (font.Bold ? 1 : 0),
			                                   (font.Italic ? 1 : 0), font.GdiCharSet, text);

         if (mods != null)
         {
				bool hasHigherScript = false;

				// The modified run is located at the text's fixed position before the closing
				// brace, so modification indices are relative to the text and are shifted by the
				// length of the font prefix.
				int index = returnValue.Length - text.Length - 1;

				List<ChangeInfo> changes = new List<ChangeInfo>(1);

				foreach (V2DTextModification mod in mods.Modifications)
				{
					ChangeInfo info = new ChangeInfo();
					// Indices are inclusive: StartIndex 1 and EndIndex 1 give a run of length 1.
					info.startIndex = index + mod.StartIndex;
					info.length = (mod.EndIndex - mod.StartIndex) + 1;

					// A modification whose start lies past the end of the text is dropped, and a
					// run that starts inside but ends past the text is shortened to end with it.
					if (info.startIndex < index + text.Length)
					{
						info.length = Math.Min(info.length, index + text.Length - info.startIndex);
						info.replaceString = returnValue.Substring(info.startIndex, info.length);

						// Subscript with scale 0.5 on the run 2 yields \H0.5x;2, and XmlConvert
						// writes the scale with a culture-independent decimal point. For the other
						// two kinds a scale near 1 omits the height code.
						switch (mod.ModificationType)
						{
							case V2DTextModificationType.Subscript:
								info.tempString =
								   string.Format(@"{0}{1}x;{2}", c_strHeight, XmlConvert.ToString(mod.Scale),
								                 info.replaceString);
								break;

							case V2DTextModificationType.Superscript:
								if (Utilities.NearEqual(mod.Scale, 1.0d))
								{
									info.tempString =
									   string.Format(@"{0}^{1};", c_strSuperscript, info.replaceString);
								}
								else
								{
									info.tempString =
									   string.Format(@"{0}{1}x;{2}^{3};", c_strHeight,
									                 XmlConvert.ToString(mod.Scale), c_strSuperscript, info.replaceString);
								}
								break;

							case V2DTextModificationType.Normal:
								if (Utilities.NearEqual(mod.Scale, 1.0d))
								{
									info.tempString =
									   string.Format(@"{0}{1}^;", c_strSuperscript,
									                 info.replaceString);
								}
								else
								{
									info.tempString =
									   string.Format(@"{0}{1}x;{2}{3}^;", c_strHeight,
									                 XmlConvert.ToString(mod.Scale), c_strSuperscript,
									                 info.replaceString);
								}

								hasHigherScript = true;
								break;
						}
						changes.Add(info);
					}
				}

				// Runs are applied from the highest start index down, so each replacement only
				// changes text after the positions still to be processed.
				changes.Sort(delegate(ChangeInfo a, ChangeInfo b) { return b.startIndex.CompareTo(a.startIndex); });

				for (int i = 0; i < changes.Count; i++)
				{
					string pre = returnValue.Substring(0, changes[i].startIndex);
					string repl = changes[i].tempString;
					string post = returnValue.Substring(changes[i].startIndex + changes[i].length, 
					   returnValue.Length - (changes[i].startIndex + changes[i].length));

					returnValue = pre + repl + post;
				}

				// Any Normal-type run prefixes the whole string with \A1.
				if (hasHigherScript)
				{
					returnValue = c_strAbove + "1" + returnValue;
				}
			}

			return returnValue;
    	}

		/// <summary>
		/// Nine alignment pairs map to matching attachment points; any other pair falls back to top
		/// left.
		/// </summary>
		private static AcAttachmentPoint Cast(HAlignment hAlign, VAlignment vAlign)
		{
			if (hAlign == HAlignment.Center && vAlign == VAlignment.Top)
				return AcAttachmentPoint.acAttachmentPointTopCenter;

			if (hAlign == HAlignment.Left && vAlign == VAlignment.Top)
				return AcAttachmentPoint.acAttachmentPointTopLeft;

			if (hAlign == HAlignment.Right && vAlign == VAlignment.Top)
				return AcAttachmentPoint.acAttachmentPointTopRight;

			if (hAlign == HAlignment.Center && vAlign == VAlignment.Middle)
				return AcAttachmentPoint.acAttachmentPointMiddleCenter;

			if (hAlign == HAlignment.Left && vAlign == VAlignment.Middle)
				return AcAttachmentPoint.acAttachmentPointMiddleLeft;

			if (hAlign == HAlignment.Right && vAlign == VAlignment.Middle)
				return AcAttachmentPoint.acAttachmentPointMiddleRight;

			if (hAlign == HAlignment.Center && vAlign == VAlignment.Bottom)
				return AcAttachmentPoint.acAttachmentPointBottomCenter;

			if (hAlign == HAlignment.Left && vAlign == VAlignment.Bottom)
				return AcAttachmentPoint.acAttachmentPointBottomLeft;

			if (hAlign == HAlignment.Right && vAlign == VAlignment.Bottom)
				return AcAttachmentPoint.acAttachmentPointBottomRight;

			return AcAttachmentPoint.acAttachmentPointTopLeft;
		}

		/// <summary>
		/// Height is divided over the lines, multiplied by scale when the text is not scaled, and
		/// divided by the font's line-spacing ratio; width gets a 10% margin for scaled text and
		/// 30% otherwise. Example: world height 6 on two lines, unscaled, scale 50, fudge 1.2 gives
		/// 3, 150, then 125; width 10 gives 500, then 650.
		/// </summary>
		internal static void GetTextSize(V2DText text, double scale, out double height, out double width)
		{
			height = text.WorldHeight;
			width = text.WorldWidth;
			
			if (text.LineCount > 1)
			{
				height = height / text.LineCount;
			}

			if (!text.Scaled)
			{
				height *= scale;
				width *= scale;
			}

			double fudge = GetFontFudge(text.TheFont);
			height /= fudge;

			if (text.Scaled)
			{
				width *= 1.1;
			}
			else
			{
				width *= 1.3;
			}
		}

  		/// <summary>
  		/// Ratio of line spacing to cell ascent in font design units, e.g. 1150 over 1000 gives
  		/// 1.15; the ratio is 1 for a null font.
  		/// </summary>
  		internal static double GetFontFudge(Font font)
  		{
  			if (font == null) return 1.0;
  
  			int spacing = font.FontFamily.GetLineSpacing(font.Style);
  			int ascent = font.FontFamily.GetCellAscent(font.Style);
  
  			return ((double) spacing)/((double) ascent);
  		}

		/// <summary>
		/// Only file types whose enum value is 12 or more get cleaned; each occurrence of a listed
		/// character becomes an underscore, e.g. A:B/C becomes A_B_C.
		/// </summary>
		private static string RemoveBadChars(string filename, AcadFileType fileType)
		{
			if ((int)fileType >= 12)
			{
				foreach (string bad in s_badChars)
				{
					int index = filename.IndexOf(bad);
					while (index >= 0)
					{
						filename = filename.Replace(filename[index], c_nBad);

						index = filename.IndexOf(bad);
					}
				}
			}

			return filename;
		}

		/// <summary>
		/// Exact float matches against the standard weights in millimetres; any other width, e.g.
		/// 0.3, falls back to the default lineweight.
		/// </summary>
		private static AcLineWeight Cast(float width)
		{
			if (width == 0.01f) 
				return AcLineWeight.acLnWt000;
			if (width == 0.13f) 
				return AcLineWeight.acLnWt013;
			if (width == 0.18f) 
				return AcLineWeight.acLnWt018;
			if (width == 0.25f) 
				return AcLineWeight.acLnWt025;
			if (width == 0.35f) 
				return AcLineWeight.acLnWt035;
			if (width == 0.5f) 
				return AcLineWeight.acLnWt050;
			if (width == 0.7f) 
				return AcLineWeight.acLnWt070;
			if (width == 1.0f) 
				return AcLineWeight.acLnWt100;
			if (width == 1.4f) 
				return AcLineWeight.acLnWt140;
			if (width == 2.0f) 
				return AcLineWeight.acLnWt200;
 
			return AcLineWeight.acLnWtByLwDefault;
		}

		/// <summary>
		/// Adds each of the four dashed linetypes only when absent. Positive lengths are dashes,
		/// negative ones gaps and zero a dot, and PatternLength is the sum of their absolute
		/// values, e.g. 12 + 3 + 0 + 3 = 18 for dash-dot.
		/// </summary>
		private static void SetupLineTypes(IAcadDocument document)
		{
			if (document == null)
				return;

			if (!DoesLineTypeExist(document, c_strDashDot))
			{
				IOdaLineType newLineType = document.Database.Linetypes.Add(c_strDashDot) as IOdaLineType;
				if (newLineType != null)
				{
					newLineType.Description = ResourceHelper.GetString("strPenStyleDashDot");
					newLineType.NumDashes = 4;
					newLineType.PatternLength = 18;
					newLineType.set_DashLengthAt(0, 12.0);
					newLineType.set_DashLengthAt(1, -3.0);
					newLineType.set_DashLengthAt(2, 0.0);
					newLineType.set_DashLengthAt(3, -3.0);
				}
			}

			if (!DoesLineTypeExist(document, c_strDash))
			{
				IOdaLineType newLineType = document.Database.Linetypes.Add(c_strDash) as IOdaLineType;
				if (newLineType != null)
				{
					newLineType.Description = ResourceHelper.GetString("strPenStyleDash");
					newLineType.NumDashes = 2;
					newLineType.PatternLength = 15.0;
					newLineType.set_DashLengthAt(0, 12.0);
					newLineType.set_DashLengthAt(1, -3.0);
				}
			}

			if (!DoesLineTypeExist(document, c_strDot))
			{
				IOdaLineType newLineType = document.Database.Linetypes.Add(c_strDot) as IOdaLineType;
				if (newLineType != null)
				{
					newLineType.Description = ResourceHelper.GetString("strPenStyleDot");
					newLineType.NumDashes = 2;
					newLineType.PatternLength = 3.0;
					newLineType.set_DashLengthAt(0, 0.0);
					newLineType.set_DashLengthAt(1, -3.0);
				}
			}

			if (!DoesLineTypeExist(document, c_strDashDotDot))
			{
				IOdaLineType newLineType = document.Database.Linetypes.Add(c_strDashDotDot) as IOdaLineType;
				if (newLineType != null)
				{
					newLineType.Description = ResourceHelper.GetString("strPenStyleDashDotDot");
					newLineType.NumDashes = 6;
					newLineType.PatternLength = 21;
					newLineType.set_DashLengthAt(0, 12.0);
					newLineType.set_DashLengthAt(1, -3.0);
					newLineType.set_DashLengthAt(2, 0.0);
					newLineType.set_DashLengthAt(3, -3.0);
					newLineType.set_DashLengthAt(4, 0.0);
					newLineType.set_DashLengthAt(5, -3.0);
				}
			}
		}

		/// <summary>
		/// Unknown pen styles are drawn continuous.
		/// </summary>
		private static string Cast(PenStyle pStyle)
		{
			switch (pStyle)
			{
				case PenStyle.Solid:
					return c_strContinuous;
				case PenStyle.DashDot:
					return c_strDashDot;
				case PenStyle.Dash:
					return c_strDash;
				case PenStyle.Dot:
					return c_strDot;
				case PenStyle.DashDotDot:
					return c_strDashDotDot;
				default:
					return c_strContinuous;
			}
		}

		/// <summary>
		/// Case-insensitive name lookup; a null document counts as no match.
		/// </summary>
		private static bool DoesLineTypeExist(IAcadDocument doc, string testLinetype)
		{
			if (doc == null)
				return false;

			foreach (IAcadLineType lineType in doc.Database.Linetypes)
			{
				if (string.Compare(lineType.Name, testLinetype, true) == 0)
					return true;
			}
			return false;
		}

		#endregion -- Casting --

		#endregion -- AutoTORVOLIO Writing --
	}
}
