/*
 * Holds a description plus untyped sender and data objects, all set at construction in public
 * fields.
 */
namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
  public class Mesh3DEventArgs
  {
    public object sender;
    public object data;
    public string description = "";
    
    public Mesh3DEventArgs(string description, object sender, object data)
    {
      this.sender = sender;
      this.data = data;
      this.description = description;
    }
  }
}
