/*
 * Rebuilds a chunked binary project as building model objects in a Document: buildings with their
 * stories and walls, and per building the roofs, dormers, stairs, ceilings, holes, supports,
 * chimneys, bearers, guides, texts, openings, object links and room labels. Most Import methods
 * find one chunk at a base id plus 0x10 * buildingIndex, open a BinaryReader on it and walk a
 * counted list of size-prefixed records. After each record they seek to an offset worked out from
 * the record start, so fields that are skipped or only partly read do not shift the next record.
 * Story and foil ids in the records are resolved through the shared Context, and holes, openings
 * and room labels attach to walls, ceilings, roofs or rooms already in the document. Imported
 * coordinates are shifted by Origin, and many objects get an ObjectTag with texture, finish or
 * placement data and raise Context.PostProcessObjectsCount.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Reflection;

using Torvolio.PlugIns.AcpLoader;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.Elements.Roof;
using IxreTia = FenviVan.MelvaTix.IxreTia;
using AcpImport.Elements;

namespace DoorDialogs
{
    /// <summary>
    /// Chunk lookup (LocateChunk), the chunk-id constants and the static record helpers
    /// (ReadVector2, ReadFixedString, the record-size checks and skips) come from AcpChunkFile. No
    /// reader is kept open between calls: each method opens its own chunk and closes it in a
    /// finally block.
    /// </summary>
    internal class ProjectImporter : AcpChunkFile
    {
        /// <summary>
        /// Optional; when set, ReadStory raises OverallValue by one for each wall it reads and
        /// rewrites OverallText as "text (value/maximum)".
        /// </summary>
        internal CyProgressDialog ProgressDialog = null;
        /// <summary>
        /// Shared import state: chosen buildings and stories, origin, story and foil lookup by id,
        /// texture list, object list, warnings and the post-process counter. Every public method
        /// except ImportObjects and ValidateRecordStream returns false when it is null;
        /// ImportObjects passes it on to ReadObject, which then reads nothing.
        /// </summary>
        internal ImportContext Context = null;

        /// <summary>
        /// CreateOpening lowercases object file names from the records and then replaces this
        /// extension with CygExtension, so "Win01.ACO" becomes "win01.cyg". LoadTextures drops
        /// texture keys that contain the same text.
        /// </summary>
        private const string AcoExtension = ".aco";
        private const string CygExtension = ".cyg";

        /// <summary>
        /// CreateOpening prefixes the converted object file name with this folder; the combined
        /// path counts as relative, so it is resolved through the default paths of the matching
        /// file category when that category exists.
        /// </summary>
        private const string CadvillaFolder = @"*\cadvilla\";

        /// <summary>
        /// Lower limit for window construction heights in CreateOpening; each of the four
        /// recognised layouts raises, for example, a read height of 0.18 to 0.25.
        /// </summary>
        private const double MinimumWindowHeight = 0.25;

        /// <summary>
        /// Same value as the 0x10000 limit that ImportStairs, ImportCeilings and ImportChimneys
        /// compare record sizes against before reading a record.
        /// </summary>
        private const Int32 MaxRecordSize = 65536;

        /// <summary>
        /// Accepted sizes for the fixed part of a ceiling record. A size not in the list makes
        /// ImportCeilings search ahead for one that is, to find the next record start again.
        /// </summary>
        private readonly Int32[] CeilingRecordSizes = new Int32[] { 0xd5, 0xd9 };
        /// <summary>
        /// Accepted chimney record sizes, used by ImportChimneys in the same validate-then-search
        /// way as the ceiling sizes.
        /// </summary>
        private readonly Int32[] ChimneyRecordSizes = new Int32[] { 0x60, 0x7c, 0x98, 160 };
        /// <summary>
        /// Accepted stair record sizes. Both 161 and 0xad (173) reach the 0x99 and 0xa1 thresholds
        /// that ImportStairs uses to decide whether the extra trailing fields are present.
        /// </summary>
        private readonly Int32[] StairRecordSizes = new Int32[] { 161, 0xad };

        /// <summary>
        /// Creates one BBuilding for each chosen entry of the building table and reads the chosen
        /// stories into it. Returns false when the document, Context, ProjectInfo, table chunk or
        /// environment is missing, and true otherwise, even if some story failed to load.
        /// </summary>
        internal Boolean ImportBuildings(Torvolio.CyCore.Document document)
        {
            if (document == null || this.Context == null || this.Context.ProjectInfo == null)
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag1C0000);
            if (chunk == null)
            {
                return false;
            }
            BEnvironment environment = AECManager.GetEnvironment(document);
            if (environment == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                // Table header: the building count sits at offset 8 and is followed by 4 bytes and
                // a block of count 4-byte entries. The loop skips that block whole and then starts
                // at the first building record.
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                reader.BaseStream.Position += count * 4;
                for (Int32 i = 0; i < count; i++)
                {
                    // Each building record is 8 bytes, the name length, the data size, 12 more
                    // bytes, the name, then dataSize bytes of data.
                    reader.BaseStream.Position += 8L;
                    Int32 nameLength = reader.ReadInt32();
                    Int32 dataSize = reader.ReadInt32();
                    reader.BaseStream.Position += 12L;
                    String name = AcpChunkFile.ReadFixedString(reader, nameLength);
                    reader.BaseStream.Position += dataSize;
                    // The record has already been fully consumed above, so a building left out by
                    // the selection still moves the stream on to the next record.
                    if (this.Context.ProjectInfo.IsChildChosen(i))
                    {
                        // The building is inserted on the environment foil and registered with the
                        // environment before its stories are read. ReadStory inserts each story
                        // into building.Foil.
                        BBuilding building = new BBuilding(document, environment);
                        building.Props.ObjectName = name;
                        document.Insert(building, environment.Foil, Document.UndoMode.NoPermission);
                        environment.AddBuilding(building);
                        // Story chunk id is 0x40000 plus 0x10 per building index; building 2 uses
                        // 0x40020. Each sub-chunk holds one story.
                        AcpChunk storyChunk = base.LocateChunk((uint)(0x40000L + (i * 0x10L)));
                        if ((storyChunk != null) && (storyChunk.SubChunks != null))
                        {
                            for (Int32 j = 0; j < storyChunk.SubChunks.Count; j++)
                            {
                                // Children[i] is only read when it exists, and IsChildChosen(j) on
                                // it picks which stories are imported; the matching StoryEntry
                                // receives the story id and reference in ReadStory.
                                if ((i < this.Context.ProjectInfo.Children.Count) && this.Context.ProjectInfo.Children[i].IsChildChosen(j))
                                {
                                    AcpChunk child = storyChunk.SubChunks[j];
                                    // The first story that fails ends story reading for this
                                    // building only; the outer loop goes on with the next
                                    // building.
                                    if (!this.ReadStory(document, building, child, this.Context.ProjectInfo.Children[i].Children[j] as StoryEntry))
                                    {
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // There is no catch here, so an exception from the table read reaches the caller
                // after the chunk is closed. ReadStory catches its own exceptions and reports them
                // as false.
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates one roof shape per record in the building's roof chunk. Returns true when there
        /// is no chunk or reading stops on an overrun, and false only when the document, Context or
        /// environment is missing.
        /// </summary>
        internal Boolean ImportRoofs(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            // Per-building chunk id: Flag110000 plus 0x10 * buildingIndex, so building 1 reads
            // chunk Flag110000 + 0x10. The other per-building imports use the same scheme with
            // their own base ids.
            AcpChunk chunk = base.LocateChunk(Flag110000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            if (AECManager.GetEnvironment(document) == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    // Record layout: a fixed part of recordSize bytes counted from position (the
                    // size field included), then a texture id list, an optional own-texture id
                    // list, pointCount 2D outline points and styleSize bytes of roof style data.
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.BaseStream.Position += 4L;
                    // A record that claims to run past the end of the stream ends the whole chunk
                    // with a logged error; the roofs already created stay in the document.
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BStory story = this.Context.FindStoryById(reader.ReadInt32());
                    if ((story == null) || (story.CurrentFoil == null))
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    reader.ReadInt32();
                    reader.ReadInt32();
                    Int32 pointCount = reader.ReadInt32();
                    Int32 styleSize = reader.ReadInt32();
                    AcpChunkFile.ReadBool(reader);
                    Int32 ownTextureFlag = reader.ReadInt32();
                    reader.ReadInt32();
                    Int32 ownTextureCount = reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    // The remaining fixed fields are not needed; the variable data starts exactly
                    // at position + recordSize.
                    reader.BaseStream.Position = position + recordSize;
                    List<Int32> texIds = ReadIdList(reader);
                    List<Int32> ownTexIds = null;
                    // The own list is only present when both the flag and its count are positive.
                    // When it is present, it replaces texIds in ApplyRoofTextures.
                    if ((ownTextureFlag > 0) && (ownTextureCount > 0))
                    {
                        ownTexIds = ReadIdList(reader);
                    }
                    // The outline is closed and built from the next pointCount points in file
                    // coordinates; the Poly3 made from it is shifted by Origin afterwards.
                    Poly2 points = new Poly2();
                    points.Closed = true;
                    for (Int32 j = 0; j < pointCount; j++)
                    {
                        points.AddPoint(AcpChunkFile.ReadVector2(reader));
                    }
                    // The registered defaults for BaseRoofShape index 0 are used. When none are
                    // registered, a new RoofShapeProperties is created and filled by ReadDefaults.
                    var unitOutlineProps = ((RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape), 0));
                    if (unitOutlineProps == null)
                    {
                        unitOutlineProps = new RoofShapeProperties();
                        unitOutlineProps.ReadDefaults(new CyDialogDefaultsEventArgs(unitOutlineProps, false));
                    }
                    unitOutlineProps.Materials.InstantiateVisuMaterials(true);
                    // The outline is lifted to the z of the story's working plane and then
                    // translated by the full Origin, z included.
                    Poly3 shape = new Poly3(points, story.CurrentFoil.WorkingPlane.PlanePoint.z);
                    shape.Translate(this.Origin);
                    FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof = new FenviVan.MelvaTix.Elements.Roof.BaseRoofShape(document, story, shape, unitOutlineProps, false);
                    // Remembering where the style block starts lets the stream land exactly
                    // styleSize bytes later, at the next record, however much ReadRoofStyle
                    // actually consumed.
                    Int64 stylePosition = reader.BaseStream.Position;
                    RoofStyle roofStyle = ReadRoofStyle(reader);
                    reader.BaseStream.Position = stylePosition + styleSize;
                    // Style first builds the roof sections and creases, textures then go onto the
                    // Tag, and the surfaces and solid geometry are built before the roof is added
                    // to the story and the document.
                    ApplyRoofStyle(roof, shape, roofStyle);
                    ApplyRoofTextures(roof, (ownTexIds != null) ? ownTexIds : texIds);
                    roof.RebuildSurfaces(true);
                    FenviVan.MelvaTix.AECEvents.FireOnInsertBaseObject(roof, new FenviVan.MelvaTix.AECEventArgs(null, FenviVan.MelvaTix.eAECEventArgsDescription.Unknown));
                    roof.ConstructSolidGeometryEx(true, true);
                    story.AddRoof(roof);
                    document.Insert(roof, story.CurrentFoil, Document.UndoMode.NoPermission);
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates dormers from the building's dormer chunk and sets each one into the roof surface
        /// found below its first point. Records with an unknown story, an unsupported kind or no
        /// roof surface below them produce no dormer.
        /// </summary>
        internal Boolean ImportDormers(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag290000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            if (AECManager.GetEnvironment(document) == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    // totalSize is counted from the record start and covers the fixed part plus
                    // the trailing skip and texture blocks, so the next record always starts at
                    // position + totalSize.
                    Int32 totalSize = reader.ReadInt32();
                    if ((position + (recordSize + totalSize)) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BStory story = this.Context.FindStoryById(reader.ReadInt32());
                    if ((story == null) || (story.CurrentFoil == null))
                    {
                        reader.BaseStream.Position = position + totalSize;
                        continue;
                    }
                    reader.ReadInt32();
                    Int32 dormerKind = reader.ReadInt32();
                    reader.ReadInt32();
                    Int32 pointCount = reader.ReadInt32();
                    // The capacity is clamped to 0..12, so a count of -3 gives 0 and a count of 20
                    // gives 12; a bad count can neither throw here nor allocate a large list.
                    List<Vector2> dormerPoints = new List<Vector2>(Math.Max(0, Math.Min(pointCount, 12)));
                    // The point area has twelve slots. Each of the first pointCount slots yields a
                    // point shifted by Origin's x and y, and each remaining slot skips one double.
                    for (Int32 j = 0; j < 12; j++)
                    {
                        if (j < pointCount)
                        {
                            Vector2 point = AcpChunkFile.ReadVector2(reader);
                            point.Translate(new Vector2(this.Origin));
                            dormerPoints.Add(point);
                        }
                        else
                        {
                            AcpChunkFile.SkipDouble(reader);
                        }
                    }
                    reader.ReadSingle();
                    reader.ReadSingle();
                    AcpChunkFile.SkipBytes(reader, 4);
                    Int32 skipSize = reader.ReadInt32();
                    Int32 textureFlag = reader.ReadInt32();
                    Int32 textureCount = reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    // Fixed parts longer than 160 bytes carry one more int before the end of the
                    // fixed part.
                    if (recordSize > 160)
                    {
                        reader.ReadInt32();
                    }
                    // After the fixed part come skipSize bytes that are passed over, and then the
                    // texture id list when both the flag and the count are positive.
                    reader.BaseStream.Position = position + recordSize;
                    AcpChunkFile.SkipBytes(reader, skipSize);
                    List<Int32> texIds = null;
                    if ((textureFlag > 0) && (textureCount > 0))
                    {
                        texIds = ReadIdList(reader);
                    }
                    // The stream is moved to the next record before the kind is checked, so the
                    // continue for an unsupported kind needs no seek of its own.
                    reader.BaseStream.Position = position + totalSize;
                    eDormerTypes style;
                    // Kinds 0 to 6 map to Simple, Hipped, Gabled, Eyebrow, Trapez, Arched and
                    // Arched3. Any other value adds a warning and drops the dormer.
                    if (dormerKind == 0)
                    {
                        style = eDormerTypes.Simple;
                    }
                    else if (dormerKind == 1)
                    {
                        style = eDormerTypes.Hipped;
                    }
                    else if (dormerKind == 2)
                    {
                        style = eDormerTypes.Gabled;
                    }
                    else if (dormerKind == 3)
                    {
                        style = eDormerTypes.Eyebrow;
                    }
                    else if (dormerKind == 4)
                    {
                        style = eDormerTypes.Trapez;
                    }
                    else if (dormerKind == 5)
                    {
                        style = eDormerTypes.Arched;
                    }
                    else if (dormerKind == 6)
                    {
                        style = eDormerTypes.Arched3;
                    }
                    else
                    {
                        this.Context.AddWarning(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strDormerType7NotSupported"), true);
                        continue;
                    }
                    // List order matters: the dormer shape properties sit at index 0, which is
                    // what PropsIndex 0 in ApplyDormerTextures refers to. Then each WallLocation
                    // adds one wall entry and one layout entry, in enum order.
                    BasePropertiesCollList properties = new BasePropertiesCollList();
                    var specialProps = Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape), (Int32)style, typeof(DormerShapeProperties)) as DormerShapeProperties;
                    if (specialProps == null)
                    {
                        specialProps = new DormerShapeProperties(style);
                        specialProps.ReadDefaults(new CyDialogDefaultsEventArgs(specialProps, false));
                    }
                    // Properties without materials get default ones before they are instanced, so
                    // later texture mappings by material index have something to target.
                    if (specialProps.Materials.Count == 0)
                    {
                        specialProps.CreateDefaultMaterials();
                    }
                    specialProps.Materials.InstantiateVisuMaterials(true);
                    properties.Add(specialProps);
                    foreach (WallLocation location in Enum.GetValues(typeof(WallLocation)))
                    {
                        var wallProps = Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape), (Int32)location, typeof(Torvolio.CaltaRa.Elements.Wall.BaseWallProperties)) as Torvolio.CaltaRa.Elements.Wall.BaseWallProperties;
                        if (wallProps == null)
                        {
                            wallProps = new Torvolio.CaltaRa.Elements.Wall.BaseWallProperties(typeof(BaseDormer), (Int32)location, false);
                            wallProps.ReadDefaults(new CyDialogDefaultsEventArgs(wallProps, false));
                        }
                        if (wallProps.Materials.Count == 0)
                        {
                            wallProps.CreateDefaultMaterials();
                        }
                        wallProps.Materials.InstantiateVisuMaterials(true);
                        properties.Add(wallProps);
                        Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties layerProps = Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape), (Int32)location, typeof(Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties)) as Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties;
                        if (layerProps == null)
                        {
                            layerProps = new Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties(typeof(BaseDormer), (Int32)location, false);
                            layerProps.ReadDefaults(new CyDialogDefaultsEventArgs(layerProps, false));
                        }
                        if (layerProps.Materials.Count == 0)
                        {
                            layerProps.CreateDefaultMaterials();
                        }
                        layerProps.Materials.InstantiateVisuMaterials(true);
                        properties.Add(layerProps);
                    }
                    List<Torvolio.CaltaRa.Elements.Roof.AECRoofSurface> roofSurfaces = new List<Torvolio.CaltaRa.Elements.Roof.AECRoofSurface>();
                    Torvolio.CaltaRa.Elements.Roof.RoofSection parentRoofSection = null;
                    var type = typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape);
                    // Candidate surfaces are the BaseRoofSurface objects on the story foil that
                    // have roof surface data and no BaseDormerShape parent, so the pick cannot
                    // land on another dormer's roof.
                    foreach (Torvolio.CyCore.IBaseObject baseObject in ((Torvolio.CyCore.BGroup)story.CurrentFoil).BaseObjectList)
                    {
                        var roofSurface = (Torvolio.CyCore.BaseObject)baseObject as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
                        if (roofSurface != null && ((Torvolio.CaltaRa.Elements.AECElement)roofSurface).FindParent(type) == null && ((Torvolio.CaltaRa.Elements.Roof.AECRoofSurface)roofSurface).RoofSurface != null)
                        {
                            roofSurfaces.Add((Torvolio.CaltaRa.Elements.Roof.AECRoofSurface)roofSurface);
                        }
                    }
                    // A ray starts 1000 units above the first dormer point and points straight
                    // down; the roof surface it hits supplies the parent roof section.
                    Ray ray = new Ray(new Vector3(dormerPoints[0], 1000.0), Vector3.negativeUnitZ);
                    Vector3 hitPoint = new Vector3();
                    var first = FenviVan.MelvaTix.Elements.Roof.BaseRoofShape.PickRoofSurface(roofSurfaces, ray, ref hitPoint);
                    if (first != null)
                    {
                        parentRoofSection = first.ParentRoofSectionData;
                    }
                    if (parentRoofSection != null)
                    {
                        // The first point is expressed in the frame of the section's reference
                        // edge: translate so that the edge start becomes the origin, then rotate
                        // by the edge's Atan2(dy, dx) angle. An edge running along +y gives an
                        // angle of π/2.
                        Line3 referenceEdge = parentRoofSection.ReferenceEdge;
                        Vector3 edgeDirection = referenceEdge.p2 - referenceEdge.p1;
                        Matrix34 offsetMatrix = Matrix34.Translation(-referenceEdge.p1.x, -referenceEdge.p1.y, -referenceEdge.p1.z) * Matrix34.RotationZ(Util.Atan2(edgeDirection.y, edgeDirection.x));
                        Vector2 localPosition = offsetMatrix.MultPointUV(dormerPoints[0].x, dormerPoints[0].y, 0.0);
                        specialProps.IsCursoring = false;
                        specialProps.ParentSection = parentRoofSection;
                        specialProps.LocalPosition = localPosition;
                        // Width is the distance between the first two dormer points; (0,0) and
                        // (1.2,0) give 1.2.
                        specialProps.Width = dormerPoints[0].GetDistanceTo(dormerPoints[1]);
                        var dormer = new FenviVan.MelvaTix.Elements.Roof.BaseDormerShape(document, parentRoofSection, false, properties);
                        dormer.CreateShapeStructure();
                        var section = dormer.GetSectionElement(parentRoofSection);
                        // The dormer goes into the roof and the document only when a section
                        // element for the parent section exists. ApplyDormerTextures runs in
                        // either case and does nothing when texIds is null.
                        if (section != null)
                        {
                            dormer.InsertIntoRoof(section);
                            document.Insert(dormer, story.CurrentFoil, Document.UndoMode.NoPermission);
                        }
                        ApplyDormerTextures(dormer, texIds);
                    }
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates stairs, with their labels, from the building's stair chunk. Kinds 12, 13,
        /// negative kinds and kinds above 15 are skipped with a warning.
        /// </summary>
        internal Boolean ImportStairs(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag100000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    // When the size is not one of StairRecordSizes, SeekValidRecordSize searches
                    // ahead within 0x20; if it finds an accepted size, the record start becomes 4
                    // bytes before where the search stopped.
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, this.StairRecordSizes))
                    {
                        recordSize = AcpChunkFile.SeekValidRecordSize(reader, this.StairRecordSizes, 0x20);
                        if (AcpChunkFile.IsValidRecordSize(recordSize, this.StairRecordSizes))
                        {
                            position = reader.BaseStream.Position - 4L;
                        }
                    }
                    // A negative size ends the loop, and a size above 0x10000 abandons the chunk
                    // with true; both leave the stairs already created in place.
                    if (recordSize < 0)
                    {
                        break;
                    }
                    if (recordSize > 0x10000L)
                    {
                        return true;
                    }
                    reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BStory story = this.Context.FindStoryById(reader.ReadInt32());
                    if ((story == null) || (story.CurrentFoil == null))
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    reader.ReadInt32();
                    // A stair record has three parts: the fixed part (recordSize), a texture block
                    // (textureSize) and a detail block (detailSize). For position 12, recordSize
                    // 161, textureSize 20 and detailSize 1000, the next record starts at 1193.
                    Int32 textureSize = reader.ReadInt32();
                    AcpChunkFile.ReadBool(reader);
                    Int32 stairKind = reader.ReadInt32();
                    Vector2 start = AcpChunkFile.ReadVector2(reader);
                    Vector2 middle = AcpChunkFile.ReadVector2(reader);
                    Vector2 end = AcpChunkFile.ReadVector2(reader);
                    reader.BaseStream.Position += 5L;
                    Int32 detailSize = reader.ReadInt32();
                    // Supported kinds are 0 to 11, 14 and 15. An unsupported stair is skipped as a
                    // whole, all three parts included.
                    if ((stairKind < 0) || (stairKind == 12) || (stairKind == 13) || (stairKind > 15))
                    {
                        if (stairKind == 12)
                        {
                            this.Context.AddWarning(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strStairType12NotSupported"));
                        }
                        else if (stairKind == 13)
                        {
                            this.Context.AddWarning(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strStairType13NotSupported"));
                        }
                        else
                        {
                            this.Context.AddWarning(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strStairTypeUnknownNotSupported"));
                        }
                        reader.BaseStream.Position = ((position + recordSize) + textureSize) + detailSize;
                    }
                    else
                    {
                        Double angle;
                        TextData data = AcpChunkFile.ReadTextAndRotation(reader, out angle);
                        Vector2 offset = AcpChunkFile.ReadVector2(reader);
                        Boolean autoPlace = AcpChunkFile.ReadBool(reader);
                        AcpChunkFile.ReadBool(reader);
                        AcpChunkFile.ReadBool(reader);
                        // The 0x99 and 0xa1 thresholds decide whether one, and then two more,
                        // trailing fields exist in the fixed part.
                        if (recordSize >= 0x99L)
                        {
                            reader.ReadInt32();
                        }
                        if (recordSize >= 0xa1L)
                        {
                            AcpChunkFile.ReadBool(reader);
                            reader.ReadInt32();
                        }
                        // The texture id list starts right after the fixed part. ReadStairDetails
                        // then goes on from wherever the list ends.
                        reader.BaseStream.Position = position + recordSize;
                        List<Int32> texIds = ReadIdList(reader);
                        Torvolio.CaltaRa.Elements.Stair.BaseStairProperties props = (Torvolio.CaltaRa.Elements.Stair.BaseStairProperties)Application.BaseProps.FindBaseProperties(typeof(BaseStair), 0);
                        if (props == null)
                        {
                            props = new Torvolio.CaltaRa.Elements.Stair.BaseStairProperties(typeof(BaseStair), 0);
                            props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
                        }
                        props.Materials.InstantiateVisuMaterials(true);
                        // The stair is set up on a Clone of the registered properties.
                        // SetStairInputPolygon has to run before ReadStairDetails, because for
                        // kinds 14 and 15 ReadStairPolygon takes its base point from the first
                        // input polygon point.
                        Torvolio.CaltaRa.Elements.Stair.BaseStairProperties stairProps = (Torvolio.CaltaRa.Elements.Stair.BaseStairProperties)((CyDialogData)props).Clone();
                        this.SetStairInputPolygon(stairProps, stairKind, start, middle, end, story.CurrentFoil.WorkingPlane.PlanePoint.z);
                        ReadStairDetails(stairProps, stairKind, reader);
                        // Only straight and quarter stairs get a computed step layout: the walking
                        // line gives StairLength, and ComputeOptimumRiseToRunRatio gives steps,
                        // going and step height. If either call fails, the values already in the
                        // properties stay.
                        if ((stairProps.StairType == eStairType.Quarter) || (stairProps.StairType == eStairType.Straight))
                        {
                            StaircaseBase staircase = new StaircaseBase(stairProps);
                            if (staircase.CreateCurves(true, false))
                            {
                                stairProps.StairLength = staircase.CurveWalkingLine.Lenght;
                                Double stepHeight;
                                Double going;
                                Int32 steps;
                                if (StaircaseBase.ComputeOptimumRiseToRunRatio(stairProps.StairHeight, stairProps.StairLength, out steps, out stepHeight, out going))
                                {
                                    stairProps.StairSteps = steps;
                                    stairProps.Going = going;
                                    stairProps.StepHeight = stepHeight;
                                }
                            }
                        }
                        else
                        {
                            // Every other stair type is created with StairSteps set to 0.
                            stairProps.StairSteps = 0;
                        }
                        BaseStair stair = new BaseStair(document, story, stairProps);
                        // The tag gets room for five parts and is set before ApplyStairTextures,
                        // which adds its mappings to this same tag.
                        stair.Tag = new ObjectTag(5);
                        ApplyStairTextures(stair, texIds);
                        TextProperties textProps = new TextProperties(typeof(BStairText), 0);
                        textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));
                        textProps.Angle = angle;
                        textProps.TextData.CopyValuesFrom(data);
                        textProps.CreateFontObject();
                        // The label is created for the stair before the stair is inserted; the
                        // aperture is created after the insert.
                        BStairText text = new BStairText(document, stair, null, textProps);
                        document.Insert(stair, story.CurrentFoil, Document.UndoMode.NoPermission);
                        stair.CreateAndInsertAperture();
                        // For a manually placed label the text leaves the view manager, AutoPlace
                        // is turned off, its transform is reset and moved to Origin + offset, and
                        // it is inserted again. An offset of (1.5, 2) with origin (100, 50) puts
                        // it at (101.5, 52).
                        if (!autoPlace)
                        {
                            document.ViewManRemove(text, false);
                            text.ChildTextProps.AutoPlace = false;
                            text.TextProps.Angle = angle;
                            text.Transformation.Reset();
                            text.Transformation.MoveTo(new Vector2(this.Origin) + offset);
                            document.ViewManInsert(text, false);
                        }
                        // Whatever ReadStairDetails consumed, the next record starts after the
                        // fixed, texture and detail parts.
                        reader.BaseStream.Position = ((position + recordSize) + textureSize) + detailSize;
                    }
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates one ceiling per record on the foil of the record's story. The outline comes from
        /// the record and the thickness from the story's ceiling height preset.
        /// </summary>
        internal Boolean ImportCeilings(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag150000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    // The same validate-then-search recovery as in ImportStairs, with
                    // CeilingRecordSizes.
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, this.CeilingRecordSizes))
                    {
                        recordSize = AcpChunkFile.SeekValidRecordSize(reader, this.CeilingRecordSizes, 0x20);
                        if (AcpChunkFile.IsValidRecordSize(recordSize, this.CeilingRecordSizes))
                        {
                            position = reader.BaseStream.Position - 4L;
                        }
                    }
                    if (recordSize < 0)
                    {
                        break;
                    }
                    if (recordSize > 0x10000L)
                    {
                        return true;
                    }
                    reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    // skipSize and outlineSize are read before the foil check, so a record with an
                    // unknown story can still be skipped as a whole: fixed part, skip block and
                    // outline.
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    reader.ReadInt32();
                    Int32 skipSize = reader.ReadInt32();
                    Int32 outlineSize = reader.ReadInt32();
                    if (foil == null)
                    {
                        reader.BaseStream.Position = position + recordSize + skipSize + outlineSize;
                        continue;
                    }
                    // A texture mapping is built from the reader at this point of the fixed part;
                    // it becomes the ceiling's Tag with property and material index 0.
                    var textureMapping = new TextureMapping(reader) { PropsIndex = 0, MatIndex = 0 };
                    AcpChunkFile.SkipRecord47(reader);
                    AcpChunkFile.SkipRecord47(reader);
                    reader.ReadInt32();
                    reader.ReadInt32();
                    reader.BaseStream.Position = position + recordSize;
                    reader.BaseStream.Position += skipSize;
                    // The outline polyline follows the skip block and is shifted by Origin's x and
                    // y only.
                    Poly2 points = AcpChunkFile.ReadPolyline(reader, (LineProperties)null);
                    points.Translate(this.Origin.x, this.Origin.y);
                    // The registered ceiling properties are used. If none exist, a new ceiling and
                    // layout properties pair is added.
                    BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseCeiling), 0);
                    if (properties.Count == 0)
                    {
                        properties.Add(new BaseCeilingProperties(true));
                        properties.Add(new Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties(typeof(BaseCeiling), 0, true));
                    }
                    foreach (AECProperties ceilingProps in properties)
                    {
                        ceilingProps.Materials.InstantiateVisuMaterials(true);
                    }
                    BStory storyFromFoil = AECManager.GetStoryFromFoil(document, foil);
                    BaseCeilingProperties baseCeilingProps = properties.GetTypedObject(typeof(BaseCeilingProperties)) as BaseCeilingProperties;
                    // Ceiling thickness is taken from the story's CeilingHeightPreset when both
                    // the story and the ceiling properties are found.
                    if ((storyFromFoil != null) && (baseCeilingProps != null))
                    {
                        baseCeilingProps.Thickness = storyFromFoil.Props.CeilingHeightPreset;
                    }
                    BaseCeiling ceiling = new BaseCeiling(document, foil, points, (BStory)null, properties);
                    document.Insert(ceiling, foil, Document.UndoMode.NoPermission);
                    ceiling.Tag = new ObjectTag((ITagPart)textureMapping);
                    this.Context.PostProcessObjectsCount++;
                    // The next record starts after the fixed part, the skip block and the outline.
                    reader.BaseStream.Position = (position + recordSize) + skipSize + outlineSize;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Cuts an openable hole, shaped like the record outline, into the ceiling found under the
        /// outline's centroid on the record's foil. Outlines with no ceiling under them are passed
        /// over.
        /// </summary>
        internal Boolean ImportHoles(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag160000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.ReadInt32();
                    // Here the validity check is keyed on the chunk type. SearchValidRecordSize
                    // searches from the record start, and a negative result abandons the chunk.
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, Flag160000))
                    {
                        recordSize = AcpChunkFile.SearchValidRecordSize(reader, position, Flag160000);
                        if (recordSize < 0)
                        {
                            return true;
                        }
                        // This read matches the int that the normal path reads right after the
                        // size field.
                        reader.ReadInt32();
                    }
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    Int32 outlineSize = reader.ReadInt32();
                    if (foil == null)
                    {
                        reader.BaseStream.Position = ((position + recordSize) + outlineSize);
                        continue;
                    }
                    reader.ReadInt32();
                    reader.BaseStream.Position = position + recordSize;
                    Poly2 points = AcpChunkFile.ReadPolyline(reader, (LineProperties)null);
                    // An outline that cannot be read ends the whole chunk with true.
                    if (points == null)
                    {
                        return true;
                    }
                    points.Translate(this.Origin.x, this.Origin.y);
                    BaseCeiling element = null;
                    BEnvironment environment = AECManager.GetEnvironment(document);
                    if (environment != null)
                    {
                        element = environment.GetObjectAtPos(ObjectSearchScope.ForFoil, foil, typeof(BaseCeiling), points.GetCentroid()) as BaseCeiling;
                    }
                    if (element != null)
                    {
                        BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), (Int32)HoleType.Openable);
                        if (properties.Count == 0)
                        {
                            properties.Add(new BaseHoleProperties(HoleType.Openable));
                        }
                        // The hole is centred in the slab's thickness: plane z 2.75 + level 0 +
                        // 0.5 * thickness 0.2 gives 2.85.
                        Double z = foil.WorkingPlane.PlanePoint.z + element.CeilingProps.Level + (0.5 * element.CeilingProps.Thickness);
                        // The centre is taken before the outline is moved, so it is still in world
                        // x and y.
                        Vector3 center = new Vector3(points.GetCenter(), z);
                        BBox2 bbox = points.GetBBox();
                        // This moves the outline so that its bounding box is centred on (0,0). For
                        // min (1,2), width 4 and height 2, it moves by (-3,-3).
                        points.Translate(-bbox.min.x - (0.5 * bbox.Width), -bbox.min.y - (0.5 * bbox.Height));
                        BaseOpeningElementContour contour = new BaseOpeningElementContour();
                        contour.Origin.CopyValuesFrom(points.Points[0]);
                        contour.AddPoly(points);
                        Transform3D localTransform = new Transform3D();
                        localTransform.Move(center);
                        BaseHole hole = new BaseHole(document, element, contour, localTransform, Vector3.unitZ, properties, HoleType.Openable, false);
                        // The ceiling leaves the view manager while the hole is added and
                        // inserted, and comes back afterwards; the hole is then extended to the
                        // floor above.
                        document.ViewManRemove(element, false);
                        element.AddChildElement(hole, false);
                        document.Insert(hole, foil, Document.UndoMode.NoPermission);
                        document.ViewManInsert(element, false);
                        hole.AddOpeningToFloorAbove();
                    }
                    reader.BaseStream.Position = (position + recordSize) + outlineSize;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates supports from the building's support chunk. Only kind indexes 0 and 1 are
        /// imported, and the other fields are read by record-size thresholds.
        /// </summary>
        internal Boolean ImportSupports(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag120000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.ReadInt32();
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, Flag120000))
                    {
                        recordSize = AcpChunkFile.SearchValidRecordSize(reader, position, Flag120000);
                        if (recordSize < 0)
                        {
                            return true;
                        }
                        reader.ReadInt32();
                    }
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    if (foil == null)
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    var point = new Vector3(AcpChunkFile.ReadVector2(reader), foil.WorkingPlane.PlanePoint.z);
                    point.Translate(this.Origin);
                    // Indexes above 1 are skipped; index 0 becomes support type 1 and index 1
                    // becomes type 0.
                    Int32 index = reader.ReadInt32();
                    if (index > 1)
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    Int32 supportType = (index == 0) ? 1 : 0;
                    Torvolio.CaltaRa.Elements.Support.BaseSupportProperties supportProps = Application.BaseProps.FindBaseProperties(typeof(BaseSupport), supportType) as Torvolio.CaltaRa.Elements.Support.BaseSupportProperties;
                    if (supportProps == null)
                    {
                        supportProps = new Torvolio.CaltaRa.Elements.Support.BaseSupportProperties((SupportType)supportType);
                    }
                    // Depth, width, height and rotation angle are stored as singles and rounded;
                    // AutoHeight follows them, and a texture mapping comes after it.
                    supportProps.Depth = Util.Round(reader.ReadSingle());
                    supportProps.Width = Util.Round(reader.ReadSingle());
                    supportProps.Height = Util.Round(reader.ReadSingle());
                    Double angle = Util.Round(reader.ReadSingle());
                    supportProps.AutoHeight = reader.ReadBoolean();
                    var textureMapping = new TextureMapping(reader) { PropsIndex = 0, MatIndex = 0 };
                    // The tail depends on the size. Above 0x80 two colours and an int come first;
                    // two ints are always there; above 0x60 an int and 24 bytes follow; from 0x80
                    // one more int. A record of exactly 0x80 therefore has no colours but has the
                    // last int.
                    if (recordSize > 0x80L)
                    {
                        AcpChunkFile.ReadColorFloat(reader);
                        AcpChunkFile.ReadColorFloat(reader);
                        reader.ReadInt32();
                    }
                    reader.ReadInt32();
                    reader.ReadInt32();
                    if (recordSize > 0x60L)
                    {
                        reader.ReadInt32();
                        reader.BaseStream.Position += 24L;
                    }
                    if (recordSize >= 0x80L)
                    {
                        reader.ReadInt32();
                    }
                    // With AutoHeight, the height read from the record is replaced by the height
                    // of the foil's story when that story is found.
                    if (supportProps.AutoHeight)
                    {
                        BStory storyFromFoil = AECManager.GetStoryFromFoil(document, foil);
                        if (storyFromFoil != null)
                        {
                            supportProps.Height = storyFromFoil.Height;
                        }
                    }
                    BaseSupport support = new BaseSupport(document, point, supportProps);
                    document.Insert(support, foil, Document.UndoMode.NoPermission);
                    // Rotation is only applied when it is not near zero. The transform is rebuilt
                    // as rotate by -angle, then move to the point, so the file angle turns the
                    // other way round the z axis.
                    if (!Util.NearZero(angle))
                    {
                        support.Transformation.Reset();
                        support.Transformation.RotateZ(-angle);
                        support.Transformation.MoveTo(point);
                    }
                    support.Tag = new ObjectTag((ITagPart)textureMapping);
                    this.Context.PostProcessObjectsCount++;
                    reader.BaseStream.Position = (position + recordSize);
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates chimneys from the building's chimney chunk. Flue count, ventilation, flue size
        /// and symbol file are derived from the kind field.
        /// </summary>
        internal Boolean ImportChimneys(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag130000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, this.ChimneyRecordSizes))
                    {
                        recordSize = AcpChunkFile.SeekValidRecordSize(reader, this.ChimneyRecordSizes, 0x20);
                        if (AcpChunkFile.IsValidRecordSize(recordSize, this.ChimneyRecordSizes))
                        {
                            position = reader.BaseStream.Position - 4L;
                        }
                    }
                    if (recordSize < 0)
                    {
                        break;
                    }
                    if (recordSize > 0x10000L)
                    {
                        return true;
                    }
                    reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    if (foil == null)
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    // The story may be null; the height override and the chimney constructor both
                    // accept that case.
                    BStory storyFromFoil = AECManager.GetStoryFromFoil(document, foil);
                    var point = new Vector3(AcpChunkFile.ReadVector2(reader), foil.WorkingPlane.PlanePoint.z);
                    point.Translate(this.Origin);
                    Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties props = Application.BaseProps.FindBaseProperties(typeof(BaseChimney), 0) as Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties;
                    if (props == null)
                    {
                        props = new Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties();
                    }
                    Int32 chimneyKind = reader.ReadInt32();
                    props.Depth = Util.Round(reader.ReadSingle());
                    props.Width = Util.Round(reader.ReadSingle());
                    props.Height = Util.Round(reader.ReadSingle());
                    props.Rotation = Util.Round(reader.ReadSingle());
                    // The stored angle is mirrored: 2π - angle, then normalised, so π/2 becomes
                    // 3π/2 before normalisation.
                    props.Rotation = Util.NormalizeAngle((Util.Two_PI - props.Rotation));
                    props.FixedHeight = true;
                    // When the flag is set and the story is known, the height becomes story height
                    // minus its ceiling height preset: 2.75 - 0.2 = 2.55.
                    if (reader.ReadBoolean() && (storyFromFoil != null))
                    {
                        props.Height = storyFromFoil.Height - storyFromFoil.Props.CeilingHeightPreset;
                    }
                    // Kind 0 gives one flue without ventilation, kind 1 one flue with ventilation,
                    // and any kind above 1 two flues with ventilation.
                    props.FluesCount = (chimneyKind > 1) ? 2 : 1;
                    props.WithVentilation = chimneyKind != 0;
                    Double size = Util.Min(props.Depth, props.Width);
                    // Flue size is 0.8 of the smaller footprint side, split over the flues: depth
                    // 0.4, width 0.5 and two flues give 0.4 * 0.4 = 0.16.
                    props.FlueDimension = (0.8 / ((Double)props.FluesCount)) * size;
                    props.UseSymbol = true;
                    // The symbol file comes from a resource string named after the kind. A
                    // relative path is resolved through the default paths of the CyCore file type
                    // register, when one is registered.
                    String resource = Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("filChimneyType" + chimneyKind.ToString());
                    IORegister iORegister = IOManager.IORegistry[CyFileType.CyCore];
                    if ((iORegister != null) && PathListItem.IsRelativePath(resource))
                    {
                        resource = iORegister.DefaultPaths.GetAbsolutePath(resource);
                    }
                    props.SymbolFile = resource;
                    // This mapping targets material index 1, unlike the index 0 used by ceilings
                    // and supports.
                    var textureMapping = new TextureMapping(reader) { PropsIndex = 0, MatIndex = 1 };
                    var properties = new BasePropertiesCollList((BasePropertiesCollList)null, 1);
                    properties.Add(props);
                    BaseChimney chimney = new BaseChimney(document, point, properties, storyFromFoil);
                    // With a non-zero rotation the transform is rebuilt and the solid geometry is
                    // built again before the insert.
                    if (!Util.NearZero(props.Rotation))
                    {
                        chimney.Transformation.Reset();
                        chimney.Transformation.RotateZ(props.Rotation);
                        chimney.Transformation.MoveTo(point);
                        chimney.ConstructSolidGeometry();
                    }
                    document.Insert(chimney, foil, Document.UndoMode.NoPermission);
                    chimney.Tag = new ObjectTag((ITagPart)textureMapping);
                    this.Context.PostProcessObjectsCount++;
                    reader.BaseStream.Position = position + recordSize;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates bearers (horizontal or vertical beams) from the building's bearer chunk. The
        /// axis comes from the four corner points and the level from the story.
        /// </summary>
        internal Boolean ImportBearers(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag280000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                // This chunk has a different header: two counts sit at offsets 4 and 8, and the
                // loop reads as many records as their sum.
                reader.BaseStream.Position = 4L;
                Int32 firstCount = reader.ReadInt32();
                Int32 secondCount = reader.ReadInt32();
                for (Int32 i = 0; i < (firstCount + secondCount); i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    if (foil == null)
                    {
                        reader.BaseStream.Position = position + recordSize;
                        continue;
                    }
                    BStory storyFromFoil = AECManager.GetStoryFromFoil(document, foil);
                    // The axis runs from the midpoint of corners 0 and 3 to the midpoint of
                    // corners 1 and 2. Corners (0,0), (4,0), (4,0.2) and (0,0.2) give (0,0.1) to
                    // (4,0.1).
                    Vector2[] points = new Vector2[4];
                    for (Int32 j = 0; j < 4; j++)
                    {
                        points[j] = AcpChunkFile.ReadVector2(reader);
                    }
                    Vector3 pos = new Vector3(points[0].MidPoint(points[3]), foil.WorkingPlane.PlanePoint.z);
                    pos.Translate(this.Origin);
                    Vector3 to = new Vector3(points[1].MidPoint(points[2]), foil.WorkingPlane.PlanePoint.z);
                    to.Translate(this.Origin);
                    reader.BaseStream.Position += 8L;
                    // The tag holds six parts: two mappings built from one read (material indexes
                    // 0 and 1) and one finish for each of the four wall sides.
                    var wallIds = new ObjectTag(6);
                    var textureMapping = new TextureMapping(reader);
                    textureMapping.PropsIndex = 0;
                    textureMapping.MatIndex = 0;
                    wallIds.Add(textureMapping);
                    var textureMapping2 = new TextureMapping(textureMapping);
                    textureMapping2.PropsIndex = 0;
                    textureMapping2.MatIndex = 1;
                    wallIds.Add(textureMapping2);
                    for (Int32 k = 0; k < 4; k++)
                    {
                        var finish = new WallSegmentFinish();
                        finish.PropsIndex = 0;
                        finish.WallSideIndex = k;
                        finish.WallSegmentIndex = 0;
                        finish.SegmentTexProps = new TextureMapping(reader);
                        finish.LineColor = AcpChunkFile.ReadColorFloat(reader);
                        finish.LinePen = AcpChunkFile.GetPenStyle(reader.ReadInt32());
                        wallIds.Add(finish);
                    }
                    var fillColor = AcpChunkFile.ReadColorFloat(reader);
                    var fillPattern = reader.ReadInt32();
                    Single length = reader.ReadSingle();
                    Single thickness = reader.ReadSingle();
                    Single height = reader.ReadSingle();
                    // The flag chooses a vertical bearer when true and a horizontal one when
                    // false.
                    WallType bearer = reader.ReadBoolean() ? WallType.BearerVertical : WallType.BearerHorizontal;
                    // When the registered list has no wall properties, new ones are inserted at
                    // index 0, so PropsIndex 0 in the tag parts refers to them.
                    BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseBearer), (Int32)bearer);
                    var props = properties.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Wall.BaseWallProperties)) as Torvolio.CaltaRa.Elements.Wall.BaseWallProperties;
                    if (props == null)
                    {
                        props = new Torvolio.CaltaRa.Elements.Wall.BaseWallProperties(typeof(Torvolio.CaltaRa.Elements.BaseWall), (Int32)bearer, true);
                        props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
                        properties.Insert(0, props);
                    }
                    props.Length = Util.Round(length);
                    props.Thickness = Util.Round(thickness);
                    props.Height = Util.Round(height);
                    var layerProps = (properties.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties)) as Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties);
                    // The layout is set to the bearer thickness, and the first layer's material
                    // takes the record's fill colour and pattern.
                    if (layerProps != null)
                    {
                        layerProps.AdjustLayout(props.Thickness);
                        if (layerProps.Layers[0].Material is AECMaterial aecMaterial)
                        {
                            aecMaterial.FillStyle.FillColor = fillColor;
                            aecMaterial.FillStyle.FillStyle = AcpChunkFile.GetFillStyle(fillPattern);
                            aecMaterial.FillStyle.HatchStyle = AcpChunkFile.GetHatchStyle(fillPattern);
                        }
                    }
                    Double level = storyFromFoil.Level;
                    Double topLevel = level + props.Height;
                    // A horizontal bearer hangs below the floor at its start point: floor level
                    // 2.8 and height 0.3 give a bottom of 2.5 and a top of 2.8. A vertical one
                    // stands on the story level.
                    if (bearer == WallType.BearerHorizontal)
                    {
                        level = storyFromFoil.LevelAtPos(new Vector2(pos), StoryLevelType.FloorLevel, false) - props.Height;
                        topLevel = level + props.Height;
                    }
                    BaseBearer beam = new BaseBearer(document, storyFromFoil, pos, to, level, topLevel, properties);
                    document.Insert(beam, foil, Document.UndoMode.NoPermission);
                    beam.Tag = wallIds;
                    this.Context.PostProcessObjectsCount++;
                    reader.BaseStream.Position = position + recordSize;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates straight guide lines from the building's guide chunk, with pen style and colour
        /// taken from each record.
        /// </summary>
        internal Boolean ImportGuides(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            // Guides use base id 0x60000 plus 0x10 per building.
            AcpChunk chunk = base.LocateChunk((uint)(0x60000L + (buildingIndex * 0x10L)));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    // Record layout after the size: extension flag, start, end, 16-bit pen style,
                    // colour, 1-byte story id and 4 more bytes.
                    Boolean extended = reader.ReadBoolean();
                    Vector2 start = AcpChunkFile.ReadVector2(reader);
                    Vector2 end = AcpChunkFile.ReadVector2(reader);
                    Int32 penStyle = reader.ReadInt16();
                    Color color = AcpChunkFile.ReadColor(reader);
                    Int32 level = reader.ReadByte();
                    reader.BaseStream.Position += 4L;
                    BFoil foil = this.Context.GetFoilByStoryId(level);
                    if (foil == null)
                    {
                        reader.BaseStream.Position = (position + recordSize);
                        continue;
                    }
                    GuideProperties props = Application.BaseProps.FindBaseProperties(typeof(BGuide), 0) as GuideProperties;
                    if (props == null)
                    {
                        props = new GuideProperties();
                        props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
                    }
                    props.GuideType = GuideType.Straight;
                    props.LineType = GuideLineType.LinePen;
                    props.LineProps.PenStyle = AcpChunkFile.GetPenStyle(penStyle);
                    props.LineProps.LineColor = color;
                    Vector3 startPoint = new Vector3(start, foil.WorkingPlane.PlanePoint.z);
                    startPoint.Translate(this.Origin);
                    Vector3 endPoint = new Vector3(end, foil.WorkingPlane.PlanePoint.z);
                    endPoint.Translate(this.Origin);
                    // The flag chooses between the extended and the plain two-point straight line.
                    GuideLineExtensionType extensionType = extended ? GuideLineExtensionType.StraightLineTwoPointExtended : GuideLineExtensionType.SraightLineTwoPoint;
                    BGuide element = new BGuide(document, false, GuideType.Straight, extensionType, GuideLineType.LinePen, props, startPoint, endPoint);
                    document.Insert(element, foil, Document.UndoMode.NoPermission);
                    reader.BaseStream.Position = (position + recordSize);
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Creates free text objects from the building's text chunk. The text string lies in a
        /// block after each record's fixed part.
        /// </summary>
        internal Boolean ImportTexts(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(AcpChunkFile.Flag90000 + (uint)(buildingIndex * 0x10L));
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    Double angle;
                    TextData data = AcpChunkFile.ReadTextAndRotation(reader, out angle);
                    Vector2 point = AcpChunkFile.ReadVector2(reader);
                    Int32 level = reader.ReadByte();
                    reader.BaseStream.Position += 4L;
                    // Each record has a trailing text block of textLength + 1 bytes. For position
                    // 12, recordSize 64 and textLength 5, the next record starts at 82.
                    Int32 textLength = reader.ReadInt32();
                    BFoil foil = this.Context.GetFoilByStoryId(level);
                    if (foil == null)
                    {
                        reader.BaseStream.Position = ((position + recordSize) + textLength) + 1L;
                    }
                    else
                    {
                        // The string is read 8 bytes past the length field and is textLength + 1
                        // characters long.
                        reader.BaseStream.Position += 8L;
                        String text = AcpChunkFile.ReadFixedString(reader, textLength + 1);
                        TextProperties textProps = Application.BaseProps.FindBaseProperties(typeof(BText), 0) as TextProperties;
                        if (textProps == null)
                        {
                            textProps = new TextProperties(typeof(BText), 0);
                            textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));
                        }
                        textProps.Text = text;
                        textProps.Angle = angle;
                        textProps.TextData.CopyValuesFrom(data);
                        textProps.CreateFontObject();
                        Vector3 offset = new Vector3(point, foil.WorkingPlane.PlanePoint.z);
                        offset.Translate(this.Origin);
                        BText textObject = new BText(document, null, false, offset, textProps);
                        document.Insert(textObject, foil, Document.UndoMode.NoPermission);
                        reader.BaseStream.Position = ((position + recordSize) + textLength) + 1L;
                    }
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// chunkType is both the base of the chunk id and the key for the record-size check, so one
        /// method serves every opening chunk type it is given.
        /// </summary>
        internal Boolean ImportOpenings(Torvolio.CyCore.Document document, Int32 buildingIndex, uint chunkType)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            uint chunkId = chunkType + (uint)(buildingIndex * 0x10L);
            AcpChunk chunk = base.LocateChunk(chunkId);
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.ReadInt32();
                    if (!AcpChunkFile.IsValidRecordSize(recordSize, chunkType))
                    {
                        recordSize = AcpChunkFile.SearchValidRecordSize(reader, position, chunkType);
                        if (recordSize < 0)
                        {
                            return true;
                        }
                        reader.ReadInt32();
                    }
                    // Type 2 is read as a door and type 3 as a window. Both readers take the
                    // current position as the start of their own sub-record and leave the stream
                    // after it, so the loop goes on without a seek.
                    Int32 openingType = reader.ReadInt32();
                    switch (openingType)
                    {
                        case 2:
                            // The story passed is null, so AddFloorHeight leaves the door parapet
                            // height as read.
                            this.ReadDoor(document, null, reader);
                            continue;
                        case 3:
                            this.ReadWindow(document, reader);
                            continue;
                    }
                    // Any other type adds a warning and is skipped by its outer record size.
                    this.Context.AddWarning(string.Format(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strWarningUnknownOpening"), openingType));
                    reader.BaseStream.Position = position + recordSize;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Places openings from the building's placement chunk and attaches the first texture id to
        /// object openings.
        /// </summary>
        internal Boolean ImportOpeningPlacements(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if ((document == null) || (this.Context == null))
            {
                return false;
            }
            uint chunkId = Flag190000 + (uint)(buildingIndex * 0x10L);
            AcpChunk chunk = base.LocateChunk(chunkId);
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.BaseStream.Position += 4L;
                    if ((position + recordSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    Int32 textureFlag = reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadSingle();
                    reader.ReadSingle();
                    // Record layout: fixed part (recordSize), opening data of offset bytes, and a
                    // texture block of textureSize bytes. The next record is at their sum.
                    Int32 textureSize = reader.ReadInt32();
                    Int32 offset = reader.ReadInt32();
                    Vector3 pos = new Vector3(AcpChunkFile.ReadVector2(reader));
                    pos.Translate(this.Origin);
                    BStory story = this.Context.FindStoryById(reader.ReadInt32());
                    if ((story == null) || (story.CurrentFoil == null))
                    {
                        reader.BaseStream.Position = ((position + recordSize) + textureSize) + offset;
                        continue;
                    }
                    // The insert point gets the height of the story's working plane; CreateOpening
                    // adds parapet and half height to it later.
                    pos.z = story.CurrentFoil.WorkingPlane.PlanePoint.z;
                    reader.BaseStream.Position = position + recordSize;
                    BaseOpening element = this.CreateOpening(document, reader, story, pos);
                    // The texture block starts right after the opening data, whatever
                    // CreateOpening consumed or left unread.
                    reader.BaseStream.Position = (position + recordSize) + offset;
                    List<Int32> texIds = null;
                    if ((textureFlag > 0) && (textureSize > 0))
                    {
                        texIds = ReadIdList(reader);
                    }
                    else
                    {
                        reader.BaseStream.Position += textureSize;
                    }
                    if ((texIds != null) && (element != null))
                    {
                        ObjectTag tag = element.Tag as ObjectTag;
                        if (tag == null)
                        {
                            tag = new ObjectTag(1);
                            element.Tag = tag;
                        }
                        // Only BaseOpeningObject elements get a mapping, with property index 0 and
                        // the first texture id; the counter still rises for any element with a
                        // texture list.
                        if (element is BaseOpeningObject)
                        {
                            var textureMapping = new TextureMapping() { PropsIndex = 0, TexIndex = texIds[0] };
                            tag.Add(textureMapping);
                        }
                        this.Context.PostProcessObjectsCount++;
                    }
                    reader.BaseStream.Position = ((position + recordSize) + textureSize) + offset;
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Refills Context.Textures from the texture chunk as id and key pairs. Returns false when
        /// Context or the chunk is missing.
        /// </summary>
        internal Boolean LoadTextures()
        {
            if (this.Context == null)
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(FlagA0000);
            if (chunk == null)
            {
                return false;
            }
            // Earlier entries are dropped, so calling this again replaces the list.
            this.Context.Textures.Clear();
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    Int64 recordEnd = position + recordSize;
                    Int16 textureId = reader.ReadInt16();
                    reader.ReadInt16();
                    AcpChunkFile.ReadBool(reader);
                    reader.ReadInt32();
                    // The key takes up the rest of the record up to recordEnd. No seek follows, so
                    // the next record is read from where the string read stops.
                    Int32 nameLength = (Int32)(recordEnd - reader.BaseStream.Position);
                    String gmcKey = AcpChunkFile.ReadFixedString(reader, nameLength);
                    // Keys containing the same text as AcoExtension are not added.
                    if (!gmcKey.Contains(".aco"))
                    {
                        this.Context.Textures.Add(new TextureReference((Int32)textureId, gmcKey));
                    }
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Walks the object record chunk and only checks that each record, fixed part plus
        /// dataSize, stays within the stream; nothing is created.
        /// </summary>
        internal Boolean ScanObjectRecords()
        {
            if (this.Context == null)
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(AcpChunkFile.Flag300000);
            if (chunk == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.ReadInt32();
                reader.ReadInt32();
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    Int32 recordSize = reader.ReadInt32();
                    reader.ReadInt32();
                    reader.ReadInt32();
                    Int32 dataSize = reader.ReadInt32();
                    // An overrun is logged and still returns true, ending the walk.
                    if (((position + recordSize) + dataSize) > reader.BaseStream.Length)
                    {
                        Logging.Log(this, (String.Format("BaseStream exceeded! (-> {0})", MethodBase.GetCurrentMethod().Name)), LoggingType.Error);
                        return true;
                    }
                    reader.BaseStream.Position = ((position + recordSize) + dataSize);
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Reads the building's object chunk into Context.Objects as mesh links and groups, with
        /// groups nested through ReadObject.
        /// </summary>
        internal Boolean ImportObjects(Torvolio.CyCore.Document document, Int32 buildingIndex)
        {
            if (document == null)
            {
                return false;
            }
            uint chunkId = (uint)(0x30000L + (buildingIndex * 0x10L));
            AcpChunk chunk = base.LocateChunk(chunkId);
            if (chunk == null)
            {
                return true;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                // Header: three ints, a 28-byte block, 13 bytes, an int, the top-level object
                // count and a skip size, then a single, two ints and 4 bytes; the objects start
                // after skipSize more bytes.
                reader.ReadInt32();
                reader.ReadInt32();
                reader.ReadInt32();
                AcpChunkFile.SkipBlock28(reader);
                reader.BaseStream.Position += 13L;
                reader.ReadInt32();
                Int32 objectCount = reader.ReadInt32();
                Int32 skipSize = reader.ReadInt32();
                reader.ReadSingle();
                reader.ReadInt32();
                reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                reader.BaseStream.Position += skipSize;
                // Only top-level objects are counted here; each group reads its own children in
                // ReadObject.
                for (Int32 i = 0; i < objectCount; i++)
                {
                    this.ReadObject(reader, buildingIndex, null);
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Walks the object record chunk by its dataSize fields without building anything. Returns
        /// false only when the document or the chunk is missing.
        /// </summary>
        internal Boolean ValidateRecordStream(Torvolio.CyCore.Document document)
        {
            if (document == null)
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(AcpChunkFile.Flag300000);
            if (chunk == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    // Each record is read as 8 bytes, an int and dataSize; the stream then moves
                    // on by dataSize.
                    reader.BaseStream.Position += 8L;
                    reader.ReadInt32();
                    Int32 dataSize = reader.ReadInt32();
                    reader.BaseStream.Position += dataSize;
                }
            }
            catch (Exception exception)
            {
                // Read errors are logged and the method still returns true.
                Logging.Log(this, exception);
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Applies room label records to rooms already in the document: label text, rotation,
        /// flags, manual position and room name.
        /// </summary>
        internal Boolean ImportRoomLabels(Torvolio.CyCore.Document document)
        {
            if (document == null)
            {
                return false;
            }
            AcpChunk chunk = base.LocateChunk(Flag1A0000);
            if (chunk == null)
            {
                return false;
            }
            BEnvironment environment = AECManager.GetEnvironment(document);
            if (environment == null)
            {
                return false;
            }
            BinaryReader reader = chunk.OpenRead();
            try
            {
                reader.BaseStream.Position = 8L;
                Int32 count = reader.ReadInt32();
                for (Int32 i = 0; i < count; i++)
                {
                    Int64 position = reader.BaseStream.Position;
                    // Record layout: fixed part (recordSize), the room name (nameLength bytes) and
                    // an extra block (extraSize). Each way out of the record seeks to their sum.
                    Int32 recordSize = reader.ReadInt32();
                    reader.BaseStream.Position += 4L;
                    BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
                    Int32 nameLength = reader.ReadInt32();
                    Int32 extraSize = reader.ReadInt32();
                    if (foil == null)
                    {
                        reader.BaseStream.Position = ((position + recordSize) + nameLength) + extraSize;
                    }
                    else
                    {
                        Int32 roomId = reader.ReadInt32();
                        // Rooms are found through the RoomID values that ReadWall stored in wall
                        // segment finishes, so a label has no effect until those walls exist with
                        // rooms attached to their segments.
                        BRoom room = FindRoom(foil, roomId);
                        RoomProperties rprops = (room != null) ? room.Props : null;
                        if ((room == null) || (rprops == null))
                        {
                            reader.BaseStream.Position = ((position + recordSize) + nameLength) + extraSize;
                        }
                        else
                        {
                            BRoomText text = room.FindChildText();
                            ChildTextProperties childTextProps = (text != null) ? text.ChildTextProps : null;
                            TextProperties textProps = (text != null) ? text.TextProps : null;
                            if ((text == null) || (childTextProps == null) || (textProps == null))
                            {
                                reader.BaseStream.Position = ((position + recordSize) + nameLength) + extraSize;
                            }
                            else
                            {
                                // The label text leaves the view manager while its properties and
                                // position change, and goes back after FireAppliedData.
                                document.ViewManRemove((BaseObject)text, false);
                                Double angle;
                                TextData data = AcpChunkFile.ReadTextAndRotation(reader, out angle);
                                textProps.Angle = angle;
                                textProps.TextData.CopyValuesFrom(data);
                                textProps.CreateFontObject();
                                // When there are no label properties, the 4-byte flags field is
                                // skipped so the offset after it is still read from the right
                                // place.
                                RoomLabelProperties labelProps = room.LabelProps;
                                if (labelProps != null)
                                {
                                    labelProps.RoomLabels = AcpChunkFile.GetRoomLabelFlags(reader.ReadInt32());
                                }
                                else
                                {
                                    reader.BaseStream.Position += 4L;
                                }
                                // The label is placed manually at Origin + offset, with AutoPlace
                                // off.
                                Vector2 offset = AcpChunkFile.ReadVector2(reader);
                                childTextProps.AutoPlace = false;
                                text.Transformation.MoveTo(new Vector2(this.Origin) + offset);
                                reader.BaseStream.Position += 4L;
                                reader.BaseStream.Position += 4L;
                                // The room name is read from the block that follows the fixed
                                // part.
                                reader.BaseStream.Position = position + recordSize;
                                rprops.ObjectName = AcpChunkFile.ReadFixedString(reader, nameLength);
                                reader.BaseStream.Position = ((position + recordSize) + nameLength) + extraSize;
                                text.FireAppliedData(null);
                                document.ViewManInsert((BaseObject)text, false);
                            }
                        }
                    }
                }
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// World offset added to imported coordinates; it is the zero vector when there is no
        /// Context or ProjectInfo.
        /// </summary>
        private Vector3 Origin
        {
            get
            {
                if ((this.Context != null) && (this.Context.ProjectInfo != null))
                {
                    return this.Context.ProjectInfo.Origin;
                }
                return Vector3.zeroVector;
            }
        }

        /// <summary>
        /// Reads one story chunk: creates the BStory from the header, stores it and its id on the
        /// StoryEntry, then reads its walls. Returns false and logs a warning on any exception.
        /// </summary>
        private Boolean ReadStory(Torvolio.CyCore.Document document, Torvolio.CaltaRa.Model.BBuilding building, AcpChunk chunk, StoryEntry entry)
        {
            BinaryReader reader = chunk.OpenRead();
            try
            {
                // The first int is the header size; the wall section starts at that offset.
                Int32 headerSize = reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                reader.ReadByte();
                // The story id byte is stored on the entry, and other imports pass such ids to
                // Context when they look up stories and foils.
                Byte storyId = reader.ReadByte();
                entry.StoryID = storyId;
                Single level = reader.ReadSingle();
                Single top = reader.ReadSingle();
                reader.ReadSingle();
                Single ceilingHeight = reader.ReadSingle();
                reader.ReadSingle();
                Single floorHeight = reader.ReadSingle();
                reader.ReadSingle();
                // The story name is a 0x20-byte field at the fixed offset 424 of the chunk.
                reader.BaseStream.Position = 424L;
                String name = AcpChunkFile.ReadFixedString(reader, 0x20);
                var props = new Torvolio.CaltaRa.Model.StoryProperties();
                props.ReadDefaults(new CyDialogDefaultsEventArgs());
                props.CeilingHeightPreset = Util.Round(ceilingHeight);
                props.FloorHeightPreset = Util.Round(floorHeight);
                props.Level = Util.Round(level);
                // Height is the rounded top minus the rounded level: level 2.75 and top 5.5 give
                // 2.75.
                props.Height = Util.Round(top) - props.Level;
                props.ObjectName = name;
                BStory story = new BStory(document, building, props, props.Level, true);
                document.Insert(story, building.Foil, Document.UndoMode.NoPermission);
                building.AddStory(story);
                entry.StoryRef = story;
                reader.BaseStream.Position = (Int64)headerSize;
                Int32 wallHeaderSize = reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                Int32 wallCount = reader.ReadInt32();
                // The wall records begin wallHeaderSize bytes after the start of the wall section.
                reader.BaseStream.Position = (Int64)(headerSize + wallHeaderSize);
                String progressString = Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strDocLoadProgressCreateAECModel");
                for (Int32 i = 0; i < wallCount; i++)
                {
                    if (this.ProgressDialog != null)
                    {
                        this.ProgressDialog.OverallValue++;
                        this.ProgressDialog.OverallText = String.Format("{0} ({1}/{2})", progressString, this.ProgressDialog.OverallValue, this.ProgressDialog.OverallMaximum);
                    }
                    // ReadWall returns false only for a missing document, story or reader, or an
                    // unreadable stream; that ends the wall loop.
                    if (!this.ReadWall(document, story, reader))
                    {
                        break;
                    }
                }
            }
            catch (Exception exception)
            {
                Logging.Log(null, "ReadAndCreateStory", exception, LoggingType.Warning);
                return false;
            }
            finally
            {
                chunk.Close();
            }
            return true;
        }

        /// <summary>
        /// Reads one wall record and the segment records that follow it, creates the wall on the
        /// story foil and tags it with one finish per segment. On return the stream is at the start
        /// of the next wall.
        /// </summary>
        private Boolean ReadWall(Torvolio.CyCore.Document document, BStory story, BinaryReader reader)
        {
            if ((document == null) || (story == null) || (reader == null) || !reader.BaseStream.CanRead)
            {
                return false;
            }
            Int64 position = reader.BaseStream.Position;
            // Fixed part: size, 4 bytes, start, end, an int, kind, thickness, a 47-byte record, a
            // flag, four segment counts, a flag, two colours (the second is the fill colour), fill
            // pattern and six ints.
            Int32 recordSize = reader.ReadInt32();
            reader.BaseStream.Position += 4L;
            Vector2 start = AcpChunkFile.ReadVector2(reader);
            Vector2 end = AcpChunkFile.ReadVector2(reader);
            reader.ReadInt32();
            Int32 wallKind = reader.ReadInt32();
            Single thickness = reader.ReadSingle();
            AcpChunkFile.SkipRecord47(reader);
            AcpChunkFile.ReadBool(reader);
            Int32[] segmentCounts = new Int32[4];
            segmentCounts[0] = reader.ReadInt32();
            segmentCounts[1] = reader.ReadInt32();
            segmentCounts[2] = reader.ReadInt32();
            segmentCounts[3] = reader.ReadInt32();
            AcpChunkFile.ReadBool(reader);
            AcpChunkFile.ReadColorFloat(reader);
            Color color = AcpChunkFile.ReadColorFloat(reader);
            Int32 fillPattern = reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            // Segment records follow the fixed part directly, side by side: all of side 0, then
            // sides 1, 2 and 3.
            reader.BaseStream.Position = position + recordSize;
            // The tag capacity is the total segment count; each finish keeps its side index, its
            // segment index within the side, and RoomID for FindRoom.
            ObjectTag tag = new ObjectTag(segmentCounts[0] + segmentCounts[1] + segmentCounts[2] + segmentCounts[3]);
            for (Int32 i = 0; i <= 3; i++)
            {
                for (Int32 j = 0; j < segmentCounts[i]; j++)
                {
                    Int64 segmentPosition = reader.BaseStream.Position;
                    var finish = new WallSegmentFinish();
                    finish.PropsIndex = 0;
                    finish.WallSideIndex = i;
                    finish.WallSegmentIndex = j;
                    Int32 segmentSize = reader.ReadInt32();
                    reader.BaseStream.Position += 4L;
                    finish.RoomID = reader.ReadInt32();
                    AcpChunkFile.ReadVector2(reader).Translate(this.Origin.x, this.Origin.y);
                    reader.ReadInt32();
                    reader.ReadInt32();
                    AcpChunkFile.ReadVector2(reader).Translate(this.Origin.x, this.Origin.y);
                    reader.ReadInt32();
                    reader.ReadInt32();
                    finish.FloorTexProps = new TextureMapping(reader);
                    AcpChunkFile.SkipRecord47(reader);
                    finish.SegmentTexProps = new TextureMapping(reader);
                    AcpChunkFile.ReadBool(reader);
                    AcpChunkFile.ReadBool(reader);
                    finish.LineColor = AcpChunkFile.ReadColorFloat(reader);
                    // Segments larger than 0xcd carry one more int, and from 0xf5 a further block.
                    // Each segment ends at segmentPosition + segmentSize, whatever was read.
                    if (segmentSize > 0xcdL)
                    {
                        reader.ReadInt32();
                    }
                    if (segmentSize >= 0xf5L)
                    {
                        reader.ReadInt32();
                        AcpChunkFile.ReadBool(reader);
                        reader.ReadSingle();
                        AcpChunkFile.ReadBool(reader);
                        reader.ReadSingle();
                        AcpChunkFile.ReadBool(reader);
                        reader.ReadSingle();
                        reader.ReadUInt32();
                        reader.ReadUInt32();
                    }
                    tag.Add(finish);
                    reader.BaseStream.Position = segmentPosition + segmentSize;
                }
            }
            // Kinds 2 and 3 give exterior walls, 4 and 5 interior walls, 6 chimney walls, and any
            // other value the default type.
            WallType wallType = WallType.Default;
            if ((wallKind == 2) || (wallKind == 3))
            {
                wallType = WallType.Exterior;
            }
            else if ((wallKind == 4) || (wallKind == 5))
            {
                wallType = WallType.Interior;
            }
            else if (wallKind == 6)
            {
                wallType = WallType.Chimney;
            }
            // Wall properties that are missing are inserted at index 0, so PropsIndex 0 in the
            // finishes refers to them; missing layout properties are appended.
            BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (Int32)wallType);
            Torvolio.CaltaRa.Elements.Wall.BaseWallProperties props = properties.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Wall.BaseWallProperties)) as Torvolio.CaltaRa.Elements.Wall.BaseWallProperties;
            if (props == null)
            {
                props = new Torvolio.CaltaRa.Elements.Wall.BaseWallProperties(typeof(BaseWall), (Int32)wallType, true);
                props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
                properties.Insert(0, props);
            }
            props.Thickness = Util.Round(thickness);
            // Height follows the story: AutoHeight is on and the height is the story height.
            props.AutoHeight = true;
            props.Height = story.Height;
            var layerProps = properties.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties)) as Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties;
            if (layerProps == null)
            {
                layerProps = new Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties(typeof(BaseWall), (Int32)wallType, true);
                layerProps.ReadDefaults(new CyDialogDefaultsEventArgs(layerProps, false));
                properties.Add(layerProps);
            }
            layerProps.AdjustLayout(props.Thickness);
            // Both ends sit at the story level, shifted by Origin.
            Vector3 startPoint = new Vector3(start.x, start.y, story.Level);
            startPoint.Translate(this.Origin);
            Vector3 endPoint = new Vector3(end.x, end.y, story.Level);
            endPoint.Translate(this.Origin);
            BaseWall wall = new BaseWall(document, story, startPoint, endPoint, 0.0, 0.0, properties);
            // The wall is added to the story's current foil directly, not through document.Insert.
            story.CurrentFoil.AddBaseObject(wall);
            // The first layer's material takes the fill colour and pattern from the record.
            if (wall.LayoutProps.Layers[0].Material is AECMaterial aecMaterial)
            {
                aecMaterial.FillStyle.FillColor = color;
                aecMaterial.FillStyle.FillStyle = AcpChunkFile.GetFillStyle(fillPattern);
                aecMaterial.FillStyle.HatchStyle = AcpChunkFile.GetHatchStyle(fillPattern);
            }
            wall.Tag = tag;
            this.Context.PostProcessObjectsCount++;
            return true;
        }

        /// <summary>
        /// Reads a door sub-record starting at the current position and, when a wall is found at
        /// its point, inserts the door into that wall. In every case except a missing properties
        /// entry, it ends after recordSize + extraSize bytes.
        /// </summary>
        private void ReadDoor(Torvolio.CyCore.Document document, BStory story, BinaryReader reader)
        {
            if ((document == null) || (this.Context == null) || (reader == null) || !reader.BaseStream.CanRead)
            {
                return;
            }
            Int64 position = reader.BaseStream.Position;
            Int32 recordSize = reader.ReadInt32();
            reader.BaseStream.Position += 4L;
            BEnvironment environment = AECManager.GetEnvironment(document);
            BFoil foil = this.Context.GetFoilByStoryId(reader.ReadInt32());
            Vector3 point = new Vector3(AcpChunkFile.ReadVector2(reader), (foil != null) ? foil.WorkingPlane.PlanePoint.z : 0.0);
            point.Translate(this.Origin);
            AcpChunkFile.SkipIntCount(reader, 1);
            BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseDoor), 0);
            if (properties == null)
            {
                return;
            }
            var props = properties.GetTypedObject(typeof(BaseDoorProperties)) as BaseDoorProperties;
            if (props == null)
            {
                return;
            }
            AcpChunkFile.SkipInts(reader, 2);
            AcpChunkFile.SkipIntCount(reader, 3);
            AcpChunkFile.SkipInts(reader, 3);
            AcpChunkFile.SkipInts(reader, 2);
            AcpChunkFile.SkipFloats(reader, 2);
            // Width and height are set on the registered door properties.
            props.Width = Util.Round(reader.ReadSingle());
            props.Height = Util.Round(reader.ReadSingle());
            var placement = new DoorPlacement(true);
            placement.PropsIndex = 0;
            // Opening side and hinge side go into a DoorPlacement that becomes the door's Tag.
            placement.OpensInside = reader.ReadBoolean();
            placement.LeftHinge = reader.ReadBoolean();
            Int32 extraSize = reader.ReadInt32();
            // Without a foil or environment the door is skipped, but the stream still moves past
            // it.
            if ((foil == null) || (environment == null))
            {
                reader.BaseStream.Position = (position + recordSize) + extraSize;
                return;
            }
            if (recordSize >= 0x5aL)
            {
                AcpChunkFile.SkipInts(reader, 1);
            }
            // Only sub-records from 0x92 bytes carry a parapet height; smaller ones use 0.
            if (recordSize >= 0x92L)
            {
                AcpChunkFile.SkipInts(reader, 1);
                AcpChunkFile.SkipBytes(reader, 0x2c);
                AcpChunkFile.SkipInts(reader, 1);
                props.ParapetHeight = AddFloorHeight(story, Util.Round(reader.ReadSingle()));
                // The insert point is raised to the door's centre: plane z 2.8, parapet 0.1 and
                // height 2.0 give 3.9.
                point.z += props.ParapetHeight + (0.5 * props.Height);
            }
            else
            {
                props.ParapetHeight = 0.0;
                point.z += props.ParapetHeight + (0.5 * props.Height);
            }
            // The door attaches to the wall found under its 2D point on the foil; with no wall
            // there it is skipped.
            BaseWall element = environment.GetObjectAtPos(ObjectSearchScope.ForFoil, foil, typeof(BaseWall), new Vector2(point)) as BaseWall;
            if (element == null)
            {
                reader.BaseStream.Position = (position + recordSize) + extraSize;
                return;
            }
            // The door is turned to face along the wall's inside normal and moved to the point.
            Vector3 normal = element.WallSides[WallSideType.Inside].GetNormal();
            Transform3D local = new Transform3D();
            local.RotateZ(BaseOpening.GetNormalRotationZ(normal));
            local.MoveTo(point);
            BaseDoor door = new BaseDoor(document, element, local, normal, properties, false);
            door.Tag = new ObjectTag((ITagPart)placement);
            this.Context.PostProcessObjectsCount++;
            element.AddChildElement(door, false);
            DoorRepresentationProperties reprProps = door.DoorRepresentationProps;
            if (reprProps != null)
            {
                reprProps.RepresentationType = OpeningRepresentationType.Object;
            }
            document.Insert(door, foil, Document.UndoMode.NoPermission);
            reader.BaseStream.Position = (position + recordSize) + extraSize;
        }

        /// <summary>
        /// Reads a window sub-record starting at the current position, creates the opening through
        /// CreateOpening, applies its textures and ends after the whole sub-record.
        /// </summary>
        private void ReadWindow(Torvolio.CyCore.Document document, BinaryReader reader)
        {
            if ((document == null) || (this.Context == null) || (reader == null) || !reader.BaseStream.CanRead)
            {
                return;
            }
            Int64 position = reader.BaseStream.Position;
            Int32 recordSize = reader.ReadInt32();
            reader.BaseStream.Position += 4L;
            reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadSingle();
            reader.ReadSingle();
            // Layout: fixed part (recordSize), opening data of offset bytes and a texture block
            // (textureSize); both ways out of the method seek to their sum.
            Int32 textureSize = reader.ReadInt32();
            Int32 offset = reader.ReadInt32();
            BStory story = this.Context.FindStoryById(reader.ReadInt32());
            BFoil foil = (story != null) ? story.CurrentFoil : null;
            if ((story == null) || (foil == null))
            {
                reader.BaseStream.Position = ((position + recordSize) + textureSize) + offset;
                return;
            }
            Vector3 point = new Vector3(AcpChunkFile.ReadVector2(reader), foil.WorkingPlane.PlanePoint.z);
            point.Translate(this.Origin);
            AcpChunkFile.ReadBool(reader);
            BaseOpening element = this.CreateOpening(document, reader, story, point);
            // The texture list is read at the start of the texture block, after the opening data.
            reader.BaseStream.Position = (position + recordSize) + offset;
            List<Int32> texIds = ReadIdList(reader);
            ApplyOpeningTextures(element, texIds);
            // The counter rises even when CreateOpening returned null; ApplyOpeningTextures then
            // does nothing.
            this.Context.PostProcessObjectsCount++;
            reader.BaseStream.Position = ((position + recordSize) + textureSize) + offset;
        }

        /// <summary>
        /// Reads one opening data block and creates a roof window, an object window or a window
        /// construction. Returns the element or null. Returning early can leave the stream
        /// mid-block; both callers seek to an absolute offset afterwards.
        /// </summary>
        private BaseOpening CreateOpening(Torvolio.CyCore.Document document, BinaryReader reader, BStory story, Vector3 insertPoint)
        {
            if ((document == null) || (this.Context == null) || (reader == null) || !reader.BaseStream.CanRead)
            {
                return null;
            }
            BEnvironment environment = AECManager.GetEnvironment(document);
            if (environment == null)
            {
                return null;
            }
            BaseOpening element = null;
            Int32 marker = reader.ReadInt32();
            reader.ReadInt32();
            // Only blocks whose first int equals 0xfefe create anything; other blocks return null
            // after 8 bytes.
            if (marker == 0xfefe)
            {
                // Two flags pick the branch: object and roof window, object and not roof window (a
                // window in a wall), or not an object (a window construction).
                Boolean isObject = AcpChunkFile.ReadBool(reader);
                Boolean isRoofWindow = AcpChunkFile.ReadBool(reader);
                reader.ReadUInt32();
                if (isObject)
                {
                    if (isRoofWindow)
                    {
                        reader.ReadInt32();
                        AcpChunkFile.ReadBool(reader);
                        AcpChunkFile.ReadBool(reader);
                        AcpChunkFile.ReadBool(reader);
                        AcpChunkFile.ReadBool(reader);
                        reader.ReadSingle();
                        reader.ReadSingle();
                        reader.ReadSingle();
                        reader.ReadSingle();
                        Single width = reader.ReadSingle();
                        Single height = reader.ReadSingle();
                        reader.ReadSingle();
                        Int32 size = reader.ReadInt32();
                        // The object file name comes next; only its file name, lowercased, is
                        // kept.
                        String procName = AcpChunkFile.ReadFixedString(reader, size);
                        BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(BaseRoofWindow), 0);
                        if (properties == null)
                        {
                            return null;
                        }
                        var props = properties.GetTypedObject(typeof(BaseRoofWindowProperties)) as BaseRoofWindowProperties;
                        if (props == null)
                        {
                            return null;
                        }
                        props.Width = Util.Round(width);
                        props.Height = Util.Round(height);
                        // "Lib\Win01.ACO" becomes "win01.aco" and then "win01.cyg". The
                        // lowercasing comes first, so upper-case extensions are also replaced.
                        String fileName = Path.GetFileName(procName).ToLower();
                        String resource = Path.Combine(CadvillaFolder, fileName.Replace(AcoExtension, CygExtension));
                        IFileTypeCategory fileCategory = IOManager.IOCategories[AECCategoryType.RoofWindow];
                        if (PathListItem.IsRelativePath(resource) && (fileCategory != null))
                        {
                            props.ObjectFile = fileCategory.DefaultPaths.GetAbsolutePath(resource);
                        }
                        else
                        {
                            props.ObjectFile = resource;
                        }
                        Vector3 normal = null;
                        BaseRoofCrease closestCrease = null;
                        // Goes through the building's roof creases and takes the first one whose
                        // surface polygons contain the insert point; that surface's inverted
                        // normal orients the window.
                        foreach (Torvolio.CyCore.IBaseObject baseObject in environment.GetObjects(ObjectSearchScope.ForFoil, story.Building, typeof(BaseRoofCrease), true))
                        {
                            var roofCrease = (BaseRoofCrease)baseObject;
                            CyRoofCrease reference = ((Torvolio.CaltaRa.Elements.Roof.RoofCrease)roofCrease.CreaseProperties.Data).CreaseReference as CyRoofCrease;
                            if (reference != null && ((CyRoofCreaseBase)reference).Surfaces.Count > 0)
                            {
                                foreach (Poly3 poly in ((CyRoofCreaseBase)reference).Surfaces)
                                {
                                    if (poly.IsPointInside(insertPoint, true, true))
                                    {
                                        normal = poly.GetPolygonPlane().Normal.Inverted();
                                        closestCrease = roofCrease;
                                        break;
                                    }
                                }
                            }
                            if (closestCrease != null)
                            {
                                break;
                            }
                        }
                        // Without a roof crease under the point, no roof window is created.
                        if (closestCrease == null)
                        {
                            return null;
                        }
                        // The parent roof shape leaves the view manager while the window is added
                        // and inserted, and comes back afterwards.
                        document.ViewManRemove(closestCrease.ParentRoofShape, false);
                        Transform3D local = new Transform3D();
                        local.RotateZ(BaseOpening.GetNormalRotationZ(normal));
                        local.MoveTo(insertPoint);
                        var roofWindow = new BaseRoofWindow(document, closestCrease.ParentRoofShape, local, normal, properties, false);
                        closestCrease.ParentRoofShape.AddChildElement(roofWindow, false);
                        document.Insert(roofWindow, story.CurrentFoil, Document.UndoMode.NoPermission);
                        document.ViewManInsert(closestCrease.ParentRoofShape, false);
                        element = roofWindow;
                    }
                    else
                    {
                        BasePropertiesCollList windowPropsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseWindow), 0);
                        if (windowPropsList == null)
                        {
                            return null;
                        }
                        var windowProps = windowPropsList.GetTypedObject(typeof(BaseWindowProperties)) as BaseWindowProperties;
                        var sillProps = windowPropsList.GetTypedObject(typeof(SillProperties)) as SillProperties;
                        if ((windowProps == null) || (sillProps == null))
                        {
                            return null;
                        }
                        // Object window fields: four flags (swap inside/out, swap left/right, no
                        // inside sill, no outside sill), width, height and parapet.
                        Boolean swapInsideOut = AcpChunkFile.ReadBool(reader);
                        Boolean swapLeftRight = AcpChunkFile.ReadBool(reader);
                        Boolean noInsideSill = AcpChunkFile.ReadBool(reader);
                        Boolean noOutsideSill = AcpChunkFile.ReadBool(reader);
                        // A sill that the record marks as absent is set invisible; otherwise it is
                        // a physical object only.
                        sillProps.Inside.Type = noInsideSill ? SillType.Invisible : SillType.PhysicalObjectOnly;
                        sillProps.Outside.Type = noOutsideSill ? SillType.Invisible : SillType.PhysicalObjectOnly;
                        windowProps.Width = Util.Round(reader.ReadSingle());
                        windowProps.Height = Util.Round(reader.ReadSingle());
                        windowProps.ParapetHeight = AddFloorHeight(story, Util.Round(reader.ReadSingle()));
                        // The insert point is raised by parapet plus half the height; the parapet
                        // already includes the story's floor height preset.
                        insertPoint.z += windowProps.ParapetHeight + (0.5 * windowProps.Height);
                        Int32 nameLength = reader.ReadInt32();
                        String fileName = Path.GetFileName(AcpChunkFile.ReadFixedString(reader, nameLength)).ToLower();
                        String objectFile = Path.Combine(CadvillaFolder, fileName.Replace(AcoExtension, CygExtension));
                        IFileTypeCategory fileTypeCategory = IOManager.IOCategories[AECCategoryType.Window];
                        if (PathListItem.IsRelativePath(objectFile) && (fileTypeCategory != null))
                        {
                            windowProps.ObjectFile = fileTypeCategory.DefaultPaths.GetAbsolutePath(objectFile);
                        }
                        else
                        {
                            windowProps.ObjectFile = objectFile;
                        }
                        // Two blocks whose length comes before them are skipped.
                        int skipSize = reader.ReadInt32();
                        reader.BaseStream.Position += skipSize;
                        Int32 skipSize2 = reader.ReadInt32();
                        reader.BaseStream.Position += skipSize2;
                        // A window needs a wall under its point; with none, null is returned.
                        BaseWall wall = environment.GetObjectAtPos(ObjectSearchScope.ForFoil, story.CurrentFoil, typeof(BaseWall), new Vector2(insertPoint)) as BaseWall;
                        if (wall == null)
                        {
                            return null;
                        }
                        Vector3 normal = wall.WallSides[WallSideType.Inside].GetNormal();
                        // The insert point's x and y are moved onto the wall's centre line at the
                        // nearest perpendicular point; its z stays.
                        Vector3 wallPoint = wall.CenterLine.PerpendicularPoint(insertPoint);
                        insertPoint.x = wallPoint.x;
                        insertPoint.y = wallPoint.y;
                        Transform3D local = new Transform3D();
                        local.RotateZ(BaseOpening.GetNormalRotationZ(normal));
                        local.MoveTo(insertPoint);
                        // The swap flags go into a DoorPlacement with property index 0, and it
                        // becomes the window's Tag.
                        var placement = new DoorPlacement { PropsIndex = 0, SwapLeftRight = swapLeftRight, SwapInsideOut = swapInsideOut };
                        var window = new Torvolio.CaltaRa.Elements.BaseWindow(document, wall, local, normal, windowPropsList, false);
                        window.Tag = new ObjectTag((ITagPart)placement);
                        wall.AddChildElement(window, false);
                        var textProps = new TextProperties(typeof(BSillText), 0);
                        textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));
                        WindowRepresentationProperties reprProps = window.WindowRepresentationProps;
                        // A sill text is created only when the window's representation properties
                        // ask for one; the representation is set to Object in any case.
                        if ((reprProps != null) && reprProps.ShowSillText)
                        {
                            new BSillText(document, window, null, textProps);
                        }
                        if (reprProps != null)
                        {
                            reprProps.RepresentationType = OpeningRepresentationType.Object;
                        }
                        document.Insert(window, story.CurrentFoil, Document.UndoMode.NoPermission);
                        element = window;
                    }
                }
                else
                {
                    // Window construction branch: the registered construction list must contain
                    // both construction and sill properties, otherwise null is returned.
                    BasePropertiesCollList constructionPropsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseWindowConstruction), 0);
                    if (constructionPropsList == null)
                    {
                        return null;
                    }
                    var constructionProps = constructionPropsList.GetTypedObject(typeof(WindowConstructionProperties)) as WindowConstructionProperties;
                    var sillProps = constructionPropsList.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Openings.SillProperties)) as Torvolio.CaltaRa.Elements.Openings.SillProperties;
                    if ((constructionProps == null) || (sillProps == null))
                    {
                        return null;
                    }
                    Int32 afmLength = 0;
                    new String(reader.ReadChars(15));
                    // This value picks the layout of the next block: 3, 5, 6 or 10. Each case and
                    // the default consume 320 bytes after the 4-byte skip, so the fields after the
                    // switch are at the same offset whatever the value.
                    Int32 casementCount = reader.ReadInt32();
                    reader.BaseStream.Position += 4L;
                    switch (casementCount)
                    {
                        case 3:
                            {
                                // Stored lengths are scaled by 0.01 and rounded to 5 decimals, so
                                // 125.0 becomes 1.25.
                                constructionProps.Height = Util.Round(0.01 * reader.ReadDouble(), 5);
                                constructionProps.Width = Util.Round(0.01 * reader.ReadDouble(), 5);
                                Double offsetX = Util.Round(0.01 * reader.ReadDouble(), 5);
                                Double offsetY = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 8L;
                                reader.BaseStream.Position += 0x118L;
                                if (constructionProps.Height < MinimumWindowHeight)
                                {
                                    constructionProps.Height = MinimumWindowHeight;
                                }
                                // Layout 3 passes its two offsets as top and bottom arch rise;
                                // when both are near zero, SetupConstruction makes a rectangular
                                // casement.
                                SetupConstruction(constructionProps.Construction, constructionProps.Width, constructionProps.Height, offsetX, offsetY);
                                break;
                            }
                        case 5:
                            {
                                Double leftHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                                Double rightHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                                // Layout 5 uses the larger of the left and right heights and a top
                                // arch rise with no bottom rise.
                                constructionProps.Height = Util.Max(leftHeight, rightHeight);
                                constructionProps.Width = Util.Round(0.01 * reader.ReadDouble(), 5);
                                Double archRise = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 88L;
                                reader.BaseStream.Position += 200L;
                                if (constructionProps.Height < MinimumWindowHeight)
                                {
                                    constructionProps.Height = MinimumWindowHeight;
                                }
                                SetupConstruction(constructionProps.Construction, constructionProps.Width, constructionProps.Height, archRise, 0.0);
                                break;
                            }
                        case 6:
                            {
                                constructionProps.Width = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 16L;
                                Double topHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 32L;
                                Int32 hasTop = reader.ReadInt32();
                                reader.BaseStream.Position += 28L;
                                Double mainHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 16L;
                                reader.BaseStream.Position += 8L;
                                Double bottomHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 24L;
                                Int32 hasBottom = reader.ReadInt32();
                                reader.BaseStream.Position += 12L;
                                reader.BaseStream.Position += 0x90L;
                                // Layout 6 adds its optional parts to the main height: main 1.0
                                // with top 0.4 (present) and bottom 0.3 (absent) gives 1.4.
                                constructionProps.Height = mainHeight;
                                if (hasTop != 0)
                                {
                                    constructionProps.Height += topHeight;
                                }
                                if (hasBottom != 0)
                                {
                                    constructionProps.Height += bottomHeight;
                                }
                                if (constructionProps.Height < MinimumWindowHeight)
                                {
                                    constructionProps.Height = MinimumWindowHeight;
                                }
                                SetupConstruction(constructionProps.Construction, constructionProps.Width, constructionProps.Height, 0.0, 0.0);
                                break;
                            }
                        case 10:
                            {
                                reader.BaseStream.Position += 4L;
                                // Layout 10 also gives the length of the text block that is loaded
                                // after the fixed fields.
                                afmLength = reader.ReadInt32();
                                constructionProps.Height = Util.Round(0.01 * reader.ReadDouble(), 5);
                                constructionProps.Width = Util.Round(0.01 * reader.ReadDouble(), 5);
                                reader.BaseStream.Position += 16L;
                                reader.BaseStream.Position += 280L;
                                if (constructionProps.Height < MinimumWindowHeight)
                                {
                                    constructionProps.Height = MinimumWindowHeight;
                                }
                                SetupConstruction(constructionProps.Construction, constructionProps.Width, constructionProps.Height, 0.0, 0.0);
                                break;
                            }
                        // Unknown layouts skip the block and leave the construction as the
                        // properties had it.
                        default:
                            reader.BaseStream.Position += 320L;
                            break;
                    }
                    reader.BaseStream.Position += 8L;
                    Double parapetHeight = Util.Round(0.01 * reader.ReadDouble(), 5);
                    // The parapet includes the story's floor height preset, and the insert point
                    // is raised by parapet plus half the height.
                    constructionProps.ParapetHeight = AddFloorHeight(story, parapetHeight);
                    insertPoint.z += constructionProps.ParapetHeight + (0.5 * constructionProps.Height);
                    reader.BaseStream.Position += 80L;
                    Int64 sillFlag = reader.ReadInt32();
                    // One flag sets both sills: 0 makes them invisible, any other value physical.
                    sillProps.Inside.Type = (sillFlag == 0L) ? SillType.Invisible : SillType.PhysicalObjectOnly;
                    sillProps.Outside.Type = (sillFlag == 0L) ? SillType.Invisible : SillType.PhysicalObjectOnly;
                    reader.BaseStream.Position += 12L;
                    // Rabbet kind 1 means inside and 2 outside; any other value leaves Left.
                    Int32 rabbetKind = reader.ReadInt32();
                    Torvolio.CaltaRa.Elements.Openings.BaseOpeningProperties opProps = constructionPropsList.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Openings.BaseOpeningProperties)) as Torvolio.CaltaRa.Elements.Openings.BaseOpeningProperties;
                    if (opProps != null)
                    {
                        opProps.RabbetType = RabbetType.Left;
                        if (rabbetKind == 1)
                        {
                            opProps.RabbetType = RabbetType.Inside;
                        }
                        else if (rabbetKind == 2)
                        {
                            opProps.RabbetType = RabbetType.Outside;
                        }
                    }
                    reader.BaseStream.Position += 12L;
                    if (opProps != null)
                    {
                        opProps.RabbetDepth = Util.Round(0.01 * reader.ReadDouble(), 5);
                        opProps.RabbetLeft = Util.Round(0.01 * reader.ReadDouble(), 5);
                        opProps.RabbetRight = Util.Round(0.01 * reader.ReadDouble(), 5);
                        opProps.RabbetTop = Util.Round(0.01 * reader.ReadDouble(), 5);
                        opProps.RabbetBottom = Util.Round(0.01 * reader.ReadDouble(), 5);
                    }
                    else
                    {
                        // The five rabbet doubles (40 bytes) are skipped when there are no opening
                        // properties to store them in.
                        reader.BaseStream.Position += 40L;
                    }
                    reader.BaseStream.Position += 96L;
                    reader.BaseStream.Position += 16L;
                    reader.BaseStream.Position += 8L;
                    // Layouts 3, 5 and 6 read the frame profile; the others skip the same 16
                    // bytes.
                    if ((casementCount == 3) || (casementCount == 5) || (casementCount == 6))
                    {
                        constructionProps.Construction.Frame.Profile.Depth = Util.Round(0.01 * reader.ReadDouble(), 5);
                        constructionProps.Construction.Frame.Profile.Width = Util.Round(0.01 * reader.ReadDouble(), 5);
                    }
                    else
                    {
                        reader.BaseStream.Position += 16L;
                    }
                    Double depthOffset = Util.Round(0.01 * reader.ReadDouble(), 5);
                    Double overlap = Util.Round(0.01 * reader.ReadDouble(), 5);
                    // Layout 3 casements get a fixed profile of 0.04 by 0.06 and the depth offset
                    // and overlap read here, replacing the SetupConstruction defaults. Layouts 5
                    // and 6 turn off casement frames.
                    foreach (Casement casement in constructionProps.Construction.Casements)
                    {
                        if (casementCount == 3)
                        {
                            casement.Profile.Depth = 0.04;
                            casement.Profile.Width = 0.06;
                            casement.DepthOffset = depthOffset;
                            casement.Overlap = overlap;
                        }
                        else if ((casementCount == 5) || (casementCount == 6))
                        {
                            casement.CreateFrame = false;
                        }
                    }
                    reader.BaseStream.Position += 8L;
                    reader.BaseStream.Position += 8L;
                    reader.BaseStream.Position += 112L;
                    // Both sills get fixed values, not file values: a 90° angle, 0.05 extension in
                    // depth, no side extensions and a thickness of 0.03.
                    sillProps.Inside.Angle = 90.0 * Util.DEGREES_TO_RADIANS;
                    sillProps.Inside.BottomUsesAngle = false;
                    sillProps.Inside.ExtendDepth = 0.05;
                    sillProps.Inside.ExtendLeft = 0.0;
                    sillProps.Inside.ExtendRight = 0.0;
                    sillProps.Inside.Thickness = 0.03;
                    sillProps.Outside.Angle = 90.0 * Util.DEGREES_TO_RADIANS;
                    sillProps.Outside.BottomUsesAngle = false;
                    sillProps.Outside.ExtendDepth = 0.05;
                    sillProps.Outside.ExtendLeft = 0.0;
                    sillProps.Outside.ExtendRight = 0.0;
                    sillProps.Outside.Thickness = 0.03;
                    reader.BaseStream.Position += 40L;
                    // For layout 10, text data of afmLength characters follows a further 136
                    // bytes.
                    if ((casementCount == 10) && (afmLength > 0))
                    {
                        reader.BaseStream.Position += 136L;
                        // The loader is looked up by a name ending in ".afm"; if there is none, a
                        // warning is added and the layout-10 data is not used.
                        IConstructionLoader loader = IOManager.FindLoaderByExtension("x.afm") as IConstructionLoader;
                        if (loader != null)
                        {
                            // The text is stored with '#' between lines. It is split into lines,
                            // written to a temporary file, loaded from there, and the result is
                            // copied into the construction.
                            var lines = AcpChunkFile.ReadString(reader, afmLength).Split(new char[] { '#' });
                            String path = Path.GetTempFileName();
                            try
                            {
                                File.WriteAllLines(path, lines);
                                Construction construction = loader.Load(path);
                                if (construction != null)
                                {
                                    constructionProps.Construction.CopyValuesFrom(construction);
                                }
                            }
                            finally
                            {
                                // The temporary file is deleted even when loading throws.
                                File.Delete(path);
                            }
                        }
                        else
                        {
                            this.Context.AddWarning(Torvolio.PlugIns.AcpLoader.ResourceHelper.GetString("strWarningNoAfmImport"), true);
                        }
                    }
                    // As for object windows, a wall must exist under the point, the point is moved
                    // onto its centre line and the construction faces along the inside normal.
                    BaseWall wall = environment.GetObjectAtPos(ObjectSearchScope.ForFoil, story.CurrentFoil, typeof(BaseWall), new Vector2(insertPoint)) as BaseWall;
                    if (wall == null)
                    {
                        return null;
                    }
                    Vector3 wallNormal = wall.WallSides[WallSideType.Inside].GetNormal();
                    Vector3 wallPoint = wall.CenterLine.PerpendicularPoint(insertPoint);
                    insertPoint.x = wallPoint.x;
                    insertPoint.y = wallPoint.y;
                    Transform3D transform = new Transform3D();
                    transform.RotateZ(BaseOpening.GetNormalRotationZ(wallNormal));
                    transform.MoveTo(insertPoint);
                    var windowConstruction = new BaseWindowConstruction(document, wall, transform, wallNormal, constructionPropsList, false);
                    var placement = new DoorPlacement { PropsIndex = 0 };
                    windowConstruction.Tag = new ObjectTag((ITagPart)placement);
                    wall.AddChildElement(windowConstruction, false);
                    var sillTextProps = new TextProperties(typeof(BSillText), 0);
                    sillTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(sillTextProps, false));
                    WindowRepresentationProperties repProps = windowConstruction.WindowRepresentationProps;
                    if ((repProps != null) && repProps.ShowSillText)
                    {
                        new BSillText(document, windowConstruction, null, sillTextProps);
                    }
                    if (repProps != null)
                    {
                        repProps.RepresentationType = OpeningRepresentationType.Object;
                    }
                    document.Insert(windowConstruction, story.CurrentFoil, Document.UndoMode.NoPermission);
                    element = windowConstruction;
                }
            }
            return element;
        }

        /// <summary>
        /// Reads one object record and adds it to Context.Objects and, when there is a parent, to
        /// the parent's Objects as well. A group reads its childCount children after itself, depth
        /// first.
        /// </summary>
        private void ReadObject(BinaryReader reader, Int32 buildingIndex, GroupObjectData parent)
        {
            if ((reader == null) || (this.Context == null))
            {
                return;
            }
            Int32 objectId = reader.ReadInt32();
            // Only 0x1000 (mesh link) and 0x2000 (group) are accepted; any other id is logged and
            // nothing more is read.
            if ((objectId != 0x1000L) && (objectId != 0x2000L))
            {
                Logging.Log(null, "ReadObject", "Wrong object-ID!?", LoggingType.Error);
                return;
            }
            reader.BaseStream.Position += 8L;
            Matrix4 matrix = AcpChunkFile.ReadTransform(reader);
            // Only top-level objects get Origin added to their transform; children keep the matrix
            // as read.
            if (parent == null)
            {
                matrix.PostTranslate(this.Origin);
            }
            reader.BaseStream.Position += 13L;
            reader.ReadInt32();
            if (objectId == 0x1000L)
            {
                Int32 size = reader.ReadInt32();
                reader.ReadInt32();
                reader.ReadInt32();
                reader.ReadSingle();
                reader.ReadInt32();
                reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                // A mesh link gets its name from a string of size characters, and its texture ids
                // from the list that follows it.
                var item = new MeshObjectLink(this.Context, AcpChunkFile.ReadFixedString(reader, size));
                item.BuildingIndex = buildingIndex;
                item.Parent = parent;
                item.Transformation.CopyValuesFrom(matrix);
                item.TexIDs = ReadIdList(reader);
                if (parent != null)
                {
                    parent.Objects.Add((IObjectData)item);
                }
                this.Context.Objects.Add((IObjectData)item);
            }
            else if (objectId == 0x2000L)
            {
                Int32 childCount = reader.ReadInt32();
                Int32 nameLength = reader.ReadInt32();
                reader.ReadSingle();
                reader.ReadInt32();
                reader.ReadInt32();
                reader.BaseStream.Position += 4L;
                var interiorItem = new GroupObjectData(AcpChunkFile.ReadFixedString(reader, nameLength));
                interiorItem.BuildingIndex = buildingIndex;
                interiorItem.Parent = parent;
                interiorItem.Transformation.CopyValuesFrom(matrix);
                if (parent != null)
                {
                    parent.Objects.Add((IObjectData)interiorItem);
                }
                this.Context.Objects.Add((IObjectData)interiorItem);
                // Children come right after the group header, so the recursion consumes the whole
                // subtree before the caller reads the next sibling.
                for (Int32 i = 0; i < childCount; i++)
                {
                    this.ReadObject(reader, buildingIndex, interiorItem);
                }
            }
        }

        /// <summary>
        /// Builds the stair input polygon and type from the three record points according to the
        /// kind, then shifts the polygon by Origin. Kinds not listed here leave the polygon empty.
        /// </summary>
        private void SetStairInputPolygon(Torvolio.CaltaRa.Elements.Stair.BaseStairProperties props, Int32 stairKind, Vector2 start, Vector2 middle, Vector2 end, Double z)
        {
            props.InputPolygon = new Poly3();
            // The side is Left when end lies left of the line from start to middle, and Right
            // otherwise.
            if (end.OnLeftSide(start, middle))
            {
                props.InputMode = eStairSide.Left;
            }
            else
            {
                props.InputMode = eStairSide.Right;
            }
            // Kinds come in pairs: the even kind of each pair gives the straight variant and the
            // odd one the quarter variant.
            if ((stairKind == 0) || (stairKind == 1))
            {
                props.StairType = (stairKind == 0) ? eStairType.Straight : eStairType.Quarter;
                props.InputPolygon.Points.Add(new Vector3(start, z));
                props.InputPolygon.Points.Add(new Vector3(middle, z));
            }
            else if ((stairKind == 2) || (stairKind == 3))
            {
                props.StairType = (stairKind == 2) ? eStairType.L_Straight : eStairType.L_Quater;
                props.InputPolygon.Points.Add(new Vector3(start, z));
                props.InputPolygon.Points.Add(new Vector3(middle, z));
                props.InputPolygon.Points.Add(new Vector3(end, z));
            }
            else if ((stairKind == 4) || (stairKind == 5))
            {
                props.StairType = (stairKind == 4) ? eStairType.L_Straight : eStairType.L_Quater;
                props.InputPolygon.Points.Add(new Vector3(start, z));
                props.InputPolygon.Points.Add(new Vector3(middle, z));
                props.InputPolygon.Points.Add(new Vector3(end, z));
                // The fourth corner completes a parallelogram: start (0,0), middle (3,0) and end
                // (3,2) give (0,2). The landing distance here is the middle-to-end length, 2.
                Vector2 corner = start + (end - middle);
                props.InputPolygon.Points.Add(new Vector3(corner, z));
                props.MinDistanceToNextLanding = middle.GetDistanceTo(end);
            }
            else if ((stairKind == 6) || (stairKind == 7))
            {
                props.StairType = (stairKind == 6) ? eStairType.Straight : eStairType.Quarter;
                props.InputPolygon.Points.Add(new Vector3(start, z));
                props.InputPolygon.Points.Add(new Vector3(middle, z));
                props.InputPolygon.Points.Add(new Vector3(end, z));
            }
            else if ((stairKind == 8) || (stairKind == 9))
            {
                props.StairType = (stairKind == 8) ? eStairType.Straight : eStairType.Quarter;
                // The arc centre is the parallelogram's fourth corner: start (0,0), middle (2,0)
                // and end (2,2) give centre (0,2). The two radii come from the start angle and
                // both distances.
                Vector2 center = start + (end - middle);
                Double angle = (start - center).Angle;
                Double distanceToStart = center.GetDistanceTo(start);
                Double distanceToEnd = center.GetDistanceTo(end);
                Double radiusX = Util.Abs((Util.Cos(angle) * distanceToStart) + (Util.Sin(angle) * distanceToEnd));
                Double radiusY = Util.Abs((Util.Cos(angle) * distanceToEnd) + (Util.Sin(angle) * distanceToStart));
                // The arc from start to end is discretised, and each point becomes a polygon point
                // at height z.
                foreach (Vector2 arcPoint in new Torvolio.CyMath.Geo2D.Arc2(center, radiusX, radiusY, start, end).Discretize(false).Points)
                {
                    props.InputPolygon.Points.Add(new Vector3(arcPoint, z));
                }
            }
            else if ((stairKind == 10) || (stairKind == 11))
            {
                props.StairType = (stairKind == 10) ? eStairType.Straight : eStairType.Quarter;
                props.InputPolygon.Points.Add(new Vector3(start, z));
                props.InputPolygon.Points.Add(new Vector3(middle, z));
                props.InputPolygon.Points.Add(new Vector3(end, z));
                Vector2 corner = start + (end - middle);
                props.InputPolygon.Points.Add(new Vector3(corner, z));
            }
            else if ((stairKind == 14) || (stairKind == 15))
            {
                props.StairType = (stairKind == 14) ? eStairType.Straight : eStairType.Quarter;
                props.InputPolygon.Points.Add(new Vector3(start, z));
            }
            // The translation adds Origin.z to the z passed in as well.
            props.InputPolygon.Translate(this.Origin);
        }

        /// <summary>
        /// Reads a texture id list: two ints, then the count, then count ints. Returns null only
        /// for a null reader.
        /// </summary>
        private static List<Int32> ReadIdList(BinaryReader reader)
        {
            if (reader == null)
            {
                return null;
            }
            reader.ReadInt32();
            reader.ReadInt32();
            Int32 count = reader.ReadInt32();
            // The capacity is limited to the number of ints left in the stream and to at least 0,
            // so a bad count cannot ask for a huge or negative capacity.
            Int64 available = (reader.BaseStream.Length - reader.BaseStream.Position) / 4L;
            var item = new List<Int32>((Int32)Math.Max(0L, Math.Min((Int64)count, available)));
            for (Int32 i = 0; i < count; i++)
            {
                item.Add(reader.ReadInt32());
            }
            return item;
        }

        /// <summary>
        /// Adds texture mappings for an opening: the first id goes to the body, then ids for the
        /// inside and outside sill when sill properties and enough ids exist.
        /// </summary>
        private static void ApplyOpeningTextures(BaseOpening opening, List<Int32> texIds)
        {
            if ((opening == null) || (texIds == null) || (texIds.Count == 0))
            {
                return;
            }
            var tag = opening.Tag as ObjectTag;
            if (tag == null)
            {
                tag = new ObjectTag(texIds.Count);
                opening.Tag = tag;
            }
            // Inside sill uses id 1; outside sill uses id 2, or id 3 for object openings. With ids
            // [a,b,c,d], an object gets body a, inside b and outside d.
            Int32 insideIndex = 1;
            Int32 outsideIndex = 2;
            if (opening is BaseOpeningObject)
            {
                var item = new TextureMapping() { PropsIndex = 0, TexIndex = texIds[0] };
                tag.Add(item);
                outsideIndex = 3;
            }
            if (opening is BaseOpeningConstruction)
            {
                var constructionMapping = new TextureMapping();
                constructionMapping.PropsIndex = 0;
                constructionMapping.MatIndex = 0;
                constructionMapping.TexIndex = texIds[0];
                tag.Add(constructionMapping);
            }
            // The sill mappings point at the sill properties by their index in the opening's
            // property list.
            var typedObject = opening.Properties.GetTypedObject(typeof(SillProperties)) as SillProperties;
            if ((typedObject != null) && (insideIndex < texIds.Count))
            {
                var insideSillMapping = new TextureMapping();
                insideSillMapping.PropsIndex = opening.Properties.IndexOf(typedObject);
                insideSillMapping.MatIndex = 0;
                insideSillMapping.TexIndex = texIds[insideIndex];
                tag.Add(insideSillMapping);
            }
            if ((typedObject != null) && (outsideIndex < texIds.Count))
            {
                var outsideSillMapping = new TextureMapping();
                outsideSillMapping.PropsIndex = opening.Properties.IndexOf(typedObject);
                outsideSillMapping.MatIndex = 1;
                outsideSillMapping.TexIndex = texIds[outsideIndex];
                tag.Add(outsideSillMapping);
            }
        }

        /// <summary>
        /// Finds the room whose id matches a wall segment finish on this foil. It takes the first
        /// inside segment whose Reference is a BRoom, and returns null when none matches.
        /// </summary>
        private static BRoom FindRoom(BFoil foil, Int32 roomId)
        {
            if (foil == null)
            {
                return null;
            }
            foreach (Torvolio.CyCore.IBaseObject baseObject in ((Torvolio.CyCore.BGroup)foil).BaseObjectList)
            {
                var wall = baseObject as BaseWall;
                if (wall != null)
                {
                    ObjectTag tag = wall.Tag as ObjectTag;
                    if (tag != null)
                    {
                        foreach (ITagPart part in tag)
                        {
                            var finish = part as WallSegmentFinish;
                            // Only finishes with a segment index that still exists on the wall are
                            // considered.
                            if ((finish != null) && ((finish.RoomID == roomId) && finish.HasValidSegmentIndex(wall)))
                            {
                                WallSegment wallSegment = finish.GetWallSegment(wall);
                                if ((wallSegment != null) && wallSegment.IsInside)
                                {
                                    var reference = wallSegment.Reference as BRoom;
                                    if (reference != null)
                                    {
                                        return reference;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Adds the story's floor height preset to a height, for example 0.9 + 0.15 = 1.05; the
        /// height comes back unchanged when there is no story or properties.
        /// </summary>
        private static Double AddFloorHeight(BStory story, Double height)
        {
            if ((story == null) || (story.Props == null))
            {
                return height;
            }
            return (height + story.Props.FloorHeightPreset);
        }

        /// <summary>
        /// Resets a construction to a single 1.0 by 1.0 field with one casement of the given size.
        /// The casement is an arch only when a rise is not near zero.
        /// </summary>
        private static void SetupConstruction(Torvolio.CaltaRa.Elements.OpeningConstruction.Construction construction, Double width, Double height, Double archRiseTop, Double archRiseBottom)
        {
            if (construction == null)
            {
                return;
            }
            // Clearing first removes any casements and fields that were there before.
            construction.Clear(false);
            construction.Raster.FieldsX.Clear();
            construction.Raster.FieldsX.Add(1.0);
            construction.Raster.FieldsY.Clear();
            construction.Raster.FieldsY.Add(1.0);
            // A non-zero top or bottom rise gives a parabolic arch casement; both near zero give a
            // rectangular one.
            Casement casement = (Util.NearZero(archRiseTop) && Util.NearZero(archRiseBottom)) ? ((Casement)new CasementRectangle(construction)) : ((Casement)new CasementArch(construction, ArchType.Parabolic)
            {
                ArchRiseTop = archRiseTop,
                ArchRiseBottom = archRiseBottom
            });
            // Default depth offset and overlap; CreateOpening replaces them for layout 3.
            casement.DepthOffset = -0.02;
            casement.Overlap = 0.01;
            construction.Casements.Add(casement);
            construction.Width = width;
            construction.Height = height;
            construction.ValidateElementNames();
        }

        /// <summary>
        /// Maps stair texture ids to material indexes on the stair's tag. Only lists of exactly 3
        /// or 4 ids add mappings.
        /// </summary>
        private static void ApplyStairTextures(BaseStair stair, List<Int32> texIds)
        {
            if (stair == null)
            {
                return;
            }
            var tag = stair.Tag as ObjectTag;
            if (tag == null)
            {
                tag = new ObjectTag(5);
                stair.Tag = tag;
            }
            // With three ids [a,b,c]: materials 0, 1 and 5 get a, material 2 gets c and material 4
            // gets b.
            if (texIds.Count == 3)
            {
                var item = new TextureMapping();
                item.PropsIndex = 0;
                item.MatIndex = 0;
                item.TexIndex = texIds[0];
                tag.Add(item);
                var item2 = new TextureMapping();
                item2.PropsIndex = 0;
                item2.MatIndex = 1;
                item2.TexIndex = texIds[0];
                tag.Add(item2);
                var item3 = new TextureMapping();
                item3.PropsIndex = 0;
                item3.MatIndex = 2;
                item3.TexIndex = texIds[2];
                tag.Add(item3);
                var item4 = new TextureMapping();
                item4.PropsIndex = 0;
                item4.MatIndex = 4;
                item4.TexIndex = texIds[1];
                tag.Add(item4);
                var item5 = new TextureMapping();
                item5.PropsIndex = 0;
                item5.MatIndex = 5;
                item5.TexIndex = texIds[0];
                tag.Add(item5);
            }
            else if (texIds.Count == 4)
            {
                var item6 = new TextureMapping();
                item6.PropsIndex = 0;
                item6.MatIndex = 0;
                item6.TexIndex = texIds[0];
                tag.Add(item6);
                var item7 = new TextureMapping();
                item7.PropsIndex = 0;
                item7.MatIndex = 1;
                item7.TexIndex = texIds[2];
                tag.Add(item7);
                var item8 = new TextureMapping();
                item8.PropsIndex = 0;
                item8.MatIndex = 2;
                item8.TexIndex = texIds[2];
                tag.Add(item8);
                var item9 = new TextureMapping();
                item9.PropsIndex = 0;
                item9.MatIndex = 3;
                item9.TexIndex = texIds[3];
                tag.Add(item9);
                var item10 = new TextureMapping();
                item10.PropsIndex = 0;
                item10.MatIndex = 6;
                item10.TexIndex = texIds[1];
                tag.Add(item10);
            }
        }

        /// <summary>
        /// Reads the stair detail block: width, start and end levels, view replacement type, input
        /// polygon data and both handrail flags.
        /// </summary>
        private static void ReadStairDetails(Torvolio.CaltaRa.Elements.Stair.BaseStairProperties props, Int32 stairKind, BinaryReader reader)
        {
            reader.ReadDouble();
            reader.ReadDouble();
            var straightWidth = reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            var width = reader.ReadDouble();
            var levelStart = reader.ReadDouble();
            var levelEnd = reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadSingle();
            reader.ReadSingle();
            reader.ReadSingle();
            reader.ReadSingle();
            reader.ReadInt32();
            reader.ReadSingle();
            reader.ReadSingle();
            reader.ReadInt32();
            // Straight and quarter kinds (0 and 1) use the straight width field and the others use
            // the general width, both scaled by 0.01: 100 becomes 1.0.
            if ((stairKind == 0) || (stairKind == 1))
            {
                props.StairWidth = Util.Round(0.01 * straightWidth);
            }
            else
            {
                props.StairWidth = Util.Round(0.01 * width);
            }
            // Start and end levels come from the file and are marked as not changeable.
            props.LevelChangeable = false;
            props.LevelStart = Util.Round(0.01 * levelStart);
            props.LevelEnd = Util.Round(0.01 * levelEnd);
            AcpChunkFile.SkipBytes(reader, 0x20);
            AcpChunkFile.SkipDoubles(reader, 5);
            Int32 viewFlags = reader.ReadInt32();
            reader.ReadInt32();
            reader.ReadInt32();
            // The flags are checked in order 8, 0x10, 0x20, so 0x18 gives Bumber; no matching bit
            // means no visual replacement.
            if ((viewFlags & 8) == 8)
            {
                props.ReplacementViewType = eReplacementViewType.Bumber;
            }
            else if ((viewFlags & 0x10) == 0x10)
            {
                props.ReplacementViewType = eReplacementViewType.Symbol;
            }
            else if ((viewFlags & 0x20) == 0x20)
            {
                props.ReplacementViewType = eReplacementViewType.SymbolAndBumper;
            }
            else
            {
                props.ReplacementViewType = eReplacementViewType.NoVisualReplacement;
            }
            reader.BaseStream.Position += 4L;
            ReadStairPolygon(reader, stairKind, props);
            // Each handrail is a flag int followed by 0x114 bytes that are skipped.
            props.HandrailLeft.CreateHandrail = reader.ReadInt32() > 0;
            reader.BaseStream.Position += 0x114L;
            props.HandrailRight.CreateHandrail = reader.ReadInt32() > 0;
            reader.BaseStream.Position += 0x114L;
        }

        /// <summary>
        /// For kinds 14 and 15 reads a stored polygon of up to 30 points relative to the start
        /// point; for the other kinds skips 50 doubles.
        /// </summary>
        private static void ReadStairPolygon(BinaryReader reader, Int32 stairKind, Torvolio.CaltaRa.Elements.Stair.BaseStairProperties props)
        {
            if ((stairKind == 14) || (stairKind == 15))
            {
                // The base point is the start point that SetStairInputPolygon placed, Origin
                // already included.
                var x = props.InputPolygon.Points[0].x;
                var y = props.InputPolygon.Points[0].y;
                Int32 pointCount = reader.ReadInt32();
                props.InputPolygon.Points.Clear();
                for (Int32 i = 0; i < pointCount; i++)
                {
                    props.InputPolygon.Points.Add(new Vector3());
                }
                // The x values come first as 30 floats, then the y values as 30 floats; unused
                // slots are skipped. Base (110,55) with x [0,300] and y [0,250] gives (110,55) and
                // (113,57.5).
                for (Int32 j = 0; j < 30; j++)
                {
                    if (j < pointCount)
                    {
                        props.InputPolygon.Points[j].x = x + Util.Round(0.01f * reader.ReadSingle());
                        continue;
                    }
                    AcpChunkFile.SkipFloats(reader, 1);
                }
                for (Int32 k = 0; k < 30; k++)
                {
                    if (k < pointCount)
                    {
                        props.InputPolygon.Points[k].y = y + Util.Round(0.01f * reader.ReadSingle());
                        continue;
                    }
                    AcpChunkFile.SkipFloats(reader, 1);
                }
                AcpChunkFile.SkipBytes(reader, 0x18);
                // A stored side of 0 means Right, 1 OnPerpendicular and 2 Left; other values keep
                // the side set from the three points.
                Int32 inputSide = reader.ReadInt32();
                if (inputSide == 0)
                {
                    props.InputMode = eStairSide.Right;
                }
                else if (inputSide == 1)
                {
                    props.InputMode = eStairSide.OnPerpendicular;
                }
                else if (inputSide == 2)
                {
                    props.InputMode = eStairSide.Left;
                }
                AcpChunkFile.SkipBytes(reader, 0x80);
            }
            else
            {
                AcpChunkFile.SkipDoubles(reader, 0x32);
            }
        }

        /// <summary>
        /// Reads a roof style block: header thicknesses, then one section per outline edge with its
        /// creases, and lets the style set the section types.
        /// </summary>
        private static RoofStyle ReadRoofStyle(BinaryReader reader)
        {
            var roofStyle = new RoofStyle();
            reader.ReadChars(12);
            ReadRoofStyleHeader(reader, roofStyle);
            reader.ReadInt32();
            reader.BaseStream.Position += 400L;
            reader.BaseStream.Position += 4L;
            Int32 sectionCount = reader.ReadInt32();
            reader.BaseStream.Position += 84L;
            for (Int32 i = 0; i < sectionCount; i++)
            {
                ReadRoofSection(reader, roofStyle, i);
            }
            // Section types are set after all sections are read.
            roofStyle.DetermineSectionTypes();
            return roofStyle;
        }

        /// <summary>
        /// Consumes a fixed 720-byte header: 8 bytes, 31 doubles and 0x1d0 bytes. Only construction
        /// and cladding thickness are kept, each scaled by 0.01.
        /// </summary>
        private static void ReadRoofStyleHeader(BinaryReader reader, RoofStyle roofStyle)
        {
            reader.ReadInt32();
            reader.BaseStream.Position += 4L;
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            var constructionThickness = reader.ReadDouble();
            var claddingThickness = reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            AcpChunkFile.SkipDoubles(reader, 7);
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            reader.ReadDouble();
            AcpChunkFile.SkipBytes(reader, 0x1d0);
            // Construction thickness has to be set here, before the sections are read, because
            // ReadRoofCrease uses it.
            roofStyle.CladdingThickness = Util.Round(0.01 * claddingThickness);
            roofStyle.ConstructionThickness = Util.Round(0.01 * constructionThickness);
        }

        /// <summary>
        /// Adds a section to the style and reads its overhang and creases.
        /// </summary>
        private static void ReadRoofSection(BinaryReader reader, RoofStyle roofStyle, Int32 sectionIndex)
        {
            var section = new RoofSectionInfo();
            // The section is linked to the style first so its creases can read the style's
            // construction thickness.
            section.Parent = roofStyle;
            roofStyle.Sections.Add(section);
            reader.ReadInt32();
            reader.BaseStream.Position += 4L;
            var overhang = reader.ReadDouble();
            Int64 creaseCount = reader.ReadInt32();
            AcpChunkFile.SkipBytes(reader, 4);
            AcpChunkFile.SkipDoubles(reader, 4);
            // The section overhang is set before the creases are read, because each crease adds to
            // it.
            section.Overhang = Util.Round(0.01 * overhang);
            for (Int32 i = 0; i < creaseCount; i++)
            {
                ReadRoofCrease(reader, section, i);
            }
        }

        /// <summary>
        /// Reads one crease and converts it to height, pitch and overhang relative to the section.
        /// </summary>
        private static void ReadRoofCrease(BinaryReader reader, RoofSectionInfo section, Int32 creaseIndex)
        {
            AcpChunkFile.SkipInts(reader, 6);
            AcpChunkFile.SkipInts(reader, 8);
            var pitchDegrees = reader.ReadDouble();
            var height = reader.ReadDouble();
            var extraOverhang = reader.ReadDouble();
            AcpChunkFile.SkipDoubles(reader, 4);
            AcpChunkFile.SkipDoubles(reader, 5);
            var overhang = section.Overhang + Util.Round(0.01 * extraOverhang);
            var pitch = Util.DegreesToRadians(pitchDegrees);
            var constructionThickness = section.Parent.ConstructionThickness;
            // Height is adjusted for the construction thickness and the overhang: 2.5 - 0.2 * cos
            // 45° + 0.5 * tan 45° gives about 2.8586.
            var creaseHeight = Util.Round(0.01 * height) - (constructionThickness * Util.Cos(pitch)) + (overhang * Util.Tan(pitch));
            // At a vertical pitch the tangent is not usable, so the first crease gets 0 and later
            // ones the plain height.
            if (Util.NearEqual(pitch, Util.PI_HALF))
            {
                creaseHeight = (creaseIndex == 0) ? 0.0 : Util.Round(0.01 * height);
            }
            var item = new RoofCrease2();
            item.Height = creaseHeight;
            item.Pitch = pitch;
            // Only the first crease keeps the section overhang; later creases get none.
            item.Overhang = (creaseIndex == 0) ? section.Overhang : 0.0;
            section.Creases.Add(item);
        }

        /// <summary>
        /// Applies a read roof style to a roof shape: thicknesses first, then one section per
        /// outline edge with its creases copied from the style. Exceptions are logged as warnings.
        /// </summary>
        private static void ApplyRoofStyle(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof, Poly3 outline, RoofStyle roofStyle)
        {
            try
            {
                var properties = roof.RoofProps as RoofShapeProperties;
                if (properties == null)
                {
                    return;
                }
                // Cladding and construction thickness are set on the roof properties and the
                // default crease before any section is copied from the default.
                properties.CladdingProps.CladdingThickness = roofStyle.CladdingThickness;
                properties.DefaultCrease.ConstructionThickness = roofStyle.ConstructionThickness;
                IxreTia.Section newSection = properties.DefaultSection;
                IxreTia.Crease defaultCrease = properties.DefaultCrease as IxreTia.Crease;
                if (defaultCrease != null)
                {
                    defaultCrease.ConstructionThickness = roofStyle.ConstructionThickness;
                }
                newSection.CalcCreases();
                // Sections follow edges one to one; when the counts differ, only the thicknesses
                // are applied.
                if (outline.EdgeCount != roofStyle.Sections.Count)
                {
                    return;
                }
                for (Int32 i = 0; i < outline.EdgeCount; i++)
                {
                    RoofSectionInfo sectionInfo = roofStyle.Sections[i];
                    Line3 edge = outline.GetEdge(i);
                    // Edges of length 0.0001 or less get no section, but the index still moves on,
                    // so the following edges keep their matching section.
                    if (edge.Length > 0.0001)
                    {
                        var newRoofSection = new IxreTia.Section(newSection);
                        newRoofSection.ReferenceEdge = (Line3)edge.Clone();
                        // The height of the copied default's first crease is kept so ApplyCreases
                        // can shift the purlin support by the change.
                        Double height = newRoofSection.RoofCreases[0].Height;
                        newRoofSection.Type = sectionInfo.Type;
                        ApplyCreases(newRoofSection, sectionInfo, height);
                        var newProps = new RoofSectionProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection), newRoofSection, 0);
                        var sectionElement = new FenviVan.MelvaTix.Elements.Roof.BaseRoofSection(roof.Document, newProps);
                        roof.AddChildElement(sectionElement, false);
                        // Each crease of the set-up section is copied into a new crease on the
                        // section element.
                        for (Int32 j = 0; j < newRoofSection.RoofCreases.Count; j++)
                        {
                            var newRoofCrease = new IxreTia.Crease(newProps.Data);
                            newRoofCrease.CopyValuesFrom(newRoofSection.RoofCreases[j]);
                            newRoofCrease.OnReconstructReferences();
                            sectionElement.AddNewCrease(newRoofCrease);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                Logging.Log(null, "CreateShapeStructureWithRoofInfo", exception, LoggingType.Warning);
            }
        }

        /// <summary>
        /// Copies heights, pitches and overhangs into a section's creases and moves the inferior
        /// purlin by the change in the first crease height.
        /// </summary>
        private static void ApplyCreases(Torvolio.CaltaRa.Elements.Roof.RoofSection section, RoofSectionInfo sectionInfo, Double originalHeight)
        {
            // Only as many creases as both lists have are copied; extra creases on either side are
            // left as they are.
            Int32 count = Util.Min(section.RoofCreases.Count, sectionInfo.Creases.Count);
            for (Int32 i = 0; i < count; i++)
            {
                Torvolio.CaltaRa.Elements.Roof.RoofCrease crease = section.RoofCreases[i];
                RoofCrease2 creaseInfo = sectionInfo.Creases[i];
                crease.Height = creaseInfo.Height;
                crease.Pitch = creaseInfo.Pitch;
                crease.Overhang = creaseInfo.Overhang;
            }
            // Moving the first crease from 2.5 to 2.86 raises the purlin support height by 0.36,
            // after which the creases are recalculated.
            var heightChange = section.RoofCreases[0].Height - originalHeight;
            section.InferiorPurlin.SuppHeight += heightChange;
            section.InitCreasesOfSection();
            section.SetParents();
            section.CalcCreases();
        }

        /// <summary>
        /// Maps roof texture ids to material indexes on the roof's tag; the number of ids decides
        /// which indexes get a mapping.
        /// </summary>
        private static void ApplyRoofTextures(BaseRoof roof, List<Int32> texIds)
        {
            if ((roof == null) || (texIds == null) || (texIds.Count == 0))
            {
                return;
            }
            var tag = roof.Tag as ObjectTag;
            if (tag == null)
            {
                tag = new ObjectTag(8);
                roof.Tag = tag;
            }
            // With four ids [a,b,c,d]: materials 0, 4, 7 and 8 get d, material 5 gets c, and
            // materials 1, 9 and 11 get a. With a single id only 1, 9 and 11 are set.
            if (texIds.Count > 3)
            {
                var item = new TextureMapping { PropsIndex = 0, MatIndex = 0, TexIndex = texIds[3] };
                tag.Add(item);
            }
            var item2 = new TextureMapping { PropsIndex = 0, MatIndex = 1, TexIndex = texIds[0] };
            tag.Add(item2);
            if (texIds.Count > 3)
            {
                var item3 = new TextureMapping { PropsIndex = 0, MatIndex = 4, TexIndex = texIds[3] };
                tag.Add(item3);
            }
            if (texIds.Count > 2)
            {
                var item4 = new TextureMapping { PropsIndex = 0, MatIndex = 5, TexIndex = texIds[2] };
                tag.Add(item4);
            }
            if (texIds.Count > 3)
            {
                var item5 = new TextureMapping { PropsIndex = 0, MatIndex = 7, TexIndex = texIds[3] };
                tag.Add(item5);
            }
            if (texIds.Count > 3)
            {
                var item6 = new TextureMapping { PropsIndex = 0, MatIndex = 8, TexIndex = texIds[3] };
                tag.Add(item6);
            }
            var item7 = new TextureMapping { PropsIndex = 0, MatIndex = 9, TexIndex = texIds[0] };
            tag.Add(item7);
            var item8 = new TextureMapping { PropsIndex = 0, MatIndex = 11, TexIndex = texIds[0] };
            tag.Add(item8);
        }

        /// <summary>
        /// Gives material indexes 1, 9 and 11 of the dormer's first properties the first texture
        /// id; there are no mappings for a null or empty list.
        /// </summary>
        private static void ApplyDormerTextures(BaseDormer dormer, List<Int32> texIds)
        {
            if ((dormer == null) || (texIds == null) || (texIds.Count == 0))
            {
                return;
            }
            var tag = dormer.Tag as ObjectTag;
            if (tag == null)
            {
                tag = new ObjectTag(3);
                dormer.Tag = tag;
            }
            var item = new TextureMapping { PropsIndex = 0, MatIndex = 1, TexIndex = texIds[0] };
            tag.Add(item);
            var item2 = new TextureMapping { PropsIndex = 0, MatIndex = 9, TexIndex = texIds[0] };
            tag.Add(item2);
            var item3 = new TextureMapping { PropsIndex = 0, MatIndex = 11, TexIndex = texIds[0] };
            tag.Add(item3);
        }
    }
}
