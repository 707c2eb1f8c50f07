/*
 * Builds a parts list of timber members from an NcTree. TimberList.Create collects the nodes that
 * match its NcNodeFilterPair filter, and for each node with a solid and a local bounding box it
 * makes a TimberPart. The part's size comes from the box, with its y and z overridden by the
 * node's WY and HZ parameters. A new part is compared against those already listed, and if one
 * matches in size within tolerance, material, node name and wood-list comment, the node is
 * appended to that part's NodeRefList instead of adding a new part. The collection classes are
 * typed wrappers over CollectionBase.
 */
using System;

namespace Torvolio.CyNcStruct.PartsList
{
	public class PartBaseObj
	{
		/// <summary>
		/// Starts at -1; nothing in this code assigns a position number.
		/// </summary>
		internal int mPosNumber = -1;
		/// <summary>
		/// The first entry is the representative node read by NodeRef and the comparisons; later
		/// entries are merged duplicates.
		/// </summary>
		internal NcBaseObjCollection mNodeRefList;
		/// <summary>
		/// A null node leaves the list empty, so NodeRef is null and Cnt is 0.
		/// </summary>
		internal PartBaseObj (NcNode node)
		{
			mNodeRefList = new NcBaseObjCollection ();
			if (node != null) {
				mNodeRefList.Add (node);
			}
		}

		public NcBaseObjCollection NodeRefList {
			get {
				return mNodeRefList;
			}
		}

		public NcNode NodeRef {
			get {
				if (Cnt > 0) {
					// The as cast yields null if the first entry is not an NcNode.
					return mNodeRefList [0] as NcNode;
				}

				return null;
			}
		}

		public int Cnt {
			get {
				if (mNodeRefList != null) {
					return mNodeRefList.Count;
				}

				return 0;
			}
		}

		public int PosNumber {
			get {
				return mPosNumber;
			}

			set {
				mPosNumber = value;
			}
		}
	}

	public class PartBaseObjCollection : System.Collections.CollectionBase
	{
		internal int Add (PartBaseObj part)
		{
			return List.Add (part);
		}

		internal int IndexOf (PartBaseObj part)
		{
			return List.IndexOf (part);
		}

		internal void Remove (PartBaseObj part)
		{
			List.Remove (part);
		}

		internal void Insert (PartBaseObj part, int index)
		{
			List.Insert (index, part);
		}

		public PartBaseObj this [int i] { // Indexer declaration
			get {
				return (PartBaseObj)List [i];
			}

			set {
				List [i] = value;
			}
		}
		public PartBaseObjCollection ()
		{
		}
	}

	public class TimberPart : PartBaseObj
	{
		private Torvolio.CyMath.Vector3 mSize;
		private string mMatID = "";
		/// <summary>
		/// x always comes from the bounding box, while y and z are replaced by the WY and HZ
		/// parameters when the node has them.
		/// </summary>
		internal TimberPart (NcNode node, Torvolio.CyMath.Vector3 size, string matID) : base (node)
		{
			mSize = new Torvolio.CyMath.Vector3 (size);
			if (node.Parameter.Find ("WY") != null) {
				mSize.y = node.Parameter.FindDouble ("WY");
			}

			if (node.Parameter.Find ("HZ") != null) {
				mSize.z = node.Parameter.FindDouble ("HZ");
			}

			mMatID = matID;
		}

		/// <summary>
		/// Compares the WoodListComment attributes ignoring case. Two parts that both lack the
		/// attribute count as equal, and a part that has it never equals one that does not.
		/// </summary>
		private bool HasSameComment (TimberPart other)
		{
			NcAttribute comment = NodeRef.Attributes.Find ("WoodListComment");
			NcAttribute otherComment = other.NodeRef.Attributes.Find ("WoodListComment");
			if (comment != null && otherComment != null) {
				if (string.Compare (comment.mVal, otherComment.mVal, true) != 0) {
					return false;
				}
			} else if (comment != null || otherComment != null) {
				return false;
			}

			return true;
		}

