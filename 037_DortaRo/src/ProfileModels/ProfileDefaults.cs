/*
 * Holds an empty internal class whose constructor does nothing.
 */
namespace ProfileModels
{
	internal class ProfileDefaults
	{
		public ProfileDefaults()
		{
		}
	}
}
