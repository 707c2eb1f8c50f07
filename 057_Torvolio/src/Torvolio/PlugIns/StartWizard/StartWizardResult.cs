namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Represents choices the user made at the startwizard dialog.
    /// </summary>
    enum StartWizardResult
    {
        /// <summary>
        /// The user wants to see the video isntructions.
        /// </summary>
        ShowVideos,
        /// <summary>
        /// The user wants to start the project assistant to create a new project.
        /// </summary>
        RunProjectAssistant,
        /// <summary>
        /// The user wants to start the roof section assistant.
        /// </summary>
        RunRoofSectionAssistant,
    }
}
