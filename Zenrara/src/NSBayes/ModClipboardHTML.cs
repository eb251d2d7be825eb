/*
 * Wraps an HTML fragment in the header the HTML clipboard format requires and stores it in one
 * data object beside plain text.
 */
using System.Text;
using System.Windows.Forms;

namespace Zenrara.NSBayes
{
    /// <summary>Puts HTML on the clipboard in the clipboard's HTML format, together with plain text.</summary>
    internal static class ModClipboardHTML
    {
        public static void PutHTMLClipboard(string htmlFragment, string plainText)
        {
            const string header = "Version:0.9\r\nStartHTML:{0:D10}\r\nEndHTML:{1:D10}\r\nStartFragment:{2:D10}\r\nEndFragment:{3:D10}\r\n";
            const string start = "<html><body><!--StartFragment-->";
            const string end = "<!--EndFragment--></body></html>";
            // D10 pads every offset to ten digits, so the header has the same length with zeros as
            // with the real offsets.
            int headerLength = string.Format(header, 0, 0, 0, 0).Length;
            int startHtml = headerLength;
            // Offsets count UTF-8 bytes, not characters. The header is ASCII, so its length is
            // already in bytes.
            int startFragment = startHtml + Encoding.UTF8.GetByteCount(start);
            int endFragment = startFragment + Encoding.UTF8.GetByteCount(htmlFragment);
            int endHtml = endFragment + Encoding.UTF8.GetByteCount(end);
            string cfHtml = string.Format(header, startHtml, endHtml, startFragment, endFragment) + start + htmlFragment + end;
            DataObject data = new DataObject();
            data.SetData(DataFormats.Html, cfHtml);
            data.SetData(DataFormats.Text, plainText);
            Clipboard.SetDataObject(data, true);
        }
    }
}
