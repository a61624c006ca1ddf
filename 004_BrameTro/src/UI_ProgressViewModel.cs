/*
 * Page view model titled from Vars.vvscaption, whose IsValid always returns true.
 */
namespace BrameTro
{
    public class UI_ProgressViewModel : PageViewModelBase
    {
        public override string DisplayName
        {
            get
            {
                return "Installera " + Vars.vvscaption;
            }
        }

        internal override bool IsValid()
        {
            return true;
        }
    }
}
