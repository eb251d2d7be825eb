/*
 * Runs a WPF dialog for editing models. It shows a tree of parameter symbols grouped by type, a
 * name box (Text2) and a constraints box (Text1) for the model selected in ADRAW.cmf.MFmodelList.
 * MakeVisible rebuilds the tree and loads the selected model. ConstraintsToFromTextbox writes the
 * previously shown model back before loading another, tracking it through the two
 * ConstraintsToFromTextbox_ fields. Closing only hides the window, and double-clicking a leaf
 * symbol inserts it into the constraints with " = " added as needed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using ClassLibrary1;
using Microsoft.VisualBasic;
using WinForms = System.Windows.Forms;

namespace Zenrara
{

partial class Formclass_ManageModelsForm : Window
{
		/// <summary>
		/// Stays false until Window_Loaded finishes, so Text2_TextChanged ignores text changes made
		/// before then.
		/// </summary>
		private bool MeIsLoaded = false;
		/// <summary>
		/// 1-based number of the model currently on the form; 0 means none, so the next
		/// ConstraintsToFromTextbox call saves nothing.
		/// </summary>
		int ConstraintsToFromTextbox_PreviousModelNumber = 0;
		/// <summary>
		/// Name as it was loaded, compared with the edited name to decide whether to mark the
		/// document dirty.
		/// </summary>
		string ConstraintsToFromTextbox_PreviousModelName;
		public Formclass_ManageModelsForm()
		{
			InitializeComponent();
		}
	void				Window_Loaded(object sender, RoutedEventArgs e)
	{
		try {

			Rr.LocalizeControlsOnWindow(this);
			Tree1.ToolTip = Rr.Xr("List of parameters in the model");
			Text2.ToolTip = Rr.Xr("Name of the current model");
			Text1.ToolTip = Rr.Xr("Parameter constraints for the current model");
			btnNew.ToolTip = Rr.Xr("Create a new model");
			btnDelete.ToolTip = Rr.Xr("Delete the current model");
			btnClose.ToolTip  = Rr.Xr("Close this dialog");
			// Set last, so if localization throws, the flag stays false and name edits are not
			// copied to the list.
			MeIsLoaded = true;
		} catch (Exception exc) {
			GEHandlerModule.GEHandler(exc);
		}
	}

	void Window_PreviewKeyDown(object sender, KeyEventArgs e)
	{
		try {
			// Converts the WPF key and modifiers into WinForms Keys, the form Module1e.SwitchForms
			// takes.
			WinForms.Keys key = (WinForms.Keys)KeyInterop.VirtualKeyFromKey(e.Key);
			WinForms.Keys mods = WinForms.Keys.None;
			if ((Keyboard.Modifiers & ModifierKeys.Shift) != 0) mods |= WinForms.Keys.Shift;
			if ((Keyboard.Modifiers & ModifierKeys.Control) != 0) mods |= WinForms.Keys.Control;
			if ((Keyboard.Modifiers & ModifierKeys.Alt) != 0) mods |= WinForms.Keys.Alt;

			// Called for every key before the F1 and Escape checks, whether or not either applies.
			Module1e.SwitchForms(key, mods);
			if (e.Key == Key.F1)
			{
				ShowContextHelp();
				e.Handled = true;
			}
			else if (e.Key == Key.Escape && Keyboard.Modifiers == ModifierKeys.None)
			{
				MakeInvisible();
				e.Handled = true;
			}
		} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}
		
	void ShowContextHelp()
	{
		// Walk up from the element under the mouse to the first Tag holding a help reference.
		string tag;
		Point pt = Mouse.GetPosition(this);
		var hit = VisualTreeHelper.HitTest(this, pt);
		if (hit != null)
		{
			for (DependencyObject d = hit.VisualHit; d != null; d = VisualTreeHelper.GetParent(d))
			{
				FrameworkElement fe = d as FrameworkElement;
				// Only a string Tag containing "/" counts; field 2 is taken as the help number,
				// and 0 or 999 make the walk continue to the parent.
				if (fe != null && (tag = fe.Tag as string) != null && tag.Contains("/"))
				{
					int n = CContextHelper.SplitIntegerFromObject(tag, 2);
					if (n != 0 && n != 999) { DRAW1.Show_help(n); return; }
				}
			}
		}
		// Reached when the hit test finds nothing or no ancestor yields a usable number.
		DRAW1.Show_help(93); // fallback
	}
	
	void Window_Closing(object sender, CancelEventArgs e)
	{
		try {
			MakeInvisible();
			// Cancelling the close keeps this instance alive so MakeVisible can show it again.
			e.Cancel = true;
		} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}

		public void MakeInvisible()
		{
			Hide();
			Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.ManageModels);
            // Saves the model being edited and resets the previous number to 0, so later calls do
            // not save it twice.
            ConstraintsToFromTextbox(0);
		}

		public void MakeVisible()
		{
			LoadParameterTree();
			// SelectedIndex is 0-based and model numbers 1-based, e.g. index 2 loads model 3; an
			// index of -1 gives 0 and loads nothing.
			ConstraintsToFromTextbox(1 + ADRAW.cmf.MFmodelList.SelectedIndex);
			if (!IsVisible) { Owner = ADRAW.mf_wpf; Show(); }
		}

    void LoadParameterTree()
    {
        // Remember current selection before rebuilding
        string savedSelection = "";
        var curItem = Tree1.SelectedItem as TreeViewItem;
        // Only a leaf (whose parent is a category node) is remembered; a selected category header
        // is not.
        if (curItem != null && curItem.Parent is TreeViewItem) savedSelection = curItem.Header?.ToString() ?? "";

        Tree1.Items.Clear();

        // A symbol goes into a category only if its Type equals one of these values exactly; any
        // other value, including a combination, lands under Unknown.
        var categories = new (string Label, int Type)[]
        {
            ( "203_Weights", 1 ),
            ( "204_Covariances", 2 ),
            ( "205_Variances", 4 ),
            ( "206_Means", 8 ),
            ( "207_Intercepts", 16 )
        };

        var categoryNodes = new Dictionary<int, TreeViewItem>();
        var allCategoryNodes = new List<TreeViewItem>();

        foreach (var cat in categories)
        {
            var node = new TreeViewItem { Header = Rr.Xr(cat.Label) };
            categoryNodes[cat.Type] = node;
            allCategoryNodes.Add(node);
        }

        var unknownNode = new TreeViewItem { Header = Rr.Xr("208_Unknown") };
        allCategoryNodes.Add(unknownNode);

        var allParams = ADRAW.MakeSymbolList(true);

        var paramsByType = new Dictionary<TreeViewItem, List<string>>();

        foreach (var p in allParams)
        {
            // Blank symbols are skipped and never appear in the tree.
            if (string.IsNullOrWhiteSpace(p.Symbol))
                continue;

            TreeViewItem parent;
            if (!categoryNodes.TryGetValue(p.Type, out parent))
                parent = unknownNode;

            if (!paramsByType.ContainsKey(parent))
                paramsByType[parent] = new List<string>();

            paramsByType[parent].Add(p.Symbol);
        }

        // Categories with no symbols are still added, empty and expanded.
        foreach (var node in allCategoryNodes)
        {
            List<string> symbols;
            if (paramsByType.TryGetValue(node, out symbols))
            {
                symbols.Sort(StringComparer.OrdinalIgnoreCase);

                foreach (string sym in symbols)
				{
                    node.Items.Add(new TreeViewItem { Header = sym });
				}
            }
            node.IsExpanded = true;
        }

        // Sort category nodes alphabetically by header text
        var sortedNodes = new List<TreeViewItem>(allCategoryNodes);
        // Categories are sorted by their localized headers, so their order depends on the
        // translation in use.
        sortedNodes.Sort((a, b) => string.Compare(
            a.Header.ToString(), b.Header.ToString(),
            StringComparison.OrdinalIgnoreCase));
        foreach (var n in sortedNodes)
            Tree1.Items.Add(n);

        // Restore selection if possible, otherwise select first child node
        TreeViewItem firstChild = null;
        TreeViewItem savedItem = null;
        foreach (var catItem in Tree1.Items)
        {
            var catNode = catItem as TreeViewItem;
            if (catNode == null) continue;
            foreach (var child in catNode.Items)
            {
                var childNode = child as TreeViewItem;
                if (childNode == null) continue;
                if (firstChild == null) firstChild = childNode;
                // Headers are matched case-insensitively; with duplicates the last match wins.
                if (!string.IsNullOrEmpty(savedSelection)
                    && string.Equals(childNode.Header?.ToString(), savedSelection, StringComparison.OrdinalIgnoreCase))
                    savedItem = childNode;
            }
        }
        // Falls back to the first leaf of the first sorted category, then to the first category
        // node when there are no leaves.
        var toSelect = savedItem ?? firstChild ?? (Tree1.Items.Count > 0 ? (TreeViewItem)Tree1.Items[0] : null);
        if (toSelect != null) toSelect.IsSelected = true;
    }

		public void InsertNameInConstraints(string x, TextBox C)
		{
			// TexBox.SelectionStart -- character index of start of selection
			// TexBox.SelectionLength -- number of characters selected
			string b = "\r\n" + C.Text + "\r\n"; // possibly modified for insert
			int SelectionStart = C.SelectionStart + 2; // adjusted for "\r\n" added to front of string
			int SelectionLength = C.SelectionLength;
			int EqualsCharacter = Strings.Asc('=');
			int WhiteSpaceCharacter = Strings.Asc(' ');
			// When text is selected the method changes nothing.
			if (SelectionLength == 0) // Nothing is selected. Add name to textbox
			{ // Set SPrecedingCharacter to a value indicating whether the character preceding the insert position is =, Cr, Lf, or space.
				int i = SelectionStart; 
				int SPrecedingCharacter; // 1 = '=' or line break, 2 = other non-whitespace
				while (true)
				{ // I would prefer to use "Mid", but that gives strange results on Russian, and perhaps on other non-US locales.
					// Compares character codes as decimal strings: 10 is LF and 13 is CR; spaces
					// are skipped and the scan moves left.
					string TCharacter = Strings.Asc(b.Substring(i - 1, 1)).ToString();
					if (string.Equals(TCharacter, "10", StringComparison.OrdinalIgnoreCase) ||
						string.Equals(TCharacter, "13", StringComparison.OrdinalIgnoreCase) ||
						string.Equals(TCharacter, EqualsCharacter.ToString(), StringComparison.OrdinalIgnoreCase))
					{ SPrecedingCharacter = 1;
						break;
					}
					else if (string.Equals(TCharacter, WhiteSpaceCharacter.ToString(), StringComparison.OrdinalIgnoreCase)) { }
					else
					{ SPrecedingCharacter = 2; // probably, but not necessarily
						break;
					}

					i -= 1;
				}
				// Determine whether character after insertion is = or not. 
				i = SelectionStart;
				int SFollowingCharacter;
				while (true)
				{ i += 1;
					// i is increased first, so the first character checked is the one right after
					// the caret.
					string TCharacter = Strings.Asc(b.Substring(i - 1, 1)).ToString();
					if (string.Equals(TCharacter, "10", StringComparison.OrdinalIgnoreCase) ||
						string.Equals(TCharacter, "13", StringComparison.OrdinalIgnoreCase) ||
						string.Equals(TCharacter, EqualsCharacter.ToString(), StringComparison.OrdinalIgnoreCase))
					{ SFollowingCharacter = 1; // = or ^M or ^J
						break;
					}
					else if (string.Equals(TCharacter, WhiteSpaceCharacter.ToString(), StringComparison.OrdinalIgnoreCase)) { }
					else
					{ SFollowingCharacter = 2; // non-whitespace probably
						break;
					}
				}
				// Example: text "a" with the caret after it gives b = "\r\na\r\n" and
				// SelectionStart 3; the preceding character 'a' gives 2, the following CR gives 1,
				// so " = x" is inserted.
				if (SPrecedingCharacter == 1) // insert x by itself without surrounding = signs
				{
					if (SFollowingCharacter == 1)
					{ C.SelectedText = x;
					}
					else
					{ C.SelectedText = x + " = ";
					}
				}
				else
				{
					if (SFollowingCharacter == 1)
					{ C.SelectedText = " = " + x;
					}
					else
					{ C.SelectedText = " = " + x + " = ";
					}
				}
			}
		}

		public void ConstraintsToFromTextbox(int ModelNumber)
		{    // Saves the previously shown model; ModelNumber>0 also puts that model on the form
			if (ConstraintsToFromTextbox_PreviousModelNumber > 0)
			{    // Save model from this form
				// Line breaks become ";" for storage and are turned back at load, e.g.
				// "a=b\r\nc=d" is stored as "a=b;c=d".
				MformCode.ReplaceModel(ConstraintsToFromTextbox_PreviousModelNumber, Text2.Text, Su.Replace_every_string(Text1.Text, "\r\n", ";")); // Constraint separator in runtime format
				// Only a changed name marks the document dirty here; constraint edits alone do
				// not.
				if ( ! string.Equals(ConstraintsToFromTextbox_PreviousModelName, Text2.Text, StringComparison.OrdinalIgnoreCase))
				{
					Module1d.Make_dirty(3);
				}
			}
			ConstraintsToFromTextbox_PreviousModelNumber = ModelNumber;
			if (ModelNumber > 0)
			{
				Text1.Text = Su.Replace_every_string(ADRAW.ModelCollection[ModelNumber].Constraints, ";", "\r\n");
				// List items are 0-based, hence ModelNumber-1; the OK prefix is stripped for
				// display and re-added by Text2_TextChanged.
				Text2.Text = CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(ModelNumber-1));
				ConstraintsToFromTextbox_PreviousModelName = Text2.Text;
			}
			Text1.Focus();
		}

		public void DeleteModel()
		{
			int LHS = ADRAW.cmf.MFmodelList.ItemsCount();
			if ( ! (LHS > 1) )
			{
				DbFileRelated.TranslateRaise("305_You must retain at least one model.",  null, null );
			}
			int NewIndex;
			Module1d.Make_dirty(3);
			// Saves pending edits and clears the previous number before removal, so the deleted
			// model is not written back later.
			ConstraintsToFromTextbox(0);
			int Selindex = ADRAW.cmf.MFmodelList.SelectedIndex + 1; // 1-based to counter effect of subtraction of 1 below
			ADRAW.cmf.MFmodelList.ItemsRemoveAt(Selindex - 1);
			ADRAW.ModelCollection.Remove(Selindex);
			// Deleting model 3 selects model 2; deleting model 1 selects the new model 1, the
			// former model 2.
			NewIndex = Selindex > 1 ? Selindex - 1 : 1;
			ADRAW.cmf.MFmodelList.SetSelectedIndex(NewIndex - 1, true);
		}

		// Dialog button handler: 0=New, 1=Delete, 2=Close
		public void ClickAButton(int Index)
		{
			try {
			// Index 0 adds a model, 1 deletes the selected one and 2 hides the dialog; other
			// values do nothing.
			switch (Index)
			{
				case 0: // New
					{
						MformCode.AddModel("", "");
						Text2.Focus();
						break;
					}

				case 1: // Delete
					{
						// A delete error is shown as a message, and the return skips moving focus
						// to Text2.
						try { DeleteModel(); }
						catch (Exception ex) { Lib_ErrorMessages.SaveErrDescription(ex.Message); Lib_ErrorMessages.ShowAugmentedErrorMessage(""); return; }
						Text2.Focus();
						break;
					}

				case 2: // Close
					{
						MakeInvisible();
						break;
					}
			}
		} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
		}
		void	Tree1_DoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			try {
			
			var item = Tree1.SelectedItem as TreeViewItem;
			// Category headers are ignored; only leaf symbols are inserted at Text1's caret.
			if (item != null && item.Parent is TreeViewItem) // leaf only
					InsertNameInConstraints(item.Header?.ToString() ?? "", Text1);
			Text1.Focus();
		} catch (Exception exc) {
					GEHandlerModule.GEHandler(exc);
	}}
		void	Tree1_GotFocus(object sender, RoutedEventArgs e)
    {
				try {
							
		// Moving focus straight back to Text1 keeps its caret position, which
		// InsertNameInConstraints uses as the insert point.
		Text1.Focus();
		} catch (Exception exc) {
			GEHandlerModule.GEHandler(exc);
	}}
		void	Text2_TextChanged(object sender, TextChangedEventArgs e)
		{
			try {
			if ( ! MeIsLoaded ) return;

			// Writes to the selected list item, assuming it is the model shown on the form, and
			// keeps the item's OK prefix.
			int index=ADRAW.cmf.MFmodelList.SelectedIndex;
			string prefix = Module1c.OKPrefix(ADRAW.cmf.MFmodelList.ItemString(index));
			ADRAW.cmf.MFmodelList.SetItem(index, prefix + Text2.Text);
	} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}

	void	BtnNew_Click(object sender, RoutedEventArgs e)
	{
			try {
				MformCode.AddModel("", "");
				// Unlike button index 0 in ClickAButton, this also displays the selected model
				// after adding.
				MformCode.DisplaySelectedModel();
				Text2.Focus();
			} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}
	void	BtnDelete_Click(object sender, RoutedEventArgs e)
	{
			try {
				// Same error handling as the Delete case in ClickAButton.
				try { DeleteModel(); }
				catch (Exception ex) { Lib_ErrorMessages.SaveErrDescription(ex.Message); Lib_ErrorMessages.ShowAugmentedErrorMessage(""); return; }
				Text2.Focus();
			} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}
	void	BtnClose_Click(object sender, RoutedEventArgs e)
	{
			try {
				// Hides rather than closes, the same path as Escape and the window's close box.
				MakeInvisible();
			} catch (Exception exc) { GEHandlerModule.GEHandler(exc); }
	}
}
}
