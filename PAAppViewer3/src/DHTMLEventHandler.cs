using System.Runtime.InteropServices;

namespace PAAppViewer3
{
	/// <summary>
	/// Hands a DHTML event of the document (onclick, onkeyup, onmouseover, onmouseup) to a .NET
	/// method. The browser calls the object's default member (DispId 0) without arguments; the
	/// event itself is read from the document's window.
	/// </summary>
	[ComVisible(true)]
	public class DHTMLEventHandler
	{
		public DHTMLEvent Handler;
		private readonly mshtml.HTMLDocument Document;

		public DHTMLEventHandler(mshtml.HTMLDocument doc)
		{
			Document = doc;
		}

		[DispId(0)]
		public void Call()
		{
			Handler(Document.parentWindow.@event);
		}
	}
}
