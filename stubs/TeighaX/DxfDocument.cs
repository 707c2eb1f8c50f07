// Stand-in for the DWG/DXF COM server: a drawing read from an ASCII DXF file: its header variables, its layers and its
// blocks (model space with the entities of the ENTITIES section, paper space with those marked
// 67 = 1, then the blocks of the BLOCKS section).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using TeighaX;

namespace TeighaXServer
{
    public class DxfDocument : AcadDocument
    {
        private readonly DxfApplication application;
        private readonly DxfDocuments owner;
        private readonly string fileName;
        private readonly Dictionary<string, DxfData> header = new Dictionary<string, DxfData>(StringComparer.OrdinalIgnoreCase);
        private readonly DxfLayers layers;
        private readonly DxfBlocks blocks;
        private long lastObjectId;

        internal DxfDocument(DxfApplication application, DxfDocuments owner, string fileName)
        {
            this.application = application;
            this.owner = owner;
            this.fileName = fileName;
            layers = new DxfLayers(this);
            blocks = new DxfBlocks(this);
        }

        internal DxfApplication Application { get { return application; } }

        public AcadLayers Layers { get { return layers; } }

        public AcadBlocks Blocks { get { return blocks; } }

        public string Name { get { return Path.GetFileName(fileName); } }

        /// <summary>
        /// Both arguments are ignored and nothing is saved; the document is only dropped from its
        /// collection, whereas the ActiveX Close can save changes, to FileName when one is given.
        /// </summary>
        public void Close(object SaveChanges, object FileName)
        {
            owner.documents.Remove(this);
        }

        internal long NextObjectId()
        {
            return ++lastObjectId;
        }

