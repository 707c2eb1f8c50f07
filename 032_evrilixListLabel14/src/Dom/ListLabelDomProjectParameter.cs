using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the ProjectParameters.Item</span>
	/// </summary>
	public class ListLabelDomProjectParameter : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomProjectParameter"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		/// <param name="parameterName">Name of this parameter</param>
		internal ListLabelDomProjectParameter(ListLabelDomItem item, string parameterName) : base (item.Parent, item.Handle)
		{
			// The parameter name is stored as the object type, so the parameter is addressed by
			// name, not by index.
			InternalObjectType = parameterName;
		}
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionProjectParameters"/> Collection.
		/// </summary>
		/// <param name="projectParameterCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionProjectParameters"/> where this Item should be placed</param>
		/// <param name="parameterName">Name of this parameter</param>
		protected void Initialize(ListLabelDomCollectionProjectParameters projectParameterCollection, string parameterName)
		{
			// Parameters are created by name; the index is always 0 since the name, not the
			// position, identifies them.
			ListLabelDomItem item = projectParameterCollection.NewItem(0, parameterName);

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Always inserted at the front of the managed collection, so the newest parameter
			// comes first.
			projectParameterCollection.Insert(0, this);
			InternalObjectType = parameterName;
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomProjectParameter"/>. Creates a new Item with the name <paramref name="parameterName"/> at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionProjectParameters"/> Collection.
		/// </summary>
		/// <param name="projectParameterCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionProjectParameters"/> where this Item should be placed</param>
		/// <param name="parameterName">Name of this parameter</param>
		public ListLabelDomProjectParameter(ListLabelDomCollectionProjectParameters projectParameterCollection, string parameterName) : base(projectParameterCollection.DomItem.Parent, 0)
		{
			Initialize(projectParameterCollection, parameterName);
		}

		#region pContents

		/// <summary>
		/// <span class="keyword">Property for the Contents.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Contents
		{
			get { return GetProperty("Contents"); }
			set { SetProperty("Contents", value); }
		}

		#endregion

		#region pName

		/// <summary>
		/// <span class="keyword">Property for the Name.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Name
		{
			// Read only, because the name is fixed when the parameter is created.
			get { return GetProperty("Name"); }
		}

		#endregion

		#region pParameterType

		/// <summary>
		/// <span class="keyword">Property for the ParameterType.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public LlProjectParameterFlag ParameterType
		{
			// The stored text is parsed as an int and then named as an enum; non-numeric text
			// makes int.Parse throw, e.g. "2" becomes whatever flag has value 2.
			get { return (LlProjectParameterFlag)Enum.Parse(typeof(LlProjectParameterFlag), string.Format("{0}", int.Parse(GetProperty("ParameterType")))); }
			// Written back as the numeric value, e.g. a flag of value 2 is stored as "2".
			set { SetProperty("ParameterType", string.Format("{0}", (int)value)); }
		}

		#endregion

	}
}
