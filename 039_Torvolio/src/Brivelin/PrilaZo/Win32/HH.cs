using System.Collections.Generic;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// The state of the hott licence source: the models registered from its licence text (model
	/// number and the app ids it covers), and its line (student, demo) and version.
	/// </summary>
	internal sealed class HH
	{
		internal static bool bDemo = false;

		private readonly Dictionary<int, string> models = new Dictionary<int, string>();
		private int model = 0;
		private bool student = false;
		private bool demo = false;
		private string version = "";

		public int TrialDays = 0;

		private HH()
		{
		}

		internal static HH GetCalcCheckMessageFlag()
		{
			return new HH();
		}

		/// <summary>A student or demo line: a user whose days are counted.</summary>
		public bool ChsUser
		{
			get { return student || demo; }
		}

		public void SetLineAndVersion(bool bStudent, bool bDemo, string ver)
		{
			student = bStudent;
			demo = bDemo;
			version = ver;
		}

		/// <summary>Registers a model; the first one registered is the licence's model.</summary>
		public void HotModel(int number, string parts)
		{
			if (model == 0)
			{
				model = number;
			}
			models[number] = parts;
		}

		/// <summary>
		/// The licence's model number (0 when no model is registered).
		/// </summary>
		public int LiCHK(string appID)
		{
			return model;
		}

		/// <summary>
		/// True when a registered model's parts name the app id.
		/// </summary>
		public bool MasCHK(string appID)
		{
			if (string.IsNullOrEmpty(appID))
			{
				return false;
			}
			foreach (string parts in models.Values)
			{
				if (parts.IndexOf(appID.ToUpper()) >= 0)
				{
					return true;
				}
			}
			return false;
		}
	}
}
