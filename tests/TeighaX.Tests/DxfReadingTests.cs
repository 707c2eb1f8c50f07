/*
 * Builds a small ASCII DXF in a temp file and reads it back through the COM-style drawing server
 * that the ProgId activator creates. Each test opens the file through a fresh host, walks Layers,
 * Blocks and the model-space block, and checks entity values through the typed interfaces. One
 * test also passes the hatch to a bag filer and reads its parallel arrays of group codes and
 * values. The last test checks the activator's error for a ProgId it doesn't know.
 */
using System.Collections.Generic;
using System.IO;
using TeighaX;
using Xunit;

namespace TeighaX.Tests
{
    // The drawing server as the DXF import gets and reads it: made by ProgId, a DXF file opened
    // through Documents.Open, layers and blocks enumerated, entities asked through the interfaces.
    public class DxfReadingTests
    {
        /// <summary>
        /// Writes the arguments one per line, so callers must alternate group code and value as DXF
        /// expects; the trailing newline ends the last value. Only the path is returned and the
        /// temp file is not deleted.
        /// </summary>
        private static string Dxf(params string[] pairs)
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, string.Join("\n", pairs) + "\n");
            return path;
        }

        /// <summary>
        /// Built once when the class is first used, so every test opens the same file: one layer
        /// table entry, one block holding a circle, and six model-space entities in the order the
        /// entity test indexes them.
        /// </summary>
        private static readonly string File1 = Dxf(
            "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
            "0", "LAYER", "2", "WALLS", "62", "1", "0", "ENDTAB", "0", "ENDSEC",
            "0", "SECTION", "2", "BLOCKS",
            "0", "BLOCK", "2", "DOOR", "10", "1.0", "20", "2.0", "30", "0.0",
            "0", "CIRCLE", "8", "0", "62", "3", "10", "0.5", "20", "0.5", "30", "0.0", "40", "0.25",
            "0", "ENDBLK", "0", "ENDSEC",
            "0", "SECTION", "2", "ENTITIES",
            "0", "LINE", "8", "WALLS", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4.0", "21", "3.0", "31", "0.0",
            "0", "LWPOLYLINE", "8", "0", "90", "3", "70", "1", "10", "0", "20", "0", "10", "2", "20", "0", "10", "2", "20", "1",
            "0", "ARC", "8", "0", "10", "1.0", "20", "1.0", "30", "0.0", "40", "2.0", "50", "0.0", "51", "90.0",
            "0", "TEXT", "8", "0", "10", "1.0", "20", "2.0", "30", "0.0", "40", "0.5", "1", "Room 1", "72", "1", "73", "3", "11", "1.5", "21", "2.0", "31", "0.0",
            "0", "INSERT", "8", "0", "2", "DOOR", "10", "5.0", "20", "5.0", "30", "0.0", "50", "90.0",
            "0", "HATCH", "8", "0", "2", "SOLID", "70", "1", "71", "0", "91", "1",
            "92", "1", "93", "3",
            "72", "1", "10", "0.0", "20", "0.0", "11", "1.0", "21", "0.0",
            "72", "1", "10", "1.0", "20", "0.0", "11", "1.0", "21", "1.0",
            "72", "1", "10", "1.0", "20", "1.0", "11", "0.0", "21", "0.0",
            "97", "0", "75", "0", "76", "1", "98", "0",
            "0", "ENDSEC", "0", "EOF");

        /// <summary>
        /// Each call activates a new host and opens the shared file, so no two tests share a
        /// document.
        /// </summary>
        private static AcadDocument Open()
        {
            OdaHostApp host = (OdaHostApp)ProgIdActivator.CreateInstance("TeighaX.OdaHostApp");
            return ((IOdaHostApp3)host).Application.Documents.Open(File1, true, string.Empty);
        }

        [Fact]
        public void ReadsLayersBlocksAndEntitiesOfAsciiDxf()
        {
            AcadDocument doc = Open();
            List<string> layers = new List<string>();
            foreach (AcadLayer layer in doc.Layers)
                layers.Add(layer.Name);
            // Only WALLS is expected, though most entities sit on layer 0, which the file never
            // defines in its layer table.
            Assert.Equal(new[] { "WALLS" }, layers);

            List<AcadBlock> blocks = new List<AcadBlock>();
            foreach (AcadBlock block in doc.Blocks)
                blocks.Add(block);
            // Model space comes first, ahead of the file's DOOR block, and its count of 6 is the
            // six entities of the ENTITIES section.
            Assert.Equal(new[] { "*Model_Space", "DOOR" }, blocks.ConvertAll(b => b.Name));
            Assert.Equal(6, blocks[0].Count);
            Assert.Equal(new[] { 1.0, 2.0, 0.0 }, (double[])blocks[1].Origin);

            List<AcadEntity> e = new List<AcadEntity>();
            foreach (AcadEntity entity in blocks[0])
                e.Add(entity);
            IAcadLine line = Assert.IsAssignableFrom<IAcadLine>(e[0]);
            Assert.Equal(new[] { 4.0, 3.0, 0.0 }, (double[])line.EndPoint);
            Assert.Equal("WALLS", line.Layer);
            // Group 62 = 1 is red in the standard DXF colour index, read back as full red with no
            // green.
            Assert.Equal(255, line.TrueColor.Red);
            Assert.Equal(0, line.TrueColor.Green);

            IAcadLWPolyline poly = Assert.IsAssignableFrom<IAcadLWPolyline>(e[1]);
            Assert.True(poly.Closed);
            // Flag 70 = 1 marks the polyline closed, and its three 10/20 vertices come back
            // flattened as x,y pairs.
            Assert.Equal(new[] { 0.0, 0.0, 2.0, 0.0, 2.0, 1.0 }, (double[])poly.Coordinates);

            IAcadArc arc = Assert.IsAssignableFrom<IAcadArc>(e[2]);
            double[] end = (double[])arc.EndPoint;
            // Centre (1, 1), radius 2 and end angle 90 degrees give an end point of (1 + 2cos90, 1
            // + 2sin90) = (1, 3), checked to nine places.
            Assert.Equal(1.0, end[0], 9);
            Assert.Equal(3.0, end[1], 9);

            IAcadText text = Assert.IsAssignableFrom<IAcadText>(e[3]);
            Assert.Equal("Room 1", text.TextString);
            // Horizontal justification 72 = 1 and vertical 73 = 3 together read back as top-centre
            // alignment.
            Assert.Equal(AcAlignment.acAlignmentTopCenter, text.Alignment);

            IAcadBlockReference insert = Assert.IsAssignableFrom<IAcadBlockReference>(e[4]);
            Assert.Equal("DOOR", insert.Name);
            // The 50 = 90 degrees written in the file is reported in radians.
            Assert.Equal(System.Math.PI / 2, insert.Rotation, 9);
            // The block reference must not also answer to another entity's interface.
            Assert.False(e[4] is IAcadArc);
        }

        [Fact]
        public void BagFilerGivesHatchEdgesAsTheImportReadsThem()
        {
            AcadDocument doc = Open();
            AcadBlock model = null;
            // Takes just the first block, which the entity test shows to be model space.
            foreach (AcadBlock block in doc.Blocks) { model = block; break; }
            IAcadHatch hatch = null;
            foreach (AcadEntity entity in model)
                hatch = (entity as IAcadHatch) ?? hatch;
            Assert.Equal("SOLID", hatch.PatternName);
            Assert.Equal(1, hatch.NumberOfLoops);

            object codes = null, values = null;
            ((OdaBagFiler)ProgIdActivator.CreateInstance("TeighaX.OdaBagFiler")).ObjectToBuffer(hatch, ref codes, ref values);
            short[] c = (short[])codes;
            object[] v = (object[])values;
            // Code 92 opens the boundary path; its value is the path type flag, and the next slot
            // holds the edge count of 3.
            int i = System.Array.IndexOf(c, (short)92);
            Assert.Equal(1, v[i]);
            Assert.Equal(3, v[i + 1]);
            // The start point of edge j sits at i + 3 + 3j as one x/y/z value.
            Assert.Equal((short)10, c[i + 3 + 3 * 2]);
            Assert.Equal(new[] { 1.0, 1.0, 0.0 }, (double[])v[i + 3 + 3 * 2]);
        }

        [Fact]
        public void UnknownProgIdIsNotRegistered()
        {
            var ex = Assert.Throws<System.Runtime.InteropServices.COMException>(() => ProgIdActivator.CreateInstance("TeighaX.NoSuchClass"));
            // ErrorCode is compared to the fixed HRESULT the test expects for a ProgId that isn't
            // registered.
            Assert.Equal(unchecked((int)0x80040154), ex.ErrorCode);
        }
    }
}
