/*
 * Holds the settings of one projection edge attached to a Crease and turns them into 2D outlines:
 * an edge outline and two bolt drill outlines. Both sets of outlines are placed at the crease's
 * inferior purlin and rotated by the crease pitch. Settings reach the object through the field
 * initialisers, through ReadDefaults and WriteDefaults on a "ProjectionEdgeProperties" config
 * category, or through ISerializable, while CopyValues backs the copy constructor and Clone. The
 * parent crease is not serialized, so a deserialized instance needs Init or the ParentCrease
 * setter before Create runs. Create does nothing unless the create flag is set, and it hands the
 * same insertion point and pitch to CreatePoly so the outline and the bolts share one frame.
 */
#region Using Directives
using System;
using System.Linq;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PrilaZo.Configuration;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.IxreTia.SectionPair;
#endregion

namespace FenviVan
{
	namespace MelvaTix
	{
		namespace IxreTia
		{
			[Serializable]
			public class ProjectionEdge : ICloneable, ISerializable, ICyDialogDefaultsProvider
			{
				#region Members
				/// <summary>
				/// Each initial value below is repeated as the fallback in ReadDefaults for a
				/// missing option, so changing one here means changing the matching literal there.
				/// </summary>
				double length = 0.4;
				double distanceTop = 0.1;
				double distanceBottom = 0.1;
				double offsetTop = 0.025;
				double offsetBottom = 0.0;
				double width = 0.08;
				double height = 0.12;
				/// <summary>
				/// While false, Create returns at once; when true, ReadDefaults switches the parent
				/// crease's inferior purlin to longitudinal placement.
				/// </summary>
				bool create = false;
				double boltThickness = 0.012;
				/// <summary>
				/// Not written by GetObjectData, so it is null after deserialization until Init or
				/// the ParentCrease setter runs.
				/// </summary>
				Crease parentCrease;
				/// <summary>
				/// Handed out on the second outline point in Create; CopyValues copies it,
				/// serialization does not.
				/// </summary>
				object tag;
				#endregion

				#region Constructor
				public ProjectionEdge(Crease parentCr)
				{
					parentCrease = parentCr;
				}

				public ProjectionEdge(ProjectionEdge source)
				{
					// Copies the parent crease and tag references too, so the new edge belongs to
					// the same crease as the source.
					CopyValues(source);
				}

				protected ProjectionEdge(SerializationInfo info, StreamingContext context)
				{
					// Keys must match those written in GetObjectData, and each unboxing cast needs
					// the stored value to be exactly that type; parentCrease and tag stay null.
					length = (double)info.GetValue("Length", typeof(double));
					distanceTop = (double)info.GetValue("DistanceTop", typeof(double));
					distanceBottom = (double)info.GetValue("DistanceBottom", typeof(double));
					offsetTop = (double)info.GetValue("OffsetTop", typeof(double));
					offsetBottom = (double)info.GetValue("OffsetBottom", typeof(double));
					width = (double)info.GetValue("Width", typeof(double));
					height = (double)info.GetValue("Height", typeof(double));
					create = (bool)info.GetValue("Create", typeof(bool));
					boltThickness = (double)info.GetValue("BDi", typeof(double));
				}

				#endregion

				#region Methods
				public object Clone()
				{
					return new ProjectionEdge(this);
				}

