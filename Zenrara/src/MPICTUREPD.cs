/*
 * Responds to pointer movement over the diagram canvas. On hover, it finds the topmost element the
 * current command accepts and highlights it. While the left button is held, it branches on p_lastb
 * to draw rubber-band boxes, ellipses, paths or covariance curves, to move, copy or reshape
 * designated elements, to reposition parameter values, or to scroll. The branches share static
 * state from the imported modules: highlighted_object, designated_list with n_designated, qq,
 * tobjects and move_startx/move_starty. Small helpers keep shape terms apart from their origin,
 * limit a Shift-drag to one axis and clear the highlight.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using static Zenrara.ADRAW;
using static Zenrara.CHitTester;
using static Zenrara.Draw3;
using static Zenrara.DRAW1;
using static Zenrara.MformCode;
using static Zenrara.Module1b;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using static Zenrara.Pd;
using LibraryColorAccess;
using Zenrara;
using System.Windows.Forms;

namespace Zenrara
{
	static partial class MPicturePD
	{
		/// <summary>
		/// Guards against re-entry. It is set on entry to PicturePD_MouseMove and cleared on every
		/// exit path, so a move event that arrives while one is still running is dropped.
		/// </summary>
		private static bool PicturePD_MouseMove_Busy = false;

		public static void Picturepd_Layout()
		{
			// Does nothing until mform_loaded is set; after that it raises mform_resizing before
			// calling Undo_Loupe.
			if (!mform_loaded) { return; }
			mform_resizing = true;

			Undo_Loupe();

		} // Picturepd_Layout

		public static void Draw_start()
		{
			// While drawnow is false, and no scrolling is under way, PicturePD_MouseMove takes the
			// hover and select branch instead of an editing branch.
			drawnow = true;
		}

		public static void Draw_stop()
		{
			if (!drawnow)
			{
				return;
			}
			drawnow = false;
		} // Draw_stop

		private static bool CanBeHighlighted(PDElement E)
		{
			// Works out the effective command. Buttons 92, 86 and 85 are checked in that order,
			// and the first one not in state 1 supplies a default (Matrix, PropDrag or PropObject)
			// for use when LastButton is 0. In every case a non-zero LastButton wins.
			Cmd DLastComm;

			if ((zbutton[92].State != 1))
			{
				DLastComm = (LastButton == 0 ? Cmd.Matrix : LastButton);
			}
			else if ((zbutton[86].State != 1))
			{
				DLastComm = (LastButton == 0 ? Cmd.PropDrag : LastButton);
			}
			else if ((zbutton[85].State != 1))
			{
				DLastComm = (LastButton == 0 ? Cmd.PropObject : LastButton);
			}
			else
			{
				DLastComm = LastButton;
			}
			// An element qualifies when its o_type shares at least one bit with the mask that
			// button_otype holds for the effective command.
			bool Result = (E.o_type & button_otype[(int)DLastComm]) != 0;

			if (Result)
			{
				// For covariances, an endogenous variable is not accepted as a possible highlight.

				if (DLastComm == Cmd.Covar && E.IsEndogenousVariable())
				{
					Result = false;
				}
			}

			return Result;

		} // CanBeHighlighted

		public static void PicturePD_MouseMove(MouseButtons Button, int Shift, ref double worldX, ref double worldY, System.Windows.Input.MouseEventArgs e)
		{
			PDElement E = null;
			double ldigits = 0;
			double lbase = 0;

			if (PicturePD_MouseMove_Busy) { return; }
			PicturePD_MouseMove_Busy = true;

			if (reading_an_old_file)
			{
				PicturePD_MouseMove_Busy = false;
				return;
			}
			TBox1Form.Show_short_explanation(0);

			// startX/startY keep the raw position for hit testing, zoom and MoveP. worldX/worldY
			// are snapped in place, so the caller also receives the snapped values.
			double startX = worldX, startY = worldY;
			double rx, ry;
			Snap(ref worldX, ref worldY);

			if (!drawnow & !scrolling & !scrollbarring)  // Select tool
			{
				bool Found = false;

				CHitTester.MakeHitList(startX, startY); // sorted descending, i.e., from top of display list to bottom.

				// Walks from Objects.Count down to 1 and stops at the first acceptable element
				// that reports Picked, which gives the topmost one. With no objects, Found stays
				// false.
				for (int i = Objects.Count; i >= 1; i--)
				{
					E = qq[i];

					if (!CanBeHighlighted(E))
					{
						continue;
					}
					if (E.Picked())
					{
						Found = true;
						break;
					}
				}

				// Refreshes p_lastb here, so the Select_c check below and every later branch use
				// the current command.
				Make_p_lastb();

				if (Found)
				{
					int NewHighlightedObject = E.MyIndex;

					// Acts only when the highlight changes. Hovering over the same element again
					// neither re-raises ObjectEntered nor toggles selection again.
					if (NewHighlightedObject != highlighted_object)
					{
						qq[NewHighlightedObject].IsHighlighted = true;

						Pd.RaiseObjectEntered(Button, Shift, highlighted_object);

						if (p_lastb == Cmd.Select_c)
						{
							if (Button == MouseButtons.Left)
							{
								qq[highlighted_object].IsSelected = !qq[highlighted_object].IsSelected;
							}
						}
					}

				}

				if (!Found)
				{
					// Moving over empty space drops any existing highlight.
					UnHighlightHighlightedObject();
				}

			} // Select

			// In the branches below we adjust an object as the mouse moves.

			else if (!mouse_is_down)
			{ // do nothing
			}

			else if (Button != MouseButtons.Left)
			{ // do nothing
			}

			else if (p_lastb == Cmd.Zoom && zbutton[8].Enabled)
			{
				// Zoom uses the raw, unsnapped position. The box is centred on the midpoint:
				// origin (0,0) and work (100,40) give a centre of (50,20).
				mf_wpf.Wpf_MouseMove_DrawVariable(e);
				GlobalWorkX = startX;
				GlobalWorkY = startY;

				rx = (GlobalOriginX + GlobalWorkX) * 0.5;
				ry = (GlobalOriginY + GlobalWorkY) * 0.5;

				Draw_box(ref rx, ref ry, ref GlobalWorkX, ref GlobalWorkY, false);

			} // zoom
			else if (p_lastb == Cmd.Path || (p_lastb == Cmd.Move & CompareHighlightedObjectType(PDElementType.o_type_path)))
			{
				if (p_lastb == Cmd.Path)
				{
					mf_wpf.Wpf_MouseMoveDrawPath(e);
				}
				else if (p_lastb == Cmd.Move)
				{
					mf_wpf.Wpf_MouseMove_MoveVariableOrCaption(e, qq[highlighted_object], null);
				}

				oldrubberx2 = worldX;
				oldrubbery2 = worldY;
				Draw_rubber_band(ref ldigits, ref lbase, rubberx1, rubbery1, oldrubberx2, oldrubbery2);
			} // path
			else if (p_lastb == Cmd.Covar || (p_lastb == Cmd.Move & CompareHighlightedObjectType(PDElementType.o_type_covar)))
			{
				if (p_lastb == Cmd.Covar)
				{
					mf_wpf.Wpf_MouseMoveDrawCovar(e);
				}
				else if (p_lastb == Cmd.Move)
				{
					mf_wpf.Wpf_MouseMove_MoveVariableOrCaption(e, qq[highlighted_object], null);
				}

				oldrubberx2 = worldX;
				oldrubbery2 = worldY;
				// For a backwards rubber band, the endpoints are passed swapped and the flag is
				// true.
				if (rubber_backwards)
				{
					Draw_curvy_band(ref ldigits, ref lbase, oldrubberx2, oldrubbery2, rubberx1, rubbery1, true);
				}
				else
				{
					Draw_curvy_band(ref ldigits, ref lbase, rubberx1, rubbery1, oldrubberx2, oldrubbery2, false);
				}
			} // covar
			else if (p_lastb == Cmd.Move || p_lastb == Cmd.Copy)
			{
				int i;
				double dx;
				double dy;
				// With Shift held, the drag is limited to whichever axis moved further from the
				// starting point.
				if (Shift != 0)
				{
					Orthog(move_startx, move_starty, ref worldX, ref worldY);
				}
				// The offset is measured from the drag start, and each copy in tobjects is rebuilt
				// from its qq counterpart. Offsets therefore never pile up across move events.
				dx = worldX - move_startx;
				dy = worldY - move_starty;
				for (i = 1; i <= n_designated; i += 1)
				{
					int point = designated_list[i];
					PDElement dobject = tobjects[point];
					PDElement dpoint = qq[point];

					using (new UIUpdateSuppressor())
					{
						// In be_smart mode, the offset is multiplied by reflectx/reflecty of
						// md[point] for that element.
						if (be_smart)
						{
							dobject.SetOrigin(dpoint.OriginX + (dx * md[point].reflectx), dpoint.OriginY + (dy * md[point].reflecty));
							dobject.SetTerm(dpoint.TermX + (dx * md[point].reflectx), dpoint.TermY + (dy * md[point].reflecty));
						}
						else
						{
							dobject.SetOrigin(dpoint.OriginX + dx, dpoint.OriginY + dy);
							dobject.SetTerm(dpoint.TermX + dx, dpoint.TermY + dy);
						}
					}
					// SetOrigin and SetTerm run inside the suppressor's using block. The on-screen
					// position is refreshed only once afterwards.
					dobject.UpdateUIVariableLocation();

					// Communications among all the MVs must not depend on the
					// change-notification transition that goes on here.
					mf_wpf.Wpf_MouseMove_MoveVariableOrCaption(e, dpoint, dobject);
				}
			} // move, copy
			else if (p_lastb == Cmd.Observed)
			{
				// Unlike zoom, the observed box and the ellipse below follow the snapped position.
				mf_wpf.Wpf_MouseMove_DrawVariable(e);
				GlobalWorkX = worldX;
				GlobalWorkY = worldY;

				rx = (GlobalOriginX + GlobalWorkX) * 0.5;
				ry = (GlobalOriginY + GlobalWorkY) * 0.5;

				Draw_box(ref rx, ref ry, ref GlobalWorkX, ref GlobalWorkY, false);

			} // observed box
			else if (p_lastb == Cmd.Unobserved)
			{
				mf_wpf.Wpf_MouseMove_DrawVariable(e);
				GlobalWorkX = worldX;
				GlobalWorkY = worldY;
				rx = (GlobalOriginX + GlobalWorkX) * 0.5;
				ry = (GlobalOriginY + GlobalWorkY) * 0.5;
				Draw_ellipse(ref rx, ref ry, ref GlobalWorkX, ref GlobalWorkY);

			} // oval- unobserved
			else if (p_lastb == Cmd.Shape & CompareHighlightedObjectType(PDElementType.o_type_covar))
			{
				// modifying objects

				int point;
				if (n_designated > 0)
				{
					// Every designated element is repositioned and redrawn first, before the
					// curvature is worked out from the mouse.
					for (int cvIndex = 1; cvIndex <= n_designated; cvIndex++)
					{
						point = designated_list[cvIndex];
						qq[point].PositionACovariance();
						qq[point].UpdateUICovariance();
					}

					// When PositiveAngle is positive, every designated element has its sense
					// reversed, not only the highlighted one.
					if (qq[highlighted_object].PositiveAngle(worldX, worldY) > 0)
					{
						for (int h = 1; h <= n_designated; h += 1)
						{
							point = designated_list[h];
							Objects[point].Reverse_sense();
						}
					}
					qq[highlighted_object].Three_point(worldX, worldY);
					// Copies global_phi and global_curvature, as they stand after Three_point,
					// onto each designated covariance.
					for (int h = 1; h <= n_designated; h += 1)
					{
						point = designated_list[h];
						if (qq[point].o_type == PDElementType.o_type_covar)
						{
							qq[point].phi = global_phi;
							qq[point].Curvature = global_curvature;
						}
					}
				}
			} // covariance shape
			else if (p_lastb == Cmd.MoveP)
			{
				if (highlighted_object > 0)
				{
					PDElementType highlighted_object_type = qq[highlighted_object].o_type;
					// The position comes from the raw mouse point. It is applied only to
					// designated elements of the highlighted element's type and clamped to [0,1],
					// so 1.3 becomes 1 and -0.2 becomes 0.
					double visiblePosition = qq[highlighted_object].Value_position_from_mouse(startX, startY);

					for (int point = 1; point <= n_designated; point += 1)
					{
						int pointidx = designated_list[point];

						if (qq[pointidx].o_type == highlighted_object_type)
						{
							qq[pointidx].ParameterPosition = visiblePosition;

							if (qq[pointidx].ParameterPosition > 1.0)
							{
								qq[pointidx].ParameterPosition = 1;
							}
							if (qq[pointidx].ParameterPosition < 0.0)
							{
								qq[pointidx].ParameterPosition = 0;
							}
						}
					}
				}
			} // moveP
			else if (p_lastb == Cmd.Shape)
			{
				if (highlighted_object > 0)
				{
					// The drag offset is scaled by the shape factors and added to each matching
					// element's qq term. It is then adjusted against the tobjects origin, held a
					// minimum distance away by FixedUpTerm and normalized. Finally, connected
					// arrows are moved.
					double rez_dx = (worldX - move_startx) * shape_factorx;
					double rez_dy = (worldY - move_starty) * shape_factory;
					Pd.PDElementType oo = qq[highlighted_object].o_type;

					for (int point = 1; point <= n_designated; point += 1)
					{
						int pointidx = designated_list[point];

						if (qq[pointidx].o_type == oo)
						{
							double work_termx = qq[pointidx].TermX + rez_dx;
							double work_termy = qq[pointidx].TermY + rez_dy;
							Draw3.SquareOrGoldenOrigin(tobjects[pointidx].OriginX, tobjects[pointidx].OriginY, ref work_termx, ref work_termy);
							tobjects[pointidx].SetTerm(work_termx, work_termy);

							tobjects[pointidx].TermX = FixedUpTerm(tobjects[pointidx].TermX, tobjects[pointidx].OriginX);
							tobjects[pointidx].TermY = FixedUpTerm(tobjects[pointidx].TermY, tobjects[pointidx].OriginY);

							tobjects[pointidx].Normalize_object();

							mf_wpf.MoveConnectedArrowsAfterShape(qq[pointidx]);
						}
					}
				}
			} // shape
			else if (p_lastb == Cmd.Scroll)
			{
				if (scrolling)
				{
					// Scrolling works in scroll-viewer coordinates, not world ones. Subtracting
					// the delta makes the content follow the pointer. Resetting
					// move_startx/move_starty each time makes the delta incremental.
					var mv = e.GetPosition(mf_wpf.MyScrollViewer);
					var delta_x = mv.X - move_startx;
					var delta_y = mv.Y - move_starty;
					mf_wpf.MyScrollViewer.ScrollToHorizontalOffset(mf_wpf.MyScrollViewer.HorizontalOffset - delta_x);
					mf_wpf.MyScrollViewer.ScrollToVerticalOffset(mf_wpf.MyScrollViewer.VerticalOffset - delta_y);
					move_startx = mv.X;
					move_starty = mv.Y;
				}
			}

			PicturePD_MouseMove_Busy = false;
		} // PicturePD_MouseMove

		internal static double FixedUpTerm(double term, double origin)
		{
			// Keeps the term at least 8 units from the origin on the side it already lies. With
			// origin 100, a term of 104 becomes 108, 95 becomes 92 and 120 is unchanged. A term
			// equal to the origin becomes origin + 8.
			double gap = 8; // a gap of one pixel creeps. Gap of 7 creeps. Gap of 6 did not creep.

			if (term >= origin && (term - origin < gap))
			{
				return origin + gap;
			}
			else if (term < origin && (origin - term < gap))
			{
				return origin - gap;
			}
			else
			{
				return term;
			}
		}

		public static bool CompareHighlightedObjectType(PDElementType Otype)
		{
			// Returns false when nothing is highlighted, so callers can test a type without
			// checking highlighted_object for 0 first.
			if (highlighted_object == 0)
			{
				return false;
			}
			else
			{
				if (qq[highlighted_object].o_type == Otype)
				{
					return true;
				}
			}
			return false;
		} // CompareHighlightedObjectType

		private static void Orthog(double move_startx, double move_starty, ref double X, ref double Y)
		{
			// Compares squared distances and keeps the larger axis. From (0,0) to (10,3), Y is
			// reset to 0. On a tie, X is reset, which gives a vertical move.
			double dx = Math.Pow(X - move_startx, 2.0);
			double dy = Math.Pow(Y - move_starty, 2.0);

			if (dx > dy)
			{
				Y = move_starty;
			}
			else
			{
				X = move_startx;
			}
		} // Orthog

		// Marks the highlighted object as under inspection and shows its properties.
		public static void Mouseupdown_attribute()
		{
			// Clears the inspection flag on the previously inspected element, if its index is
			// valid, and then records the current highlight in FormerlyHO.
			if (IsValidObjectNumber(FormerlyHO))
			{
				qq[FormerlyHO].UnderInspection = false;
			}

			FormerlyHO = highlighted_object;

			if (IsValidObjectNumber(FormerlyHO))
			{
				qq[FormerlyHO].UnderInspection = true;
			}

			if (highlighted_object == 0)
			{
				ObjectPropertiesForm.ShowSelectedControls();
			}
			else
			{
				// The highlight is cleared before the properties are loaded; FormerlyHO still
				// holds that element's index.
				UnHighlightHighlightedObject();

				ObjectPropertiesForm.GetPropertiesFromObject(false);

				Form_Focus(ObjectPropertiesForm);
			}
		} // Mouseupdown_attribute

		public static void Mouseup_prettify_doitall()
		{
			// Survey runs first. When nothing ends up designated, the undo point and the prettify
			// pass are both skipped.
			Survey(PDElementType.o_type_note);

			if (n_designated > 0)
			{
				// One SaveDo before the loop lets a single undo step cover every designated
				// element.
				SaveDo();//For letting the user go back.

				for (int i = 1; i <= n_designated; i += 1)
				{
					int point = designated_list[i];
					Super_mouseup_prettify(point);
				}

			}
		} // Mouseup_prettify_doitall

		internal static void UnHighlightHighlightedObject()
		{
			if (highlighted_object != 0)
			{
				// The index is checked against NObjects before qq is touched. highlighted_object
				// is reset to 0 even when the index is out of range.
				if (highlighted_object <= NObjects)
				{
					qq[highlighted_object].IsHighlighted = false;
				}
				highlighted_object = 0;
			}
		}
	}
}
