/*
 * Lists three foundation kinds: Foundation, BasePlate and BucketFoundation.
 */
namespace Brivelin.CyAEC.Elements.Foundation
{
	public enum FoundationType
	{
		Foundation,
		BasePlate,
		BucketFoundation
	}
}
