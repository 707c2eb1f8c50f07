using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CySolid.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Summary description for IAECElement.
	/// </summary>
	public partial interface IAECElement : ILinkableFoilObject, IClippable
	{
		/// <summary>
		/// Gets or sets the building element to which the current element belongs.
		/// </summary>
		IAECElement Parent { get; set; }

		/// <summary>
		/// Gets the collection of children elements.
		/// </summary>
		AECElementList Children { get; }

    /// <summary>
    /// Gets or sets the level of the IAECElement. Not all the element types allow to set any level.
    /// </summary>
    double Level { get; set; }

    /// <summary>
    /// Gets a flag indicating if the element is an element of a tree.
    /// </summary>
    bool IsTreeElement { get; }

		/// <summary>
		/// Adds a child element to the internal list of children elements.
		/// </summary>
		/// <param name="childElement">The child element.</param>
    /// <param name="undoRedo">True for inserting element in a redo process.</param>
    int AddChildElement(IAECElement childElement, bool undoRedo);

		/// <summary>
		/// Removes a child element from the internal list of children elements.
		/// </summary>
		/// <param name="childElement">The child element.</param>
    /// <param name="undoRedo">True for removing element in a undo process.</param>
    void RemoveChildElement(IAECElement childElement, bool undoRedo);

    /// <summary>
    /// Removes all child objects from the collection (without removing it from the document).
    /// </summary>
    void RemoveChildren();

    /// <summary>
    /// Removes all children objects from the document.
    /// </summary>
    void RemoveChildrenFromDocument(Document.UndoMode undoMode, bool reactive);

    /// <summary>
    /// Insert all children objects to the document.
    /// </summary>
    void InsertChildrenToDocument(Document.UndoMode undoMode, bool reactive);

    /// <summary>
    /// Remove object from all view mans.
    /// </summary>
    void RemoveFromViewMans(Document.UndoMode undoMode);

    /// <summary>
    /// Insert object in all view mans.
    /// </summary>
    void InsertToViewMans();
  }
}
