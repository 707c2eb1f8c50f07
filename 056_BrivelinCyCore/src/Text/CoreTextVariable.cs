using System;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// A text variable of the program itself: its version and licence, the name of the document
	/// (see <see cref="Application"/>.RegisterCoreTextVariables for the keys). A key it does not
	/// know evaluates to itself.
	/// </summary>
	public class CoreTextVariable : TextVariable
	{
		public CoreTextVariable(string key, string name)
			: base(key, name)
		{
		}

		public override string GetValue(TextVariableArgs args)
		{
			CoreTextVariableArgs coreArgs = args as CoreTextVariableArgs;
			Document document = coreArgs != null ? coreArgs.Document : null;

			switch (this.internalKey)
			{
				case "App.Version":
					return System.Windows.Forms.Application.ProductVersion;

				case "App.Licence.Company":
					if (Application.Version != null && Application.Version.LicenceCompany != null)
					{
						return Application.Version.LicenceCompany;
					}
					break;

				case "App.Licence.Number":
					if (Application.Version != null && Application.Version.LicenceNumber != null)
					{
						return Application.Version.LicenceNumber;
					}
					break;

				case "File.Name":
					if (document != null)
					{
						return string.IsNullOrEmpty(document.DocumentFileName) ?
							document.DocumentName : System.IO.Path.GetFileName(document.DocumentFileName);
					}
					break;
			}
			return base.GetValue(args);
		}
	}
}
