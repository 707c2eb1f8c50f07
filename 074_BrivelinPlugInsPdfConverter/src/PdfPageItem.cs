/*
 * Combo box entry for one converted page, shown as page number over page count (for example 2 /
 * 5); two entries are equal when both numbers match.
 */
namespace Brivelin.PlugIns.PdfConverter
{
	/// <summary>
	/// Summary description for PdfPageItem.
	/// </summary>
	public class PdfPageItem
	{
    private readonly int myId;
    private readonly int myTotalCount;

    public PdfPageItem(int id, int cnt)
    {
      this.myId = id;
      this.myTotalCount = cnt;
    }

    public override string ToString()
    {
      return string.Format("{0} / {1}", myId, myTotalCount);
    }

    public override bool Equals(object obj)
    {
      if (object.ReferenceEquals(obj, this))
      {
        return true;
      }
      if (object.ReferenceEquals(obj, null))
      {
        return false;
      }
      PdfPageItem pdfPageItem = (obj as PdfPageItem);
      if (object.ReferenceEquals(pdfPageItem ,null))
      {
        return false;
      }
      return ((this.myId == pdfPageItem.myId) && (this.myTotalCount == pdfPageItem.myTotalCount));
    }

    public override int GetHashCode()
    {
      int hash = this.myId;
      // XOR of the two int values, since an int hashes to itself: page 1 of 5 gives 1 ^ 5 = 4.
      return hash.GetHashCode() ^ this.myTotalCount.GetHashCode();
    }
	}
}
