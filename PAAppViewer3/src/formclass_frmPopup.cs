/*
 * Shows help topics in a popup window that hosts a web browser and sits next to the mouse cursor.
 * ShowPopupURL stores the requested URL and navigates; the Navigating handler cancels some
 * targets, and DocumentCompleted rewrites script elements, styles the page, places the window with
 * PositionPopup and shows it owned by the main form. Elements of class f_scriptj whose text holds
 * %(...) expressions are turned into C# script source and evaluated against
 * Module1.theComClassMacro. Closing by the user only hides the window, so one instance can be
 * reused.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ClassLibrary1;

using Microsoft.CodeAnalysis.CSharp.Scripting;
using Microsoft.CodeAnalysis.Scripting;
using mshtml;


namespace PAAppViewer3
{
    class formclass_frmPopup : System.Windows.Forms.Form
	{

    private System.ComponentModel.IContainer components;
    public System.Windows.Forms.ToolTip ToolTip1;
    public SHDocVw.WebBrowser PopupWB1;
        
	private const int TrimLeft = 0;
	private const int TrimRight = 0;
	private const int TrimTop = 0;
	private const int TrimBottom = 0;
	/// <summary>
	/// Lower-cased URL from the last ShowPopupURL call; Navigating lets a navigation to it through.
	/// Until ShowPopupURL runs it is null, so its ToLower call in Navigating throws and the catch
	/// reports it.
	/// </summary>
	string sPopupURL;

    mshtml.HTMLDocument hPopupDoc;
	mshtml.HTMLBody hPopupBody;

	private readonly bool EnableScripting = true;
	[System.Diagnostics.DebuggerNonUserCode]
	public formclass_frmPopup() : base()
	{
		this.InitializeComponent();
	}

	[System.Diagnostics.DebuggerNonUserCode]
	protected override void Dispose(bool Disposing)
	{
		if (Disposing)
		{
			if (components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose(Disposing);
	}

	[System.Diagnostics.DebuggerStepThrough]
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(formclass_frmPopup));
		this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
		this.PopupWB1 = new SHDocVw.WebBrowser();
		this.SuspendLayout();
		//
		//PopupWB1
		//
		this.PopupWB1.Dock = System.Windows.Forms.DockStyle.Fill;
		this.PopupWB1.Location = new System.Drawing.Point(0, 0);
		this.PopupWB1.Name = "PopupWB1";
		this.PopupWB1.Size = new System.Drawing.Size(917, 451);
		this.PopupWB1.TabIndex = 0;
		this.PopupWB1.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.PopupWB1_DocumentCompleted);
		this.PopupWB1.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.PopupWB1_Navigating);
		//
		//formclass_frmPopup
		//
		this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 14F);
		this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		this.BackColor = System.Drawing.Color.FromArgb(255, 128, 255);
		this.ClientSize = new System.Drawing.Size(917, 451);
		this.Controls.Add(this.PopupWB1);
		this.Cursor = System.Windows.Forms.Cursors.Default;
		this.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
		this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
		this.Location = new System.Drawing.Point(2, 2);
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = "formclass_frmPopup";
		this.RightToLeft = System.Windows.Forms.RightToLeft.No;
		this.ShowInTaskbar = false;
		this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.formclass_frmPopup_FormClosing);
		this.ResumeLayout(false);
	}

	internal void Initialize()
	{
		// Only the location changes (to 0,0), because BoundsSpecified.Location makes SetBounds
		// ignore the width and height arguments; the next line then sets the form width to the
		// browser width.
		this.PopupWB1.SetBounds(0, 0, -0, -0, BoundsSpecified.Location);
		this.Width = this.PopupWB1.Width + (this.Width - this.Width);
		return;
	}

	

	private string CellContents(mshtml.IHTMLElement ThisTBodyElement, int Row, int Column)
    {
        // Row is zero-based, but Column is one-based because of the Column-1 index.
        return ThisTBodyElement.children[Row].children[Column-1].innerText;                
    }


    private bool hPopupBody_oncontextmenu()
    {
        try
        {
            return false;
        }
        catch
        {
            YHandler.PushReport(this.Name, "hPopupBody_oncontextmenu");
            return false;
        }
    }



    /// <summary>
    /// The cancel checks run before the sPopupURL match, so even the requested topic is blocked if
    /// it ends in hmcontent.html or contains utilityfunctions. Any URL that reaches the end without
    /// Cancel loads normally.
    /// </summary>
    private void PopupWB1_Navigating(System.Object eventSender, WebBrowserNavigatingEventArgs eventArgs)
	{
		string url = eventArgs.Url.ToString();
		string sTarget = eventArgs.TargetFrameName;

		string url2 = null;

		try
		{
			// The URL is normalised to spaces and backslashes before any comparison, so every
			// check below sees that form.
			url2 = ClassLibrary1.Su.Replace_every_string(url, "%20", " "); //Replace with space

			url2 = ClassLibrary1.Su.Replace_every_string(url2, "/", "\\"); //Replace with backslash

			if ((url2).ToLower().EndsWith("hmcontent.html"))
			{
				eventArgs.Cancel = true;
				return;
			}

			if (url2.ToLower().Contains("utilityfunctions"))
			{
				eventArgs.Cancel = true;
				return;
			}

			if (string.Equals(url2.ToLower(), this.sPopupURL.ToLower(), System.StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

			if (string.IsNullOrEmpty(url2))
			{
				return;
			}

			if (string.Equals(url2, "about:blank", System.StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

			if (string.Equals(url2, "http:///", System.StringComparison.OrdinalIgnoreCase))
			{
				eventArgs.Cancel = true;
				return;
			}
		}
		catch
		{
			YHandler.PushReport(this.Name, "PopupWB1_BeforeNavigate2");
		}
	}
	private void PopupWB1_DocumentCompleted(System.Object eventSender, WebBrowserDocumentCompletedEventArgs eventArgs)
	{

		string url = eventArgs.Url.ToString();

		try
		{
            FormBorderStyle = FormBorderStyle.Sizable;

			if (string.IsNullOrEmpty(url))
			{
				return;
			}

            // This runs before the about:blank check, so blank pages are scanned too.
            TranslateScriptjElement2(PopupWB1.Document.Body);

			if (string.Equals(url, "about:blank", System.StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

			HTMLDocument hd = default(HTMLDocument);
			HTMLBody hb = default(HTMLBody);
            mshtml.IHTMLElement e;

			hd = (HTMLDocument) PopupWB1.Document.DomDocument;
			hb = (HTMLBody) (hd.body);
            e = (IHTMLElement)(hb.firstChild);

            // Throws if the body has no first child or it is not an element; the catch reports it
            // and the popup is not positioned or shown.
            e.className = "body.text";

			// Pages whose body text starts with Utility functions return here, so they are never
			// positioned or shown.
			if (hb.innerText != null && hb.innerText.StartsWith("Utility functions", System.StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

            hd.body.style.overflow = "visible";

			
			this.PositionPopup();

			if (!this.Visible)
			{
				this.Show(Module1.frmMain);
			}

			hb.style.backgroundColor = "#f0f0FF";
			hPopupDoc = (HTMLDocument)PopupWB1.Document.DomDocument;
			hPopupBody = (HTMLBody)hPopupDoc.body;
		}
		catch (Exception ex)
		{
			YHandler.PushReport(this.Name, "PopupWB1_DocumentComplete");
		}
	}
      
      
   /// <summary>
   /// Walks the tree depth first; once an element matches, its children are not visited, because
   /// its whole inner HTML is replaced at once.
   /// </summary>
   private void TranslateScriptjElement2(SHDocVw.HtmlElement e)
      {
          Console.WriteLine("here");

          if ((e.GetAttribute("className") == "f_scriptj") && e.InnerHtml.Contains("%")) {
              e.InnerHtml = this.TranslationOfOneString(SubstituteStraightQuotes(e.InnerHtml));
          }
          else if (e.Children.Count > 0) {
              foreach (SHDocVw.HtmlElement child in e.Children) {
                  TranslateScriptjElement2(child);
              }
          }
      }
      
      
    private string SubstituteStraightQuotes(string S)
    {
        // Equals with null is true only when S is null, so null input becomes empty.
        if (string.Equals(S, null, System.StringComparison.OrdinalIgnoreCase)) {
            S = "";
        }

        string Results;
        Results = "";

        

        Results = ClassLibrary1.Su.Replace_every_string(S, '“'.ToString(), "\"");
        Results = ClassLibrary1.Su.Replace_every_string(Results, '”'.ToString(), "\"");


        return Results;
    }

    /// <summary>
    /// Hides literal double quotes as the word MagicQuote so they cannot end the script string
    /// literal, and restores them after evaluation. Any text that already contains MagicQuote also
    /// comes back as a quote.
    /// </summary>
    private string UseMagicQuotes(string original, bool useMagic)
    {
        if (useMagic)
        {
            return original.Replace(@"""", "MagicQuote");
        }
     else
        {
            return original.Replace("MagicQuote", @"""");
        }
        
    }
    
    
    private string SurroundByQuotes(string s)
    {
        s = UseMagicQuotes(s, true);
        return '"' + s + '"';
    }
    
    private string RemovePercentSigns(string sOld)
    {
        // Example: Total %(a+b) becomes "Total %(a+b)"; the % at index 7 and its matching ) at
        // index 13 are found, and the result is "Total " + (a+b) + "".
        string s = SurroundByQuotes(sOld); //s is the same ass sOld, except that it begins and ends in "
       
        while (true) {
            // Working from the last % backwards keeps the earlier indexes valid after each splice,
            // and the loop ends once every % has been removed.
            int iLast = s.LastIndexOf("%");
            if (iLast == -1) {
                break;
            }
            int i = iLast + 1;
            // A % with no following ( or no matching ) runs Substring past the end and throws;
            // this call sits outside the try in TranslationOfOneString, so the exception reaches
            // DocumentCompleted's catch.
            while (s.Substring(i, 1) != "(") {
                i = i + 1;
            }
            int Depth = 1;
            while (Depth > 0) {
                i = i + 1;
                if (s.Substring(i, 1) == "(") {
                    Depth = Depth + 1;
                }
                else if (s.Substring(i, 1) == ")") {
                    Depth = Depth - 1;
                }
            }
            // The part before the % ends the literal, the bracketed expression is kept as code,
            // and the rest opens a new literal.
            s = s.Substring(0, iLast) + "\" + " +  s.Substring(iLast+1, i - iLast) + " + \"" + s.Substring(i + 1);
        }
        return s;
    }
    
    
    private string TranslationOfOneString(string sMayHavePercentSigns)
    {
        string sSurroundQuotes = RemovePercentSigns(sMayHavePercentSigns);

        string Results = "";
        

        try
        {
            // Evaluates the built expression with Module1.theComClassMacro as the script globals;
            // blocking on Result waits for evaluation on this thread.
            Results = (string)CSharpScript.EvaluateAsync(sSurroundQuotes, null, Module1.theComClassMacro).Result;
        }
        catch (Exception ex)
        {
            // On a script error, the message text replaces the element's content, so the failure
            // appears in the popup itself.
            Results = "Error in parsing the following string:";
            Results = Results + Environment.NewLine + sMayHavePercentSigns;
            Results = Results + Environment.NewLine + "Error message:";
            Results = Results + System.Environment.NewLine + ex.Message;
        }

        

        Results = UseMagicQuotes(Results, false);

      
        Results = Results.Replace("model model", "model");
        Results = Results.Replace("Model model", "model");


        return Results;
    }
    
    

	public void PositionPopup()
	{
		int CursorX;
		int CursorY;
		int PopupX;
		int PopupY;
        
        int ScreenX = 0, ScreenY = 0;
        int ScreenWidth = 0, ScreenHeight = 0;

		CursorX = Cursor.Position.X;
		CursorY = Cursor.Position.Y;

        Lib_GetWorkArea.GetWorkArea(ref ScreenX, ref ScreenY, ref ScreenWidth, ref ScreenHeight);
		
		
		
		//Position the popup just below the cursor.
		PopupX = CursorX;
		PopupY = CursorY + 19;
		// Tries below, then right of, then left of, then above the cursor, each 19 pixels away,
		// clamping along the free axis. Example: work area 0,0,1920x1040, cursor (1800,500), popup
		// 917x451: below gives Y=519, 970 fits, and X is clamped from 1800 to 1003.
		if (PopupY + this.Height <= ScreenY + ScreenHeight)
		{
			//The popup fits above the bottom of the screen, so keep it within the sides.
			if (PopupX + this.Width > ScreenX + ScreenWidth)
			{
				PopupX = ScreenX + ScreenWidth - this.Width;
			}
			if (PopupX < ScreenX)
			{
				PopupX = ScreenX;
			}
		}
		else
		{
            //Position the popup just to the right of the cursor.
			PopupX = CursorX + 19;
			PopupY = CursorY;
			if (PopupX + this.Width <= ScreenX + ScreenWidth)
			{
				if (PopupY + this.Height > ScreenY + ScreenHeight)
				{
					PopupY = ScreenY + ScreenHeight - this.Height;
				}
				if (PopupY < ScreenY)
				{
					PopupY = ScreenY;
				}
			}
			else
			{
                //Position the popup just to the left of the cursor.
				PopupX = CursorX - this.Width - 19;
				PopupY = CursorY;
				if (PopupX < ScreenX)
				{
                    //Position the popup just above the cursor.
					PopupX = CursorX;
					// If the popup does not fit above either, the position stays unclamped.
					PopupY = CursorY - this.Height - 19;
					if (PopupY >= ScreenY)
					{
						if (PopupX + this.Width > ScreenX + ScreenWidth)
						{
							PopupX = ScreenX + ScreenWidth - this.Width;
						}
						if (PopupX < ScreenX)
						{
							PopupX = ScreenX;
						}
					}
				}
				else
				{
					if (PopupY + this.Height > ScreenY + ScreenHeight)
					{
						PopupY = ScreenY + ScreenHeight - this.Height;
					}
					if (PopupY < ScreenY)
					{
						PopupY = ScreenY;
					}
				}
			}
		}
		// Only the location is applied; the size stays as it is.
		this.SetBounds(PopupX, PopupY, 0, 0, BoundsSpecified.Location);
	}


	public void ShowPopupByContextID(string sContextID)
	{
		string sCHM_Topic = null;


		sCHM_Topic = Module1.ContextHelper.msitsNameFromContextID(sContextID);

		// An empty or null topic only logs the ID, and the popup stays unchanged.
		if (!string.IsNullOrEmpty(sCHM_Topic))
		{
			this.ShowPopupURL(sCHM_Topic);
		}
		else
		{
            LogWriter.WriteLog("There is no help topic for the context ID, " + sContextID);
		}
	}
	public void MainFormOnMouseover()
	{
         IHTMLEventObj iEventObj;

		// Each null check returns quietly, because the window's event property is null outside an
		// event.
		if (Module1.frmMain.hdoc == null)
		{
			return;
		}

        if (Module1.frmMain.hdoc.parentWindow == null)
        {
            return;
        }

        if (Module1.frmMain.hdoc.parentWindow.@event == null)  //This property can be null.
        {
            return;
        }

		iEventObj = Module1.frmMain.hdoc.parentWindow.@event;

		try
		{
			Module1.gHighlightedElement.Ee = iEventObj.srcElement;

			// Stops the event bubbling so outer elements do not overwrite the highlighted element
			// with themselves.
			iEventObj.cancelBubble = true;
		}
		catch (Exception ex)
		{
            Console.WriteLine("Fix error here.");
		}
	}

	public void ShowPopupURL(string sURL)
	{
		this.sPopupURL = sURL.ToLower();
		// new Uri throws for a relative or malformed string, and this method has no catch.
		this.PopupWB1.Navigate(new Uri(sURL));
		this.Show();
	}
    
    
    void formclass_frmPopup_FormClosing(object sender, FormClosingEventArgs e)
    {
        // Only a user close is cancelled and turned into Hide; closes for other reasons, such as
        // application exit, go ahead and dispose the form.
        if (e.CloseReason == CloseReason.UserClosing)
        {
            this.Hide();
            e.Cancel = true;
        }

    }
    
    }
}
