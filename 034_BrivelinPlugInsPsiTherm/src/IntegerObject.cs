namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// An integer passed as the data of a notification, e.g. the running number of an object in a
	/// batch of notifications (PsiDetailElement rebuilds only on the first ones).
	/// </summary>
	public class IntegerObject
	{
		public int Value;

		public IntegerObject(int value)
		{
			Value = value;
		}
	}
}
