using System;
using System.CodeDom;
using System.Collections;
using System.Reflection;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Builds the CodeDom statements with which the DOM classes write code that rebuilds a
	/// project. The name table maps each generated variable name to the DOM id of its object
	/// (0 for items without an id), so links can be written by id later.
	/// </summary>
	internal static class ListLabelCodeDomHelper
	{
		/// <summary>
		/// Adds "LL.Core.LlSetOption(option, value);" to the method.
		/// </summary>
		public static void AddOption(CodeMemberMethod method, string prefix, string option, string value)
		{
			method.Statements.Add(new CodeSnippetStatement("LL.Core.LlSetOption(" + option + ", " + value + ");"));
		}

		/// <summary>
		/// A variable name not yet in the table: "obj" and the short type name, with a number
		/// appended from the second use on. With register set, the name is entered in the table.
		/// </summary>
		public static string GetObjectName(string typeName, ref Hashtable objectNames, bool register)
		{
			return GetObjectName(typeName, 0, ref objectNames, register);
		}

		public static string GetObjectName(ListLabelDomItem item, ref Hashtable objectNames, bool register)
		{
			int id = 0;
			if (item is ListLabelDomObjectBase && item.PropertyExists("ID"))
				id = ((ListLabelDomObjectBase)item).Id;
			return GetObjectName(item.GetType().ToString(), id, ref objectNames, register);
		}

		private static string GetObjectName(string typeName, int id, ref Hashtable objectNames, bool register)
		{
			if (objectNames == null)
				objectNames = new Hashtable();
			string baseName = "obj" + typeName.Substring(typeName.LastIndexOf('.') + 1);
			string name = baseName;
			for (int i = 2; objectNames.ContainsKey(name); i++)
				name = baseName + i.ToString();
			if (register)
				objectNames[name] = id;
			return name;
		}

		/// <summary>
		/// The variable name registered for the DOM id, or null.
		/// </summary>
		public static object GetObjectNameFromID(ref Hashtable objectNames, int id)
		{
			foreach (DictionaryEntry entry in objectNames)
			{
				if ((int)entry.Value == id)
					return entry.Key;
			}
			return null;
		}

		/// <summary>
		/// "Type name = new Type(arguments);"
		/// </summary>
		public static CodeVariableDeclarationStatement DeclareVariables(string typeName, string objectName, CodeExpressionCollection parameters)
		{
			CodeObjectCreateExpression create = new CodeObjectCreateExpression(typeName);
			if (parameters != null)
				foreach (CodeExpression p in parameters)
					create.Parameters.Add(p);
			return new CodeVariableDeclarationStatement(typeName, objectName, create);
		}

		/// <summary>
		/// "Type name = new Type(prefix, arguments);"
		/// </summary>
		public static CodeVariableDeclarationStatement DeclareVariables(string typeName, string objectName, string prefix, CodeExpressionCollection parameters)
		{
			CodeExpressionCollection all = new CodeExpressionCollection();
			all.Add(new CodeSnippetExpression(prefix));
			if (parameters != null)
				all.AddRange(parameters);
			return DeclareVariables(typeName, objectName, all);
		}

		/// <summary>
		/// "prefix.Property = value;" for a string, number, bool or enum value; null writes nothing.
		/// </summary>
		public static void WriteValue(CodeMemberMethod method, PropertyInfo pi, object value, string prefix)
		{
			if (value == null)
				return;
			CodeExpression valueExpression;
			if (value is Enum)
				valueExpression = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(value.GetType()), value.ToString());
			else if (value is string || value.GetType().IsPrimitive)
				valueExpression = new CodePrimitiveExpression(value);
			else
				return;
			WriteValue(method, new CodePropertyReferenceExpression(new CodeSnippetExpression(prefix), pi.Name), valueExpression);
		}

		/// <summary>
		/// "target = value;"
		/// </summary>
		public static void WriteValue(CodeMemberMethod method, CodeExpression target, CodeExpression value)
		{
			method.Statements.Add(new CodeAssignStatement(target, value));
		}

		/// <summary>
		/// "objectName.LinkId = linkObjectName.Id; objectName.LinkMode = linkMode;"
		/// </summary>
		public static void WriteLinkToMethod(CodeMemberMethod method, object objectName, object linkObjectName, int linkMode)
		{
			CodeSnippetExpression obj = new CodeSnippetExpression(objectName.ToString());
			WriteValue(method, new CodePropertyReferenceExpression(obj, "LinkId"),
				new CodePropertyReferenceExpression(new CodeSnippetExpression(linkObjectName.ToString()), "Id"));
			WriteValue(method, new CodePropertyReferenceExpression(obj, "LinkMode"), new CodePrimitiveExpression(linkMode));
		}
	}
}
