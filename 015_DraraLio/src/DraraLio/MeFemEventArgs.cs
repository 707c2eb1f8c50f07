/*
 * Plain carrier for calculation events: a description, a sender and a payload, all public fields
 * set by the constructor.
 */
namespace DraraLio
{
	public class MeFemEventArgs
	{
		public object sender;

		public object data;

		public string description = "";

		public MeFemEventArgs(string description, object sender, object data)
		{
			this.sender = sender;
			this.data = data;
			this.description = description;
		}
	}
}
