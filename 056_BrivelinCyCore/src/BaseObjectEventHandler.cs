/*
 * Signature of handlers that receive a sender and the BaseObjectEventArgs of a base object event.
 */
namespace Torvolio.CyCore
{
	public delegate void BaseObjectEventHandler(object sender, BaseObjectEventArgs eventArgs);
}
