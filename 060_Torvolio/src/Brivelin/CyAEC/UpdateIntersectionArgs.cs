using Brivelin.CyAEC.Model;
using Brivelin.CyCore;
using Brivelin.CyGUI;

namespace Brivelin.CyAEC
{
	/// <summary> <metadata locale="de-DE">Gemeinsame Daten für die Berechnung der Verschneidungsflächen, bzw die Verschneidungsflächen-Objekte zu den einzelnen BEnergyModules</metadata> </summary> <remarks>Gemeinsame Daten für die Berechnung der Verschneidungsflächen, bzw die Verschneidungsflächen-Objekte zu den einzelnen BEnergyModules</remarks>
	public class UpdateIntersectionArgs
	{
		#region Fields

		private readonly Document _document;
		private readonly BEnvironment _environment;
		private int _processingDepth;
		private CyProgressDialog _progDialog;
		#endregion

		#region Constructors / Destructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		/// <param name="document">Source document</param>
		public UpdateIntersectionArgs(Document document)
		{
			_document = document;
			// A null document leaves the environment null, so IsValid is false.
			if (document != null)
			{
				_environment = AECManager.GetEnvironment(document);
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the processed document
		/// </summary>
		public Document Document => _document;

		/// <summary>
		/// Gets the processing environment
		/// </summary>
		public BEnvironment Environment => _environment;

		/// <summary>
		/// Gets a value whether the arguments are valid or not
		/// </summary>
		public bool IsValid => _document != null && _environment != null;

		/// <summary>
		/// Gets/Sets the comparison depth
		/// </summary>
		public int ProcessingDepth
		{
			get => _processingDepth;
			set => _processingDepth = value;
		}

		/// <summary>
		/// Gets the progress dialog
		/// </summary>
		public CyProgressDialog ProgressDialog => _progDialog;

		#endregion

		#region Methods

		/// <summary>
		/// Initialize the progress dialog
		/// </summary>
		/// <param name="title">Dialog title</param>
		public void InitializeProgressDialog(string title)
		{
			// Only one dialog is created; repeated calls keep the existing one and its title.
			if (_progDialog != null) return;

			_progDialog = new CyProgressDialog();
			_progDialog.Text = title;
			_progDialog.OverallText = ResourceHelper.GetString("strUpdateProgressInitializing");
			_progDialog.ShowBothBars = false;
			_progDialog.Show(CyCore.Application.MDIWindow);
			// The bar starts on a scale of 100 until the first sequence sets the element count as
			// maximum.
			_progDialog.OverallMaximum = 100;
			_progDialog.OverallValue = 0;
		}

		/// <summary>
		/// Proceed to the next progress sequence
		/// </summary>
		public void ProgressNewSequence(ProgressTextType textType, string text, int elementCount)
		{
			// Without an initialized dialog all progress calls do nothing, so processing can run
			// without a dialog.
			if (_progDialog == null) return;

			switch (textType)
			{
				case ProgressTextType.Common:
					_progDialog.OverallText = text;
					break;

				case ProgressTextType.Element:
					// The text must hold a format placeholder for the element count, such as "{0}
					// elements".
					_progDialog.OverallText = string.Format(text, elementCount);
					break;

				case ProgressTextType.ClippingElement:
					_progDialog.OverallText = string.Format(ResourceHelper.GetString("strUpdateProgressClippingFormat"), text, elementCount);
					break;
			}

			// Each sequence restarts the bar at 0 with the element count as maximum, so
			// ProgressNextElement should be called once per element.
			_progDialog.OverallMaximum = elementCount;
			_progDialog.OverallValue = 0;
		}

		/// <summary>
		/// Update the progress state of the next element in the current sequence
		/// </summary>
		public void ProgressNextElement()
		{
			if (_progDialog == null) return;

			// There is no upper limit check; more calls than elements push the value past the
			// maximum set for the sequence.
			_progDialog.OverallValue++;
		}

		/// <summary>
		/// Close the progress dialog if existing
		/// </summary>
		public void CloseProgressDialog()
		{
			if(_progDialog != null)
			{
				_progDialog.Close();
				// Clearing the reference lets a later InitializeProgressDialog open a new dialog.
				_progDialog = null;
			}
		}
		#endregion
	}
}
