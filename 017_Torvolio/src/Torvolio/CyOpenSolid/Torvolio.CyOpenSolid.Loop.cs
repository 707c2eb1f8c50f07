/*
 * A face loop's vertex array; vertexCount reports zero instead of failing when vertices is null.
 */
namespace Torvolio.CyOpenSolid
{
    public struct Loop
    {
        public Vertex[] vertices;

        public int vertexCount
        {
            get
            {
                Vertex[] vertexArray = this.vertices;
                return (vertexArray != null) ? vertexArray.Length : 0;
            }
        }
    }
}