		/// <summary>
		/// Uses one tolerance for all three dimensions. Material and node name must match exactly
		/// and case-sensitively, and the comments must match as HasSameComment decides.
		/// </summary>
		internal bool IsEqual (TimberPart other, double tol)
		{
			if (Torvolio.CyMath.Util.Abs (mSize.x - other.mSize.x) > tol) {
				return false;
			}

			if (Torvolio.CyMath.Util.Abs (mSize.y - other.mSize.y) > tol) {
				return false;
			}

			if (Torvolio.CyMath.Util.Abs (mSize.z - other.mSize.z) > tol) {
				return false;
			}

			if (mMatID != other.mMatID) {
				return false;
			}

			if (string.Compare (NodeRef.Name, other.NodeRef.Name) != 0) {
				return false;
			}

			if (!HasSameComment (other)) {
				return false;
			}

			return true;
		}

		/// <summary>
		/// Uses separate tolerances for length (x) and section (y, z). With 0.05 and 0.0001,
		/// lengths 2000.00 and 2000.04 match, but widths 100 and 100.001 do not.
		/// </summary>
		internal bool IsEqual (TimberPart other, double lengthTol, double sectionTol)
		{
			if (Torvolio.CyMath.Util.Abs (mSize.x - other.mSize.x) > lengthTol) {
				return false;
			}

			if (Torvolio.CyMath.Util.Abs (mSize.y - other.mSize.y) > sectionTol) {
				return false;
			}

			if (Torvolio.CyMath.Util.Abs (mSize.z - other.mSize.z) > sectionTol) {
				return false;
			}

			if (mMatID != other.mMatID) {
				return false;
			}

			if (string.Compare (NodeRef.Name, other.NodeRef.Name) != 0) {
				return false;
			}

			if (!HasSameComment (other)) {
				return false;
			}

			return true;
		}

		public Torvolio.CyMath.Vector3 Size {
			get {
				return mSize;
			}
		}

		public string MatID {
			get {
				return mMatID;
			}
		}

		public double Volume {
			get {
				return mSize.x * mSize.y * mSize.z;
			}
		}

		/// <summary>
		/// Surface area of the box with edges x, y and z.
		/// </summary>
		public double SurfaceValue {
			get {
				return 2.0 * (mSize.x * mSize.y + mSize.x * mSize.z + mSize.y * mSize.z);
			}
		}
	}

	public class TimberPartCollection : System.Collections.CollectionBase
	{
		internal int Add (TimberPart part)
		{
			return List.Add (part);
		}

		public TimberPart this [int i] { // Indexer declaration
			get {
				return (TimberPart)List [i];
			}

			set {
				List [i] = value;
			}
		}

		/// <summary>
		/// Linear search that returns the first match, so Create runs in time quadratic in the
		/// number of distinct parts.
		/// </summary>
		internal TimberPart FindEqual (TimberPart part, double lengthTol, double sectionTol)
		{
			foreach (TimberPart item in List) {
				if (part.IsEqual (item, lengthTol, sectionTol)) {
					return item;
				}
			}

			return null;
		}

		public TimberPartCollection ()
		{
		}
	}

	public class TimberList
	{
		private NcTree mTree;
		public TimberList (NcTree t)
		{
			mTree = t;
		}

		public TimberPartCollection Create ()
		{
			try {
				TimberPartCollection parts = new TimberPartCollection ();
				NcNodeFilterCollection filters = new NcNodeFilterCollection ();
				NcBaseObjCollection nodes = new NcBaseObjCollection ();
				filters.Add (new NcNodeFilterPair (10000, 11000));
				if (mTree.FindNodes (mTree.Root, filters, ref nodes)) {
					Torvolio.CyMath.Vector3 boxMin;
					Torvolio.CyMath.Vector3 boxMax;
					Torvolio.CyMath.Vector3 size;
					TimberPart match = null;
					foreach (NcNode node in nodes) {
						Solids.SolidObj solidObj = node.SolidObject;
						// Nodes without a solid, or whose local box cannot be obtained, are
						// skipped silently.
						if (solidObj != null && solidObj.GetLocalBox (out boxMin, out boxMax)) {
							size = boxMax - boxMin;
							TimberPart part = new TimberPart (node, size, node.GetAttributeVal ("material"));
							// Length tolerance 0.05 and section tolerance 0.0001.
							match = parts.FindEqual (part, 0.05, 0.0001);
							if (match == null) {
								parts.Add (part);
							} else {
								match.NodeRefList.Add (node);
							}
						}
					}
				}

				return parts;
			} catch (Exception ex) {
				Torvolio.PrilaZo.Logging.Log (this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
				return null;
			}
		}
	}
}
