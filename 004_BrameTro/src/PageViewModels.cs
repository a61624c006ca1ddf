/*
 * Declares the wizard's page view models. Each page supplies a fixed Swedish display name and a
 * validity check, and all five pages here accept unconditionally.
 */
namespace BrameTro
{
    /// <summary>
    /// One step of the wizard, as listed by MainWindow.Pages.
    /// </summary>
    public abstract class PageViewModelBase
    {
        public abstract string DisplayName { get; }

        /// <summary>
        /// A plain settable flag with no change notification, so whoever sets it must refresh any
        /// view that reads it.
        /// </summary>
        public bool IsCurrentPage { get; set; }

        /// <summary>
        /// Being internal and abstract, it lets only types in this assembly derive from the base.
        /// </summary>
        internal abstract bool IsValid();
    }

    public class UI_WelcomeViewModel : PageViewModelBase
    {
        public override string DisplayName { get { return "Välkommen"; } }

        internal override bool IsValid() { return true; }
    }

    public class UI_LicenseViewModel : PageViewModelBase
    {
        // MainWindow recognises the License page by this name.
        public override string DisplayName { get { return "Acceptera licens"; } }

        internal override bool IsValid() { return true; }
    }

    public class UI_VersionViewModel : PageViewModelBase
    {
        public override string DisplayName { get { return "Installationsmapp"; } }

        internal override bool IsValid() { return true; }
    }

    public class UI_AcadListViewModel : PageViewModelBase
    {
        public override string DisplayName { get { return "Välj CAD program"; } }

        internal override bool IsValid() { return true; }
    }

    public class UI_FinishViewModel : PageViewModelBase
    {
        public override string DisplayName { get { return "Slutför"; } }

        /// <summary>
        /// Like every page here, it returns true, so it never blocks the step.
        /// </summary>
        internal override bool IsValid() { return true; }
    }
}
