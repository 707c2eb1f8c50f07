/*
 * Carries a document, its environment and a depth counter through an update, and owns an optional
 * progress dialog. Callers open the dialog with InitializeProgressDialog, start each stage with
 * ProgressNewSequence, advance with ProgressNextElement and finish with CloseProgressDialog; every
 * progress call does nothing while no dialog exists.
 */
using System;
using System.Data;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

using Torvolio.CyVisu;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;

using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa
{
	public class UpdateIntersectionArgs
	{
		private readonly Document document;
		private readonly BEnvironment environment;
		private int processingDepth;
		private CyProgressDialog progressDialog;

		public UpdateIntersectionArgs(Document document)
		{
			this.document = document;
			// The environment is fetched only for a non-null document; IsValid requires both.
			if (document != null)
			{
				this.environment = AECManager.GetEnvironment(document);
			}
		}

		public Document Document
		{
			get
			{
				return document;
			}
		}

		public BEnvironment Environment
		{
			get
			{
				return environment;
			}
		}

		public bool IsValid
		{
			get
			{
				return (document != null) && (environment != null);
			}
		}

		public int ProcessingDepth
		{
			get
			{
				return this.processingDepth;
			}
			set
			{
                processingDepth = value;
            }
		}

		public CyProgressDialog ProgressDialog
		{
			get
			{
				return this.progressDialog;
			}
		}

		public void InitializeProgressDialog(string title)
		{
			// A second call while a dialog is open keeps the existing dialog and its title.
			if (progressDialog == null)
			{
				progressDialog = new CyProgressDialog();
				progressDialog.Text = title;
				progressDialog.OverallText = ResourceHelper.GetString("strUpdateProgressInitializing");
				progressDialog.ShowBothBars = false;
				// The dialog is shown with a 0 to 100 range until the first sequence sets its own
				// maximum.
				progressDialog.Show(Application.MDIWindow);
				progressDialog.OverallMaximum = 100;
				progressDialog.OverallValue = 0;
			}
		}

	    public void ProgressNewSequence(ProgressTextType textType, string text, int elementCount)
	    {
            if (progressDialog != null)
            {
                switch (textType)
                {
                    case ProgressTextType.Common:
                        progressDialog.OverallText = text;
                        break;
                    case ProgressTextType.Element:
                        // text is used as a format string with elementCount as {0}: "Updating {0}
                        // roofs" with 12 gives "Updating 12 roofs".
                        progressDialog.OverallText = string.Format(text, elementCount);
                        break;
                    case ProgressTextType.ClippingElement:
                        progressDialog.OverallText =
                            string.Format(ResourceHelper.GetString("strUpdateProgressClippingFormat"),
                                          text, elementCount);
                        break;
                }
                // Every sequence resets the bar, even for a text type not handled above, so
                // elementCount calls of ProgressNextElement fill it.
                progressDialog.OverallMaximum = elementCount;
                progressDialog.OverallValue = 0;
            }
	    }

		public void ProgressNextElement()
		{
            if (progressDialog != null)
            {
                progressDialog.OverallValue++;
            }
		}

		public void CloseProgressDialog()
		{
            if (progressDialog != null)
            {
                progressDialog.Close();
                // Clearing the field lets a later InitializeProgressDialog open a fresh dialog.
                progressDialog = null;
            }
		}
	}
}
