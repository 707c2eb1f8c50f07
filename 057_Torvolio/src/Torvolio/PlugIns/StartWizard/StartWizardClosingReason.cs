namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Representing the state the StartWizard exits
    /// </summary>
    enum StartWizardClosingReason
    {
        /// <summary>
        /// The user has request to run the videos
        /// </summary>
        RunVideos,

        /// <summary>
        /// A project of the list has been chosen to be loaded 
        /// </summary>
        LoadProject,

        /// <summary>
        /// The new project wizard shall run
        /// </summary>
        ProjectWizard,

        /// <summary>
        /// The new roof wizard shall run
        /// </summary>
        RoofSectionWizard,

        /// <summary>
        /// The user has cancelled the dialog
        /// </summary>
        Cancel,

        /// <summary>
        /// The videos: StartWizardDialog.cs and StartWizardDialogEx.cs close for them with RunVideos, the only reason
        /// they give for it, and StartWizard.cs opens the training videos under Training.
        /// </summary>
        Training = RunVideos,
    }
}
