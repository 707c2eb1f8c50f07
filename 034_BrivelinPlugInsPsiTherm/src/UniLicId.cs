using A;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// The identifiers of the university licence: Ineust is the seller the lock reports for it,
	/// the four parts together mark a university viewer activation in the stored plug-in data.
	/// They are hidden strings of this assembly and are not decoded: each stands as an opaque key
	/// (like the numbered ones of ZT), so no plain identifier is written here.
	/// </summary>
	internal static class UniLicId
	{
		/// <summary>Seller of the university licence (the hidden string the panel compares the seller with).</summary>
		internal static readonly string Ineust = ZT.L(7688);
		internal static readonly string Sepatt = "#" + nameof(Sepatt);
		internal static readonly string Nicrsbm = "#" + nameof(Nicrsbm);
		internal static readonly string Fiimstvr = "#" + nameof(Fiimstvr);
	}
}
