namespace Torvolio.CyCatalog.Addresses
{
	/// <summary>
	/// Defines the status of the employee.
	/// </summary>
	public enum WorkingStatus
	{
		/// <summary>
		/// The employee is a self employee person.
		/// </summary>
		SelfEmployed = 0,
		/// <summary>
		/// The employee is employed.
		/// </summary>
		Employed	= 1,
		/// <summary>
		/// The status of the employee is unknown.
		/// </summary>
		Unknown		= 2
	};
}
