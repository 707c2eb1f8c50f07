using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Checks the return codes of the engine. Values of zero and above are results; -998 (page
	/// full) and -996 (nested table wanted) are print states the callers test themselves. Every
	/// other negative value is an error and is thrown as the matching exception.
	/// </summary>
	public static class LLException
	{
		public const int ErrUnknown = -1;
		public const int ErrBadJobHandle = -2;
		public const int ErrNoPrinter = -11;
		public const int ErrParameter = -18;
		public const int ErrUnknownProperty = -20;
		public const int ErrCfgNotFound = -22;
		public const int ErrNoDesigner = -23;
		public const int ErrCannotCreateTempFile = -24;
		public const int ErrBufferTooSmall = -44;
		public const int ErrExpression = -45;
		public const int ErrNoData = -46;
		public const int ErrUserAborted = -99;
		public const int ErrLanguageNotFound = -101;
		public const int PrintPageFull = -998;
		public const int PrintNestedTable = -996;

		public static int CheckReturn(int returnValue)
		{
			if (returnValue >= 0 || returnValue == PrintPageFull || returnValue == PrintNestedTable)
				return returnValue;

			switch (returnValue)
			{
				case ErrNoPrinter:
					throw new LL_NoPrinter_Exception("No printer available (" + returnValue + ").");
				case ErrParameter:
					throw new LL_Parameter_Exception("Parameter error (" + returnValue + ").");
				case ErrUnknownProperty:
					throw new LL_UnknownProperty_Exception("Unknown property or object (" + returnValue + ").");
				case ErrCfgNotFound:
					throw new LL_CfgNotFound_Exception("Project file not found (" + returnValue + ").");
				case ErrNoDesigner:
					throw new LL_NoDesigner_Exception("The designer is not available (" + returnValue + ").");
				case ErrCannotCreateTempFile:
					throw new LL_CannotCreateTempFile_Exception("Cannot create file (" + returnValue + ").");
				case ErrExpression:
					throw new LL_Expression_Exception("Expression error (" + returnValue + ").");
				case ErrNoData:
					throw new LL_NoData_Exception("No data (" + returnValue + ").");
				case ErrUserAborted:
					throw new LL_User_Aborted_Exception("Aborted by the user (" + returnValue + ").");
				default:
					throw new ListLabelException("List & Label error " + returnValue + ".");
			}
		}
	}
}
