/*
 * Handles mouse presses and releases on the path-diagram canvas and carries each editing command
 * from its start on mouse-down to its result on mouse-up. PicturePD_MouseDown reads the active
 * command, sets ADRAW.mouse_is_down and records the starting state: the press point, rubber-band
 * endpoints, per-element ok_to_pick flags, tobjects snapshots of designated elements and
 * PreMoveState coordinates. PicturePD_MouseUp0 reads that state back to zoom, move, resize, create
 * boxes and ellipses, draw or re-attach paths and covariances, or edit captions, and then restores
 * the command from LastButton. Draw_rubber_band and Draw_curvy_band hit-test the band's end
 * against pickable variables, and Make_white keeps at most one target variable marked with the "OK
 * as target" effect. All state lives in ADRAW globals, so a mouse-up only acts on what the
 * preceding mouse-down prepared.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using static System.Math;

namespace Zenrara;

internal static partial class MPicturePD
{
    #region Move Logic

    /// <summary>
    /// Raw coordinates of the latest mouse-up, stored before snapping and before any early return
    /// other than the event raise.
    /// </summary>
    private static double LastMouseupX;
    private static double LastMouseupY;
    /// <summary>
    /// Re-entrancy guard for Mouseup_title: it stays set while the modal title form is open, so a
    /// second title mouse-up in that time returns at once.
    /// </summary>
    private static bool mouseup_title_Busy;

    /// <summary>
    /// Returns true at once when the target's Value1 is null, empty or whitespace; otherwise the
    /// path-conflict form decides. Callers pass 1 when re-attaching the head of an existing path
    /// and 2 when drawing a new path.
    /// </summary>
    public static bool OkToDrawArrowTo(PDElement DepVariable, int MoveOrDraw)
    {
        if (string.IsNullOrWhiteSpace(DepVariable.Value1))
        {
            return true;
        }
        else
        {
            return ADRAW.frmPathConflict.OkToDrawArrowTo(MoveOrDraw, DepVariable);
        }            
    }

    public static void PicturePD_MouseUp(MouseButtons Button, int Shift, ref double X, ref double Y, MouseButtonEventArgs e)
    {
        // X and Y are passed by ref and may come back snapped. The WPF mouse-up notification on
        // the next line runs even when the inner handler returns early.
        PicturePD_MouseUp0(Button, Shift, ref X, ref Y, e);
        ADRAW.mf_wpf.Wpf_MouseUp();
    }

    /// <summary>
    /// Completes the command that PicturePD_MouseDown started. X and Y are snapped in place partway
    /// through, so the caller sees snapped values for most commands. Apart from the Zoom and
    /// running-lab exits, it ends by resetting p_lastb from LastButton.
    /// </summary>
    public static void PicturePD_MouseUp0(MouseButtons Button, int Shift, ref double X, ref double Y, MouseButtonEventArgs e)
    {
        // Subscribers get the raw coordinates before any state changes or snapping.
        Pd.RaiseMouseUp(Button, Shift, X, Y);

        LastMouseupX = X;
        LastMouseupY = Y;

        // While a lab is running, only Zoom, Scroll and MoveP are handled normally. Any other
        // release commits the highlighted object's parameter value (when one is highlighted) and
        // clears mouse_is_down.
        if (ADRAW.running_lab)
        {
            if (ADRAW.p_lastb != ADRAW.Cmd.Zoom && ADRAW.p_lastb != ADRAW.Cmd.Scroll && ADRAW.p_lastb != ADRAW.Cmd.MoveP)
            {
                if (ADRAW.highlighted_object > 0)
                {
                    MODULE2.Mouseup_parametervalue(ADRAW.highlighted_object);
                }

                ADRAW.mouse_is_down = false;
                return;
            }
        }

        // Ignores releases that had no matching left press. Mouse-down sets mouse_is_down only for
        // the left button, and only after its own running-lab check.
        if (!ADRAW.mouse_is_down)
            return;

        ADRAW.mouse_is_down = false;

        // Unsnapped copies of the release point, passed to Mouseup_title so it can pick an
        // existing caption under the pointer.
        double ux = X;
        double uy = Y;

        // Select command: toggles selection on the highlighted element with the lowest index and
        // stops. If nothing is highlighted, no selection changes before CheckAnyObjects runs.
        if (ADRAW.p_lastb == ADRAW.Cmd.Select_c)
        {
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.qq[i].IsHighlightedField)
                {
                    ADRAW.qq[i].IsSelected = !(ADRAW.qq[i].IsSelected);
                    break;
                }
            }

            MODULE2.CheckAnyObjects();
        }
        else
        {
            if (ADRAW.p_lastb == ADRAW.Cmd.Zoom)
            {
                // GlobalOrigin holds the press point recorded on mouse-down and GlobalWork the
                // drag point as it stands now. The origin is replaced by their midpoint before
                // normalizing.
                if (ADRAW.zbutton[8].Enabled)
                {
                    ADRAW.GlobalOriginX = (ADRAW.GlobalOriginX + ADRAW.GlobalWorkX) / 2;
                    ADRAW.GlobalOriginY = (ADRAW.GlobalOriginY + ADRAW.GlobalWorkY) / 2;
                    MPicturePD.Draw_stop();

                    Module1e.Normalize_coordinates(ref ADRAW.GlobalOriginX, ref ADRAW.GlobalOriginY, ref ADRAW.GlobalWorkX, ref ADRAW.GlobalWorkY);

                    double mtest;
                    double m0;
                    // Minimum drag size that counts as a zoom rectangle. With no snapping it is
                    // 0.000202; otherwise it is the snap unit plus 0.1 (a float literal, so about
                    // 0.35 for a snap unit of 0.25).
                    if (ADRAW.snap_unit == 0.0)
                    {
                        m0 = 0.000202;
                        mtest = m0;
                    }
                    else
                    {
                        m0 = ADRAW.snap_unit + 0.1f;
                        mtest = ADRAW.snap_unit + 0.1f;
                    }

                    // Both signed extents must be below the threshold for the release to count as
                    // a click. A drag that is large in either direction zooms.
                    if (ADRAW.GlobalWorkX - ADRAW.GlobalOriginX < m0 && ADRAW.GlobalWorkY - ADRAW.GlobalOriginY < mtest)
                    {
                        // this was meant as a click, not a ZoomToRectangle drag
                    }
                    else
                    {
                        // The first corner reflects the work point through the midpoint origin.
                        // For example, origin 5 and work 8 give 2, so the zoom spans 2 to 8 on
                        // that axis.
                        ADRAW.mf_wpf.Wpf_ZoomToRectangle(ADRAW.GlobalOriginX + ADRAW.GlobalOriginX - ADRAW.GlobalWorkX, ADRAW.GlobalOriginY + ADRAW.GlobalOriginY - ADRAW.GlobalWorkY, ADRAW.GlobalWorkX, ADRAW.GlobalWorkY);                        
                    }

                    // Zoom returns here, before p_lastb is reset from LastButton at the end of the
                    // method.
                    return;
                }
            }

            // Unsnapped copies are kept for the hit test when a new arrow is finished. Snap then
            // changes X and Y in place, and the caller's variables with them.
            double unsnapped_x = X;
            double unsnapped_y = Y;
            MODULE1.Snap(ref X, ref Y);

            // Move while a path is highlighted: the user dragged one end of the path. The
            // non-short-circuit & evaluates CompareHighlightedObjectType even when the command is
            // not Move.
            if (ADRAW.p_lastb == ADRAW.Cmd.Move & MPicturePD.CompareHighlightedObjectType(Pd.PDElementType.o_type_path))
            {
                double xout = default;
                double yout = default;

                // Hit-tests the band's last drawn end (oldrubber 2) against the pickable variables
                // chosen at mouse-down. It returns the target index or 0, and sets xout and yout
                // to the attachment point on the target's outline.
                int j = Draw_rubber_band(ref xout, ref yout, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.oldrubberx2, ADRAW.oldrubbery2);
                ADRAW.rubber_banding_now = false;
                MPicturePD.Draw_stop();

                if (j > 0)
                {
                    // Only a dragged head (forward drag) is checked for path conflicts. Dragging
                    // the tail skips the check.
                    if (!ADRAW.rubber_backwards)
                    {
                        if (!OkToDrawArrowTo(ADRAW.qq[j], 1))
                        {
                            j = 0;
                        }
                    }
                }

                // No valid target: the path's origin goes back to the value SavePreMoveState
                // recorded at mouse-down, and the path is re-laid between its original two
                // objects.
                if (j == 0)
                {
                    var h = ADRAW.qq[ADRAW.highlighted_object];
                    h.OriginX = ADRAW.PreMoveState[ADRAW.highlighted_object].originX;
                    h.OriginY = ADRAW.PreMoveState[ADRAW.highlighted_object].originY;
                    h.PositionAPath(ADRAW.Objects[h.Obj1], ADRAW.Objects[h.Obj2]);
                    h.UpdateUI();
                    h.IsHighlighted = false;
                }
                else
                {
                    // Valid target: SaveDo runs before any change, then a clone of the path is
                    // made with the moved end re-attached. A forward drag replaces Obj2 and
                    // Position2 (the head); a backward drag replaces Obj1 and Position1 (the
                    // tail).
                    MODULE1.SaveDo();
                    var new_path = new PDElement();
                    new_path.OpEquals(ADRAW.qq[ADRAW.highlighted_object]);
                    new_path.IsHighlightedField = false;

                    if (!ADRAW.rubber_backwards)
                    {
                        new_path.Obj2 = j;
                        new_path.Position2 = ADRAW.qq[j].Coordinates_to_vposition(xout, yout);
                    }
                    else
                    {
                        new_path.Obj1 = j;
                        new_path.Position1 = ADRAW.qq[j].Coordinates_to_vposition(xout, yout);
                    }

                    // The clone is added first and the old path deleted afterwards. The code then
                    // addresses the clone as the last element, qq[NObjects].
                    AddXObjectAndDiscardButRetainXTag(new_path);
                    ADRAW.qq[ADRAW.highlighted_object].Delete_object();
                    ADRAW.highlighted_object = 0;
                    ADRAW.qq[ADRAW.NObjects].PositionAnArrow();
                    // The clone's visual references are cleared before AddUI, so AddUI and
                    // UpdateUI build and refresh visuals for the new element itself.
                    ADRAW.qq[ADRAW.NObjects].ZeroTheVisualRepresentationReferences();
                    ADRAW.qq[ADRAW.NObjects].AddUI();
                    ADRAW.qq[ADRAW.NObjects].UpdateUI();
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Move & MPicturePD.CompareHighlightedObjectType(Pd.PDElementType.o_type_covar))
            {
                double xout = default;
                double yout = default;
                // Re-attaches a dragged covariance end. With rubber_backwards the endpoints are
                // passed in swapped order with reverse true, so in both cases the hit test runs at
                // oldrubber 2, the dragged end. Unlike paths, no conflict check follows.
                int j = ADRAW.rubber_backwards ? Draw_curvy_band(ref xout, ref yout, ADRAW.oldrubberx2, ADRAW.oldrubbery2, ADRAW.rubberx1, ADRAW.rubbery1, true) : Draw_curvy_band(ref xout, ref yout, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.oldrubberx2, ADRAW.oldrubbery2, false);
                ADRAW.rubber_banding_now = false;
                MPicturePD.Draw_stop();

                // No target: restore the origin from PreMoveState and re-lay the covariance
                // between its original objects.
                if (j == 0)
                {
                    var h = ADRAW.qq[ADRAW.highlighted_object];
                    h.OriginX = ADRAW.PreMoveState[ADRAW.highlighted_object].originX;
                    h.OriginY = ADRAW.PreMoveState[ADRAW.highlighted_object].originY;
                    h.PositionACovariance(ADRAW.Objects[h.Obj1], ADRAW.Objects[h.Obj2]);
                    h.UpdateUI();
                    h.IsHighlighted = false;
                }
                else
                {
                    // Same clone, re-attach, add-then-delete sequence as for paths.
                    MODULE1.SaveDo();
                    var new_covar = new PDElement();
                    new_covar.OpEquals(ADRAW.qq[ADRAW.highlighted_object]);
                    new_covar.IsHighlightedField = false;

                    if (!ADRAW.rubber_backwards)
                    {
                        new_covar.Obj2 = j;
                        new_covar.Position2 = ADRAW.qq[j].Coordinates_to_vposition(xout, yout);
                    }
                    else
                    {
                        new_covar.Obj1 = j;
                        new_covar.Position1 = ADRAW.qq[j].Coordinates_to_vposition(xout, yout);
                    }

                    AddXObjectAndDiscardButRetainXTag(new_covar);
                    ADRAW.qq[ADRAW.highlighted_object].Delete_object();
                    ADRAW.highlighted_object = 0;
                    // Covariance ends are symmetrized, using the drag direction, before the arrow
                    // is positioned.
                    ADRAW.qq[ADRAW.NObjects].Symmetrize_covariances(ADRAW.rubber_backwards);
                    ADRAW.qq[ADRAW.NObjects].PositionAnArrow();
                    ADRAW.qq[ADRAW.NObjects].ZeroTheVisualRepresentationReferences();
                    ADRAW.qq[ADRAW.NObjects].AddUI();
                    ADRAW.qq[ADRAW.NObjects].UpdateUI();
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Move)
            {
                // Plain Move of designated variables and captions. Nothing happens unless
                // mouse-down designated at least one element.
                if (ADRAW.n_designated > 0)
                {
                    MPicturePD.Draw_stop();

                    for (int i = 1, loopTo = ADRAW.n_designated; i <= loopTo; i++)
                    {
                        int k = ADRAW.designated_list[i];
                        // For a caption, an extra Draw_start/Draw_stop pair runs, which leaves
                        // drawing stopped as after the call above.
                        if (ADRAW.qq[k].o_type == Pd.PDElementType.o_type_title)
                        {
                            MPicturePD.Draw_start();
                            MPicturePD.Draw_stop();

                        }

                        // tobjects[k] is the working copy that mouse-down filled from qq[k]; it is
                        // copied back into qq[k] here. The highlight flag is saved and reapplied
                        // so the copy does not change it.
                        var wasHighlighted = ADRAW.qq[k].IsHighlightedField;
                        ADRAW.qq[k].OpEquals(ADRAW.tobjects[k]);
                        ADRAW.qq[k].IsHighlighted = wasHighlighted;

                        // since this object has been drag-moved, do not let the
                        // UI system move it until the mouse is released
                        ADRAW.qq[k].FreezeSizeAndLocation();
                        Module1e.Normalize_object_snap(ADRAW.qq[k]);
                    }

                    // This normalization of latents is intended to solve the problem
                    // of unnormalized "latent" status when drawing paths.
                    if (ADRAW.be_smart)
                    {
                        // For each designated indicator whose latent variable still has a nonzero
                        // latent mark, that latent is prettified once and its mark set to 0.
                        // Clearing the mark keeps a latent shared by several designated indicators
                        // from being handled twice.
                        for (int latent_search = 1, loopTo1 = ADRAW.n_designated; latent_search <= loopTo1; latent_search++)
                        {
                            int i = ADRAW.designated_list[latent_search];
                            int j = ADRAW.md[i].indicator_for_latent;
                            if (j > 0)
                            {
                                if (ADRAW.md[j].latent > 0)
                                {
                                    Module1d.Mouseup_prettify(j);
                                    ADRAW.md[j].latent = 0;
                                }
                            }
                        }
                    }

                    // Every covariance in the diagram is repositioned, not only those attached to
                    // moved elements.
                    foreach (var thisqq in ADRAW.Objects)
                    {
                        if (thisqq.o_type == Pd.PDElementType.o_type_covar)
                            thisqq.PositionACovariance();
                    }
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Observed | ADRAW.p_lastb == ADRAW.Cmd.Unobserved)
            {
                // A drag counts as sweeping a size only when it exceeds 0.1 inch in both
                // directions. A sweep also becomes the remembered default size for the next
                // click-created box or ellipse.
                bool DrawWidthAndHeight = Abs(ADRAW.GlobalOriginX - ADRAW.GlobalWorkX) > MODULE2.PixelsFromInches(0.1) && Abs(ADRAW.GlobalOriginY - ADRAW.GlobalWorkY) > MODULE2.PixelsFromInches(0.1);

                if (DrawWidthAndHeight)
                {
                    if (ADRAW.p_lastb == ADRAW.Cmd.Observed)
                    {
                        Persist.BoxWidth = Abs(ADRAW.GlobalOriginX - ADRAW.GlobalWorkX);
                        Persist.BoxHeight = Abs(ADRAW.GlobalOriginY - ADRAW.GlobalWorkY);
                    }
                    else
                    {
                        Persist.EllipseWidth = Abs(ADRAW.GlobalOriginX - ADRAW.GlobalWorkX);
                        Persist.EllipseHeight = Abs(ADRAW.GlobalOriginY - ADRAW.GlobalWorkY);
                    }
                }
                else
                {
                    // A short click on an existing variable creates nothing. DrawWidthAndHeight
                    // stays false and only the cleanup below runs.
                    if (CHitTester.IsVariableUnderMouse(new Point(ADRAW.GlobalOriginX, ADRAW.GlobalOriginY)))
                    {
                        // Caller is CHANGING OR DELETING THE VARIABLE
                    }
                    else
                    {
                        // Caller is CREATING A NEW VARIABLE AND IS SWEEPING OUT WIDTH AND HEIGHT
                        if (ADRAW.p_lastb == ADRAW.Cmd.Observed)
                        {
                            // A click on empty canvas builds a default-size shape centered on the
                            // click. The work corner must be computed before the origin is
                            // shifted, since it reads the unshifted origin. Example: BoxWidth 1.0
                            // at x = 3 gives 2.5 to 3.5.
                            ADRAW.GlobalWorkX = ADRAW.GlobalOriginX + Persist.BoxWidth * 0.5;
                            ADRAW.GlobalWorkY = ADRAW.GlobalOriginY + Persist.BoxHeight * 0.5;
                            ADRAW.GlobalOriginX -= Persist.BoxWidth * 0.5;
                            ADRAW.GlobalOriginY -= Persist.BoxHeight * 0.5;
                        }
                        else
                        {
                            ADRAW.GlobalWorkX = ADRAW.GlobalOriginX + Persist.EllipseWidth * 0.5;
                            ADRAW.GlobalWorkY = ADRAW.GlobalOriginY + Persist.EllipseHeight * 0.5;
                            ADRAW.GlobalOriginX -= Persist.EllipseWidth * 0.5;
                            ADRAW.GlobalOriginY -= Persist.EllipseHeight * 0.5;
                        }

                        DrawWidthAndHeight = true;
                    }
                }

                if (!DrawWidthAndHeight)
                {
                    // Reached only for a click on an existing variable. Draw_box or Draw_ellipse
                    // is called with the current coordinates, drawing stops, and no element is
                    // created.
                    if (ADRAW.p_lastb == ADRAW.Cmd.Observed)
                        Draw3.Draw_box(ref ADRAW.GlobalOriginX, ref ADRAW.GlobalOriginY, ref ADRAW.GlobalWorkX, ref ADRAW.GlobalWorkY, false);
                    else
                        Draw3.Draw_ellipse(ref ADRAW.GlobalOriginX, ref ADRAW.GlobalOriginY, ref ADRAW.GlobalWorkX, ref ADRAW.GlobalWorkY);
                    
                    MPicturePD.Draw_stop();
                }
                else
                {
                    // The origin becomes the midpoint of the two corners (2 and 4 give 3) before
                    // snapping and normalization. The new element stores it as its origin and the
                    // work corner as its term.
                    ADRAW.GlobalOriginX = (ADRAW.GlobalOriginX + ADRAW.GlobalWorkX) / 2;
                    ADRAW.GlobalOriginY = (ADRAW.GlobalOriginY + ADRAW.GlobalWorkY) / 2;

                    Pd.PDElementType draw_type = default;

                    if (ADRAW.p_lastb == ADRAW.Cmd.Observed)
                    {
                        Module1e.Normalize_coordinates_snap(ref ADRAW.GlobalOriginX, ref ADRAW.GlobalOriginY, ref ADRAW.GlobalWorkX, ref ADRAW.GlobalWorkY);
                        draw_type = Pd.PDElementType.o_type_rect;
                    }
                    else if (ADRAW.p_lastb == ADRAW.Cmd.Unobserved | ADRAW.p_lastb == ADRAW.Cmd.Indicator)
                    {
                        Module1e.Normalize_coordinates_snap(ref ADRAW.GlobalOriginX, ref ADRAW.GlobalOriginY, ref ADRAW.GlobalWorkX, ref ADRAW.GlobalWorkY);
                        draw_type = Pd.PDElementType.o_type_ellipse;
                    }

                    // The element's visuals are built and frozen before SaveDo runs. After it is
                    // appended, the last element, qq[NObjects], becomes the highlighted object.
                    var th = Module1d.NewXObject(draw_type);
                    th.OriginX = ADRAW.GlobalOriginX;
                    th.OriginY = ADRAW.GlobalOriginY;
                    th.TermX = ADRAW.GlobalWorkX;
                    th.TermY = ADRAW.GlobalWorkY;
                    th.NameOrCaption = "";
                    th.FreezeSizeAndLocation();
                    th.AddUI();
                    th.UpdateUI();
                    MPicturePD.Draw_stop();
                    MODULE1.SaveDo();
                    th.AddXObjectAndDiscard();
                    Module1e.New_highlighted_object(ADRAW.NObjects);
                }

                // Clears the Shift state recorded on mouse-down for shape sweeps.
                ADRAW.global_shift = 0;
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Shape & MPicturePD.CompareHighlightedObjectType(Pd.PDElementType.o_type_covar))
            {
                // Reshaping a highlighted covariance only needs drawing stopped here.
                MPicturePD.Draw_stop();
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Shape)
            {
                // Commits a resize. Each designated element of the same type as the highlighted
                // one takes its working copy from tobjects, keeps its highlight state, is frozen
                // against UI-driven layout and is normalized.
                if (ADRAW.highlighted_object > 0)
                {
                    MPicturePD.Draw_stop();
                    ADRAW.global_shift = 0;
                    var shape_type = ADRAW.qq[ADRAW.highlighted_object].o_type;

                    for (int i = 1, loopTo2 = ADRAW.n_designated; i <= loopTo2; i++)
                    {
                        var k = ADRAW.designated_list[i];
                        if (ADRAW.qq[k].o_type == shape_type)
                        {
                            var wasHighlighted = ADRAW.qq[k].IsHighlightedField;
                            ADRAW.qq[k].OpEquals(ADRAW.tobjects[k]);
                            ADRAW.qq[k].FreezeSizeAndLocation();
                            ADRAW.qq[k].IsHighlighted = wasHighlighted;
                            ADRAW.qq[k].Normalize_object();
                        }
                    }
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Pretty)
            {
                MPicturePD.Mouseup_prettify_doitall();
            }
            else if (ADRAW.zbutton[85].State != 1)
            {
                MPicturePD.Mouseupdown_attribute();
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Erase_c)
            {
                // The highlight is cleared before deleting, so the index stays 0 afterwards. With
                // nothing highlighted, no undo state is saved and nothing is deleted.
                int i = ADRAW.highlighted_object;
                ADRAW.highlighted_object = 0;

                if (i > 0)
                {
                    MODULE1.SaveDo();
                    ADRAW.qq[i].Delete_object();
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.MoveP)
            {
                if (ADRAW.highlighted_object > 0)
                {
                    MPicturePD.Draw_stop();
                }
                // Parameter labels of every element are refreshed after a parameter move, whether
                // or not anything was highlighted.
                foreach (var thisqq in ADRAW.Objects)
                {
                    thisqq.UpdateUIParameters();
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Copy)
            {
                // Copy uses the snapped release point.
                Module1b.Do_copy(X, Y);
            }
            else if ((ADRAW.p_lastb == ADRAW.Cmd.Path | ADRAW.p_lastb == ADRAW.Cmd.Covar) && ADRAW.drawnow)
            {
                double px = 0;
                double py = 0;
                // Finishes drawing a new arrow from the source chosen at mouse-down. It hit-tests
                // at the band's last drawn end; paths use the straight band and covariances the
                // curved one.
                int j = ADRAW.p_lastb == ADRAW.Cmd.Path ? Draw_rubber_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.oldrubberx2, ADRAW.oldrubbery2) : Draw_curvy_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.oldrubberx2, ADRAW.oldrubbery2, false);
                ADRAW.rubber_banding_now = false;
                // Passing NObjects + 1 tells Make_white to clear the target highlight effect.
                Make_white(ADRAW.NObjects + 1);
                MPicturePD.Draw_stop();

                if (j > 0)
                {
                    if (ADRAW.p_lastb == ADRAW.Cmd.Path)
                    {
                        // Only new paths are checked for conflicts, using mode 2.
                        if (!OkToDrawArrowTo(ADRAW.qq[j], 2))
                        {
                            j = 0;
                        }
                    }
                }

                if (j > 0)
                {
                    var k = ADRAW.qq[ADRAW.selected_object].o_type;

                    // The source must be a variable. A fresh hit test at the unsnapped release
                    // point then picks the first pickable variable, other than the source, that is
                    // under the pointer.
                    if (k == Pd.PDElementType.o_type_rect || k == Pd.PDElementType.o_type_ellipse)
                    {
                        CHitTester.MakeHitList(unsnapped_x, unsnapped_y);

                        for (int i = 1, loopTo3 = ADRAW.NObjects; i <= loopTo3; i++)
                        {
                            k = ADRAW.qq[i].o_type;

                            if (k == Pd.PDElementType.o_type_rect || k == Pd.PDElementType.o_type_ellipse)
                            {
                                if (ADRAW.qq[i].Picked() && ADRAW.md[i].ok_to_pick)
                                {
                                    if (ADRAW.selected_object != i)
                                    {
                                        PDElement copycc;

                                        if (ADRAW.p_lastb == ADRAW.Cmd.Path)
                                        {
                                            copycc = Module1d.NewXObject(Pd.PDElementType.o_type_path);
                                        }
                                        else
                                        {
                                            copycc = Module1d.NewXObject(Pd.PDElementType.o_type_covar);
                                            copycc.phi = ADRAW.global_phi;
                                            copycc.Curvature = ADRAW.global_curvature;
                                        }

                                        // Position2 is computed on qq[j], the element the band
                                        // found, while Obj2 is element i from the fresh hit test.
                                        // Both ends store positions relative to their objects.
                                        copycc.Position1 = ADRAW.qq[ADRAW.selected_object].Coordinates_to_vposition(ADRAW.rubberx1, ADRAW.rubbery1);
                                        copycc.Position2 = ADRAW.qq[j].Coordinates_to_vposition(px, py);
                                        copycc.Obj1 = ADRAW.selected_object;
                                        copycc.Obj2 = i;

                                        if (ADRAW.p_lastb == ADRAW.Cmd.Path)
                                        {
                                            // no additional information need be defined
                                        }
                                        else
                                        {
                                            // A covariance also starts from the current global phi
                                            // and curvature, is initialized from the band's start
                                            // and end points, and has its ends symmetrized.
                                            copycc.Initialize_covar(ADRAW.rubberx1, ADRAW.rubbery1, px, py);
                                            copycc.Symmetrize_covariances(ADRAW.rubber_backwards);
                                        }

                                        // SaveDo runs before the add. The new arrow is then the
                                        // last element and is laid out between its two objects.
                                        MODULE1.SaveDo();
                                        copycc.AddArrowCovAndDiscard();
                                        var newCopycc = ADRAW.qq[ADRAW.NObjects];
                                        {
                                            PDElement withBlock2 = newCopycc;
                                            if (ADRAW.p_lastb == ADRAW.Cmd.Path)
                                            {
                                                withBlock2.PositionAPath(ADRAW.qq[withBlock2.Obj1], ADRAW.qq[withBlock2.Obj2]);
                                            }
                                            else
                                            {
                                                withBlock2.PositionACovariance(ADRAW.qq[withBlock2.Obj1], ADRAW.qq[withBlock2.Obj2]);
                                            }
                                        }

                                        newCopycc.UpdateUI();
                                        break;
                                    }
                                }                                
                            }
                        }

                        // Only this branch clears the source. If no target was found, or the
                        // source is not a variable, selected_object keeps its value.
                        ADRAW.selected_object = 0;
                    }
                }

                {
                    var withBlock = ADRAW.mf_wpf;
                    // Any rubber bands left on the canvas are removed, whether or not an arrow was
                    // created.
                    withBlock.DiscardAnyRubberBands();
                }
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Scroll)
            {
                // Ends scrolling and shows the IME status again, which was hidden at mouse-down.
                IMEStatus.ShowImeStatus();
                ADRAW.scrolling = false;
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Title)
            {
                // The unsnapped point is used to find an existing caption, and the snapped point
                // to place a new one.
                Mouseup_title(ux, uy, X, Y);
            }

            // Restores the command from the toolbar's last button, so a temporary command set on
            // mouse-down does not persist.
            ADRAW.p_lastb = ADRAW.LastButton;
        }
    }

    /// <summary>
    /// Adds the element to the diagram and then puts back the xTag it had before the call. Any
    /// change AddXObjectAndDiscard makes to xTag is undone on the same object.
    /// </summary>
    public static void AddXObjectAndDiscardButRetainXTag(PDElement th)
    {
        var savedTag = th.xTag;
        th.AddXObjectAndDiscard();
        th.xTag = savedTag;
    }

    /// <summary>
    /// Copies the properties ticked on DragPropertiesForm from source to target, each group only
    /// for compatible type pairs. Size needs two variables; location and name font need two named
    /// elements (variable or caption); a caption can only come from a caption. Parameters, pen and
    /// border settings exclude captions, and curvature needs two covariances. Visibility is copied
    /// for any pair. Arrows attached to the target are re-laid only when its size or location
    /// changed.
    /// </summary>
    public static void DragPropertiesForOneElement(PDElement ThTarget, PDElement ThSource)
    {
        Pd.PDElementType tTargetType = ThTarget.o_type;
        Pd.PDElementType tSourceType = ThSource.o_type;

        bool targetIsRectOrEllipse = (tTargetType == Pd.PDElementType.o_type_ellipse || tTargetType == Pd.PDElementType.o_type_rect);
        bool sourceIsRectOrEllipse = (tSourceType == Pd.PDElementType.o_type_ellipse || tSourceType == Pd.PDElementType.o_type_rect);
        bool targetIsThingWithName = tTargetType == Pd.PDElementType.o_type_ellipse || tTargetType == Pd.PDElementType.o_type_rect || tTargetType == Pd.PDElementType.o_type_title;
        bool sourceIsThingWithName = tSourceType == Pd.PDElementType.o_type_ellipse || tSourceType == Pd.PDElementType.o_type_rect || tSourceType == Pd.PDElementType.o_type_title;
        bool targetIsTitle = tTargetType == Pd.PDElementType.o_type_title;
        bool sourceIsTitle = tSourceType == Pd.PDElementType.o_type_title;
        bool titleTitle = targetIsTitle && sourceIsTitle;
        bool notTitleNotTitle = !targetIsTitle && !sourceIsTitle;

        {
            var withBlock = ThTarget;

            bool hasSizeAndLocation = false;
         
            if (targetIsRectOrEllipse && sourceIsRectOrEllipse)
            {
                if (ADRAW.DragPropertiesForm.chkHeight.CheckState == CheckState.Checked)
                {
                    // Height is applied from the target's own origin. Example: target OriginY 10
                    // and source 20 to 35 give target TermY 25.
                    withBlock.TermY = withBlock.OriginY + (ThSource.TermY - ThSource.OriginY);
                    ThSource.FreezeSizeAndLocation();
                    withBlock.FreezeSizeAndLocation();
                    hasSizeAndLocation = true;
                }

                if (ADRAW.DragPropertiesForm.chkWidth.CheckState == CheckState.Checked)
                {
                    withBlock.TermX = withBlock.OriginX + (ThSource.TermX - ThSource.OriginX);
                    ThSource.FreezeSizeAndLocation();
                    withBlock.FreezeSizeAndLocation();
                    hasSizeAndLocation = true;
                }
            }

            if (targetIsThingWithName && sourceIsThingWithName)
            {
                if (ADRAW.DragPropertiesForm.chkXCoordinate.CheckState == CheckState.Checked)
                {
                    // Moves the target while keeping its width. Example: target 10 to 14 and
                    // source origin 30 give 30 to 34.
                    double OldWidth = withBlock.TermX - withBlock.OriginX;
                    withBlock.OriginX = ThSource.OriginX;
                    withBlock.TermX = withBlock.OriginX + OldWidth;
                    ThSource.FreezeSizeAndLocation();
                    withBlock.FreezeSizeAndLocation();
                    hasSizeAndLocation = true;
                }

                if (ADRAW.DragPropertiesForm.chkYCoordinate.CheckState == CheckState.Checked)
                {
                    double OldHeight = withBlock.TermY - withBlock.OriginY;
                    withBlock.OriginY = ThSource.OriginY;
                    withBlock.TermY = withBlock.OriginY + OldHeight;
                    ThSource.FreezeSizeAndLocation();
                    withBlock.FreezeSizeAndLocation();
                    hasSizeAndLocation = true;
                }

                if (ADRAW.DragPropertiesForm.chkFont.CheckState == CheckState.Checked)
                {
                    withBlock.NameFontSize = ThSource.NameFontSize;
                    withBlock.NameFontBold = ThSource.NameFontBold;
                    withBlock.NameFontItalic = ThSource.NameFontItalic;
                }
            }

            if (titleTitle)
            {
                // Between two captions the text is copied directly.
                if (ADRAW.DragPropertiesForm.chkName.CheckState == CheckState.Checked)
                {
                    withBlock.NameOrCaption = ThSource.NameOrCaption;
                }
            }

            if (targetIsRectOrEllipse && sourceIsRectOrEllipse)
            {
                if (ADRAW.DragPropertiesForm.chkName.CheckState == CheckState.Checked)
                {
                    // Between variables, names are copied only while the output diagram is not
                    // shown, and output controls are invalidated afterwards.
                    if (!GRAPHOUT.ShowingOutputPD())
                    {
                        withBlock.NameOrCaption = ThSource.NameOrCaption;
                        GRAPHOUT.InvalidateAllOutputControls();
                    }
                }
            }

            // Parameter constraints and parameter position need the same non-caption type on both
            // sides. Constraints are also blocked while the output diagram is shown.
            if (tTargetType == tSourceType && tTargetType != Pd.PDElementType.o_type_title)
            {
                if (ADRAW.DragPropertiesForm.chkParameterConstraints.CheckState == CheckState.Checked)
                {
                    if (!GRAPHOUT.ShowingOutputPD())
                    {
                        withBlock.Value1 = ThSource.Value1;
                        withBlock.Value2 = ThSource.Value2;
                        GRAPHOUT.InvalidateAllOutputControls();
                    }
                }

                if (ADRAW.DragPropertiesForm.chkParameterPosition.CheckState == CheckState.Checked)
                {
                    withBlock.ParameterPosition = ThSource.ParameterPosition;
                }
            }

            if (notTitleNotTitle)
            {
                if (ADRAW.DragPropertiesForm.chkParameterFont.CheckState == CheckState.Checked)
                {
                    withBlock.ParameterFontSize = ThSource.ParameterFontSize;
                    withBlock.ParameterFontBold = ThSource.ParameterFontBold;
                    withBlock.ParameterFontItalic = ThSource.ParameterFontItalic;
                }

                if (ADRAW.DragPropertiesForm.chkPenwidth.CheckState == CheckState.Checked)
                {
                    withBlock.PenWidth = ThSource.PenWidth;
                }
            }
                
            if (tTargetType == Pd.PDElementType.o_type_covar && tSourceType == Pd.PDElementType.o_type_covar)
            {
                if (ADRAW.DragPropertiesForm.chkCurvature.CheckState == CheckState.Checked)
                {
                    withBlock.Curvature = ThSource.Curvature;
                }
            }

            // Color groups depend on the pair. Fill colors need two variables, border and
            // parameter colors need two non-captions, and name color needs two named elements.
            if (ADRAW.DragPropertiesForm.chkColors.CheckState == CheckState.Checked)
            {
                if (targetIsRectOrEllipse && sourceIsRectOrEllipse)
                {
                    withBlock.FillColor = ThSource.FillColor;
                    withBlock.FillColor2 = ThSource.FillColor2;
                    withBlock.UnusedTransparency = ThSource.UnusedTransparency;
                }

                if (notTitleNotTitle)
                {
                    withBlock.BorderColor = ThSource.BorderColor;
                    withBlock.BorderColor2 = ThSource.BorderColor2;
                    withBlock.ParameterColor = ThSource.ParameterColor;
                }

                if (targetIsThingWithName && sourceIsThingWithName)
                {
                    withBlock.NameColor = ThSource.NameColor;
                }
            }

            // Visibility flags are copied whatever the two types are.
            if (ADRAW.DragPropertiesForm.chkVisibility.CheckState == CheckState.Checked)
            {
                withBlock.InvisiblePicture = ThSource.InvisiblePicture;
                withBlock.InvisibleName = ThSource.InvisibleName;
                withBlock.InvisibleParameters = ThSource.InvisibleParameters;
            }

            if (hasSizeAndLocation)
            {
                withBlock.RepositionConnectedArrows();
            }

            withBlock.UpdateUI();
        }
    }

    /// <summary>
    /// Hit-tests one end of a curved band: X2,Y2, or X1,Y1 when reverse is true. The first pickable
    /// variable in index order that is under that point wins, and xout/yout receive the point on
    /// its outline computed from that end alone. The result comes from Make_white, so no hit
    /// returns 0 and clears the target effect.
    /// </summary>
    public static int Draw_curvy_band(ref double xout, ref double yout, double X1, double Y1, double X2, double Y2, bool reverse)
    {
        double X2_reduced = X2;                                  // actual last x coordinate of rubber band
        double Y2_reduced = Y2;                                  // actual last y coordinate of rubber band

        if (reverse)
        {
            X2_reduced = X1;
            Y2_reduced = Y1;
        }

        CHitTester.MakeHitList(X2_reduced, Y2_reduced);

        int i = 1;
        // i is declared outside the loop, so after a full scan with no hit it equals NObjects + 1,
        // the value Make_white treats as no target.
        for (; i <= ADRAW.NObjects; i++)
        {
            var T = ADRAW.qq[i];

            if (ADRAW.md[i].ok_to_pick)
            {
                if (T.o_type == Pd.PDElementType.o_type_rect)
                {
                    if (T.Picked())
                    {
                        T.Rect_point(ref xout, ref yout, X2_reduced, Y2_reduced);
                        break;
                    }
                }
                else if (T.o_type == Pd.PDElementType.o_type_ellipse)
                {
                    if (T.Picked())
                    {
                        T.Ellipse_point(ref xout, ref yout, X2_reduced, Y2_reduced);
                        break;
                    }
                }
            }
        }

        return Make_white(i);
    }

    /// <summary>
    /// Tracks the single element shown with the OK-as-target effect in ADRAW.whited_object.
    /// NObjects + 1 means none: any effect is removed, whited_object becomes 0 and 0 is returned.
    /// Any other i becomes the whited element and is returned. Example: whited 3, then
    /// Make_white(5) clears 3, marks 5 and returns 5. The effect is set or cleared on UIPicture
    /// only when UIParameters is not null.
    /// </summary>
    public static int Make_white(int i)
    {
        int position;
        if (i == ADRAW.NObjects + 1)
        {
            // Returning 0 is how callers learn that the band ended over no valid target.
            position = 0;

            if (ADRAW.whited_object > 0)
            {
                if (ADRAW.qq[ADRAW.whited_object].UIParameters is not null)
                {
                    ADRAW.qq[ADRAW.whited_object].UIPicture.Effect = null;
                }

                ADRAW.whited_object = 0;
            }
        }
        else
        {
            position = i;

            if (ADRAW.whited_object == 0)                                 //foolproofing: ignore requests to remake the previous white object
            {
                ADRAW.whited_object = i;
            }
            else
            {
                // Switching targets removes the effect from the previous element before the new
                // index is recorded.
                if (ADRAW.whited_object != i)
                {
                    if (ADRAW.qq[ADRAW.whited_object].UIParameters is not null)
                    {
                        ADRAW.qq[ADRAW.whited_object].UIPicture.Effect = null;
                    }

                    ADRAW.whited_object = i;
                }
            }

            // This runs for both a new and an unchanged target, so the effect is re-applied every
            // time the band passes over the same element.
            if (ADRAW.qq[ADRAW.whited_object].UIParameters is not null)
            {
                ADRAW.qq[ADRAW.whited_object].UIPicture.Effect = PDElement.EffectOkAsTarget;
            }
        }

        return position;
    }
    
    public static int Draw_rubber_band(ref double xout, ref double yout, double X1, double Y1, double X2, double Y2)
    {
        // Function returns the variable number across which a rubber band from
        // X1,Y1 to X2,Y2 stretches, or more precisely, returns the variable
        // number between X2,Y2 and the furthest variable from it for which
        // the rectangle from X1,Y1 to point(T) forms a well-drawing directed graph.

        CHitTester.MakeHitList(X2, Y2);
        int j = 1;                                   // loop counter

        // Scans in index order, so the lowest-indexed pickable variable under X2,Y2 wins. Unlike
        // the curved band, the attachment point depends on both ends. A scan with no hit ends with
        // j = NObjects + 1, which Make_white maps to 0.
        for (; j <= ADRAW.NObjects; j++)
        {
            var T = ADRAW.qq[j];

            if (ADRAW.md[j].ok_to_pick)
            {
                if (T.o_type == Pd.PDElementType.o_type_rect)
                {
                    if (T.Picked())
                    {
                        T.Rect_arbitrary_point(ref xout, ref yout, X1, Y1, X2, Y2);
                        break;
                    }
                }
                else if (T.o_type == Pd.PDElementType.o_type_ellipse)
                {
                    if (T.Picked())
                    {
                        T.Ellipse_arbitrary_point(ref xout, ref yout, X1, Y1, X2, Y2);
                        break;
                    }
                }
            }
        }

        return Make_white(j);
    }

    /// <summary>
    /// Returns the index of the element under the point, or 0 when nothing is hit. The
    /// label/parameter/other kind reported through h is not used.
    /// </summary>
    public static int Kpicked2(double X, double Y)              // Function that returns variable number given mouse position.
    {
        CHitTester.LabelParameterOther h = CHitTester.LabelParameterOther.Other;

        PDElement PD = CHitTester.GetPDElementByPosition(new Point(X, Y), ref h);

        if (PD is not null)
        {
            return PD.MyIndex;
        }
        else
        {
                 return 0;
        }
    }

    public static void Mouseup_title(double ux, double uy, double X, double Y)
    {
        // The flag is cleared only at the end of this method, so any mouse-up on the Title command
        // that arrives while it runs returns immediately.
        if (mouseup_title_Busy)
        {
            return;
        }

        mouseup_title_Busy = true;

        // Inside a model with no caption highlighted, no dialog opens. Only the final button pop
        // and blank-caption cleanup run.
        if (ADRAW.gCurrentModel > 0 && (ADRAW.highlighted_object == 0 || ADRAW.qq[ADRAW.highlighted_object].o_type != Pd.PDElementType.o_type_title))
        {
            // Caller is:  (a) buried in a model and (b) has not selected an existing text (caption)
        }
        else
        {
            // SaveDo runs before the dialog, even if it is cancelled. The form is created once and
            // reused, and its controls are reset each time to center-on-page and the default
            // caption font.
            MODULE1.SaveDo();
            ADRAW.OldFtitle = "";
            int title_index = 0;

            if (ADRAW.titleform is null)
            {
                ADRAW.titleform = new Formclass_titleform();
            }

            ADRAW.titleform.OptionHPosition_CenterOnPage.Checked = true;
            ADRAW.titlef_fontsize = ADRAW.default_tp_fontsize;

            // Bold and italic are stored as integers; any nonzero value counts as set.
            if (ADRAW.default_tp_fontbold != 0)
            {
                ADRAW.titleform.check_bold.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.titleform.check_bold.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.default_tp_fontitalic != 0)
            {
                ADRAW.titleform.Check_italic.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.titleform.Check_italic.CheckState = CheckState.Unchecked;
            }

            // The highlighted element is preferred. Only when nothing is highlighted is the
            // element under the unsnapped click used.
            int whyt = ADRAW.highlighted_object;

            if (whyt == 0)
            {
                whyt = Kpicked2(ux, uy);
            }

            if (whyt > 0)
            {
                PDElement wh = ADRAW.qq[whyt];

                // Editing an existing caption: its text, position, font size, bold and italic fill
                // the form. title_index records which element to overwrite afterwards.
                if (wh.o_type == Pd.PDElementType.o_type_title)
                {
                    {
                        var withBlock = wh;
                        ADRAW.OldFtitle = withBlock.NameOrCaption;
                        title_index = whyt;

                        // Only values 0 to 3 are mapped to a radio button. Any other value leaves
                        // center-on-page checked. Both sides of the & are evaluated.
                        if (withBlock.TitlePosition >= 0 & System.Convert.ToInt32(withBlock.TitlePosition) <= 3)
                        {
                        switch (withBlock.TitlePosition)
                        {
                            case PDElement.TitlePositionEnum.Centered:
                                {
                                    ADRAW.titleform.OptionHPosition_Center.Checked = true;
                                    break;
                                }

                            case PDElement.TitlePositionEnum.Left:
                                {
                                    ADRAW.titleform.OptionHPosition_Left.Checked = true;
                                    break;
                                }

                            case PDElement.TitlePositionEnum.Right:
                                {
                                    ADRAW.titleform.OptionHPosition_Right.Checked = true;
                                    break;
                                }

                            case PDElement.TitlePositionEnum.CenteredOnPage:
                                {
                                    ADRAW.titleform.OptionHPosition_CenterOnPage.Checked = true;
                                    break;
                                }
                        }
                        }

                        ADRAW.titlef_fontsize = withBlock.NameFontSize;

                        if (withBlock.NameFontBold != 0)
                        {
                            ADRAW.titleform.check_bold.CheckState = CheckState.Checked;
                        }
                        else
                        {
                            ADRAW.titleform.check_bold.CheckState = CheckState.Unchecked;
                        }

                        if (withBlock.NameFontItalic != 0)
                        {
                            ADRAW.titleform.Check_italic.CheckState = CheckState.Checked;
                        }
                        else
                        {
                            ADRAW.titleform.Check_italic.CheckState = CheckState.Unchecked;
                        }
                    }
                }
            }

            // The caption text and font size are exchanged through ADRAW.OldFtitle and
            // ADRAW.titlef_fontsize, which are read back after the dialog. The highlight is
            // removed before the form is shown.
            ADRAW.Ftitle_initialization_flag = true;
            PDElement th = null;

            if (MODULE2.Unhighlight_all_and_show_form(ADRAW.titleform) == DialogResult.OK)
            {
                // UI updates are suppressed while the element's fields are set, then AddUI and
                // UpdateUI run after the block ends.
                using (new UIUpdateSuppressor())
                {
                    if (title_index > 0)
                    {
                        // An existing caption is edited through a copy made from it. A new caption
                        // takes its horizontal position from the first checked option and its
                        // origin from the snapped click.
                        th = Module1d.NewXObjectWith(ADRAW.qq[title_index]);
                    }
                    else
                    {
                        th = Module1d.NewXObject(Pd.PDElementType.o_type_title);

                        if (ADRAW.titleform.OptionHPosition_Center.Checked)
                        {
                            th.TitlePosition = PDElement.TitlePositionEnum.Centered;
                        }
                        else if (ADRAW.titleform.OptionHPosition_Left.Checked)
                        {
                            th.TitlePosition = PDElement.TitlePositionEnum.Left;
                        }
                        else if (ADRAW.titleform.OptionHPosition_Right.Checked)
                        {
                            th.TitlePosition = PDElement.TitlePositionEnum.Right;
                        }
                        else if (ADRAW.titleform.OptionHPosition_CenterOnPage.Checked)
                        {
                            th.TitlePosition = PDElement.TitlePositionEnum.CenteredOnPage;
                        }

                        th.SetOrigin(X, Y);
                    }

                    th.NameOrCaption = ADRAW.OldFtitle;
                    th.NameFontSize = ADRAW.titlef_fontsize;
                    // Checked boxes are stored as -1 and unchecked as 0, the same encoding read
                    // back at the top of this method.
                    th.NameFontBold = ADRAW.titleform.check_bold.CheckState == CheckState.Checked ? -1 : 0;
                    th.NameFontItalic = ADRAW.titleform.Check_italic.CheckState == CheckState.Checked ? -1 : 0;

                    var centerOnPageWasSelected = th.TitlePosition == PDElement.TitlePositionEnum.CenteredOnPage;

                    // Center-on-page moves only the X origin, to the page center. Y keeps the
                    // clicked or existing value.
                    if (centerOnPageWasSelected)
                    {
                        th.OriginX = ADRAW.GetPageCenterX();
                    }
                }

                th.AddUI();
                th.UpdateUI();

                // An existing caption gets the edited values copied back into its slot, and th
                // itself is not added. A new caption is appended to the diagram.
                if (title_index > 0)
                {
                    ADRAW.qq[title_index].OpEquals(th);
                }
                else
                {
                    th.AddXObjectAndDiscard();
                }
            }
        }

        // If the toolbar's last button is still Title, it is popped so the tool does not stay
        // active.
        if (ADRAW.LastButton == ADRAW.Cmd.Title)
        {
            TBox1Form.Pop_Lastbutton();
        }
        
        // Removes any caption left blank, including one just created with empty text.
        DeleteAnyBlankCaptions();
        mouseup_title_Busy = false;
    }

    /// <summary>
    /// Deletes every caption whose text is empty or only whitespace. After each deletion the scan
    /// restarts from index 1 with a fresh NObjects, because the loop bound was read before the
    /// deletion. It stops after a full pass that deletes nothing.
    /// </summary>
    public static void DeleteAnyBlankCaptions()
    {
        while (true)
        {
            bool anyDeletedThisPass = false;

            for (int i = 1, loopTo = ADRAW.NObjects; i <= loopTo; i++)
            {
                if (ADRAW.qq[i].o_type == Pd.PDElementType.o_type_title)
                {
                    if (string.IsNullOrWhiteSpace(ADRAW.qq[i].NameOrCaption.Trim(' ')))
                    {
                        ADRAW.qq[i].Delete_object();
                        anyDeletedThisPass = true;
                        break;
                    }
                }
            }

            if (!anyDeletedThisPass)
            {
                break;
            }
        }
    }

    /// <summary>
    /// Replaces X and Y with a corner of E's box, taken relative to E's origin on the side where
    /// the point lies. Example: origin (5,5) and term (7,8) give half-extents 2 and 3, so the point
    /// (6,4) becomes (7,2).
    /// </summary>
    public static void GoToClosestCorner(PDElement E, ref double X, ref double Y)
    {
        Point point1;
        point1 = new Point();

        try
        {
            double a = Abs(E.TermX - E.OriginX);
            double b = Abs(E.TermY - E.OriginY);
            double c = X > E.OriginX ? E.OriginX + a : E.OriginX - a;
            double d = Y > E.OriginY ? E.OriginY + b : E.OriginY - b;
            X = c;
            Y = d;
            point1.X = c;
            point1.Y = d;
        }
        catch (Exception)
        {
        }
    }

    private static double Square(double x)
    {
        return x * x;
    }

    /// <summary>
    /// Starts whatever the active command needs on the press. Property-drag and matrix modes can
    /// start a drag-and-drop instead and return. A non-left press only selects the element under
    /// the pointer. A left press sets mouse_is_down and records the starting state that
    /// PicturePD_MouseUp0 consumes.
    /// </summary>
    public static void PicturePD_MouseDown(MouseButtons Button, int Shift, ref double X, ref double Y, MouseButtonEventArgs e)
    {
        double px = 0;
        double py = 0;
        Pd.RaiseMouseDown(Button, Shift, X, Y);

        // IsChecked is a nullable bool, so both null and false skip property dragging.
        var isPropDrag = ADRAW.mf_wpf.Cmd086_PropDrag_Button.IsChecked;
            if (isPropDrag is true)
            {
                if (ADRAW.LastButton == ADRAW.Cmd.PropDrag || ADRAW.LastButton == 0)
                {
                    if (ADRAW.highlighted_object > 0)
                    {
                        // dragging_what 4 marks a property drag. The element's index travels in
                        // Dragging_Int and the drag data itself is an empty string.
                        ADRAW.dragging_what = 4;
                        ADRAW.Dragging_Int = ADRAW.highlighted_object;
                        DragDrop.DoDragDrop(ADRAW.mf_wpf.Canvas1, "", System.Windows.DragDropEffects.All);
                        return;
                    }
                }
            }

        if (ADRAW.zbutton[92].State != 1)
        {
            if (Button == MouseButtons.Left)
            {
                if (ADRAW.LastButton == ADRAW.Cmd.Matrix || ADRAW.LastButton == 0)
                {
                    if (ADRAW.highlighted_object > 0)
                    {
                        // dragging_what 5 marks a matrix text drag. The string array is used from
                        // index 1, so its size is 1 and its length 2.
                        ADRAW.dragging_what = 5;
                        ADRAW.Dragging_String_Array_Size = 1;
                        ADRAW.Dragging_String_Array = new string[2];
                        ADRAW.Dragging_String_Array[1] = Module1e.MatrixReplaceCrLf(ADRAW.qq[ADRAW.highlighted_object].NameOrCaption);
                        ADRAW.PDForm.DoDragDrop(Module1e.MatrixReplaceCrLf(ADRAW.qq[ADRAW.highlighted_object].NameOrCaption), System.Windows.Forms.DragDropEffects.All);                        
                        return;
                    }
                }
            }
        }

        // A non-left press never sets mouse_is_down, so its release is ignored. It pops the last
        // button and, if nothing is highlighted, highlights the element under the pointer.
        if (Button != MouseButtons.Left)
        {
            // Button is something other than LeftButton
            if (ADRAW.running_lab)
            {
                return;
            }

            TBox1Form.Pop_Lastbutton();

            if (ADRAW.highlighted_object == 0)
            {
                ADRAW.highlighted_object = Kpicked2(X, Y);

                if (ADRAW.highlighted_object != 0)
                {
                    ADRAW.qq[ADRAW.highlighted_object].IsHighlighted = true;
                }
            }
        }
        else
        {
            // Button is leftButton
            DRAW1.Make_p_lastb();

            // Repeats the mouse-up rule: while a lab runs, only Zoom, Scroll and MoveP start an
            // operation.
            if (ADRAW.running_lab)
            {
                if (ADRAW.p_lastb != ADRAW.Cmd.Zoom && ADRAW.p_lastb != ADRAW.Cmd.Scroll && ADRAW.p_lastb != ADRAW.Cmd.MoveP)
                {
                    return;
                }
            }

            ADRAW.mouse_is_down = true;

            if (ADRAW.p_lastb == ADRAW.Cmd.Zoom)
            {
                if (ADRAW.zbutton[8].Enabled)
                {
                    ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                    MPicturePD.Draw_start();

                    // Both corners start at the raw press point. Zoom returns before any snapping.
                    ADRAW.GlobalOriginX = X;
                    ADRAW.GlobalOriginY = Y;
                    ADRAW.GlobalWorkX = X;
                    ADRAW.GlobalWorkY = Y;

                    return;
                }
            }

            // Unsnapped copies are used for hit-testing sources. X and Y are snapped in place for
            // placement.
            double ux = X;
            double uy = Y;
            MODULE1.Snap(ref X, ref Y);
            Point tPoint1;
            tPoint1 = new Point();

            if (ADRAW.p_lastb == ADRAW.Cmd.Move)
            {
                if (ADRAW.highlighted_object > 0)
                {
                    // Saves every element's corners so mouse-up can put a dragged arrow back if it
                    // is dropped on no valid target.
                    SavePreMoveState();

                    ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                    PDElement ph = ADRAW.qq[ADRAW.highlighted_object];
                    Pd.PDElementType type_selected = ADRAW.qq[ADRAW.highlighted_object].o_type;

                    if (type_selected == Pd.PDElementType.o_type_path)
                    {
                        MPicturePD.Draw_start();

                        ADRAW.move_startx = X;
                        ADRAW.move_starty = Y;
                        // rubber 1 and rubber 2 become the path's tail and head, converted from
                        // the positions stored relative to Obj1 and Obj2.
                        ADRAW.qq[ADRAW.qq[ADRAW.highlighted_object].Obj1].Vposition_to_coordinates(ADRAW.qq[ADRAW.highlighted_object].Position1, ref ADRAW.rubberx1, ref ADRAW.rubbery1);
                        ADRAW.qq[ADRAW.qq[ADRAW.highlighted_object].Obj2].Vposition_to_coordinates(ADRAW.qq[ADRAW.highlighted_object].Position2, ref ADRAW.rubberx2, ref ADRAW.rubbery2);

                        // The end nearer the press is the one being dragged. If that is the tail,
                        // rubber_backwards is set and the ends are swapped, so rubber 2 is always
                        // the dragged end. Example: tail (0,0), head (10,0) and press (2,1)
                        // compare 5 with 65, which gives backwards.
                        if (Square(X - ADRAW.rubberx1) + Square(Y - ADRAW.rubbery1) < Square(X - ADRAW.rubberx2) + Square(Y - ADRAW.rubbery2))
                        {
                            ADRAW.rubber_backwards = true;
                        }
                        else
                        {
                            ADRAW.rubber_backwards = false;
                        }

                        if (ADRAW.rubber_backwards)
                        {
                            double swapx = ADRAW.rubberx1;
                            ADRAW.rubberx1 = ADRAW.rubberx2;
                            ADRAW.rubberx2 = swapx;
                            double swapy = ADRAW.rubbery1;
                            ADRAW.rubbery1 = ADRAW.rubbery2;
                            ADRAW.rubbery2 = swapy;
                        }

                        try
                        {
                            tPoint1.X = ADRAW.rubberx2;
                            tPoint1.Y = ADRAW.rubbery2;
                        }
                        catch (Exception ex)
                        {
                            ClassLibrary1.GEHandlerModule.GEHandler(ex);
                        }

                        ADRAW.oldrubberx2 = ADRAW.rubberx2;
                        ADRAW.oldrubbery2 = ADRAW.rubbery2;

                        // Only variables can be targets. Moving the head excludes the tail object
                        // and every variable joined by a covariance. Moving the tail excludes only
                        // the head object.
                        for (int j = 1, loopTo = ADRAW.NObjects; j <= loopTo; j++)
                        {
                            ADRAW.md[j].ok_to_pick = ADRAW.qq[j].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[j].o_type == Pd.PDElementType.o_type_ellipse;
                        }

                        if (ADRAW.rubber_backwards)
                        {
                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj2].ok_to_pick = false;
                        }
                        else
                        {
                            for (int j = 1, loopTo1 = ADRAW.NObjects; j <= loopTo1; j++)
                            {
                                if (ADRAW.qq[j].o_type == Pd.PDElementType.o_type_covar)
                                {
                                    ADRAW.md[ADRAW.qq[j].Obj2].ok_to_pick = false;
                                    ADRAW.md[ADRAW.qq[j].Obj1].ok_to_pick = false;
                                }
                            }

                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj1].ok_to_pick = false;
                        }

                        // Any other path that shares the fixed end makes its far end unpickable.
                        // This keeps two paths in the same direction from joining the same pair of
                        // variables.
                        for (int j = 1, loopTo2 = ADRAW.NObjects; j <= loopTo2; j++)
                        {
                            if (j != ADRAW.highlighted_object)
                            {
                                if (ADRAW.qq[j].o_type == Pd.PDElementType.o_type_path)
                                {
                                    if (!ADRAW.rubber_backwards)
                                    {
                                        if (ADRAW.qq[j].Obj1 == ADRAW.qq[ADRAW.highlighted_object].Obj1)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj2].ok_to_pick = false;
                                        }
                                    }
                                    else
                                    {
                                        if (ADRAW.qq[j].Obj2 == ADRAW.qq[ADRAW.highlighted_object].Obj2)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj1].ok_to_pick = false;
                                        }
                                    }
                                }
                            }
                        }

                        // Clearing whited_object makes the first band draw start without a target.
                        // The call's return value is not used here.
                        ADRAW.whited_object = 0;
                        ADRAW.rubber_banding_now = true;
                        Draw_rubber_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.rubberx2, ADRAW.rubbery2);

                        // The dragged end of the path itself follows the press point: its origin
                        // when moving the tail, its term when moving the head.
                        if (ADRAW.rubber_backwards)
                        {
                            ph.SetOrigin(ADRAW.move_startx, ADRAW.move_starty);
                        }
                        else
                        {
                            ph.SetTerm(ADRAW.move_startx, ADRAW.move_starty);
                        }

                        return;
                    }

                    if (type_selected == Pd.PDElementType.o_type_covar)
                    {
                        MPicturePD.Draw_start();

                        ADRAW.move_startx = X;
                        ADRAW.move_starty = Y;
                        // Same end selection and swap as for paths. Here both old rubber endpoints
                        // are saved too.
                        ADRAW.qq[ADRAW.qq[ADRAW.highlighted_object].Obj1].Vposition_to_coordinates(ADRAW.qq[ADRAW.highlighted_object].Position1, ref ADRAW.rubberx1, ref ADRAW.rubbery1);
                        ADRAW.qq[ADRAW.qq[ADRAW.highlighted_object].Obj2].Vposition_to_coordinates(ADRAW.qq[ADRAW.highlighted_object].Position2, ref ADRAW.rubberx2, ref ADRAW.rubbery2);

                        if (Square(X - ADRAW.rubberx1) + Square(Y - ADRAW.rubbery1) < Square(X - ADRAW.rubberx2) + Square(Y - ADRAW.rubbery2))
                        {
                            ADRAW.rubber_backwards = true;
                        }
                        else
                        {
                            ADRAW.rubber_backwards = false;
                        }

                        if (ADRAW.rubber_backwards)
                        {
                            double swapx = ADRAW.rubberx1;
                            ADRAW.rubberx1 = ADRAW.rubberx2;
                            ADRAW.rubberx2 = swapx;
                            double swapy = ADRAW.rubbery1;
                            ADRAW.rubbery1 = ADRAW.rubbery2;
                            ADRAW.rubbery2 = swapy;
                        }

                        ADRAW.oldrubberx1 = ADRAW.rubberx1;
                        ADRAW.oldrubbery1 = ADRAW.rubbery1;
                        ADRAW.oldrubberx2 = ADRAW.rubberx2;
                        ADRAW.oldrubbery2 = ADRAW.rubbery2;

                        try
                        {
                            tPoint1.X = ADRAW.rubberx2;
                            tPoint1.Y = ADRAW.rubbery2;

                        }
                        catch (Exception ex)
                        {
                            ClassLibrary1.GEHandlerModule.GEHandler(ex);
                        }

                        // Covariance targets exclude the head of every path. Another covariance
                        // sharing the fixed end makes its far end unpickable.
                        for (int j = 1, loopTo3 = ADRAW.NObjects; j <= loopTo3; j++)
                        {
                            ADRAW.md[j].ok_to_pick = ADRAW.qq[j].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[j].o_type == Pd.PDElementType.o_type_ellipse;
                        }

                        for (int j = 1, loopTo4 = ADRAW.NObjects; j <= loopTo4; j++)
                        {
                            if (ADRAW.qq[j].o_type == Pd.PDElementType.o_type_path)
                            {
                                ADRAW.md[ADRAW.qq[j].Obj2].ok_to_pick = false;
                            }
                            else if (ADRAW.qq[j].o_type == Pd.PDElementType.o_type_covar)
                            {
                                if (j != ADRAW.highlighted_object)
                                {
                                    if (ADRAW.rubber_backwards)
                                    {
                                        if (ADRAW.qq[j].Obj1 == ADRAW.qq[ADRAW.highlighted_object].Obj2)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj2].ok_to_pick = false;
                                        }
                                        else if (ADRAW.qq[j].Obj2 == ADRAW.qq[ADRAW.highlighted_object].Obj2)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj1].ok_to_pick = false;
                                        }
                                    }
                                    else
                                    {
                                        if (ADRAW.qq[j].Obj1 == ADRAW.qq[ADRAW.highlighted_object].Obj1)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj2].ok_to_pick = false;
                                        }
                                        else if (ADRAW.qq[j].Obj2 == ADRAW.qq[ADRAW.highlighted_object].Obj1)
                                        {
                                            ADRAW.md[ADRAW.qq[j].Obj1].ok_to_pick = false;
                                        }
                                    }
                                }
                            }
                        }

                        // The fixed end is always excluded and the original dragged-end object is
                        // always re-enabled, even if an earlier rule excluded it, so the
                        // covariance can be dropped back where it was.
                        if (!ADRAW.rubber_backwards)
                        {
                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj1].ok_to_pick = false;
                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj2].ok_to_pick = true;
                        }
                        else
                        {
                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj1].ok_to_pick = true;
                            ADRAW.md[ADRAW.qq[ADRAW.highlighted_object].Obj2].ok_to_pick = false;
                        }

                        // The band is drawn with the covariance's own curvature.
                        ADRAW.global_curvature = ADRAW.qq[ADRAW.highlighted_object].Curvature;
                        ADRAW.whited_object = 0;
                        ADRAW.rubber_banding_now = true;

                        if (ADRAW.rubber_backwards)
                        {
                            Draw_curvy_band(ref px, ref py, ADRAW.rubberx2, ADRAW.rubbery2, ADRAW.rubberx1, ADRAW.rubbery1, !ADRAW.rubber_backwards);
                        }
                        else
                        {
                            Draw_curvy_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.rubberx2, ADRAW.rubbery2, ADRAW.rubber_backwards);
                        }

                        return;
                    }
                }
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Move || ADRAW.p_lastb == ADRAW.Cmd.Copy)
            {
                // PDElementType values are used as bit flags. Survey designates variables and
                // captions, and the type tests elsewhere mask with &.
                Pd.PDElementType tool_type = Pd.PDElementType.o_type_rect | Pd.PDElementType.o_type_ellipse | Pd.PDElementType.o_type_title;
                MODULE1.Survey(tool_type);

                // When exactly one element is designated, or all designated are latent, be_smart
                // widens the set through Super_survey. Both sides of the | are evaluated.
                if (ADRAW.n_designated == 1 | MODULE2.All_designated_are_latent())
                {
                    if (ADRAW.be_smart)
                    {
                        Super_survey(tool_type);
                    }
                }

                // SaveDo runs once before the move starts. The press point is kept as the move's
                // start and the highlight is removed.
                if (ADRAW.n_designated > 0)
                {
                    MODULE1.SaveDo();
                    MPicturePD.Draw_start();
                    ADRAW.move_startx = X;
                    ADRAW.move_starty = Y;
                    MPicturePD.UnHighlightHighlightedObject();
                }

                for (int j = 1, loopTo5 = ADRAW.n_designated; j <= loopTo5; j++)
                {
                    int k = ADRAW.designated_list[j];
                    // Each designated element gets a working copy in tobjects. Mouse-up copies it
                    // back into qq.
                    ADRAW.tobjects[k].OpEquals(ADRAW.qq[k]);

                    // For Copy, the working copy gets its own newly created visuals for each kind
                    // of picture, so it can be shown apart from the original.
                    if (ADRAW.p_lastb == ADRAW.Cmd.Copy)
                    {
                        if (ADRAW.qq[k].UIPicture is System.Windows.Shapes.Rectangle or System.Windows.Shapes.Ellipse)
                        {
                            ADRAW.tobjects[k].UIPicture = ADRAW.mf_wpf.CreateRectangleOrEllipse((System.Windows.Shapes.Shape)ADRAW.qq[k].UIPicture);
                            ADRAW.tobjects[k].UINameOrLabel = ADRAW.mf_wpf.CreateVariableNameOrLabel(ADRAW.qq[k].UINameOrLabel);
                            ADRAW.tobjects[k].UIParameters = ADRAW.mf_wpf.CreateUIParameters();
                            ADRAW.tobjects[k].LinkMyVisualRepresentationsToMe();
                            ADRAW.tobjects[k].UpdateUI();
                        }
                        else if (ADRAW.qq[k].UIPicture is Zenrara.CStraightArrow h)
                        {
                            ADRAW.tobjects[k].UIPicture = ADRAW.mf_wpf.CreateStraightArrow(h);
                        }
                        else if (ADRAW.qq[k]
                        .UIPicture is CCurvyArrow j1)
                        {
                            ADRAW.tobjects[k].UIPicture = ADRAW.mf_wpf.CreateCurvyArrow(j1);
                        }
                        else if (ADRAW.qq[k].UIPicture is System.Windows.Controls.TextBlock t)
                        {
                            ADRAW.tobjects[k].UIPicture = ADRAW.mf_wpf.CreateCaption(t);
                        }
                        else
                        {
                            Trace.Assert(false, "Should never occur");
                        }
                    }
            }

            if (ADRAW.n_designated > 0)
            {
                    ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                }

                // Move and Copy always end here, even when nothing was designated.
                return;
            }

            if (ADRAW.highlighted_object > 0)
            {
                // Reshaping a highlighted covariance: designates covariances and records the start
                // point and the current phi and curvature. Drawing starts only if something was
                // designated.
                if (ADRAW.p_lastb == ADRAW.Cmd.Shape && ADRAW.qq[ADRAW.highlighted_object].o_type == Pd.PDElementType.o_type_covar)
                {
                    ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                    MODULE1.Survey(Pd.PDElementType.o_type_covar);
                    ADRAW.move_startx = X;
                    ADRAW.move_starty = Y;
                    ADRAW.old_global_phi = ADRAW.global_phi;
                    ADRAW.old_global_curvature = ADRAW.global_curvature;

                    if (ADRAW.n_designated > 0)
                    {
                        MODULE1.SaveDo();
                        MPicturePD.Draw_start();
                    }

                    return;
                }
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Shape)
            {
                // Resizing needs a highlighted element. Otherwise nothing is designated and the
                // press is ignored.
                if (ADRAW.highlighted_object == 0)
                {
                    return;
                }

                MODULE1.Survey(Pd.PDElementType.o_type_rect | Pd.PDElementType.o_type_ellipse);

                if (ADRAW.n_designated == 1)
                {
                    if (ADRAW.be_smart)
                    {
                        Super_survey(Pd.PDElementType.o_type_rect | Pd.PDElementType.o_type_ellipse);
                    }
                }

                // Moves the press point onto a corner of the highlighted element, so the factors
                // below compare the element's extent with the distance from its origin to that
                // corner.
                GoToClosestCorner(ADRAW.qq[ADRAW.highlighted_object], ref X, ref Y);
                Pd.PDElementType shape_type = ADRAW.qq[ADRAW.highlighted_object].o_type;

                if (ADRAW.n_designated > 0)
                {
                    MODULE1.SaveDo();
                    MPicturePD.Draw_start();
                    ADRAW.global_shift = Shift;                    
                    ADRAW.move_startx = X;
                    ADRAW.move_starty = Y;

                    try
                    {
                        // A ratio near 1 or -1 is expected. Example: origin 5, term 7 and corner 7
                        // give 2/2 = 1; corner 3 gives 2/-2 = -1.
                        ADRAW.shape_factorx = (ADRAW.qq[ADRAW.highlighted_object].TermX - ADRAW.qq[ADRAW.highlighted_object].OriginX) / (X - ADRAW.qq[ADRAW.highlighted_object].OriginX);
                    }
                    catch (Exception)
                    {
                        ADRAW.shape_factorx = 1;
                    }

                    try
                    {
                        ADRAW.shape_factory = (ADRAW.qq[ADRAW.highlighted_object].TermY - ADRAW.qq[ADRAW.highlighted_object].OriginY) / (Y - ADRAW.qq[ADRAW.highlighted_object].OriginY);
                    }
                    catch (Exception)
                    {
                        ADRAW.shape_factory = 1;
                    }

                    // When zbuttons 54 and 55 both have state 1, the raw factors are kept unless
                    // their magnitude exceeds 2, in which case they become 0. Otherwise each
                    // factor is reduced to its sign.
                    if (ADRAW.zbutton[54].State == 1 && ADRAW.zbutton[55].State == 1)
                    {
                        if (Abs(ADRAW.shape_factorx) > 2)
                        {
                            ADRAW.shape_factorx = 0;
                        }

                        if (Abs(ADRAW.shape_factory) > 2)
                        {
                            ADRAW.shape_factory = 0;
                        }
                    }
                    else
                    {
                        ADRAW.shape_factorx = Math.Sign(ADRAW.shape_factorx);
                        ADRAW.shape_factory = Math.Sign(ADRAW.shape_factory);
                    }
                }

                // loops from cc=1 to UBound(ADRAW.Objects)
                for (int j = 1, loopTo6 = ADRAW.Objects.Count; j <= loopTo6; j++)
                {
                    var Dummy = ADRAW.tobjects[j];
                    var dummy = ADRAW.qq[j];
                    Dummy.OpEquals(dummy);
                }

                // Each designated element of the highlighted element's type takes its width and
                // height at once, and its working copy is refreshed. Example: highlighted 5 to 8
                // and another at origin 20 give term 23.
                for (int j = 1, loopTo7 = ADRAW.n_designated; j <= loopTo7; j++)
                {
                    int i = ADRAW.designated_list[j];

                    if (ADRAW.qq[i].o_type == shape_type)
                    {
                        ADRAW.qq[i].TermX = ADRAW.qq[i].OriginX + ADRAW.qq[ADRAW.highlighted_object].TermX - ADRAW.qq[ADRAW.highlighted_object].OriginX;
                        ADRAW.qq[i].TermY = ADRAW.qq[i].OriginY + ADRAW.qq[ADRAW.highlighted_object].TermY - ADRAW.qq[ADRAW.highlighted_object].OriginY;
                        ADRAW.tobjects[i].OpEquals(ADRAW.qq[i]);
                    }
                }

                ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);

                return;
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Indicator)
            {
                // Indicator with nothing highlighted becomes Unobserved, so the press starts
                // sweeping an ellipse instead.
                if (ADRAW.highlighted_object == 0)
                {
                    ADRAW.p_lastb = ADRAW.Cmd.Unobserved;
                }
            }

            // Starts sweeping a box or ellipse from the snapped press point. Both corners start
            // equal and the Shift state is recorded.
            if (ADRAW.p_lastb == ADRAW.Cmd.Observed | ADRAW.p_lastb == ADRAW.Cmd.Unobserved)
            {
                ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);

                MPicturePD.Draw_start();
                ADRAW.global_shift = Shift;

                ADRAW.GlobalOriginX = X;
                ADRAW.GlobalOriginY = Y;
                ADRAW.GlobalWorkX = X;
                ADRAW.GlobalWorkY = Y;
                return;
            }

            // These commands act on the press itself. None of the later branches match them, so
            // they reach the final return.
            if (ADRAW.p_lastb == ADRAW.Cmd.Reflect)
            {
                Module1d.Mouseup_reflect(false);
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Rotate)
            {
                Module1d.Mouseup_rotate(false);
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Indicator)
            {
                Module1d.Mouseup_create_indicator();
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Unique)
            {
                Module1d.Mouseup_create_unique();
            }
            else if (ADRAW.p_lastb == ADRAW.Cmd.Toggle)
            {
                Module1e.Mouseup_toggle();
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Path)
            {
                // Starts a new path. The first variable under the unsnapped press becomes its
                // source, the band starts on the source's outline toward the snapped point, and
                // the band's free end starts at that point.
                CHitTester.MakeHitList(ux, uy);

                for (int j = 1, loopTo8 = ADRAW.NObjects; j <= loopTo8; j++)
                {
                    Pd.PDElementType r = ADRAW.qq[j].o_type;

                    if (r == Pd.PDElementType.o_type_rect || r == Pd.PDElementType.o_type_ellipse)
                    {
                        if (ADRAW.qq[j].Picked())
                        {
                            ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                            ADRAW.selected_object = j;
                            ADRAW.selected_object_type = r;
                            ADRAW.qq[ADRAW.selected_object].Object_point(ref ADRAW.rubberx1, ref ADRAW.rubbery1, X, Y);
                            ADRAW.rubberx2 = X;
                            ADRAW.rubbery2 = Y;
                            ADRAW.oldrubberx2 = ADRAW.rubberx2;
                            ADRAW.oldrubbery2 = ADRAW.rubbery2;
                            MPicturePD.Draw_start();

                            // A path's target must be a variable other than the source. Heads of
                            // paths already leaving the source, and any variable joined by a
                            // covariance, are excluded.
                            for (int k = 1, loopTo9 = ADRAW.NObjects; k <= loopTo9; k++)
                            {
                                ADRAW.md[k].ok_to_pick = ADRAW.qq[k].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[k].o_type == Pd.PDElementType.o_type_ellipse;
                            }

                            ADRAW.md[ADRAW.selected_object].ok_to_pick = false;

                            for (int k = 1, loopTo10 = ADRAW.NObjects; k <= loopTo10; k++)
                            {
                                if (ADRAW.qq[k].o_type == Pd.PDElementType.o_type_path)
                                {
                                    if (ADRAW.qq[k].Obj1 == ADRAW.selected_object)
                                    {
                                        ADRAW.md[ADRAW.qq[k].Obj2].ok_to_pick = false;
                                    }
                                }
                            }

                            for (int k = 1, loopTo11 = ADRAW.NObjects; k <= loopTo11; k++)
                            {
                                if (ADRAW.qq[k].o_type == Pd.PDElementType.o_type_covar)
                                {
                                    ADRAW.md[ADRAW.qq[k].Obj2].ok_to_pick = false;
                                    ADRAW.md[ADRAW.qq[k].Obj1].ok_to_pick = false;
                                }
                            }

                            ADRAW.whited_object = 0;
                            ADRAW.rubber_banding_now = true;
                            Draw_rubber_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.rubberx2, ADRAW.rubbery2);
                            break;
                        }
                    }
                }

                return;
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Covar)
            {
                CHitTester.MakeHitList(ux, uy);

                for (int j = 1, loopTo12 = ADRAW.NObjects; j <= loopTo12; j++)
                {
                    Pd.PDElementType r = ADRAW.qq[j].o_type;

                    if (r == Pd.PDElementType.o_type_rect || r == Pd.PDElementType.o_type_ellipse)
                    {
                        // Starts a new covariance. Only an exogenous variable can be its source.
                        if (ADRAW.qq[j].Picked() && ADRAW.qq[j].IsExogenousVariable())
                        {
                            ADRAW.mf_wpf.Wpf_MouseLeftButtonDown_Draw(e);
                            ADRAW.selected_object = j;
                            ADRAW.selected_object_type = r;
                            ADRAW.qq[ADRAW.selected_object].Object_point(ref ADRAW.rubberx1, ref ADRAW.rubbery1, X, Y);
                            ADRAW.rubberx2 = X;
                            ADRAW.rubbery2 = Y;
                            ADRAW.oldrubberx2 = ADRAW.rubberx2;
                            ADRAW.oldrubbery2 = ADRAW.rubbery2;
                            MPicturePD.Draw_start();

                            for (int k = 1, loopTo13 = ADRAW.NObjects; k <= loopTo13; k++)
                            {
                                ADRAW.md[k].ok_to_pick = ADRAW.qq[k].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[k].o_type == Pd.PDElementType.o_type_ellipse;
                            }

                            // Heads of all paths are excluded. If the source is itself the head of
                            // any path, every element is made unpickable, so no covariance can be
                            // completed from it. Variables already joined to the source by a
                            // covariance are also excluded.
                            for (int k = 1, loopTo14 = ADRAW.NObjects; k <= loopTo14; k++)
                            {
                                if (ADRAW.qq[k].o_type == Pd.PDElementType.o_type_path)
                                {
                                    ADRAW.md[ADRAW.qq[k].Obj2].ok_to_pick = false;

                                    if (ADRAW.qq[k].Obj2 == ADRAW.selected_object)
                                    {
                                        for (int c = 1, loopTo15 = ADRAW.NObjects; c <= loopTo15; c++)
                                        {
                                            ADRAW.md[c].ok_to_pick = false;
                                        }
                                    }
                                }
                                else if (ADRAW.qq[k].o_type == Pd.PDElementType.o_type_covar)
                                {
                                    if (ADRAW.qq[k].Obj1 == ADRAW.selected_object)
                                    {
                                        ADRAW.md[ADRAW.qq[k].Obj2].ok_to_pick = false;
                                    }
                                    else if (ADRAW.qq[k].Obj2 == ADRAW.selected_object)
                                    {
                                        ADRAW.md[ADRAW.qq[k].Obj1].ok_to_pick = false;
                                    }
                                }
                            }

                            ADRAW.md[ADRAW.selected_object].ok_to_pick = false;
                            ADRAW.whited_object = 0;
                            ADRAW.rubber_banding_now = true;
                            // A new covariance always starts forward, which its symmetrization on
                            // mouse-up relies on.
                            ADRAW.rubber_backwards = false;
                            Draw_curvy_band(ref px, ref py, ADRAW.rubberx1, ADRAW.rubbery1, ADRAW.rubberx2, ADRAW.rubbery2, false);
                            break;
                        }
                    }
                }

                return;
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.MoveP)
            {
                // Designates elements of all four kinds for a parameter move, but only when one is
                // highlighted.
                if (ADRAW.highlighted_object > 0)
                {
                    MODULE1.Survey(Pd.PDElementType.o_type_rect | Pd.PDElementType.o_type_ellipse | Pd.PDElementType.o_type_path | Pd.PDElementType.o_type_covar);

                    if (ADRAW.n_designated > 0)
                    {
                        MODULE1.SaveDo();
                        MPicturePD.Draw_start();
                        ADRAW.move_startx = X;
                        ADRAW.move_starty = Y;
                    }
                }

                return;
            }

            if (ADRAW.p_lastb == ADRAW.Cmd.Scroll)
            {
                IMEStatus.HideImeStatus();
                // The scroll start is measured in the scroll viewer's coordinates rather than by
                // the snapped canvas point. IME status stays hidden until the release.
                ADRAW.move_startx = e.GetPosition(ADRAW.mf_wpf.MyScrollViewer).X;
                ADRAW.move_starty = e.GetPosition(ADRAW.mf_wpf.MyScrollViewer).Y;
                ADRAW.scrolling = true;
                return;
            }

            return;
        }
    }

    /// <summary>
    /// Copies origin and term of every element, index 1 to Objects.Count, into PreMoveState.
    /// Mouse-up reads back only the origins, to restore a dragged path or covariance.
    /// </summary>
    internal static void SavePreMoveState()
    {
        for (int k = 1; k <= ADRAW.Objects.Count; k++)
        {
            ADRAW.PreMoveState[k].originX = ADRAW.qq[k].OriginX;
            ADRAW.PreMoveState[k].originY = ADRAW.qq[k].OriginY;
            ADRAW.PreMoveState[k].termX = ADRAW.qq[k].TermX;
            ADRAW.PreMoveState[k].termY = ADRAW.qq[k].TermY;
        }
    }

    /// <summary>
    /// Adds to designated_list every element of the given types that Super_select marks as
    /// super_selected, after the entries Survey already placed there. With nothing highlighted the
    /// list is instead emptied.
    /// </summary>
    private static void Super_survey(Pd.PDElementType Lo_type)
    {
        if (ADRAW.highlighted_object == 0)
        {
            ADRAW.n_designated = 0;
        }
        else
        {
            MODULE1.Super_select();
            int j = 0;

            // Counts the matching super-selected elements first, so Need is called with NObjects
            // plus that count before the list is extended.
            for (int i = 1, loopTo = ADRAW.NObjects; i <= loopTo; i++)
            {
                if ((ADRAW.qq[i].o_type & Lo_type) != 0)
                {
                    if (ADRAW.md[i].super_selected)
                    {
                        j += 1;
                    }
                }
            }

            Module1e.Need(0, ADRAW.NObjects + j);

            // Appends in index order. n_designated grows by exactly the count found above.
            for (int i = 1, loopTo1 = ADRAW.NObjects; i <= loopTo1; i++)
            {
                if ((ADRAW.qq[i].o_type & Lo_type) != 0)
                {
                    if (ADRAW.md[i].super_selected)
                    {
                        ADRAW.n_designated += 1;
                        ADRAW.designated_list[ADRAW.n_designated] = i;
                    }
                }
            }
        }
    }

    #endregion
}
