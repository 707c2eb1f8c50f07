using Torvolio.CyCore;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    /// <summary>
    /// An open document as an entry of the copy settings' project list: the list shows the
    /// document's name, the page reads the document back from the chosen entry.
    /// </summary>
    public class DocInfo
    {
        private readonly Document doc;

        public DocInfo(Document doc)
        {
            this.doc = doc;
        }

        public Document Doc
        {
            get { return doc; }
        }

        public override string ToString()
        {
            return doc != null ? doc.DocumentName : string.Empty;
        }
    }
}
