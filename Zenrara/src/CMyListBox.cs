using ClassLibrary1;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic;
using Color = System.Windows.Media.Color;
using Control = System.Windows.Controls.Control;
using ListBox = System.Windows.Controls.ListBox;

namespace Zenrara
{
	// <Summary>Our own special ListBox for use with Ted etc.</Summary>
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class CMyListBox
	{ // *****  Fields:
		/// <summary>
		/// Wraps a WPF ListBox and raises Change for user selection changes. Changes made in code
		/// are suppressed through ignoreIndexChange.
		/// </summary>
		[AccessedThroughProperty("TheListBox")]
		private ListBox _theListBox;
		// Have Index applied in our code but not raise an event.
		private bool ignoreIndexChange;

		private ListBox TheListBox
		{
			[DebuggerNonUserCode]
			get
			{
				return _theListBox;
			}
			// The setter moves the SelectionChanged handler, so the old list box stops notifying
			// this wrapper.
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode]
			set
			{
				if (_theListBox != null)
				{
					_theListBox.SelectionChanged -= GroupListBase_SelectionChanged;
				}
				_theListBox = value;
				if (value != null)
				{
					_theListBox.SelectionChanged += GroupListBase_SelectionChanged;
				}
			}
		}

		public event ChangeEventHandler Change;

		public delegate void ChangeEventHandler();
		public CMyListBox(ListBox aListBox)
		{
			TheListBox = aListBox;
			ignoreIndexChange = false;
		}

		public string Text
		{
			get
			{
				if (TheListBox.SelectedItem == null)
				{
					return "";
				}
				else
				{ return TheListBox.SelectedItem.ToString(); }
			}
		}

		/// <summary>
		/// The last selection accepted by the handler. It is used to skip duplicate events and to
		/// restore the previous group when a change is refused.
		/// </summary>
		private int GroupListBase_SelectionChanged_oldSelectedIndex = -1;

		public int SelectedIndex
		{
			get
			{
				return TheListBox.SelectedIndex;
			}

			set
			{
				// Change is raised here and not by the handler, so at most one event fires even
				// though the handler also runs.
				int oldSelectedIndex = TheListBox.SelectedIndex;
				ignoreIndexChange = true; // So that we raise a single event at the end.
				try
				{
					TheListBox.SelectedIndex = value; // Can raise an exception!!
				}
				catch (Exception exc)
				{
					GEHandlerModule.GEHandler(exc);
				}
				finally
				{
					if (oldSelectedIndex != -1) // This event can be raised the first time we enter VB when creating this object.
					{
						if (oldSelectedIndex != value) // If we actually changed the index...
						{
							if (CMFormLoadedInfo.FormIsLoaded) { Change?.Invoke(); } // Include only if of our forms is active.
						}
					}

					ignoreIndexChange = false;
				}
			}
		}

		/// <summary>
		/// With raiseAnEvent true, the handler raises Change as usual.
		/// </summary>
		public void SetSelectedIndex(int newSelectedIndex, bool raiseAnEvent)
		{
			if (!raiseAnEvent)
			{ ignoreIndexChange = true; }
			try
			{

				TheListBox.SelectedIndex = newSelectedIndex;
			}
			catch (Exception exc)
			{
				GEHandlerModule.GEHandler(exc);
			}
			finally
			{
				ignoreIndexChange = false;
			}
		}

		public bool AllowDrop
		{
			get => TheListBox.AllowDrop;
			set => TheListBox.AllowDrop = value;
		}

		public Brush BackColor
		{
			get
			{
				return TheListBox.Background;
			}

			set
			{
				TheListBox.Background = value;
			}
		}

		public bool Enabled
		{
			get
			{
				return TheListBox.IsEnabled;
			}

			set
			{
				TheListBox.IsEnabled = value;
			}
		}

		public double Height
		{
			get
			{
				return TheListBox.Height;
			}
			set
			{
				TheListBox.Height = value;
			}
		}

		// <Summary>Returns one of the "Items" in the ListBox.</Summary>
		public string ItemString(int i)
		{
			if (TheListBox.Items[i] == null)
			{ return null; }
			else
			{ return System.Convert.ToString(TheListBox.Items[i]); }
		}

		public int ItemsCount()
		{
			return TheListBox.Items.Count;
		}

		private void GroupListBase_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// To stop inapporiate switches.
			// Only the forms need to be loaded so we can switch major groups.
			if (TheListBox.SelectedIndex == GroupListBase_SelectionChanged_oldSelectedIndex)
			{ return; }


			// Before the forms load, the old index is also left at its earlier value.
			if (CMFormLoadedInfo.FormIsLoaded == false) { return; }

			if (TheListBox == ADRAW.mf_wpf.GroupListBase) // Catch attempts to change major groups.
			{
				// Switching groups is refused while the syntax has errors. Resetting SelectedIndex
				// re-enters this handler, which then returns early because the index matches the
				// old one.
				if (Wpf_Mform.CParsedSyntax.RecheckIsSyntaxOK() == false)
				{
					if (GroupListBase_SelectionChanged_oldSelectedIndex != -1)
					// -1 is for the form load event.
					{
						TheListBox.SelectedIndex = GroupListBase_SelectionChanged_oldSelectedIndex; // Restore the old.
						e.Handled = true;
						Rr.XrMsgBox("11600_Can't change to another group until syntax errors are fixed.");
						return;
					}
				}
			}

			// Recorded even when ignoreIndexChange suppresses Change, so later comparisons use the
			// real selection.
			GroupListBase_SelectionChanged_oldSelectedIndex = TheListBox.SelectedIndex;
			try
			{
				if (ignoreIndexChange) { return; }
				Change?.Invoke();
			}
			catch (Exception exc)
			{
				GEHandlerModule.GEHandler(exc);
			}
		}

		public ListBox UnderlyingControl
		{
			get
			{
				return TheListBox;
			}
		}

		/// <summary>
		/// Adding, clearing or removing items can move the selection, so events are suppressed for
		/// the duration.
		/// </summary>
		public void ItemsAdd(string item)
		{
			ignoreIndexChange = true;
			try
			{ TheListBox.Items.Add(item); }
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
			ignoreIndexChange = false;
		}

		public void ItemsClear()
		{
			ignoreIndexChange = true;
			try
			{ TheListBox.Items.Clear(); }
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
			ignoreIndexChange = false;
		}

		public void ItemsRemoveAt(int index)
		{
			ignoreIndexChange = true;
			try
			{ TheListBox.Items.RemoveAt(index); }
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
			ignoreIndexChange = false;
		}

		/// <summary>
		/// Replacing an item clears the selection, so the old index is restored without raising
		/// Change.
		/// </summary>
		public void SetItem(int index, string s)
		{
			ignoreIndexChange = true;
			try
			{
				var oldIdx = TheListBox.SelectedIndex; // Because overwrite doesn't preserve the old selected index.
				TheListBox.Items[index] = s;
				TheListBox.SelectedIndex = oldIdx;    // Actually reselected the old selection.
			}
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
			ignoreIndexChange = false;
		}

		public void SetSelected(int index, bool value)
		{
			ignoreIndexChange = true;
			try { if (value) { TheListBox.SelectedIndex = index; } else { TheListBox.SelectedIndex = -1; } }
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
			ignoreIndexChange = false;
		}

	}
}
