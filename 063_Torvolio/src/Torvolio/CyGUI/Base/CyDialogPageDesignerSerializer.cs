using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Design-time serializer of a dialog page: writes and reads the page as the serializer of its
	/// base type does (its child pages are written by the container's serializer).
	/// </summary>
	internal class CyDialogPageDesignerSerializer : CodeDomSerializer
	{
		public override object Deserialize(IDesignerSerializationManager manager, object codeObject)
		{
			return GetBaseSerializer(manager).Deserialize(manager, codeObject);
		}

		public override object Serialize(IDesignerSerializationManager manager, object value)
		{
			return GetBaseSerializer(manager).Serialize(manager, value);
		}

		private static CodeDomSerializer GetBaseSerializer(IDesignerSerializationManager manager)
		{
			return (CodeDomSerializer)manager.GetSerializer(typeof(UserControl), typeof(CodeDomSerializer));
		}
	}
}
