/*
 * Copies path-diagram elements from the global object array qq (numbered 1..NObjects) to the
 * clipboard and pastes them back. Copy clones the selected elements, or every element when none is
 * selected, and renumbers path and covariance endpoints to positions within the copied collection
 * before serializing it. Paste deserializes that collection and clears the current selection. It
 * then picks a diagonal offset that keeps pasted variables off existing ones, and appends clones
 * whose endpoints are shifted past the existing objects. Both public entry points pass any
 * exception to GEHandler.
 */
using static Zenrara.ADRAW;
using Infragistics.Win;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using static Zenrara.MPicturePD;
using static Zenrara.MTextMonitor;
using ClassLibrary1;
using static ClassLibrary1.Conversions;
using static ClassLibrary1.GEHandlerModule;
using static Zenrara.Module1e;
using static Zenrara.Pd;

using static System.Array;
using static System.Math;
using static System.Convert;
using static System.String;
using System.Diagnostics;
using static System.Diagnostics.Trace;
using static System.Windows.Forms.MessageBox;
using static System.Windows.Forms.MessageBoxButtons;
using static System.Windows.Forms.MessageBoxIcon;
using static System.Windows.Forms.DialogResult;
using static System.Windows.Forms.Clipboard;

using System;
using System.Windows.Forms;

namespace Zenrara
{
	static class METAFILE
    {
        /// <summary>
        /// Counts selected objects over qq[1..NObjects]; a result of zero makes the copy treat
        /// every object as selected.
        /// </summary>
        internal static int NSelectedObjects()
        {
            int n = 0;
            for (int objectNumber = 1; objectNumber <= NObjects; objectNumber++)
            {
                if (qq[objectNumber].IsSelected)
                {
                    n++;
                }
            }

            return n;
        }

        public static void Copy_objects_to_clipboard()
		{
			try
			{
                Copy_objects_to_clipboard0();
			    // The clipboard contents have just changed, so the enabled state of paste is
			    // refreshed afterwards.
			    MODULE2.EnableDisablePaste();
            }
			catch (Exception ex)
            {
                GEHandler(ex);
			}
		}

		public static void Copy_objects_to_clipboard0()
		{
			bool any_selected = NSelectedObjects() > 0;
			PDElementCollection clPD = new PDElementCollection();
			for (int O = 1; O <= NObjects; O++)
			{
				// Copy all objects that are selected, or all objects if nothing is selected
				PDElement QO = Module1d.NewXObjectWith(qq[O]);
				if (!any_selected || QO.IsSelected)
				{
					bool include = true;
					if (QO.o_type == PDElementType.o_type_covar || QO.o_type == PDElementType.o_type_path)
					{
						// Only include the covariance or path if both its variables are also selected
						if (any_selected)
						{
							// When nothing is selected every object is copied, so this endpoint
							// check is skipped.
							if (!QO.Variable1.IsSelected || !QO.Variable2.IsSelected)
							{
								include = false;
							}
						}
						if (include)
						{
							// Endpoints change from diagram numbers to 1-based positions in clPD,
							// matched through MyIndex, so both endpoint objects must already be in
							// clPD. For example, if variables 4 and 7 were added first and second,
							// Obj1 = 4 becomes 1 and Obj2 = 7 becomes 2.
							QO.Obj1 = IndexWithinCollection(QO.Obj1, clPD);
							QO.Obj2 = IndexWithinCollection(QO.Obj2, clPD);
						}
					}

					if (include)
					{
						// Copied elements are stored unselected and unhighlighted, and the paste
						// selects them afterwards.
						QO.IsSelectedField = false;
						QO.IsHighlightedField = false;

						clPD.Add(QO);
					}
				}
			}
			clPD.DoSerialize();
		}

		/// <summary>
		/// Finds the 1-based position in pdec whose MyIndex equals oldIndex. If no element matches,
		/// the assertion fails and 0 is returned.
		/// </summary>
		private static int IndexWithinCollection(int oldIndex, PDElementCollection pdec)
		{
			for (int i = 1; i <= pdec.Count; i++)
			{
				if (pdec[i].MyIndex == oldIndex)
				{
					return i;
				}
			}

			Assert(false, Rr.NoTranslate("Should never occur in IndexWithinCollection"));
			return 0;
		}


		public static void Paste_objects_from_clipboard()
		{
			try
			{
				Paste_objects_from_clipboard0();
			}
			catch (Exception ex)
			{
				GEHandler(ex);
			}
		}


