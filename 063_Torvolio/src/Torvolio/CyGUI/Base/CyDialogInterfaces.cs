/*
 * Declares the contracts for dialog participants: services that show a dialog, objects whose data
 * a dialog reads and applies, and optional providers for defaults, help, pages, presets, previews
 * and saved form placement. ICyDialogObject extends ICyDialogService, so every dialog object can
 * also show its own dialog.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	public interface ICyDialogDefaultsProvider
	{
		bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs);
		bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs);
	}


	public interface ICyDialogHelpProvider
	{
		string HelpFile { get; }
		string HelpPage { get; }
		DialogHelpType HelpType { get; }
	}


	public interface ICyDialogHtmlHelpProvider
	{
		void ShowHtmlHelp();
	}


	public interface ICyDialogObject : ICyDialogService
	{
		string GetTypeName(TypeNameCase nameCase);
		IList PreparePageDialog(CyDialogPageArgs args);
		IList AddDialogPages(CyDialogPageArgs args);
		IList GetDataFromObject(bool deepCopyDataObjects);
		/// <summary>
		/// Modified data is applied either as a list or as a single item; both overloads take the
		/// same change event args and report the outcome as a bool.
		/// </summary>
		bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs);
		bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs);
		bool InitializeUpdate();
		/// <summary>
		/// The parameter is named for InitializeUpdate's result, so the two calls form a pair
		/// around an update, with that result passed on.
		/// </summary>
		void FinalizeUpdate(bool initializeResult);

		bool HasFellowObjects { get; }
		CyDialogFellowObjectList FellowObjects { get; }
	}


	public interface ICyDialogOptionsProvider
	{
		Torvolio.PrilaZo.Windows.Forms.PropertyContainer Options { get; }

		void UpdateGrid();
	}


	public interface ICyDialogPageCustomizer
	{
		int PageCount { get; }

		void CustomizeText(int pageIndex, string text);
		void CustomizeImage(int pageIndex, Image listImage, Image treeImage);
	}


	public interface ICyDialogPageProvider
	{
		bool AddDialogPages(CyDialogPageArgs args);
	}


	public interface ICyDialogPresetProvider
	{
		void InitPresetData();
		bool LoadPresetData();
		bool SavePresetData();
	}


	public interface ICyDialogPreviewProvider
	{
		Torvolio.Preview.TorvolioPreview Preview3D { get; set; }
		object PreviewObject { get; }

		void CreatePreviewObject();
		void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs);
	}


	public interface ICyDialogPreviewUpdater
	{
		ICyDialogPreviewProvider PreviewProvider { get; set; }

		/// <summary>
		/// The updater holds a settable provider and has the same UpdatePreviewObject signature as
		/// the provider, so it can forward change events to it.
		/// </summary>
		void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs);
	}


	public interface ICyDialogService
	{
		Type DialogType { get; }
		string DialogTitle { get; }

		DialogResult ShowDialog();
		DialogResult ShowDialog(IWin32Window owner);
		DialogResult ShowDialog(IWin32Window owner, DialogCreateFlags createFlags);
	}


	public interface ICyPersistFormProps
	{
		CyFormProps FormProps { get; set; }
		Form ParentForm { get; set; }

		void OnInvisibleRecreation();
	}


	public interface ICyWizardPageProvider
	{
		bool AddWizardPages(CyWizardPageArgs args);
	}


	public interface ISupportPreInitialize
	{
		bool PreInitialized { get; }
		Size PreInitSize { get; }
		string PreInitText { get; }

		void AdjustPreInitSizeToScreenDpi();
		void PostInitialize();
	}
}