				/// <summary>
				/// Reads configuration options from a CyDialogDefaultsEventArgs object.
				/// </summary>
				/// <param name="eventArgs">A CyDialogDefaultsEventArgs object that contains configuration 
				/// options saved on a previous write operation.</param>
				/// <returns>True if successful.</returns>
				public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
				{
					CyConfigCategory rootCategory = eventArgs.ConfigCategory;
					bool success = true;

					if (rootCategory != null)
					{
						// Search the category named "ProjectionEdgePropteries"
						CyConfigCategory category = rootCategory.FindCategory("ProjectionEdgeProperties");
						// With a root but no ProjectionEdgeProperties category, no field changes
						// and the method still returns true.
						if (category != null)
						{
							// An absent option or a null value resets the field to its initial
							// default instead of keeping the current value; a present value must
							// be a boxed double, or a boxed bool for create, or the cast throws.
							CyConfigOption option = category.Options["length"];
							if (option != null && option.Value != null)
							{
								length = (double)option.Value;
							}
							else
							{
								length = 0.4;
							}

							// Config keys differ from the field names: lengthTop and lengthBottom
							// feed distanceTop and distanceBottom, and depthTop and depthBottom
							// feed offsetTop and offsetBottom. WriteDefaults uses the same keys.
							option = category.Options["lengthTop"];
							if (option != null && option.Value != null)
							{
								distanceTop = (double)option.Value;
							}
							else
							{
								distanceTop = 0.1;
							}

							option = category.Options["lengthBottom"];
							if (option != null && option.Value != null)
							{
								distanceBottom = (double)option.Value;
							}
							else
							{
								distanceBottom = 0.1;
							}

							option = category.Options["depthTop"];
							if (option != null && option.Value != null)
							{
								offsetTop = (double)option.Value;
							}
							else
							{
								offsetTop = 0.025;
							}

							option = category.Options["depthBottom"];
							if (option != null && option.Value != null)
							{
								offsetBottom = (double)option.Value;
							}
							else
							{
								offsetBottom = 0;
							}

							option = category.Options["width"];
							if (option != null && option.Value != null)
							{
								width = (double)option.Value;
							}
							else
							{
								width = 0.08;
							}

							option = category.Options["height"];
							if (option != null && option.Value != null)
							{
								height = (double)option.Value;
							}
							else
							{
								height = 0.12;
							}

							option = category.Options["create"];
							if (option != null && option.Value != null)
							{
								create = (bool)option.Value;
							}
							else
							{
								create = false;
							}

							// The key here is bdi, while the serialization key is BDi.
							option = category.Options["bdi"];
							if (option != null && option.Value != null)
							{
								boltThickness = (double)option.Value;
							}
							else
							{
								boltThickness = 0.012;
							}
						}
					}
					else
					{
						success = false;
					}

					// Runs on every path, including a missing root, with whatever create then
					// holds; ParentCrease must be set when it is true.
					if (create)
					{
						if (ParentCrease.InfPurlin != null)
							ParentCrease.InfPurlin.LocationType = Torvolio.CaltaRa.Elements.Roof.ePurlinLocationType.pltLongitudinal;
					}

					return success;
				}

				/// <summary>
				/// Saves the current configuration options to a CyDialogDefaultsEventArgs object.
				/// </summary>
				/// <param name="eventArgs">A CyDialogDefaultsEventArgs object that receives the configuration 
				/// options to be saved.</param>
				/// <returns>True if successful.</returns>
				public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
				{
					bool success = true;
					CyConfigCategory rootCategory = eventArgs.ConfigCategory;

					if (rootCategory != null)
					{
						// Search the category named "ProjectionEdgeProperties"
						CyConfigCategory category = rootCategory.FindCategory("ProjectionEdgeProperties");

						// Created and attached on the first write, so a later ReadDefaults finds
						// it under the same name.
						if (category == null)
						{
							category = new CyConfigCategory("ProjectionEdgeProperties");
							rootCategory.Categories.Add(category);
						}

						CyConfigOption option;
						option = category.Options["length", true];
						if (option != null)
						{
							option.Value = length;
						}

						option = category.Options["lengthTop", true];
						if (option != null)
						{
							option.Value = distanceTop;
						}

						option = category.Options["lengthBottom", true];
						if (option != null)
						{
							option.Value = distanceBottom;
						}

						option = category.Options["depthTop", true];
						if (option != null)
						{
							option.Value = offsetTop;
						}

						option = category.Options["depthBottom", true];
						if (option != null)
						{
							option.Value = offsetBottom;
						}

						option = category.Options["width", true];
						if (option != null)
						{
							option.Value = width;
						}

						option = category.Options["height", true];
						if (option != null)
						{
							option.Value = height;
						}

						option = category.Options["create", true];
						if (option != null)
						{
							option.Value = create;
						}

						option = category.Options["bdi", true];
						if (option != null)
						{
							option.Value = boltThickness;
						}
					}
					else
					{
						success = false;
					}

					return success;
				}

				public void GetObjectData(SerializationInfo info, StreamingContext context)
				{
					// The deserialization constructor reads these nine keys back in the same form.
					info.AddValue("Length", length);
					info.AddValue("DistanceTop", distanceTop);
					info.AddValue("DistanceBottom", distanceBottom);
					info.AddValue("OffsetTop", offsetTop);
					info.AddValue("OffsetBottom", offsetBottom);
					info.AddValue("Width", width);
					info.AddValue("Height", height);
					info.AddValue("Create", create);
					info.AddValue("BDi", boltThickness);
				}

