/*
 * Exposes specification search through IPlugin and ISelfTest. MainSub runs
 * ModSpecSearch.SpecSearchMain with an empty string and SelfTest runs it with the given test ID;
 * both return 0. The other members return fixed name and description text, the DefInstance of each
 * form, or the CSpecSearch held by ModSpecSearch.
 */
using ClassLibrary1;
using System.ComponentModel;

namespace Zenrara.NSSpecSearch
{//keep based on namespace for deserialization of factory case which loads .dll

    /// <summary>
    /// Perform specification search.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class CPlugin : IPlugin, ISelfTest
    {
        public int MainSub()
        {
           ModSpecSearch.SpecSearchMain("");
            return (0);
        }

        string IPlugin.Name()
        {
            // The explicit interface member forwards to Name1, so both return the same text.
            return Name1();
        }

        public string Name1()
        {
            return "Specification Search";
        }

        public string Description()
        {
            return "Perform a specification search";
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public int SelfTest(string testID)
        {
            ModSpecSearch.SpecSearchMain(testID);
            return 0;
        }



        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public FrmSpecSearch GetFormMain()
        {
            return FrmSpecSearch.DefInstance;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public FrmOptions GetFormOptions()
        {
            return FrmOptions.DefInstance;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public FrmPlot GetFormPlot()
        {
            return FrmPlot.DefInstance;
        }
        public CSpecSearch GetSpecSearch()
        {
            return ModSpecSearch.SpecSearch;
        }
    }
}
