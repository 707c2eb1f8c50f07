using System;
using System.Collections;

namespace evrilix.ListLabel14
{

    /// <summary>
    /// Summary description for VariableCollection.
    /// </summary>
    public class VariableCollection : ElementBaseCollection
    {
        /// <summary>
        /// Initializes the variable collection by the given ListLabe object.
        /// </summary>
        /// <param name="ll"></param>
        public VariableCollection(ListLabel ll)
            : base(ll)
        {
        }

        /// <summary>
        /// Provides access to the enumarable variable collection.
        /// </summary>
        /// <returns></returns>
        public override ElementBaseEnumerator GetEnumerator()
        {
            return new VariableEnumerator(m_LL, m_Values);
        }

        /// <summary>
        /// Removes all variables from the collection.
        /// </summary>
        public override void Clear()
        {
            // Resets the variable definitions in the core before the local values are cleared.
            m_LL.Core.LlDefineVariableStart();
            base.Clear();
        }

        /// <summary>
        /// Defines an previously created variable element by the given name and value.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        protected override void DefineElement(string name, string value)
        {
            DefineElement(name, value, LlFieldType.Text);
        }

        /// <summary>
        /// Defines an previously created variable element by the given name, value and type.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <param name="fieldType"></param>
        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            // Only variables the layout uses are passed to the core and registered in the
            // dictionary; unused ones are skipped silently.
            Boolean result = m_LL.Core.LlPrintIsVariableUsed(name);

            if (result)
            {
                m_LL.Dictionary.Fields.AddComplex(name);
                m_LL.Core.LlDefineVariableExt(name, value, fieldType);
            }
        }

        protected override void DefineElement(string name, IntPtr value, LlFieldType fieldType)
        {
            Boolean result = m_LL.Core.LlPrintIsVariableUsed(name);

            if (result)
            {
                m_LL.Dictionary.Fields.AddComplex(name);
                m_LL.Core.LlDefineVariableExtHandle(name, value, fieldType);
            }
        }

        /// <summary>
        /// Adds a user object to the variable collection by the given name and value.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <param name="withDialog">True, to use a dialog</param>
        public virtual void AddUserObject(string name, string value, bool withDialog)
        {
            if (withDialog)
            {
                AddElement(name, value, LlFieldType.Drawing_UserObject_Dialog);
            }
            else
            {
                AddElement(name, value, LlFieldType.Drawing_UserObject);
            }
        }

        public virtual void AddUserObject(string name, string value, DrawUserObjectHandler drawHandler, EditUserObjectHandler dialogHandler)
        {
            // register these event handlers in our Dictionaries
            if (drawHandler != null)
                m_LL.UserObjects[name.ToLower()] = drawHandler;
            if (dialogHandler != null)
                m_LL.UserObjectsDialogs[name.ToLower()] = dialogHandler;

            // The field type depends only on whether a dialog handler was given, not on the draw
            // handler.
            if (dialogHandler != null)
                AddElement(name, value, LlFieldType.Drawing_UserObject_Dialog);
            else
                AddElement(name, value, LlFieldType.Drawing_UserObject);
        }
    }

    /// <summary>
    /// Provides an enumerator for the <see cref="VariableCollection"/>
    /// </summary>
    public class VariableEnumerator : ElementBaseEnumerator
    {
        internal VariableEnumerator(ListLabel ll, IDictionary values)
            : base(ll, values)
        {
        }

        /// <summary>
        /// Returns the current enumerable variable element.
        /// </summary>
        public override Element Current
        {
            // A new Variable is created on each access.
            get { return new Variable(m_LL, Name, Value); }
        }
    }

    /// <summary>
    /// Holds the information for a variable.
    /// </summary>
    public class Variable : Element
    {
        internal Variable(ListLabel ll, string name, object value)
            : base(ll, name, value)
        {
        }

        /// <summary>
        /// Tests if the current variable is in use (defined in the report layout).
        /// </summary>
        /// <returns>Returns 'true' if the variable is defined and in use, 'false' if not.</returns>
        public override bool IsUsed()
        {
            return m_LL.Core.LlPrintIsVariableUsed(m_Name);
        }
    }
}