				public void CopyValues(ProjectionEdge source)
				{
					length = source.length;
					distanceTop = source.distanceTop;
					distanceBottom = source.distanceBottom;
					offsetTop = source.offsetTop;
					offsetBottom = source.offsetBottom;
					width = source.width;
					height = source.height;
					boltThickness = source.boltThickness;
					create = source.create;
					// The crease and tag are shared references; the doubles and the flag are value
					// copies.
					parentCrease = source.parentCrease;
					tag = source.tag;
				}

				public void Init(Crease parentCrease)
				{
					this.parentCrease = parentCrease;
				}

				private bool CreatePoly(Vector2 pInst, double positionFacingBackY, double slope, bool mirroring, double mirrorPos, ref Poly2 bolt1Poly, ref Poly2 bolt2Poly)
				{
					// A near-zero length gives false, leaving both bolt outlines as they were
					// passed in.
					if (Util.Abs(length) < 0.00001)
						return false;

					// The line runs along the edge's upper side in local coordinates, from (0,
					// offsetBottom) to (length, offsetTop), and is then moved parallel by height;
					// the drill lengths are measured up to it.
					Line2 rotatingLine = new Line2(0, offsetBottom, length, offsetTop);
					rotatingLine = rotatingLine.CreateParallel(height);

					// First the rotation by the negative slope, then the translation to pInst: the
					// same order Create uses for the outline, so bolts and outline land in one
					// frame.
					Matrix34 matPos = new Matrix34();
					// Pitch anbringen .
					matPos *= Matrix34.RotationZ(Util.Cos(-slope), Util.Sin(-slope));
					// nach unterkante schieben
					matPos *= Matrix34.Translation(pInst.x, pInst.y, 0);

					Vector2 boltPoint;
					Vector2 boltPos = new Vector2();

					// The first bolt sits distanceBottom from the edge start and the second sits
					// distanceTop before its end. With the defaults (length 0.4, both distances
					// 0.1) they fall at x = 0.1 and x = 0.3.
					boltPoint = new Vector2(distanceBottom, positionFacingBackY);
					// A vertical probe at the bolt's x, from y 0 to 10, is intersected with the
					// shifted line. A result equal to the enum's default value counts as no hit
					// and returns false, and on the second bolt this comes after bolt1Poly is
					// already set.
					if (rotatingLine.IntersectLine(new Line2(boltPoint.x, 0, boltPoint.x, 10), boltPos) == default(Line2.IntersectLineResult))
					{
						return false;
					}
					// The drill length is the distance from (x, positionFacingBackY) to the hit
					// point; the outline is then moved to the hit point and placed by matPos.
					bolt1Poly = PairMath.CreateDrillSideView(boltPoint.GetDistanceTo(boltPos), 0);
					PairMath.TransformPoly3(Matrix34.Translation(boltPos.x, boltPos.y, 0) * matPos, bolt1Poly);

					boltPoint = new Vector2(length - distanceTop, positionFacingBackY);
					if (rotatingLine.IntersectLine(new Line2(boltPoint.x, 0, boltPoint.x, 10), boltPos) == default(Line2.IntersectLineResult))
					{
						return false;
					}
					bolt2Poly = PairMath.CreateDrillSideView(boltPoint.GetDistanceTo(boltPos), 0);
					PairMath.TransformPoly3(Matrix34.Translation(boltPos.x, boltPos.y, 0) * matPos, bolt2Poly);

					// Mirroring comes last, on the already placed outlines, with the same flag and
					// position as the edge outline.
					PairMath.MirroringHor(mirroring, mirrorPos, bolt1Poly);
					PairMath.MirroringHor(mirroring, mirrorPos, bolt2Poly);

					return true;
				}

