using System.IO;

namespace ClassLibrary1
{
    /// <summary>
    /// Writes the output document's stylesheet (ZenraraOutput.css, embedded by the packager and edited by the
    /// viewer: table, TD and the header classes .B1-.B3) when it is missing, and the viewer's start page with it,
    /// into the app-data folder.
    /// </summary>
    public static class MOutputViewer
    {
        /// <summary>The output-file format version; the viewer refuses files written by older versions.</summary>
        public static int ViewerVersionNumber()
        {
            return 10;
        }

        public static void CreateStylesheetAndTemplate()
        {
            string folder = Su.GetAppDataPath();
            string css = string.Join("\n", new[]
            {
                "body { font-family: Arial, sans-serif; font-size: 10pt; }",
                "h1 { font-size: 14pt; }",
                "h2 { font-size: 12pt; }",
                "table { border-collapse: collapse; border-style: none; margin-bottom: 10pt; }",
                "thead { }",
                "TD { padding-left: 5pt; padding-right: 5pt; text-align: right; }",
                "TH { padding-left: 5pt; padding-right: 5pt; font-weight: normal; }",
                ".B1 { text-align: left; border-bottom-style: solid; border-right-style: solid; border-width: 1px; }",
                ".B2 { text-align: right; border-bottom-style: solid; border-width: 1px; }",
                ".B3 { text-align: left; border-right-style: solid; border-width: 1px; }",
                ".PLAINTABLE TD { text-align: left; }",
                ""
            });
            // The viewer saves the user's table styling in the stylesheet: an existing one is kept.
            string cssFile = Path.Combine(folder, "ZenraraOutput.css");
            if (File.Exists(cssFile)) css = File.ReadAllText(cssFile);
            else File.WriteAllText(cssFile, css);
            string template = "<!DOCTYPE html>\n<html>\n<head>\n<meta charset=\"utf-8\" />\n<title></title>\n<style>\n" + css +
                "</style>\n</head>\n<body>\n<div ntype=\"top\" nodecaption=\"Zenrara Applications\" helpfile=\"ZenraraApps\" version=\"" +
                ViewerVersionNumber() + "\"></div>\n</body>\n</html>\n";
            File.WriteAllText(Path.Combine(folder, "ZenraraOutputTemplate.html"), template);
        }
    }
}
