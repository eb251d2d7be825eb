/*
 * Walks the grid once, building tab-separated text and an HTML table side by side from the same
 * displayed cell strings.
 */
using System.Net;
using System.Text;
using C1.Win.C1FlexGrid;

namespace Zenrara.NSBayes
{
    /// <summary>The visible cells of a grid as tab-separated text and as an HTML table, for the clipboard.</summary>
    internal static class ModFlexGridHTML
    {
        public static void TextAndHtmlFromC1FlexGrid(C1FlexGrid g, ref string plainText, ref string html)
        {
            StringBuilder text = new StringBuilder();
            StringBuilder table = new StringBuilder("<table border=\"1\" cellspacing=\"0\">");
            for (int r = 0; r < g.Rows.Count; r++)
            {
                // Hidden rows and columns are left out of both outputs.
                if (!g.Rows[r].Visible)
                {
                    continue;
                }
                table.Append("<tr>");
                bool first = true;
                for (int c = 0; c < g.Cols.Count; c++)
                {
                    if (!g.Cols[c].Visible)
                    {
                        continue;
                    }
                    // A null display value becomes an empty cell.
                    string cell = g.GetDataDisplay(r, c) ?? "";
                    // Tabs go only between cells, and every row, the last included, ends with
                    // CRLF.
                    if (!first)
                    {
                        text.Append('\t');
                    }
                    first = false;
                    text.Append(cell);
                    // Only the HTML copy is encoded, so characters such as < and & stay literal in
                    // the text.
                    table.Append("<td>").Append(WebUtility.HtmlEncode(cell)).Append("</td>");
                }
                text.Append("\r\n");
                table.Append("</tr>");
            }
            table.Append("</table>");
            plainText = text.ToString();
            html = table.ToString();
        }
    }
}