        internal double HeaderDouble(string name, double fallback)
        {
            DxfData d;
            if (!header.TryGetValue(name, out d) || d.Groups.Count == 0)
            {
                return fallback;
            }
            return double.Parse(d.Groups[0].Value, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        internal string HeaderString(string name, string fallback)
        {
            DxfData d;
            return header.TryGetValue(name, out d) && d.Groups.Count > 0 ? d.Groups[0].Value : fallback;
        }

        internal AcCmColor LayerColor(string name)
        {
            foreach (DxfLayer layer in layers.items)
            {
                if (string.Equals(layer.Name, name, StringComparison.OrdinalIgnoreCase))
                {
                    return layer.Color;
                }
            }
            return AcCmColor.FromIndex(7);
        }

        /// <summary>
        /// Only ASCII DXF is read, and any other file, such as DWG or binary DXF, ends in a
        /// COMException here, whereas the real server opens DWG and binary DXF drawings as well.
        /// </summary>
        private static List<DxfGroup> ReadGroups(string path)
        {
            string[] lines = File.ReadAllLines(path, Encoding.GetEncoding(1252));
            List<DxfGroup> groups = new List<DxfGroup>(lines.Length / 2);
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                int code;
                if (!int.TryParse(lines[i].Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out code))
                {
                    throw new COMException("Not an ASCII DXF file: " + path, unchecked((int)0x80004005));
                }
                string value = lines[i + 1];
                groups.Add(new DxfGroup(code, code >= 1 && code <= 9 || code >= 300 && code <= 369 || code >= 1000 && code <= 1009 ? value : value.Trim()));
            }
            return groups;
        }

        /// <summary>
        /// The records (groups from one 0 group to the next) of every section by section name.
        /// </summary>
        private static Dictionary<string, List<DxfData>> ReadSections(List<DxfGroup> groups)
        {
            Dictionary<string, List<DxfData>> sections = new Dictionary<string, List<DxfData>>(StringComparer.OrdinalIgnoreCase);
            List<DxfData> current = null;
            DxfData record = null;
            for (int i = 0; i < groups.Count; i++)
            {
                DxfGroup g = groups[i];
                if (g.Code == 0 && g.Value == "SECTION" && i + 1 < groups.Count && groups[i + 1].Code == 2)
                {
                    current = new List<DxfData>();
                    sections[groups[i + 1].Value] = current;
                    record = null;
                    i++;
                    continue;
                }
                if (g.Code == 0 && (g.Value == "ENDSEC" || g.Value == "EOF"))
                {
                    current = null;
                    record = null;
                    continue;
                }
                if (current == null)
                {
                    continue;
                }
                if (g.Code == 0 || record == null)
                {
                    record = new DxfData();
                    current.Add(record);
                }
                record.Groups.Add(g);
            }
            return sections;
        }

        internal void Load()
        {
            Dictionary<string, List<DxfData>> sections = ReadSections(ReadGroups(fileName));
            List<DxfData> records;
            if (sections.TryGetValue("HEADER", out records))
            {
                foreach (DxfData r in records)
                {
                    DxfData value = null;
                    foreach (DxfGroup g in r.Groups)
                    {
                        if (g.Code == 9)
                        {
                            value = new DxfData();
                            header[g.Value] = value;
                        }
                        else if (value != null)
                        {
                            value.Groups.Add(g);
                        }
                    }
                }
            }
            if (sections.TryGetValue("TABLES", out records))
            {
                foreach (DxfData r in records)
                {
                    if (r.Type == "LAYER")
                    {
                        layers.items.Add(new DxfLayer(this, r));
                    }
                }
            }
            if (layers.items.Count == 0)
            {
                DxfData zero = new DxfData();
                zero.Groups.Add(new DxfGroup(0, "LAYER"));
                zero.Groups.Add(new DxfGroup(2, "0"));
                zero.Groups.Add(new DxfGroup(62, "7"));
                layers.items.Add(new DxfLayer(this, zero));
            }
            DxfBlock model = new DxfBlock(this, BlockRecord("*Model_Space"));
            DxfBlock paper = new DxfBlock(this, BlockRecord("*Paper_Space"));
            List<DxfBlock> named = new List<DxfBlock>();
            if (sections.TryGetValue("BLOCKS", out records))
            {
                DxfBlock block = null;
                List<DxfData> content = new List<DxfData>();
                foreach (DxfData r in records)
                {
                    if (r.Type == "BLOCK")
                    {
                        string name = r.String(2, string.Empty);
                        block = string.Equals(name, "*Model_Space", StringComparison.OrdinalIgnoreCase) ? model
                            : string.Equals(name, "*Paper_Space", StringComparison.OrdinalIgnoreCase) ? paper
                            : new DxfBlock(this, r);
                        if (block != model && block != paper)
                        {
                            named.Add(block);
                        }
                        content.Clear();
                    }
                    else if (r.Type == "ENDBLK")
                    {
                        if (block != null)
                        {
                            AddEntities(block, null, content);
                        }
                        block = null;
                    }
                    else if (block != null)
                    {
                        content.Add(r);
                    }
                }
            }
            if (sections.TryGetValue("ENTITIES", out records))
            {
                AddEntities(model, paper, records);
            }
            blocks.items.Add(model);
            // Paper space joins Blocks only when it holds entities, unlike the real Blocks
            // collection, which always contains both *Model_Space and *Paper_Space.
            if (paper.entities.Count > 0)
            {
                blocks.items.Add(paper);
            }
            blocks.items.AddRange(named);
        }

        private static DxfData BlockRecord(string name)
        {
            DxfData d = new DxfData();
            d.Groups.Add(new DxfGroup(0, "BLOCK"));
            d.Groups.Add(new DxfGroup(2, name));
            return d;
        }

        /// <summary>
        /// Entities in file order; VERTEX records go to the POLYLINE before them, ATTRIB and
        /// SEQEND records are passed over. With a paper block, entities marked 67 = 1 go there.
        /// </summary>
        private void AddEntities(DxfBlock block, DxfBlock paper, List<DxfData> records)
        {
            AcadPolylineEntity polyline = null;
            foreach (DxfData r in records)
            {
                DxfBlock target = paper != null && r.Int(67, 0) == 1 ? paper : block;
                switch (r.Type)
                {
                case "VERTEX":
                    if (polyline != null)
                    {
                        polyline.vertices.Add(r);
                    }
                    continue;
                case "SEQEND":
                    polyline = null;
                    continue;
                // Attributes are dropped, so a block reference here keeps none of them, unlike the
                // real server, where a block reference owns its attribute objects.
                case "ATTRIB":
                    continue;
                }
                AcadEntityBase entity = CreateEntity(r, target.ObjectID);
                polyline = entity as AcadPolylineEntity;
                target.entities.Add(entity);
            }
        }

        private AcadEntityBase CreateEntity(DxfData r, long ownerId)
        {
            switch (r.Type)
            {
            case "LINE": return new AcadLineEntity(this, r, ownerId);
            case "ARC": return new AcadArcEntity(this, r, ownerId);
            case "CIRCLE": return new AcadCircleEntity(this, r, ownerId);
            case "ELLIPSE": return new AcadEllipseEntity(this, r, ownerId);
            case "POINT": return new AcadPointEntity(this, r, ownerId);
            case "LWPOLYLINE": return new AcadLWPolylineEntity(this, r, ownerId);
            case "POLYLINE": return new AcadPolylineEntity(this, r, ownerId);
            case "SOLID": return new AcadSolidEntity(this, r, ownerId);
            case "SPLINE": return new AcadSplineEntity(this, r, ownerId);
            case "TEXT": return new AcadTextEntity(this, r, ownerId);
            case "MTEXT": return new AcadMTextEntity(this, r, ownerId);
            case "INSERT": return new AcadBlockReferenceEntity(this, r, ownerId);
            case "HATCH": return new AcadHatchEntity(this, r, ownerId);
            // Only rotated (0) and aligned (1) dimensions get dimension objects; angular,
            // diameter, radial, ordinate and the other kinds become plain entities here, where the
            // real server returns their own dimension types.
            case "DIMENSION":
                switch (r.Int(70, 0) & 7)
                {
                case 0: return new AcadDimRotatedEntity(this, r, ownerId);
                case 1: return new AcadDimAlignedEntity(this, r, ownerId);
                default: return new AcadOtherEntity(this, r, ownerId);
                }
            // Entity kinds not listed, such as 3DFACE or LEADER, also come back as plain entities,
            // though the real server has specific objects for them.
            default: return new AcadOtherEntity(this, r, ownerId);
            }
        }
    }
}
