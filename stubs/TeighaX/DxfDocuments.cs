// Stand-in for the DWG/DXF COM server: the drawings opened by the application.
using System.Collections;
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public class DxfDocuments : AcadDocuments
    {
        private readonly DxfApplication application;
        internal readonly List<DxfDocument> documents = new List<DxfDocument>();

        internal DxfDocuments(DxfApplication application)
        {
            this.application = application;
        }

        public int Count { get { return documents.Count; } }

        /// <summary>
        /// Reads an ASCII DXF file; the drawing is never written back, so ReadOnly and Password
        /// change nothing.
        /// </summary>
        public AcadDocument Open(string Name, object ReadOnly, object Password)
        {
            DxfDocument document = new DxfDocument(application, this, Name);
            document.Load();
            documents.Add(document);
            return document;
        }

        public void Close()
        {
            documents.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return documents.GetEnumerator();
        }
    }
}
