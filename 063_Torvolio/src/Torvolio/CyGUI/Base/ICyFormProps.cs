/*
 * Describes a form's saved placement: its normal bounds, its window state as an int, its iconized
 * position and its visibility, all readable and writable.
 */
namespace Torvolio.CyGUI.Base
{
	#region ICyFormProps interface
	public interface ICyFormProps
	{
		int NormalLeft
		{
			get;
			set;
		}
		int NormalTop
		{
			get;
			set;
		}
		int NormalWidth
		{
			get;
			set;
		}
		int NormalHeight
		{
			get;
			set;
		}
		int WindowState
		{
			get;
			set;
		}
		int IconizedLeft
		{
			get;
			set;
		}
		int IconizedTop
		{
			get;
			set;
		}
		bool Visible
		{
			get;
			set;
		}
	}
	#endregion ICyFormProps interface
}
