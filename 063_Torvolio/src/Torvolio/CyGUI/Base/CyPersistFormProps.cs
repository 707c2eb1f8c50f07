using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Keeps the placement of a form (CyFormProps) while it moves and resizes, stores it in the
	/// user configuration under a key when the form closes and, when asked to, puts the form back
	/// where it was: at its stored place, but only if that place lies on the given screen area.
	/// </summary>
	public class CyPersistFormProps : ICyPersistFormProps
	{
		/// <summary>
		/// What is kept: the location only, or location, size and window state (Extended, Global).
		/// </summary>
		public enum PersistType
		{
			Location,
			Extended,
			Global
		}

		private const string CategoryRoot = "FormProps";

		private readonly Form form;
		private readonly PersistType persistType;
		private readonly Rectangle screenArea;
		private readonly string key;
		private Form parentForm;
		private CyFormProps formProps = new CyFormProps();

		public CyPersistFormProps(Form form, PersistType persistType, Form parentForm, Rectangle screenArea, bool load, string key)
		{
			if (form == null)
				throw new BaseArgumentNullException("form");
			this.form = form;
			this.persistType = persistType;
			this.parentForm = parentForm;
			this.screenArea = screenArea;
			this.key = key;
			TakeFromForm();
			if (load && !string.IsNullOrEmpty(key))
				Load();
			form.Move += new EventHandler(OnFormChanged);
			form.Resize += new EventHandler(OnFormChanged);
			form.VisibleChanged += new EventHandler(OnFormChanged);
			form.FormClosed += new FormClosedEventHandler(OnFormClosed);
		}

		public CyFormProps FormProps
		{
			get { return formProps; }
			set
			{
				formProps = value ?? new CyFormProps();
				ApplyToForm();
			}
		}

		public Form ParentForm
		{
			get { return parentForm; }
			set { parentForm = value; }
		}

		/// <summary>
		/// The form was created again while hidden: it gets its kept placement back.
		/// </summary>
		public void OnInvisibleRecreation()
		{
			ApplyToForm();
		}

		private string CategoryName
		{
			get { return CategoryRoot + "\\" + key; }
		}

		private void OnFormChanged(object sender, EventArgs e)
		{
			// A form not made yet (its constructor, the kept placement put on it) has no placement of its own that
			// would be kept over the one it was given.
			if (form.IsHandleCreated)
				TakeFromForm();
		}

		private void OnFormClosed(object sender, FormClosedEventArgs e)
		{
			if (!string.IsNullOrEmpty(key))
				Save();
			form.Move -= new EventHandler(OnFormChanged);
			form.Resize -= new EventHandler(OnFormChanged);
			form.VisibleChanged -= new EventHandler(OnFormChanged);
			form.FormClosed -= new FormClosedEventHandler(OnFormClosed);
		}

		/// <summary>
		/// The normal bounds are taken only in the normal state, so a maximized or minimized form
		/// keeps the bounds it had before.
		/// </summary>
		private void TakeFromForm()
		{
			formProps.WindowState = (int)form.WindowState;
			formProps.Visible = form.Visible;
			if (form.WindowState == FormWindowState.Normal)
			{
				formProps.NormalLeft = form.Left;
				formProps.NormalTop = form.Top;
				formProps.NormalWidth = form.Width;
				formProps.NormalHeight = form.Height;
			}
			else if (form.WindowState == FormWindowState.Minimized)
			{
				formProps.IconizedLeft = form.Left;
				formProps.IconizedTop = form.Top;
			}
		}

		private void ApplyToForm()
		{
			Rectangle bounds = new Rectangle(formProps.NormalLeft, formProps.NormalTop, formProps.NormalWidth, formProps.NormalHeight);
			if (bounds.Width <= 0 || bounds.Height <= 0)
				bounds.Size = form.Size;
			// a place that is off the screen area would leave the form unreachable
			if (!screenArea.IsEmpty && !screenArea.IntersectsWith(bounds))
				return;
			form.StartPosition = FormStartPosition.Manual;
			if (persistType == PersistType.Location)
				form.Location = bounds.Location;
			else
			{
				form.Bounds = bounds;
				FormWindowState state = (FormWindowState)formProps.WindowState;
				if (state != FormWindowState.Minimized)
					form.WindowState = state;
			}
		}

		private void Load()
		{
			CyConfigCategory category = GlobalConfig.Categories[CategoryName, false];
			if (category == null)
				return;
			formProps.NormalLeft = category.GetValue("NormalLeft", formProps.NormalLeft);
			formProps.NormalTop = category.GetValue("NormalTop", formProps.NormalTop);
			formProps.NormalWidth = category.GetValue("NormalWidth", formProps.NormalWidth);
			formProps.NormalHeight = category.GetValue("NormalHeight", formProps.NormalHeight);
			formProps.WindowState = category.GetValue("WindowState", formProps.WindowState);
			formProps.IconizedLeft = category.GetValue("IconizedLeft", formProps.IconizedLeft);
			formProps.IconizedTop = category.GetValue("IconizedTop", formProps.IconizedTop);
			ApplyToForm();
		}

		private void Save()
		{
			CyConfigCategory category = GlobalConfig.Categories[CategoryName, true];
			category.SetValue("NormalLeft", formProps.NormalLeft);
			category.SetValue("NormalTop", formProps.NormalTop);
			category.SetValue("NormalWidth", formProps.NormalWidth);
			category.SetValue("NormalHeight", formProps.NormalHeight);
			category.SetValue("WindowState", formProps.WindowState);
			category.SetValue("IconizedLeft", formProps.IconizedLeft);
			category.SetValue("IconizedTop", formProps.IconizedTop);
			category.Configuration.PersistChanges();
		}
	}
}
