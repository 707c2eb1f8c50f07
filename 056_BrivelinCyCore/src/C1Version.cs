/*
 * Holds the licence and edition state of the running product. This state covers the viewer, demo,
 * student and hardlock flags, the trial days left and the licence strings filled in through
 * setters. Whether the base module is licensed or expired is read live from
 * Application.LicenseComponent rather than stored. Demo checks combine the demo flag with
 * TrialDaysLeft. Turning viewer mode on clears that flag, so the instance then counts as neither
 * an active nor an expired demo.
 */
using System;

using Torvolio.CyCore.Licensing;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	public sealed class C1Version
	{
		#region Variablendeklarationen...
		private bool m_HardLock;
		private bool m_IsEnev;
		private bool m_IsViewer;
		private int m_TrialDaysLeft;
		private bool m_Student;
		private string m_LicenceCompany = string.Empty;
		private string m_LicenceKey = string.Empty;
		private string m_LicenceNumber = string.Empty;
		private string m_LicenceSeller = string.Empty;
		/// <summary>
		/// Starts true, so a fresh instance is a demo until Demo or IsViewer changes it; with
		/// TrialDaysLeft still 0 it reads as an expired demo.
		/// </summary>
		private bool m_Demo = true;
		#endregion

		public C1Version()
		{
			try
			{

				m_HardLock = false;
			}
			catch( Exception )
			{
				m_HardLock = false;
			}
		}

		public bool BaseModulIsExpired
		{
			get
			{
				try
				{
					if ( IsViewer )
					{
						return false;
					}

					ILicenseComponent component = Application.LicenseComponent;

					// A licensed component is never expired; an unlicensed one is expired only
					// once its trial has run out.
					if ( !component.IsLicensed )
					{
						if ( component.TrialExpired )
						{
							return true;
						}
					}
					return false;
				}
				catch ( Exception e )
				{
					// Any failure, including a null component throwing on IsLicensed, is logged
					// and reported as expired.
					Logging.Log( this, e.Message, LoggingType.Error );

					return true;
				}

			}
		}

		public bool BaseModulIsLicensed
		{
			get
			{
				ILicenseComponent component = Application.LicenseComponent;

				// A missing component counts as licensed here, whereas BaseModulIsExpired reports
				// it as expired.
				if ( ( component != null ) && ( !component.IsLicensed) )
				{
					return false;
				}
				return true;
			}
		}

		public bool IsEnev
		{
			get
			{
				return m_IsEnev;
			}
			set
			{
				m_IsEnev = value;
			}
		}


		/// <summary>
		/// The plug-ins' version as a whole number: the major version of the core.
		/// </summary>
		public int PlugInIntVersion
		{
			get { return typeof(C1Version).Assembly.GetName().Version.Major; }
		}

		public int TrialDaysLeft
		{
			get
			{
				return m_TrialDaysLeft;
			}
			set
			{
				m_TrialDaysLeft = value;
			}
		}

		public bool WithHardlock
		{
			get { return m_HardLock; }
		}

		public string LicenceCompany
		{
			get
			{
				if( m_Student == true )
				{
					return ResourceHelper.GetString( "cl_Student" );
				}
				else
				{
					return m_LicenceCompany;
				}
			}
			set
			{
				m_LicenceCompany = value;
			}
		}


		public string Licencekey
		{
			get{ return m_LicenceKey; }
			set{ m_LicenceKey = value; }
		}

		public string LicenceNumber
		{
			get{ return m_LicenceNumber; }
			set{ m_LicenceNumber = value; }
		}

		public bool Demo
		{
			set
			{
				m_Demo = value;
			}
		}

		public bool IsViewer
		{
			get
			{
				return m_IsViewer;
			}
			set
			{
				m_IsViewer = value;
				// Only switching viewer on clears the demo flag; switching it off does not restore
				// it.
				if( value == true )
				{
					m_Demo = false;
				}
			}
		}

		public bool IsDemoActive
		{
			get
			{
				return m_Demo && ( m_TrialDaysLeft > 0 );
			}
		}

		public bool IsDemo
		{
			get
			{
				return m_Demo;
			}
		}
		
		public bool IsDemoExpired
		{
			get
			{
				// Complements IsDemoActive while m_Demo is true: TrialDaysLeft 5 is active, and 0
				// or below is expired.
				return m_Demo && ( m_TrialDaysLeft < 1 );
			}
		}

		public string SpecialEditionName
		{
			get
			{
				return EditionInfo.Customer;
			}
		}

		public bool Student
		{
			get
			{
				return m_Student;
			}
			set
			{
				m_Student = value;
			}
		}

		public string LicenceSeller
		{
			get
			{
				return m_LicenceSeller;
			}
			set
			{
				m_LicenceSeller = value;
			}
		}
	}
}
