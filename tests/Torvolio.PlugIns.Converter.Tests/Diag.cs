using System; using System.IO; using System.Reflection; using Torvolio.CyVisu.Public; using Torvolio.CyVisu.Files; using Torvolio.PrilaZo.IO; using Xunit;
namespace Torvolio.PlugIns.Converter.Tests {
public class Diag { [Fact] public void D() {
  SceneManager.StartupInitialize();
  string file = Path.Combine(Path.GetTempPath(), "diag.cyg");
  IGroupNode root = SceneManager.CreateGroupNode(); IGeometryNode g = SceneManager.CreateGeometryNode();
  g.AddVertex(0,0,0,0,0); g.AddVertex(1,0,0,1,0); g.AddVertex(1,1,0,1,1); g.AddFace(); g.Material = SceneManager.CreateBaseMaterial(); g.Parent = root;
  SceneManager.WriteSceneNode(root, file);
  var h = new ReplacementHandler(ReplacementHandler.WorkingMode.Create) { File = file };
  var reg = IOManager.IORegistry[CyFileType.Mesh];
  var m = typeof(ReplacementHandler).GetMethod("ProcessFile", BindingFlags.NonPublic|BindingFlags.Instance);
  m.Invoke(h, new object[]{ reg.FindLoaderByExtension(".cyg"), reg.FindWriterByExtension(".cyg"), file });
  var n = SceneManager.LoadSceneNode(file);
  string ids = ""; foreach (FileChunk c in n.NonVisualChunks) ids += c.ChunkID + ",";
  throw new Exception("after: " + n.NonVisualChunks.Count + " " + ids + " contains=" + n.NonVisualChunks.ContainsChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL));
}}}
