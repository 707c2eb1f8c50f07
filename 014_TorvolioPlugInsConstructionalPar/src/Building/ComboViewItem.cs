using Torvolio.CyCore;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    /// <summary>
    /// A view as an entry of the copy settings' target view list. The list shows the view's
    /// name, preceded by its document's name when withDocumentName is set.
    /// </summary>
    public class ComboViewItem
    {
        private readonly IView view;
        private readonly bool withDocumentName;

        public ComboViewItem(IView view, bool withDocumentName)
        {
            this.view = view;
            this.withDocumentName = withDocumentName;
        }

        public IView View
        {
            get { return view; }
        }

        public override string ToString()
        {
            if (view == null)
                return string.Empty;
            if (withDocumentName && view.Document != null)
                return view.Document.DocumentName + " - " + view.ViewName;
            return view.ViewName;
        }
    }
}
