using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Reflection;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Windows.Forms;
using Microsoft.CSharp;
using Microsoft.VisualBasic;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Design-time serializer that writes the dialog list's page nodes as "PageNodes.Add(page,
	/// index)" statements after the base serializer's output.
	/// </summary>
	internal class CyDialogListCodeDomSerializer : CodeDomSerializer    
	{
		// чтение кода формы
		public override object Deserialize(IDesignerSerializationManager manager, object codeObject)
		{
			// Reading is left entirely to the base serializer, so the generated Add calls are read
			// back as ordinary statements.
			object instance = GetBaseSerializer(manager).Deserialize(manager, codeObject);

			return instance;
		}

		// запись кода формы
		public override object Serialize(IDesignerSerializationManager manager, object value)
		{
			// The base output must come first, because the Add calls below refer to fields that
			// the base serializer declares and creates.
			object instance = GetBaseSerializer(manager).Serialize(manager, value);

			// добавленная функциональность
			CodeStatementCollection c = (CodeStatementCollection)instance;

			// The cast assumes the base serializer returned a statement collection and that the
			// value has a "PageNodes" property of this type; otherwise an exception is thrown.
			CyPageNodeCollection pageNodeCollection = (CyPageNodeCollection)TypeDescriptor.GetProperties(value)["PageNodes"].GetValue(value);

			string dialogListName = manager.GetName(value);

			// An empty collection adds no statements. Each node yields one Add call, in collection
			// order.
			foreach (CyPageNode pageNode in pageNodeCollection)
			{
				CodeThisReferenceExpression thisRef = new CodeThisReferenceExpression();

				// получить доступ к списку как к полю формы
				CodeFieldReferenceExpression dialogListRef = new CodeFieldReferenceExpression(thisRef, dialogListName);

				// получить доступ к диалоговой странице как к полю формы
				CodeFieldReferenceExpression dialogPageRef = new CodeFieldReferenceExpression(thisRef, manager.GetName(pageNode.DialogPage));

				// сгенерировать оператор, добавляющий диалоговую страницу к списку
				CodeExpression cinvoke = new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(dialogListRef, "PageNodes"), 
					"Add", dialogPageRef, new CodePrimitiveExpression(pageNode.Index));

				// добавить этот оператор
				c.Add(cinvoke);            
			}

			return instance;
		}

		CodeDomSerializer GetBaseSerializer(IDesignerSerializationManager manager)
		{
			// This uses the serializer of CyDialogTree's base type, not its own, so this
			// serializer does not call itself.
			return (CodeDomSerializer)manager.GetSerializer(typeof(CyDialogList).BaseType, typeof(CodeDomSerializer));
		}
	}
}