		public static void Paste_objects_from_clipboard0()
		{
			if (!PDElementCollection.PathDiagramIsOnClipboard())
			{
                ClassLibrary1.Su.StdMsgBox(Rr.Xr("11557_The clipboard does not contain any path diagram information."));
				return;
			}

			PDElementCollection pdec = PDElementCollection.DoDeserialize();

			// d is the object count before pasting. It bounds the overlap search and is added to
			// pasted endpoint numbers.
			int d = NObjects;

			// Clears selection and highlight on the existing objects, so only pasted objects end
			// up selected.
			for (int i = 1; i <= d; i++)
			{
				md[i].itemp = 0;
				qq[i].IsSelected = false;
				qq[i].IsHighlighted = false;
			}

			// Make sure pasted objects don't overlay existing objects
			double offset = 0d;

			bool any_conflicts = false;
			// Tries offsets 0, 10, 20 and so on. A conflict is any pasted variable whose OriginX,
			// OriginY, TermX and TermY all match an existing variable within IsAboutEqual, after X
			// is shifted by +offset and Y by -offset. If there are conflicts at 0 and 10 and none
			// at 20, the offset is 20. Once a conflict is found at 100, the offset > 97 test stops
			// the loop, so the offset never exceeds 100.
			while (true)
			{
				for (int i = 1; i <= pdec.Count; i++)
				{
					if (pdec[i].IsVariable())
					{
						for (int j = 1; j <= d; j++)
						{
							if (qq[j].IsVariable())
							{
								if (IsAboutEqual(pdec[i].OriginX + offset, qq[j].OriginX))
								{
									if (IsAboutEqual(pdec[i].OriginY - offset, qq[j].OriginY))
									{

										if (IsAboutEqual(pdec[i].TermX + offset, qq[j].TermX))
										{
											if (IsAboutEqual(pdec[i].TermY - offset, qq[j].TermY))
											{
												any_conflicts = true;
												// This break leaves only the j loop; the
												// any_conflicts test below leaves the i loop.
												break;
											}
										}
									}
								}
							}
						}
					}

					if (any_conflicts)
					{
						break;
					}
				}

				if (!any_conflicts)
				{
					break;
				}

				if (offset > 97d)
				{
					break;
				}

				offset += 10d;
				any_conflicts = false;
			}

			if (offset != 0d)
			{
				// Every pasted element is shifted, connectors included, so paths and covariances
				// keep following their variables.
				foreach (PDElement QQ in pdec)
				{
					QQ.OriginX += offset;
					QQ.OriginY -= offset;
					QQ.TermX += offset;
					QQ.TermY -= offset;
				}
			}

			MODULE1.SaveDo();

			for (int i = 1; i <= pdec.Count; i++)
			{
				PDElement QQ = pdec[i];
				PDElement newq;

				// Adding d turns collection positions into object numbers past the d existing
				// objects. For example, with d = 12, Obj1 = 1 becomes 13.
				if (QQ.o_type == PDElementType.o_type_path || QQ.o_type == PDElementType.o_type_covar)
				{
					// Establish the obj1 and obj2 correctly
					newq = Module1d.NewXObjectWith(QQ);
					newq.Incoming = 0;
					newq.Outgoing = 0;
					newq.Obj1 += d;
					newq.Obj2 += d;
					newq.ZeroTheVisualRepresentationReferences();
					newq.AddUI();
					newq.UpdateUI();
					newq.AddXObjectAndDiscard();

					md[NObjects].itemp = 0;
					md[i].itemp = NObjects;
				}
				else
				{
					newq = Module1d.NewXObjectWith(QQ);
					// Only non-connector objects are snapped; connector positions come from their
					// endpoints.
					Normalize_object_snap(newq);
				
					newq.Incoming = 0;
					newq.Outgoing = 0;
					newq.ZeroTheVisualRepresentationReferences();
					newq.AddUI();
					newq.UpdateUI();
					newq.AddXObjectAndDiscard();
					md[NObjects].itemp = 0;
					md[i].itemp = NObjects;
				}

				// Each pasted object is left selected.
				newq.IsSelected = true;
			}
		}

		/// <summary>
		/// The tolerance is 0.00005, so 2.00004 and 2.0 count as equal but 2.0001 and 2.0 do not.
		/// </summary>
		static private Boolean IsAboutEqual(double x1, double x2)
		{
			return Abs(x1 - x2) < 0.00005;
		}


		public static void PathDiagramToFile(double pLeft, double pRight, double pTop, double pBottom)
		{
		}
	}
}
