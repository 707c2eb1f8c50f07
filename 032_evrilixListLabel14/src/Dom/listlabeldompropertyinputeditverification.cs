using System;
using System.Text;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property for input edit verification
	/// </summary>
	public class ListLabelDomPropertyInputEditVerification :  ListLabelDomItem
	{
		internal ListLabelDomPropertyInputEditVerification(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the value for the pattern to allow input for
		/// as this is an input line editor, a yellow (or customized) 
		/// mask appears in the printed/viewed report.
		/// 
		///  character value      |characters allowed
		///  ---------------------+-------------------------
		///  "[0-9][:digit:]"     |  0123456789
		///  "[:ucase:]"          |  ABCDEFGHIJKLMNOPQRSTUVWXYZ
		///  "[:lcase:]"          |  abcdefghijklmnopqrstuvwxyz
		///  "[:alpha:]"          |  ABC...Zabc...z  aka [:ucase:][:lcase:]
		///  "[:alnum:]"          |  [0-9][:digit:][:ucase:][:lcase:]
		///  "[Aa][:character:]"  |  all characters allowed
		///  "[©][:oem:]"         |  Letter "©" aka Ascii-Code 169, indicates 
		///  ...                  |  the use of the OEM character set. 
		///  "[¼][:ansi:]"        |  Letter "¼" aka Ascii-Code 172, indicates
		///  ..                   |  the use of the ANSI character set. 
		///   
		/// </summary>
		public string MatchPattern
		{
			get { return GetProperty("MatchPattern"); }
			set { SetProperty("MatchPattern", value); }
		}

		/// <summary>
		/// Get/set the value for the "validation failed" hint
		/// </summary>
		public string ValidationFailedHint
		{
			get { return GetProperty("ValidationFailedHint"); }
			set { SetProperty("ValidationFailedHint", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the dom property for input button action
	/// </summary>
	public class ListLabelDomPropertyInputButtonActionBase :  ListLabelDomItem
	{
		/// <summary>
		/// Writes the action type only when it differs, so wrapping an action already of this type
		/// leaves the DOM untouched.
		/// </summary>
		internal ListLabelDomPropertyInputButtonActionBase(string actionType, ListLabelDomItem item) : base(item.Parent, item.Handle) 
		{
			if (actionType != this.ActionType)
			{
				this.ActionType = actionType;
			}
		}

		/// <summary>
		/// Leaves the action type as it is, for reading the current action before choosing a typed
		/// wrapper.
		/// </summary>
		internal ListLabelDomPropertyInputButtonActionBase(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		internal string ActionType
		{
			// Stored under the DOM name "Action".
			get { return GetProperty("Action"); }
			set { SetProperty("Action", value); }
		}
	}

	/// <summary>
	/// This class represents the dom property for input button action send to
	/// </summary>
	public class ListLabelDomPropertyInputButtonActionSendTo : ListLabelDomPropertyInputButtonActionBase
	{
		/// <summary>
		/// Wrapping an action as send-to sets its action type to "0" when it differs.
		/// </summary>
		internal ListLabelDomPropertyInputButtonActionSendTo(ListLabelDomPropertyInputButtonActionBase item) : base("0",item) { }
		#region Properties
		/// <summary>
		/// Get/set the output format for sending mails
		/// 
		/// headers			row  1 = recipient, row 2 = subject
		/// filetype		CRT, PDF, HTML etc.
		/// filename		the filename may contain URL format place holders (e.g. $(lldompath))
		/// 
		/// </summary>
		public string Format
		{
			get { return GetProperty("SendToFormat"); }
			set { SetProperty("SendToFormat", value); }
		}

		/// <summary>
		/// Get/set the BCC recipient for sending mails
		/// use a semicolon to seperate more than one recipient
		/// </summary>
		public string BCC
		{
			get { return GetProperty("SendToBCC"); }
			set { SetProperty("SendToBCC", value); }
		}

		/// <summary>
		/// Get/set the body for sending mails
		/// </summary>
		public string Body
		{
			get { return GetProperty("SendToBody"); }
			set { SetProperty("SendToBody", value); }
		}

		/// <summary>
		/// Get/set the CC recipient for sending mails
		/// use a semicolon to seperate more than one recipient
		/// </summary>
		public string CC
		{
			get { return GetProperty("SendToCC"); }
			set { SetProperty("SendToCC", value); }
		}

		/// <summary>
		/// Get/set if the mail input dialog should be shown or not
		/// </summary>
		public string ShowDialog
		{
			get { return GetProperty("SendToShowDialog"); }
			set { SetProperty("SendToShowDialog", value); }
		}

		/// <summary>
		/// Get/set the value for the subject of the mail
		/// </summary>
		public string Subject
		{
			get { return GetProperty("SendToSubject"); }
			set { SetProperty("SendToSubject", value); }
		}

		/// <summary>
		/// get/set the recipient address 
		/// </summary>
		public string To
		{
			get { return GetProperty("SendToTo"); }
			set { SetProperty("SendToTo", value); }
		}

		#endregion
	}

	/// <summary>
	/// This class represents the dom property for input button action save as, which allows the input of a filename
	/// as with the mail addresses
	/// </summary>
	public class ListLabelDomPropertyInputButtonActionSaveAs : ListLabelDomPropertyInputButtonActionBase
	{
		/// <summary>
		/// Wrapping sets the action type to "1"; the constructor is public, so any caller can
		/// change an action to save-as.
		/// </summary>
		public ListLabelDomPropertyInputButtonActionSaveAs(ListLabelDomPropertyInputButtonActionBase item) : base("1",item) { }
		#region Properties
		/// <summary>
		/// Returns/sets the filename
		/// </summary>
		public string Filename
		{
			get { return GetProperty("SaveAsFilename"); }
			set { SetProperty("SaveAsFilename", value); }
		}

		/// <summary>
		/// Returns/sets the save as format
		/// </summary>
		public string Format
		{
			get { return GetProperty("SaveAsFormat"); }
			set { SetProperty("SaveAsFormat", value); }
		}

		/// <summary>
		/// returns/sets if the output dialog should be shown or not to the user
		/// </summary>
		public string ShowDialog
		{
			get { return GetProperty("SaveAsShowDialog"); }
			set { SetProperty("SaveAsShowDialog", value); }
		}
		#endregion
	}
	/// <summary>
	/// This class represents the dom property for input button action http post, which allows to
	/// post the current projects data to an http server
	/// </summary>
	public class ListLabelDomPropertyInputButtonActionHttpPost :  ListLabelDomPropertyInputButtonActionBase
	{
		/// <summary>
		/// Wrapping sets the action type to "2"; properties use the "HTTPPost" prefix.
		/// </summary>
		public ListLabelDomPropertyInputButtonActionHttpPost(ListLabelDomPropertyInputButtonActionBase item) : base("2",item) { }
		#region Properties
		
		/// <summary>
		/// Get/set the value for the extra fields used in the "Input HTTP Post" dialog
		/// </summary>
		public string ExtraFields
		{
			get { return GetProperty("HTTPPostExtraFields"); }
			set { SetProperty("HTTPPostExtraFields", value); }
		}
		
		/// <summary>
		/// Get/set the value for the URL used in the "Input HTTP Post" dialog
		/// </summary>
		public string Url
		{
			get { return GetProperty("HTTPPostURL"); }
			set { SetProperty("HTTPPostURL", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the dom property for input button action link for opening an url
	/// </summary>
	public class ListLabelDomPropertyInputButtonActionLink : ListLabelDomPropertyInputButtonActionBase
	{
		/// <summary>
		/// Wrapping sets the action type to "3"; the URL is stored as "LinkURL".
		/// </summary>
		public ListLabelDomPropertyInputButtonActionLink(ListLabelDomPropertyInputButtonActionBase item) : base("3",item) { }
		#region Properties
		/// <summary>
		/// Returns/sets the value for link url
		/// </summary>
		public string Url
		{
			get { return GetProperty("LinkURL"); }
			set { SetProperty("LinkURL", value); }
		}
		#endregion
	}
}
