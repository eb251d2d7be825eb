/*
 * Checks helpers of ClassLibrary1 one at a time: translated texts with numbered prefixes and %1/%2
 * macros, number fields packed into a control's slash-separated Tag, registry settings, the SOAP
 * recode file with its type check, error handler texts, a case-insensitive collection and the
 * output stylesheet. The registry and file tests use GUID names, so separate runs do not meet each
 * other's values.
 */
using System;
using System.IO;
using ClassLibrary1;
using Xunit;

public class ClassLibrary1Tests
{
    [Fact]
    public void TranslationFallsBackToTheInlineTextAndFillsMacros()
    {
        // With no translation under Init("Tests"), Xr returns the text after the first underscore.
        Rr.Init("Tests");
        Assert.Equal("Open the file", Rr.Xr("12345_Open the file"));
        Assert.Equal("a.dat and b.dat", Rr.XrMacro2("11111_%1 and %2", "a.dat", "b.dat"));
        // Numbers are filled into the macros as text, so 3 and 7 give "3 of 7".
        Assert.Equal("3 of 7", Rr.XrMacro2("11112_%1 of %2", 3, 7));
        // The macros are filled by Replace_every_string; an empty old string has nothing to replace.
        var replaced = System.Threading.Tasks.Task.Run(() => Su.Replace_every_string("ab", "", "-"));
        Assert.True(replaced.Wait(5000));
        Assert.Equal("ab", replaced.Result);
    }

    [Fact]
    public void TagFieldsGiveCaptionHelpAndFormIds()
    {
        // The tag's first field (58) is what GetOriginalTag returns, and the second (3462) is the
        // what's-this id.
        var button = new System.Windows.Forms.Button { Tag = "/58/3462/tooltip" };
        Assert.Equal(58, CContextHelper.GetOriginalTag(button));
        Assert.Equal(3462, CContextHelper.GetWhatsThisContextID(button));
        Assert.Equal(3462, CContextHelper.SplitIntegerFromObject(button.Tag, 2));
        // The third field of "/4200/" is empty, which gives 0.
        Assert.Equal(0, CContextHelper.SplitIntegerFromObject("/4200/", CContextHelper.IndexToUse.Index2));
        // A tag with no slashes is a single field, read whole at Index0.
        Assert.Equal(64894, CContextHelper.SplitIntegerFromObject("64894", CContextHelper.IndexToUse.Index0));
        // For this string, the name picked is the last .html name before the trailing slash.
        Assert.Equal("tablerules.html", CContextHelper.BestHtmFileName("11221/outputwindow.html/tablerules.html/"));
        // Only the second field changes: the id becomes 3394 while 58 stays.
        ModUpgrade.SetWhatsThis(button, 3394);
        Assert.Equal(3394, CContextHelper.GetWhatsThisContextID(button));
        Assert.Equal(58, CContextHelper.GetOriginalTag(button));
    }

    [Fact]
    public void RegistrySettingsRoundTripAndDefaultWhenAbsent()
    {
        var reg = new CRegSettings();
        // A new GUID section on each run means no earlier value is read back and "Missing" is
        // absent.
        string section = "Tests" + Guid.NewGuid().ToString("N");
        reg.SaveSettingD(section, "Width", 612.5);
        reg.SaveSettingB(section, "Visible", true);
        reg.SaveSetting_Renamed(section, "Name", "abc");
        Assert.Equal(612.5, reg.GetSettingD(section, "Width", 0));
        Assert.True(reg.GetSettingB(section, "Visible", false));
        Assert.Equal("abc", reg.GetSetting_Renamed(section, "Name", ""));
        Assert.Equal(42, reg.GetSettingI(section, "Missing", 42));
    }

    [Fact]
    public void RecodeFileRoundTripsAlsoFromTheOldAssemblyName()
    {
        var view = new CDataView();
        view.AddGenericVariable("age");
        view.AddGenericVariable("income");
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".ZenraraRecode");
        Assert.Equal(0, view.DoSerialize(file));
        Assert.True(view.IsEqual(CDataView.DoDeserialize(file)));

        // Files written before the assembly was renamed name ClassLibrary1/ClassLibrary1.
        File.WriteAllText(file, File.ReadAllText(file).Replace("ClassLibrary1/Zenrara.ClassLibrary1", "ClassLibrary1/ClassLibrary1"));
        CDataView old = CDataView.DoDeserialize(file);
        Assert.Equal(new[] { "age", "income" }, old.GetMeasuredVariableNames());

        // A file naming any other type is refused before that object is made.
        using (var stream = File.Create(file)) new System.Runtime.Serialization.Formatters.Soap.SoapFormatter().Serialize(stream, new NotADataView());
        Assert.Throws<Exception>(() => CDataView.DoDeserializeSub(file));
        Assert.False(NotADataView.Made);
    }

    [Serializable]
    private class NotADataView
    {
        /// <summary>
        /// The flag is static, so it shows whether any NotADataView finished deserializing.
        /// </summary>
        public static bool Made;
        [System.Runtime.Serialization.OnDeserialized]
        private void Done(System.Runtime.Serialization.StreamingContext context) { Made = true; }
    }

    [Fact]
    public void ErrorHandlerTextsAreTechnicalOrPlainAndNotRepeated()
    {
        Exception ex;
        // The message carries a number and a text joined by an underscore, like the translated
        // texts above.
        try { throw new Su.ExceptionOldVB("DataFile", "318_Could not read the working data file."); }
        catch (Exception e) { ex = e; }
        string technical = GEHandlerModule.TechnicalText(ex);
        Assert.Contains("Could not read the working data file.", technical);
        Assert.Contains("ExceptionOldVB", technical);
        Assert.Contains("318", technical);
        Assert.Contains("DataFile", technical);
        // The plain text keeps the message only, without the number, the class or the source.
        Assert.Equal("Could not read the working data file.", GEHandlerModule.NonTechnicalText(ex));
        // A message marked as already displayed yields no technical text, so it is not shown
        // twice.
        Assert.Null(GEHandlerModule.TechnicalText(new Exception(Su.MarkAlreadyDisplayed("shown before"))));
    }

    [Fact]
    public void CollectionKeysIgnoreCaseAsInVisualBasic()
    {
        var labels = new VBCollection();
        labels.Add("Income per year", "income");
        Assert.True(labels.Contains("INCOME"));
        // The indexer finds the "income" key through "Income" as well.
        Assert.Equal("Income per year", labels["Income"]);
    }

    [Fact]
    public void OutputStylesheetKeepsTheStylingSavedByTheViewer()
    {
        string css = Path.Combine(Su.GetAppDataPath(), "ZenraraOutput.css");
        MOutputViewer.CreateStylesheetAndTemplate();
        // Edits the created stylesheet as the viewer would; the second call must keep that edit
        // and carry it into the template.
        File.WriteAllText(css, File.ReadAllText(css).Replace("padding-left: 5pt", "padding-left: 7pt"));
        MOutputViewer.CreateStylesheetAndTemplate();
        Assert.Contains("padding-left: 7pt", File.ReadAllText(css));
        Assert.Contains("padding-left: 7pt", File.ReadAllText(Path.Combine(Su.GetAppDataPath(), "ZenraraOutputTemplate.html")));
    }
}
