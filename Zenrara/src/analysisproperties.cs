/*
 * Opens and closes the analysis properties window: Show notifies plugins, picks the toolbar
 * command for it and refreshes its tab container, and Hide passes that same container to the
 * interface's hide routine.
 */
using Zenrara_4;
using static Zenrara_4.ChangeIcons;
using static Zenrara_4.Interface;
namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class AnalysisProperties
            {
                public AnalysisProperties()
                {

                }
                public static void Show()
                {
                    Plugins.Notify();

                    Toolbar.Pick(Gui.Cmd.PropAnalysis);

                    // Refresh runs last, after the plugin notification and the toolbar pick.
                    Gui.AnalysisPropertiesTabs.Refresh();
                }
                public static void Hide()
                {
                    UserInterface.Hide(Gui.AnalysisPropertiesTabs);
                }
            }
        }
    }
}