				public void Create(Poly2 edgePoly, ref Poly2 bolt1Poly, ref Poly2 bolt2Poly, bool mirroring, double mirrorPos)
				{
					if (!create)
						return;

					var crease = parentCrease;
					var projectionSec = parentCrease.ParentSection;
					var inferiorPurlin = projectionSec.InferiorPurlin;
					// Derives the insertion point from the inferior purlin. With pitch 0, Size.y
					// 0.1, rafter height 0.2 and PlumbDis 0.05, this gives vertDist = 0.15,
					// horDist = 0.1 and vertDist2 = -0.15, so pInst = (GroundDist + 0.1,
					// SuppHeight - 0.15).
					double vertDist = crease.Rafter.Height - inferiorPurlin.PlumbDis;
					double horDist = inferiorPurlin.Size.y * Util.Cos(crease.Pitch) + vertDist * Util.Sin(crease.Pitch);
					double vertDist2 = inferiorPurlin.Size.y * Util.Sin(crease.Pitch) - vertDist * Util.Cos(crease.Pitch);

					Vector2 pInst = new Vector2(inferiorPurlin.GroundDist + horDist, inferiorPurlin.SuppHeight + vertDist2);
					var rot = new Matrix34();
					rot *= Matrix34.RotationZ(Util.Cos(-crease.Pitch), Util.Sin(-crease.Pitch));
					rot *= Matrix34.Translation(pInst.x, pInst.y, 0);
					// The local corners are (0, offsetBottom), (0, offsetBottom - height),
					// (length, offsetTop - height) and (length, offsetTop); with the defaults
					// these are (0, 0), (0, -0.12), (0.4, -0.095) and (0.4, 0.025). They are
					// appended, so edgePoly should arrive empty.
					edgePoly.Points.Add(new Vector2(rot.MultPoint(new Vector3(0, 0 + offsetBottom, 0))));
					edgePoly.Points.Add(new Vector2(rot.MultPoint(new Vector3(0, -1 * height + offsetBottom, 0))));
					edgePoly.Points.Add(new Vector2(rot.MultPoint(new Vector3(length, -1 * height + offsetTop, 0))));
					edgePoly.Points.Add(new Vector2(rot.MultPoint(new Vector3(length, 0 + offsetTop, 0))));
					// Indices 0 and 1 are the first two corners only if the poly was empty: point
					// 0 carries this edge and point 1 the Tag value.
					edgePoly.Points[0].Tag = this;
					edgePoly.Points[1].Tag = Tag;

					PairMath.MirroringHor(mirroring, mirrorPos, edgePoly);
					// The rafter height serves as the y of both bolt reference points.
					CreatePoly(pInst, crease.Rafter.Height, crease.Pitch, mirroring, mirrorPos, ref bolt1Poly, ref bolt2Poly);
				}

				#endregion

				#region Properties
				public Crease ParentCrease
				{
					get { return parentCrease; }
					set { parentCrease = value; }
				}

				/// <summary>
				/// Create or not create
				/// </summary>
				public bool CreateProjectionEdge
				{
					get { return create; }
					set { create = value; }
				}
				/// <summary>
				/// Length of Projection Edge Poly2
				/// </summary>
				public double Length
				{
					get { return length; }
					set { length = value; }
				}
				/// <summary>
				/// Distance from top of edge Poly2 to Negative edge point
				/// </summary>
				public double DistanceTop
				{
					get { return distanceTop; }
					set { distanceTop = value; }
				}
				/// <summary>
				/// Distance from bottom of edge Poly2 to Negative edge point
				/// </summary>
				public double DistanceBottom
				{
					get { return distanceBottom; }
					set { distanceBottom = value; }
				}
				/// <summary>
				/// Negative len value (erected direction)
				/// </summary>
				public double Height
				{
					get { return height; }
					set { height = value; }
				}
				/// <summary>
				/// Positive len value (lay down direction)
				/// </summary>
				public double Width
				{
					get { return width; }
					set { width = value; }
				}

				/// <summary>
				/// Defines how bottom Poly2 edge is shifted along rafter axis
				/// </summary>
				public double OffsetBottom
				{
					get { return offsetBottom; }
					set { offsetBottom = value; }
				}

				/// <summary>
				/// Defines how top Poly2 edge is shifted along purlin's slope line
				/// </summary>
				public double OffsetTop
				{
					get { return offsetTop; }
					set { offsetTop = value; }
				}

				public double BoltThickness
				{
					get { return boltThickness; }
					set { boltThickness = value; }
				}

				public object Tag
				{
					get { return tag; }
					set { tag = value; }
				}

				#endregion
			}

		}
	}
}
