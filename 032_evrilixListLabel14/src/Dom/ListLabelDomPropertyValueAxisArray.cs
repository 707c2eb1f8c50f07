/*
 * Presents a chart's value axes as an indexed array of ListLabelDomPropertyValueAxis views,
 * bounds-checked against ItemCount. GenerateCode walks the indexes until the indexer yields null,
 * emitting a typed variable for each axis before recursing into it. CopyFrom copies axis by axis
 * in the same way.
 */
using System.CodeDom;
using System.Collections;

namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// Provides access to the methods that scripting uses to generate a single- or multi-charts value axis collection.
  /// </summary>
  public class ListLabelDomPropertyValueAxisArray : ListLabelDomItem
  {
    #region methods for internal use

    internal ListLabelDomPropertyValueAxisArray(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region this
    public ListLabelDomPropertyValueAxis this[int index]
    {
      get
      {
        // Out-of-range indexes give null instead of throwing. With ItemCount 3, indexes 0 to 2
        // return views while 3 or -1 return null, and that null is what ends the loops below.
        if (index < 0 || index > ItemCount - 1)
          return null;

        return new ListLabelDomPropertyValueAxis(base[index]);
      }
    }
    #endregion

    #endregion    

    #region Code generation

    internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
    {
      int i = 0;
      // Walks from index 0 until the first null; for two axes it emits code for indexes 0 and 1
      // and stops at 2.
      while (this[i] != null)
      {
        ListLabelDomItem item = this[i];
        if (item != null)
        {
          string objName = ListLabelCodeDomHelper.GetObjectName(item.GetType().ToString(), ref objectNames, true);
          CodeTypeReference declType = new CodeTypeReference(item.GetType());
          CodeVariableDeclarationStatement decl = new CodeVariableDeclarationStatement(declType, objName.ToString());
          method.Statements.Add(decl);

          CodeExpression[] index = { new CodeSnippetExpression(i.ToString()) };
          // Builds prefix[i] cast to the axis's runtime type and assigns it to the new variable,
          // so the recursive call can address that axis by name.
          CodeIndexerExpression indexer = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), index);
          CodeCastExpression cast = new CodeCastExpression(item.GetType(), indexer);
          CodeSnippetExpression var = new CodeSnippetExpression(decl.Name);
          ListLabelCodeDomHelper.WriteValue(method, var, cast);
          i++;
          item.GenerateCode(method, objName, objectNames);
        }
      }
    } 
    #endregion

    #region Copy functionality

    public override void CopyFrom(ListLabelDomItem source)
    {
      if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
        throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

      ListLabelDomPropertyValueAxisArray s = source as ListLabelDomPropertyValueAxisArray;
      // Copies axes at matching indexes until the source indexer returns null, then lets the base
      // copy the array node itself.
      for (int i = 0; s[i] != null; i++)
      {
        this[i].CopyFrom(s[i]);
      }

      base.CopyFrom(source);
    } 
    #endregion

    #endregion    
  }
}
