using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Interface the engine's extension layer calls on a designer function: job and options, its
	/// name and description, parameter types, syntax check and evaluation. Every method answers
	/// 0 on success.
	/// </summary>
	public interface ILLXFunction
	{
		int SetLLJob(int hLLJob, int pLLBase);
		int SetOption(int nOption, int nValue);
		int GetOption(int nOption, out int pnValue);
		int GetName(out string pbsName);
		int GetDescr(out string pbsDescr);
		int GetGroups(out string pbsGroups);
		int GetGroupDescr(string bsGroup, out string pbsDescr);
		int GetParaCount(out int pnMinParas, out int pnMaxParas);
		int GetParaTypes(out int pnTypeRes, out int pnTypeArg1, out int pnTypeArg2, out int pnTypeArg3, out int pnTypeArg4);
		int CheckSyntax(ref string pbsError, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4);
		int Execute(out object pVarRes, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4);
		int GetVisibleFlag(out bool pbVisible);
		int GetParaValueHint(int nPara, out string pbsHint, out string pbsTabbedList);
	}
}
