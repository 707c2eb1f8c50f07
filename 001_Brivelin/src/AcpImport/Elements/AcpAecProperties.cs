/*
 * Holds import data and applies it to model elements. DoorPlacement and WallSegmentFinish evaluate
 * against an element's AEC properties. TextureMapping reads texture placement from a binary reader
 * and pushes textures and transforms into materials, and TextureReference maps a texture ID to a
 * file and its loaded texture. WallSegmentFinish passes texture work to its TextureMapping members
 * after setting their material index, so that index must be set before their Evaluate runs.
 * RoofStyle, RoofSectionInfo and RoofCrease2 form a tree of sections and creases;
 * DetermineSectionTypes classifies it and ApplyDataToRoofProps copies it, by position, into a
 * roof's sections. Each Clone is backed by a copy constructor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.AcpLoader;
using DoorDialogs;
using Application = Torvolio.CyCore.Application;

namespace AcpImport.Elements
{
	#region DoorPlacement

	/// <summary>
	/// Sets an opening's facing normal, hinge side and rotation about Z from imported flags, and
	/// for door properties also copies frame settings from the import's extended door data.
	/// </summary>
	internal class DoorPlacement : ITagPart
	{
		#region fields
		private bool swapLR;
		private bool swapIO;
		/// <summary>
		/// Fixed at construction; selects which flags Evaluate reads: doors use opensInside and
		/// leftHinge, other openings use swapIO and swapLR.
		/// </summary>
		private readonly bool isDoor;
		private bool leftHinge;
		private bool opensInside;
		#endregion

		#region construction and destruction
		public DoorPlacement() : this(false) 
		{
		}

		public DoorPlacement(bool isDoor)
		{
			this.isDoor = isDoor;
		}

		public DoorPlacement(DoorPlacement source) : base(source)
		{
			swapLR = source.swapLR;
			swapIO = source.swapIO;
			isDoor = source.isDoor;
			leftHinge = source.leftHinge;
			opensInside = source.opensInside;
		}
		#endregion

		#region ICloneable Members
		public override object Clone()
		{
			return new DoorPlacement(this);
		}
		#endregion

		#region properties
		public bool SwapLeftRight
		{
			get { return swapLR; }
			set { swapLR = value; }
		}

		public bool SwapInsideOut
		{
			get { return swapIO; }
			set { swapIO = value; }
		}

		public bool IsDoor
		{
			get { return isDoor; }
		}

		public bool LeftHinge
		{
			get { return leftHinge; }
			set { leftHinge = value; }
		}

		public bool OpensInside
		{
			get { return opensInside; }
			set { opensInside = value; }
		}
		#endregion
	
		#region methods
		/// <summary>
		/// Acts only on an opening whose parent is a wall; any other parent, or a null argument,
		/// returns without changes.
		/// </summary>
		public override void Evaluate(ImportContext importData, AECProperties aecProps)
		{
			if ((importData == null) || (aecProps == null))
				return;

			BaseOpening opening = aecProps.Parent as BaseOpening;
			if (opening == null)
				return;

			BaseWall wall = opening.Parent as BaseWall;
			if (wall == null)
				return;
		
			// The outside face's normal is taken only when the inside face is outside and the
			// outside face is not; every other combination takes the inside face's normal.
			bool insideIsOutside = wall.WallSides[WallSideType.Inside].IsOutside();
			bool outsideIsOutside = wall.WallSides[WallSideType.Outside].IsOutside();
			Vector3 newNormal;
			if (insideIsOutside)
			{
				if (outsideIsOutside)
					newNormal = wall.WallSides[WallSideType.Inside].GetNormal();
				else
					newNormal = wall.WallSides[WallSideType.Outside].GetNormal();
			}
			else if (outsideIsOutside)
				newNormal = wall.WallSides[WallSideType.Inside].GetNormal();
			else
				newNormal = wall.WallSides[WallSideType.Inside].GetNormal();

			// Doors flip the normal when they open inwards; other openings flip it when swapIO is
			// set.
			if (isDoor)
			{
				if (opensInside)
					newNormal.Invert();
			}
			else if (swapIO)
				newNormal.Invert();

			// The state returned here is handed back to FinalizeUpdate at the end, bracketing all
			// changes to the opening.
			bool updateState = opening.InitializeUpdate();
			
			opening.RefNormal.CopyValuesFrom(newNormal);

			OpeningObjectProperties opeObjProps = opening.OpeningObjectProps;
			if (opeObjProps != null)
			{
				// For non-doors the hinge is derived: with swapIO false, swapLR false gives
				// LeftHinge true and swapLR true gives false; with swapIO true the value equals
				// swapLR.
				if (isDoor)
					opeObjProps.LeftHinge = leftHinge;
				else
					opeObjProps.LeftHinge = swapIO ? swapLR : !swapLR;
			}

			// The translation is saved before Reset so the rebuilt transform keeps its position
			// and only its rotation changes; RefNormalRotationZ is read after RefNormal was
			// overwritten above.
			Vector3 translate = opening.Transformation.ExtractTranslate();
			opening.Transformation.Reset();
			opening.Transformation.RotateZ(opening.RefNormalRotationZ);
			opening.Transformation.Move(translate);

			BaseDoorProperties acpDoorProps = aecProps as BaseDoorProperties;
			if (acpDoorProps != null)
			{
				AcpExtendedDoorData extendedData;
				// Doors in a wall with any outside face take the outside door template, all others
				// the inside one.
				if (insideIsOutside || outsideIsOutside)
					extendedData = importData.ExtendedData.DoorOutside;
				else
					extendedData = importData.ExtendedData.DoorInside;

				// An inner frame makes the rabbet as deep as the wall is thick.
				if (extendedData.FrameType == DoorFrameType.InnerFrame)
				{
					BaseOpeningProperties opeProps = opening.OpeningProps;
					if (opeProps != null)
						opeProps.RabbetDepth = wall.Thickness;
				}

				acpDoorProps.ObjectFile = extendedData.ObjectFile;
				acpDoorProps.DoorOverlap = extendedData.DoorOverlap;
				acpDoorProps.DoorRebate = extendedData.DoorRebate;
				acpDoorProps.FrameType = extendedData.FrameType;
				acpDoorProps.FrameWidth = extendedData.FrameWidth;
				acpDoorProps.FrameDepth = extendedData.FrameDepth;
				acpDoorProps.RevealDepth = extendedData.RevealDepth;

				// The visualization material index is captured before CopyValuesFrom and written
				// back after CloneVisuMaterial, so copying the template's values does not change
				// the door's index.
				AECMaterial doorMaterial = acpDoorProps.FrameMaterial as AECMaterial;
				int visuMatIndex = doorMaterial.VisuMaterialIndex;
				doorMaterial.CopyValuesFrom(extendedData.FrameMaterial);
				doorMaterial.CloneVisuMaterial();
				doorMaterial.SetVisuMaterialIndex(visuMatIndex);

				acpDoorProps.FrameTexTransform.CopyValuesFrom(extendedData.FrameTexTransform);

				// Door properties notify through FireAppliedData; other opening properties rebuild
				// solid geometry directly instead.
				opening.FireAppliedData(null);
			}
			else
				opening.ConstructSolidGeometry();

			opening.FinalizeUpdate(updateState);
		}
		#endregion
	}

	#endregion

	#region RoofCrease2

	/// <summary>
	/// One crease of a roof section; pitch is in radians (default 45 degrees), height and overhang
	/// default to 0 and 0.5.
	/// </summary>
	internal class RoofCrease2 : ICloneable
	{
		#region fields
		private double height;
		private double pitch;
		private double overhang;
		#endregion

		#region construction and destruction
		public RoofCrease2()
		{
			height = 0;
			pitch = Util.DegreesToRadians(45.0);
			overhang = 0.5;
		}

		public RoofCrease2(RoofCrease2 source)
		{
			height = source.height;
			pitch = source.pitch;
			overhang = source.overhang;
		}
		#endregion
	
		#region ICloneable Members
		public virtual object Clone()
		{
			return new RoofCrease2(this);
		}
		#endregion

		#region properties
		public double Height
		{
			get { return height; }
			set { height = value; }
		}

		public double Pitch
		{
			get { return pitch; }
			set { pitch = value; }
		}

		public virtual double Overhang
		{
			get { return overhang; }
			set { overhang = value; }
		}
		#endregion
	}

	#endregion

	#region RoofStyle

	/// <summary>
	/// Owns its sections and deep-copies them on clone; thickness defaults are 0.08 for cladding
	/// and 0.24 for construction.
	/// </summary>
	internal class RoofStyle : ICloneable
	{
		#region fields
		private readonly List<RoofSectionInfo> sections;
		private double claddingThickness = 0.08;
		private double constructionThickness = 0.24;
		#endregion

		#region construction and destruction
		public RoofStyle()
		{
			sections = new List<RoofSectionInfo>(4);
		}

		public RoofStyle(RoofStyle source)
		{
			sections = new List<RoofSectionInfo>(source.sections.Count);
			foreach (RoofSectionInfo section in source.sections)
				sections.Add((RoofSectionInfo)section.Clone());

			claddingThickness = source.claddingThickness;
			constructionThickness = source.constructionThickness;
		}
		#endregion

		#region ICloneable Members
		public object Clone()
		{
			return new RoofStyle(this);
		}
		#endregion

		#region properties
		public List<RoofSectionInfo> Sections
		{
			get { return sections; }
		}

		public double CladdingThickness
		{
			get { return claddingThickness; }
			set { claddingThickness = value; }
		}

		public double ConstructionThickness
		{
			get { return constructionThickness; }
			set { constructionThickness = value; }
		}
		#endregion

		#region methods
		/// <summary>
		/// Classifies each section by its crease count, using the lowest crease height found across
		/// all sections as the reference.
		/// </summary>
		public void DetermineSectionTypes()
		{
			double minHeight = double.MaxValue;
			double maxHeight = double.MinValue;
			foreach (RoofSectionInfo section in sections)
			{
				foreach (RoofCrease2 creaseData in section.Creases)
				{
					if (creaseData.Height < minHeight)
						minHeight = creaseData.Height;
					if (creaseData.Height > maxHeight)
						maxHeight = creaseData.Height;
				}
			}
			foreach (RoofSectionInfo section in sections)
			{
				// Counts other than 1, 2 or 3 match no case and keep their current Type.
				switch (section.Creases.Count)
				{
					case 1:
						// A single crease with pitch near 90 degrees (PI/2) is a flat side;
						// otherwise a crease more than 0.8 above the lowest is a vertical side,
						// e.g. with the lowest at 0.0 a crease at 1.0 gives VerticalSide and one
						// at 0.5 gives Unknown.
						if (Util.NearEqual(section.Creases[0].Pitch, Math.PI / 2.0))
							section.Type = RoofSectionType.FlatSide;
						else if (section.Creases[0].Height > minHeight + 0.8)
							section.Type = RoofSectionType.VerticalSide;
						else
							section.Type = RoofSectionType.Unknown;
						break;

					case 2:
						// With two creases only the second crease's pitch decides: near 90 degrees
						// is Plain, anything else Gable.
						if (Util.NearEqual(section.Creases[1].Pitch, Math.PI / 2.0))
							section.Type = RoofSectionType.Plain;
						else
							section.Type = RoofSectionType.Gable;
						break;

					case 3:
						section.Type = RoofSectionType.True;
						break;
				}
			}
		}

		/// <summary>
		/// Copies by position: section j and crease i go into
		/// roofProps.RoofSections[j].RoofCreases[i], so the target must already hold at least as
		/// many sections and creases as this style.
		/// </summary>
		public void ApplyDataToRoofProps(RoofStyleBaseProperties roofProps)
		{
			for (int j = 0; j < sections.Count; ++j)
			{
				RoofSection section = roofProps.RoofSections[j];
				RoofSectionInfo sectionData = sections[j];
				section.Type = sectionData.Type;
				for (int i = 0; i < sectionData.Creases.Count; ++i)
				{
					RoofCrease creaseProps = section.RoofCreases[i];
					RoofCrease2 creaseData = sectionData.Creases[i];
					creaseProps.Height = creaseData.Height;
					creaseProps.Pitch = creaseData.Pitch;
					creaseProps.Overhang = creaseData.Overhang;
				}
			}
		}
		#endregion
	}

	#endregion

	#region RoofSectionInfo

	/// <summary>
	/// A section's type and its ordered creases; the type stays Unknown until DetermineSectionTypes
	/// or a caller sets it.
	/// </summary>
	internal class RoofSectionInfo : ICloneable
	{
		#region fields
		private RoofSectionType type;
		private readonly List<RoofCrease2> creases;
		private double overhang = 0.5;
		private RoofStyle parent;
		#endregion

		#region construction and destruction
		public RoofSectionInfo()
		{
			type = RoofSectionType.Unknown;
			creases = new List<RoofCrease2>(1);
		}

		public RoofSectionInfo(RoofSectionInfo source)
		{
			type = source.type;
			creases = new List<RoofCrease2>();
			foreach (RoofCrease2 creaseData in source.creases)
				creases.Add((RoofCrease2)creaseData.Clone());
		}
		#endregion
	
		#region ICloneable Members
		public virtual object Clone()
		{
			return new RoofSectionInfo(this);
		}
		#endregion

		#region properties
		public RoofSectionType Type
		{
			get { return type; }
			set { type = value; }
		}

		public List<RoofCrease2> Creases
		{
			get { return creases; }
		}

		public double Overhang
		{
			get { return overhang; }
			set { overhang = value; }
		}

		public RoofStyle Parent
		{
			get { return parent; }
			set { parent = value; }
		}
		#endregion
	}

	#endregion

	#region WallSegmentFinish

	/// <summary>
	/// Addresses one segment of one wall side by two indices and applies line colour, pen style and
	/// textures to it and, when the segment references a room with a floor, to that floor.
	/// </summary>
	internal class WallSegmentFinish : ITagPart
	{
		#region fields
		/// <summary>
		/// Wall side index, exposed as WallSideIndex and valid from 0 to 3; -1 until set, which
		/// fails every range check.
		/// </summary>
		private int lineStyleIndex = -1;
		/// <summary>
		/// Index into that side's Segments, exposed as WallSegmentIndex; -1 until set.
		/// </summary>
		private int visuMatIndex = -1;
		private Color lineColor = Color.Black;
		private PenStyle lineStyle;
		private TextureMapping txProps;
		private TextureMapping floorTxProps;
		private int roomID;
		#endregion

		#region construction and destruction
		public WallSegmentFinish()
		{
		}

		public WallSegmentFinish(WallSegmentFinish source) : base(source)
		{
			lineStyleIndex = source.lineStyleIndex;
			visuMatIndex = source.visuMatIndex;
			lineColor = source.lineColor;
			lineStyle = source.lineStyle;
			txProps = new TextureMapping(source.txProps);
			floorTxProps = new TextureMapping(source.floorTxProps);
		}
		#endregion
	
		#region ICloneable Members
		public override object Clone()
		{
			return new WallSegmentFinish(this);
		}
		#endregion

		#region properties
		public int WallSegmentIndex
		{
			get { return visuMatIndex; }
			set { visuMatIndex = value; }
		}

		public int WallSideIndex
		{
			get { return lineStyleIndex; }
			set { lineStyleIndex = value; }
		}

		public Color LineColor
		{
			get { return lineColor; }
			set { lineColor = value; }
		}

		public PenStyle LinePen
		{
			get { return lineStyle; }
			set { lineStyle = value; }
		}

		public TextureMapping SegmentTexProps
		{
			get { return txProps; }
			set { txProps = value; }
		}

		public TextureMapping FloorTexProps
		{
			get { return floorTxProps; }
			set { floorTxProps = value; }
		}

		public int RoomID
		{
			get { return roomID; }
			set { roomID = value; }
		}
		#endregion
	
		#region methods
		/// <summary>
		/// Checks that the side index lies in 0 to 3 and the segment index lies within that side's
		/// Segments; GetWallSegment indexes without these checks, so callers rely on this one.
		/// </summary>
		public bool HasValidSegmentIndex(BaseWall parentWall)
		{
			if (parentWall == null)
				return false;
			if ((lineStyleIndex < 0) || (lineStyleIndex > 3))
				return false;
			if ((visuMatIndex < 0) || (visuMatIndex >= parentWall.WallSides[lineStyleIndex].Segments.Count))
				return false;

			return true;
		}

		public WallSegment GetWallSegment(BaseWall parentWall)
		{
			if (parentWall == null)
				return null;
			return parentWall.WallSides[lineStyleIndex].Segments[visuMatIndex];
		}

		public override void Evaluate(ImportContext importData, AECProperties aecProps)
		{
			// Does nothing when the element has no materials, its parent is not a wall, or either
			// index is out of range.
			if ((importData == null) || (aecProps == null) || (aecProps.Materials.Count == 0))
				return;

			BaseWall wall = aecProps.Parent as BaseWall;
			if (wall == null)
				return;

			if ((lineStyleIndex < 0) || (lineStyleIndex > 3))
				return;

			WallSide side = wall.WallSides[lineStyleIndex];

			if ((visuMatIndex < 0) || (visuMatIndex >= side.Segments.Count))
				return;

			WallSegment segment = side.Segments[visuMatIndex];
			// Face line properties sit two below the segment's material ID, e.g. MatID 5 uses
			// WallFaceLineProps[3]; MatIDs below 2 get no line styling.
			int propsID = segment.MatID - 2;
			if ((propsID >= 0) && (propsID < wall.Props.WallFaceLineProps.Count))
			{
				LineProperties lineProps = wall.Props.WallFaceLineProps[propsID];
				lineProps.LineColor = lineColor;
				lineProps.PenStyle = lineStyle;
			}

			// The mapping's material index is set from the segment before Evaluate, since
			// TextureMapping starts at -1 and skips out-of-range indices.
			txProps.MatIndex = segment.MatID;
			txProps.Evaluate(importData, aecProps);

			BRoom room = segment.Reference as BRoom;
			if ((room != null) && (room.Floor != null))
			{
				TextureMapping floorProps = this.FloorTexProps;
				// Floor textures always go to material 0 of the floor properties.
				floorProps.MatIndex = 0;
				floorProps.Evaluate(importData, room.Floor.FloorProps);
			}
		}
		#endregion
	}

	#endregion

	#region TextureMapping

	/// <summary>
	/// Texture settings for one material slot, read from a binary record; Evaluate assigns the
	/// texture found by TexIndex and copies the texture transform into the slot given by MatIndex.
	/// </summary>
	internal class TextureMapping : ITagPart
	{
		#region fields
		/// <summary>
		/// -1 until MatIndex is set, which makes Evaluate skip both the material and the transform
		/// list.
		/// </summary>
		private int matIndex = -1;
		private bool textured = true;
		private bool mixColorAndTexture;
		private Color matColor = Color.White;
		private bool useTexDims;
		private int texIndex;
		private readonly Transform3D texTransform = new Transform3D();
		#endregion

		#region construction and destruction
		public TextureMapping()
		{
		}

		public TextureMapping(BinaryReader reader)
		{
			ReadFromStream(reader);
		}

		public TextureMapping(TextureMapping source) : base(source)
		{
			textured = source.textured;
			mixColorAndTexture = source.mixColorAndTexture;
			matColor = source.matColor;
			useTexDims = source.useTexDims;
			texIndex = source.texIndex;
			texTransform.CopyValuesFrom(source.texTransform);
		}
		#endregion
	
		#region ICloneable Members
		public override object Clone()
		{
			return new TextureMapping(this);
		}
		#endregion

		#region properties
		public int MatIndex
		{
			get { return matIndex; }
			set { matIndex = value; }
		}

		public bool Textured
		{
			get { return textured; }
		}

		public bool MixColorAndTexture
		{
			get { return mixColorAndTexture; }
		}

		public Color Color
		{
			get { return matColor; }
		}
		
		public bool UseTexDimensions
		{
			get { return useTexDims; }
		}

		public int TexIndex
		{
			get { return texIndex; }
			set { texIndex = value; }
		}
		
		public Transform3D TexTransform
		{
			get { return texTransform; }
		}

		public Transform3D TextureTransformation
		{
			get { return texTransform; }
		}
		#endregion

		#region methods
		/// <summary>
		/// Reads a fixed record: two flags, a float colour, U and V scale, angle, eight skipped
		/// bytes, a texture-dimensions flag, the texture ID and an X/Y offset; an unreadable stream
		/// leaves all fields as they were.
		/// </summary>
		public void ReadFromStream(BinaryReader reader)
		{
			if ((reader == null) || (!reader.BaseStream.CanRead))
				return;

			textured = reader.ReadBoolean();
			mixColorAndTexture = reader.ReadBoolean();
			matColor = AcpChunkFile.ReadColorFloat(reader);
			float scaleU = reader.ReadSingle();
			float scaleV = reader.ReadSingle();
			float angle = reader.ReadSingle();
			reader.BaseStream.Position += 4;
			reader.BaseStream.Position += 4;
			useTexDims = reader.ReadBoolean();
			texIndex = reader.ReadInt32();
			
			float offsetX = reader.ReadSingle();
			float offsetY = reader.ReadSingle();

			// Rebuilt as scale, then rotation, then offset; scales are inverted, so a stored U
			// scale of 2.0 becomes a factor of 0.5.
			texTransform.Reset();
			texTransform.Scale(
				1.0 / Util.Round(scaleU),
				1.0 / Util.Round(scaleV)
				);
			texTransform.Rotate(Util.Round(angle));
			texTransform.Move(
				Util.Round(offsetX),
				Util.Round(offsetY)
				);
		}

		public override void Evaluate(ImportContext importData, AECProperties aecProps)
		{
			if ((importData == null) || (aecProps == null))
				return;

			// Opening objects take a separate path: every visualization material that already has
			// a texture gets the texture found by texIndex, and the method returns without
			// touching transforms or reading the textured flag.
			OpeningObjectProperties openObjProps = aecProps as OpeningObjectProperties;
			if (openObjProps != null)
			{
				BaseOpeningObject openObj = openObjProps.Parent as BaseOpeningObject;
				if (openObj == null)
					return;

				foreach (IMaterial visMat in openObj.VisualizationMaterials)
				{
					if ((visMat != null) && (visMat.HasTexture))
					{
						TextureReference txRecord = importData.FindTextureById(texIndex);
						if ((txRecord != null) && (txRecord.Texture != null))
							visMat.BaseTexture = txRecord.Texture;
					}
				}

				return;
			}

			// For other elements the texture goes only to the material at matIndex and only when
			// the record is textured; a missing texture or visualization material leaves it
			// unchanged.
			if ((matIndex >= 0) && (matIndex < aecProps.Materials.Count))
			{
				IAECMaterial mat = aecProps.Materials[matIndex];
				if (this.textured)
				{
					TextureReference txRecord = importData.FindTextureById(texIndex);
					if ((txRecord != null) && (txRecord.Texture != null) && 
						(mat.VisuMaterial != null))
						mat.VisuMaterial.BaseTexture = txRecord.Texture;
				}
			}
										
			// The transform is copied even when the record is not textured, as long as matIndex is
			// within the transform list.
			Transform3DList txTransList = aecProps.TextureTransformList;
			if ((txTransList != null) && (matIndex >= 0) && (matIndex < txTransList.Count))
				txTransList[matIndex].CopyValuesFrom(this.texTransform);
		}
		#endregion
	}

	#endregion

	#region TextureReference

	/// <summary>
	/// Maps a texture ID from the import to a file name, tracks whether that file exists and holds
	/// the loaded texture; as an IReplaceableItem it lets the user choose another file.
	/// </summary>
	internal class TextureReference : ICloneable, IReplaceableItem
	{
		#region fields
		private readonly int id;
		private string fileName;
		private bool fileExists;
		private ITexture texture;
		#endregion

		#region construction and destruction
		public TextureReference(int id, string fileName)
		{
			this.id = id;

			// Names containing '>' keep only the text after the first '>', behind
			// GlobalConfig.RelativePathAsteriskChar and a backslash, e.g. "lib>wood\oak.jpg" keeps
			// "wood\oak.jpg".
			int cutPos = fileName.IndexOf('>');
			if (cutPos >= 0)
			{
				cutPos += 1;
				this.fileName = GlobalConfig.RelativePathAsteriskChar + @"\" +
					fileName.Substring(cutPos, fileName.Length - cutPos);
			}
			else
				this.fileName = fileName;
		}

		public TextureReference(TextureReference source)
		{
			id = source.id;
			fileName = source.fileName;
			fileExists = source.fileExists;
			texture = source.texture;
		}
		#endregion
	
		#region ICloneable Members
		public object Clone()
		{
			return new TextureReference(this);
		}
		#endregion

		#region IReplaceableItem Members

		public string Text
		{
			get { return fileName; }
		}

		public bool IsMissing
		{
			get { return !fileExists; }
		}

		/// <summary>
		/// Opens a texture file dialog, preselecting the current file when it resolves to an
		/// existing path; on OK stores the choice relative to the texture default paths when
		/// possible, otherwise as chosen, and returns true. Only the name changes; FileExists and
		/// Texture keep their values until CheckExistence or LoadTexture run again.
		/// </summary>
		public bool ReplaceItem(object parent, int index)
		{
			IORegister ioregTexture = IOManager.IORegistry[CyFileType.Texture];
			if (ioregTexture == null)
				return false;

			CyOpenFileDialog openDlg = new CyOpenFileDialog(CyFileType.Texture);
			string absFileName = ioregTexture.DefaultPaths.GetAbsolutePath(fileName);
			if ((!string.IsNullOrEmpty(absFileName)) && (File.Exists(absFileName)))
				openDlg.InitialFile = absFileName;

			if (DialogResult.OK == openDlg.ShowDialog(Application.MDIWindow))
			{
				string relFileName = ioregTexture.DefaultPaths.GetRelativePath(openDlg.ChosenFile);
				fileName = (relFileName != null) ? relFileName : openDlg.ChosenFile;
				return true;
			}

			return false;
		}
		#endregion

		#region properties
		public int ID
		{
			get { return id; }
		}

		public string FileName
		{
			get { return fileName; }
			set { fileName = value; }
		}

		public bool FileExists
		{
			get { return fileExists; }
		}

		public ITexture Texture
		{
			get { return texture; }
		}
		#endregion

		#region methods
		/// <summary>
		/// Relative names are resolved against the texture paths in application settings; an empty
		/// result counts as missing.
		/// </summary>
		public void CheckExistence()
		{
			fileExists = false;
			string absFileName = fileName;
			if (PathListItem.IsRelativePath(fileName))
				absFileName = Application.Settings.Path.TexturePaths.GetAbsolutePath(fileName);
			if (!string.IsNullOrEmpty(absFileName))
				fileExists = File.Exists(absFileName);
		}

		/// <summary>
		/// Calling this again only logs a warning and then replaces the held texture with a newly
		/// loaded one.
		/// </summary>
		public void LoadTexture()
		{
			if (texture != null)
				Logging.Log(this, "LoadTexture", "Texture already loaded!", LoggingType.Warning);
			
			string absFileName = fileName;
			if (PathListItem.IsRelativePath(fileName))
				absFileName = Application.Settings.Path.TexturePaths.GetAbsolutePath(fileName);
			
			texture = SceneManager.LoadTexture(absFileName);
		}
		#endregion
	}

	#endregion
}
