/*
 * Models input form controls in the DOM. An abstract base uses the type name "Input", and four
 * concrete kinds (edit, checkbox, combobox and button) tag themselves by writing "InputObjectType"
 * as "0", "1", "2" or "3" in their collection constructors. CopyFrom reads that tag from the
 * source: when the kinds differ, it rewraps this same item as the source's kind, writes the tag
 * and copies through that wrapper. Constructors that wrap an existing item write no tag, so they
 * keep whatever the underlying item holds. The button also emits CodeDom statements for itself and
 * its action.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_Input"]/member[@name="cctor"]'/>
	public abstract class ListLabelDomObjectInputBase : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_Input"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		protected ListLabelDomObjectInputBase(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_Input"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		protected ListLabelDomObjectInputBase(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Input", objectCollection, index) {}
		
		/// <summary>
		/// Wraps an existing item under "Input" and, unlike the collection constructors of the
		/// subclasses, does not touch InputObjectType.
		/// </summary>
		internal ListLabelDomObjectInputBase(ListLabelDomItem item) : base("Input", item) {}
	
		/// <summary>
		/// Throws at once for any source that is not an input object. For input objects of
		/// differing kind it builds a wrapper of the source's kind over this item and copies into
		/// it. For example, with this as an edit ("0") and a checkbox source ("1"), a checkbox
		/// wrapper is created over this item, its tag becomes "1", and the recursive CopyFrom then
		/// takes the equal-type path.
		/// </summary>
		public override void CopyFrom(ListLabelDomItem source)
		{	if (!(source is ListLabelDomObjectInputBase)) throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
			// The retype path is taken only when the helper reports that the two objects are not
			// of equal type. Otherwise control falls through to the plain base copy at the end.
			if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
			{	ListLabelDomObjectInputBase target;
				//this may happen in dynamic list projects
				switch (source.GetProperty("InputObjectType"))
				{	case "0": target = new ListLabelDomObjectInputEdit((ListLabelDomItem)this); break;
					case "1": target = new ListLabelDomObjectInputCheckbox((ListLabelDomItem)this); break;
					case "2": target = new ListLabelDomObjectInputCombobox((ListLabelDomItem)this); break;
					case "3": target = new ListLabelDomObjectInputButton((ListLabelDomItem)this); break;
					// Any tag outside "0" to "3", including an empty string, ends the copy with an
					// exception before anything is written.
					default: throw new LL_InvalidOperation_Exception("Invalid InputObjectType");
				}
				// The source's tag is written before any property is copied, so the retyped item
				// already carries the source's kind when its settings arrive.
				target.SetProperty("InputObjectType", source.GetProperty("InputObjectType"));
				// The copy goes into the retyped wrapper, not into this instance. This instance
				// keeps its original C# type even though the item it refers to now carries the new
				// tag.
				target.CopyFrom(source);
				// Returning here skips base.CopyFrom on this instance, so the properties are
				// copied only once, through the retyped wrapper.
				return;
			}
			// This is the equal-type path: the base class copies the source's settings directly.
			base.CopyFrom(source);
		}


		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_Input"]/member[@name="Tooltip"]'/>
		public string Tooltip {
			// Declared on the base class, so all four input kinds share the "Tooltip" setting.
			get { return this.GetProperty("Tooltip"); }
			set { this.SetProperty("Tooltip", value); }
		}
			
	}




	/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectInputEdit : ListLabelDomObjectInputBase
	{
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectInputEdit(ListLabelDomCollectionObjectBases objectCollection) : base(objectCollection) {
			// Tag "0" marks an edit control. CopyFrom on another input object reads this value to
			// decide which wrapper type to build.
			this.SetProperty("InputObjectType", "0");
		}

		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectInputEdit(ListLabelDomCollectionObjectBases objectCollection, int index) : base(objectCollection, index) {
			// Sets the same "0" tag as the other constructor, here after inserting the object at
			// the given index.
			this.SetProperty("InputObjectType", "0");
		}
		
		/// <summary>
		/// Wraps an item as it is. CopyFrom relies on this constructor to retype an object without
		/// changing its settings.
		/// </summary>
		internal ListLabelDomObjectInputEdit(ListLabelDomItem item) : base(item) {}
	
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Alignment"]'/>
		public string Alignment {
			// Maps to the "Alignment" setting as a plain string.
			get { return this.GetProperty("Alignment"); }
			set { this.SetProperty("Alignment", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="DefaultValue"]'/>
		public string DefaultValue {
			// The public name DefaultValue maps to the key "DefaultValueText". The combobox uses
			// the same key, while the checkbox uses "DefaultValueBool".
			get { return this.GetProperty("DefaultValueText"); }
			set { this.SetProperty("DefaultValueText", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="FieldName"]'/>
		public string FieldName {
			// Maps to "FieldName". The checkbox and combobox use the same key.
			get { return this.GetProperty("FieldName"); }
			set { this.SetProperty("FieldName", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Filling"]'/>
		public ListLabelDomPropertyFilling Filling {
			// Builds a fresh wrapper over the "Filling" child on every read.
			get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Font"]'/>
		public ListLabelDomPropertyFontExt Font {
			// Returns the extended font wrapper over the "Font" child, built anew on each read.
			get { return new ListLabelDomPropertyFontExt(this.GetObject("Font")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyRectangleFrame Frame {
			// Input controls use the rectangle frame wrapper, unlike the plain frame used by
			// charts, HTML and RTF objects.
			get { return new ListLabelDomPropertyRectangleFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Multiline"]'/>
		public string Multiline {
			// Maps to "Multiline" with no conversion.
			get { return this.GetProperty("Multiline"); }
			set { this.SetProperty("Multiline", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="NeedInput"]'/>
		public string NeedInput {
			// Maps to "NeedInput". The combobox exposes the same key.
			get { return this.GetProperty("NeedInput"); }
			set { this.SetProperty("NeedInput", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputEdit"]/member[@name="Verification"]'/>
		public ListLabelDomPropertyInputEditVerification Verification {
			// Returns a new verification wrapper over the "Verification" child on every read.
			get { return new ListLabelDomPropertyInputEditVerification(this.GetObject("Verification")); }
		}
	}





	/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectInputCheckbox : ListLabelDomObjectInputBase
	{
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectInputCheckbox(ListLabelDomCollectionObjectBases objectCollection) : base(objectCollection) {
			// Tag "1" marks a checkbox and is what CopyFrom matches on.
			this.SetProperty("InputObjectType", "1");
		}

		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectInputCheckbox(ListLabelDomCollectionObjectBases objectCollection, int index) : base(objectCollection, index) {
			// Writes the same checkbox tag after inserting at the given index.
			this.SetProperty("InputObjectType", "1");
		}
		
		/// <summary>
		/// Wraps an existing item without writing the tag.
		/// </summary>
		internal ListLabelDomObjectInputCheckbox(ListLabelDomItem item) : base(item) {}
	
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="CheckboxType"]'/>
		public string CheckboxType {
			// Maps to "CheckboxType" as text.
			get { return this.GetProperty("CheckboxType"); }
			set { this.SetProperty("CheckboxType", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="DefaultValue"]'/>
		public string DefaultValue {
			// The key here is "DefaultValueBool", not "DefaultValueText", though the property has
			// the same public name as on the edit and combobox. A boolean-like value still travels
			// as a string.
			get { return this.GetProperty("DefaultValueBool"); }
			set { this.SetProperty("DefaultValueBool", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="FieldName"]'/>
		public string FieldName {
			get { return this.GetProperty("FieldName"); }
			set { this.SetProperty("FieldName", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="Filling"]'/>
		public ListLabelDomPropertyFilling Filling {
			// Builds a fresh filling wrapper on every read.
			get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCheckbox"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyRectangleFrame Frame {
			// Returns a rectangle frame wrapper, as the edit control does.
			get { return new ListLabelDomPropertyRectangleFrame(this.GetObject("Frame")); }
		}
	}





	/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectInputCombobox : ListLabelDomObjectInputBase
	{
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectInputCombobox(ListLabelDomCollectionObjectBases objectCollection) : base(objectCollection) {
			// Tag "2" marks a combobox.
			this.SetProperty("InputObjectType", "2");
		}

		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectInputCombobox(ListLabelDomCollectionObjectBases objectCollection, int index) : base(objectCollection, index) {
			// Writes the same combobox tag after inserting at the given index.
			this.SetProperty("InputObjectType", "2");
		}
		
		/// <summary>
		/// Wraps an existing item without writing the tag.
		/// </summary>
		internal ListLabelDomObjectInputCombobox(ListLabelDomItem item) : base(item) {}
	
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Alignment"]'/>
		public string Alignment {
			get { return this.GetProperty("Alignment"); }
			set { this.SetProperty("Alignment", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Choices"]'/>
		public string Choices {
			// The "Choices" setting is stored as a single string, and this class does not split
			// it.
			get { return this.GetProperty("Choices"); }
			set { this.SetProperty("Choices", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="DefaultValue"]'/>
		public string DefaultValue {
			// Shares the "DefaultValueText" key with the edit control.
			get { return this.GetProperty("DefaultValueText"); }
			set { this.SetProperty("DefaultValueText", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Editable"]'/>
		public string Editable {
			// Maps to "Editable" as text.
			get { return this.GetProperty("Editable"); }
			set { this.SetProperty("Editable", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="FieldName"]'/>
		public string FieldName {
			get { return this.GetProperty("FieldName"); }
			set { this.SetProperty("FieldName", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Filling"]'/>
		public ListLabelDomPropertyFilling Filling {
			get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Font"]'/>
		public ListLabelDomPropertyFontExt Font {
			get { return new ListLabelDomPropertyFontExt(this.GetObject("Font")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyRectangleFrame Frame {
			// Returns a rectangle frame wrapper over the "Frame" child.
			get { return new ListLabelDomPropertyRectangleFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputCombobox"]/member[@name="NeedInput"]'/>
		public string NeedInput {
			get { return this.GetProperty("NeedInput"); }
			set { this.SetProperty("NeedInput", value); }
		}
	}




	/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectInputButton : ListLabelDomObjectInputBase
	{
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectInputButton(ListLabelDomCollectionObjectBases objectCollection) : base(objectCollection) {
			// Tag "3" marks a button.
			this.SetProperty("InputObjectType", "3");
		}

		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectInputButton(ListLabelDomCollectionObjectBases objectCollection, int index) : base(objectCollection, index) {
			// Writes the same button tag after inserting at the given index.
			this.SetProperty("InputObjectType", "3");
		}
		
		/// <summary>
		/// Wraps an existing item without writing the tag.
		/// </summary>
		internal ListLabelDomObjectInputButton(ListLabelDomItem item) : base(item) {}

		/// <summary>
		/// Emits statements into method that reproduce this button's settings under the variable
		/// path prefix. It may first declare a variable for the action. It then walks this object's
		/// public properties, letting nested DOM items generate their own code and writing
		/// readable, writable values directly. Last, it writes each set property of the action
		/// through a cast of prefix.Action to the action's runtime type.
		/// </summary>
		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
		{
			//action
			string name = "";
			// The action variable is declared only when ActionType is anything other than "0".
			if (this.Action.ActionType != "0")
			{
				// Registers a name for the action in objectNames, which is passed by reference so
				// later generators see the name.
				name = ListLabelCodeDomHelper.GetObjectName(this.Action, ref objectNames, true);
				// The declared variable uses the action's runtime type and is initialised from the
				// expression prefix + ".Action".
				System.CodeDom.CodeVariableDeclarationStatement target = ListLabelCodeDomHelper.DeclareVariables(this.Action.GetType().ToString(), name, prefix + ".Action", null);
				method.Statements.Add(target);
			}
			
			//object properties
			foreach (System.Reflection.PropertyInfo pi in this.GetType().GetProperties())
			{
				// A property whose type derives from ListLabelDomItem is a nested object. It
				// generates its own code under prefix.PropertyName, for example prefix.Font.
				if (pi.PropertyType.IsSubclassOf(typeof(ListLabelDomItem)))
				{	
					ListLabelDomItem d = (ListLabelDomItem) pi.GetValue(this,null);
					// The action is excluded here because the final loop writes it through an
					// explicit cast.
					if (d != null && !(d is ListLabelDomPropertyInputButtonActionBase))
					{
						d.GenerateCode(method, prefix + "." + pi.Name, objectNames);
					}
				} 
				else if (pi.CanWrite && pi.CanRead) 
				{	object currentValue;
					// Reflection wraps any getter exception in TargetInvocationException. A
					// failing string property is skipped, and failures of any other type are
					// rethrown.
					try   {  currentValue = pi.GetValue(this,null);  }
					catch (System.Reflection.TargetInvocationException)
					{	if (pi.PropertyType == typeof(string)) continue;
						else throw;
					}
					// Only properties with both a getter and a setter reach this call, so only
					// assignable values are emitted.
					ListLabelCodeDomHelper.WriteValue(method, pi, currentValue, prefix);
				}
			}

			name = ListLabelCodeDomHelper.GetObjectName(this.Action, ref objectNames, true);
			// Reflects over the action's runtime type, so properties declared on its subclass are
			// included.
			System.Reflection.PropertyInfo[] propInfos = this.Action.GetType().GetProperties();	
			foreach (System.Reflection.PropertyInfo pi in propInfos)
			{
				// Only writable properties with a non-null current value produce an assignment.
				if (pi.CanWrite && pi.GetValue(this.Action,null) != null)
				{
					System.CodeDom.CodePropertyReferenceExpression target = new System.CodeDom.CodePropertyReferenceExpression();
					target.PropertyName = pi.Name.ToString();
					
					System.CodeDom.CodeCastExpression castExp = new System.CodeDom.CodeCastExpression();
					System.CodeDom.CodePropertyReferenceExpression castTarget = new System.CodeDom.CodePropertyReferenceExpression();
					castTarget.PropertyName = "Action";
					castTarget.TargetObject = new System.CodeDom.CodeVariableReferenceExpression(){  VariableName=prefix };
					castExp.Expression = castTarget;
					// The cast type name comes from the action's ToString().
					castExp.TargetType = new System.CodeDom.CodeTypeReference( this.Action.ToString() );
					target.TargetObject = castExp;

					System.CodeDom.CodePrimitiveExpression val = new System.CodeDom.CodePrimitiveExpression();
					// The value is converted to a string whatever the property's type, so the
					// emitted assignment uses a string literal.
					val.Value = pi.GetValue(this.Action,null).ToString();
					ListLabelCodeDomHelper.WriteValue(method, target, val);
				}
			}
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="Action"]'/>
		public ListLabelDomPropertyInputButtonActionBase Action {
			// Reads the child named "Button", not "Action". The helper then turns the base wrapper
			// into the action type the helper selects, and a new wrapper results on every read.
			get { return ListLabelDomHelper.SafeButtonActionCast(new ListLabelDomPropertyInputButtonActionBase(this.GetObject("Button"))); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="Font"]'/>
		public ListLabelDomPropertyFontExt Font {
			get { return new ListLabelDomPropertyFontExt(this.GetObject("Font")); }
		}
	
		/// <include file='../../../doc/ListLabelDomObjectInput.xml' path='docs/class[@name="ListLabelDom_InputButton"]/member[@name="Text"]'/>
		public string Text {
			// Maps to "Text", the button's caption string.
			get { return this.GetProperty("Text"); }
			set { this.SetProperty("Text", value); }
		}
	}
}
