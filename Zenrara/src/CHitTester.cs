/*
 * Collects the WPF elements under a canvas point into one shared static list and interprets that
 * list. MakeHitList clears and refills it, either from a visual hit test on the main canvas
 * filtered by HitTestCallback, or with the single element set through SetPrespecifiedHit. The
 * query methods call MakeHitList first and then read the list. IsPdeHit does not refresh the list,
 * so it answers for whichever point was tested last.
 */
namespace Zenrara
{
using System;
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Windows.Shapes;
using System.Windows.Controls;
internal class CHitTester
{
    /// <summary>
    /// Shared result buffer: each MakeHitList call clears and refills it, so a list returned by
    /// GetHitList changes on the next hit test.
    /// </summary>
    private static readonly List<UIElement> hits = [];

    private static int GetPDElementByPosition_counter = 0;


    /// <summary>
    /// When non-null, the visual hit test is skipped and MakeHitList puts only this element in the
    /// list.
    /// </summary>
    private static UIElement PrespecifiedHit = null;

    /// <summary>
    /// 指定されたUIElementを前提として、以降のオブジェクトゲットをデザインする
    /// </summary>
    internal static void SetPrespecifiedHit(UIElement uie)
    {
        PrespecifiedHit = uie;
    }

    internal static UIElement GetPrespecifiedHit()
    {
        return PrespecifiedHit;
    }

    public enum LabelParameterOther
    {
        Other,
        Label,
        Parameter
    }

    /// <summary>
    /// Takes the second-to-last hit as the element of interest and returns null when there are
    /// fewer than two hits, which is always the case while a prespecified hit is set.
    /// labelOrParameter is written only when that hit is the PDElement's picture, name or label, or
    /// parameters element; otherwise the caller's value is left unchanged.
    /// </summary>
    public static PDElement GetPDElementByPosition(Point mousePosition, ref LabelParameterOther labelOrParameter)
    {
        PDElement tmpGetPDElementByPosition;
        GetPDElementByPosition_counter += 1;
        MakeHitList(mousePosition);
        if (hits.Count > 1)
        {
            UIElement v = hits[hits.Count - 2];
            PDElement pde = DrawingCanvas.GetPde(v);
            if (pde is null)
            {
                tmpGetPDElementByPosition = null; // a classobject or an invisible graph
            }
            else
            {
                // WPF reports hits topmost first, so a lower index is a higher element. For
                // example, hits [label, picture, x] give v = picture, and the loop finds the
                // variable's label at index 0, so the result becomes Label instead of Other.
                if (ReferenceEquals(v, pde.UIPicture))
                {
                    labelOrParameter = LabelParameterOther.Other;
                    if (pde.IsVariable())
                    {
                        for (int i = hits.Count - 3; i >= 0; i -= 1) // name or label is prior to parameter i.e., pde.UIParameters
                        {
                            if (ReferenceEquals(hits[i], pde.UINameOrLabel))
                                labelOrParameter = LabelParameterOther.Label;
                        }
                    }
                }
                else if (ReferenceEquals(v, pde.UINameOrLabel))
                {
                    labelOrParameter = LabelParameterOther.Label;
                }
                else if (ReferenceEquals(v, pde.UIParameters))
                {
                    labelOrParameter = LabelParameterOther.Parameter;
                }
                else
                {
                }

                tmpGetPDElementByPosition = pde;
            }
        }
        else
        {
            tmpGetPDElementByPosition = null;
        }

        return tmpGetPDElementByPosition;
    }

    /// <summary>
    ///     Returns whether or not the current mouse position is over a variable.
    /// </summary>
    /// <returns>True if the mouse position is over a variable, False otherwise.</returns>
    public static bool IsVariableUnderMouse(Point mousePosition)
    {
        // Returns true as soon as any hit is a Rectangle or Ellipse, without looking up its
        // PDElement.
        MakeHitList(mousePosition);
        foreach (UIElement uie in hits)
        {
            if (uie is Rectangle || uie is Ellipse)
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Only the first hit of one of these four shapes is used: if GetPde returns null for it, null
    /// is returned and later hits are not tried.
    /// </summary>
    public static PDElement GetElementUnderMouse(Point mousePosition)
    {
        PDElement GetElementUnderMouseRet;
        MakeHitList(mousePosition);
        foreach (UIElement uie in hits)
        {
            if (uie is Rectangle || uie is Ellipse || uie is CArrow || uie is TextBlock)
            {
                GetElementUnderMouseRet = DrawingCanvas.GetPde(uie);
                return GetElementUnderMouseRet;
            }
        }

        return null;
    }

    public static List<UIElement> GetHitList(Point mousePosition)
    {
        MakeHitList(mousePosition);
        return hits;
    }

    /// <summary>
    /// True if any element in the list is pde's picture, name or label, or parameters element.
    /// </summary>
    public static bool IsPdeHit(PDElement pde)
    {
        foreach (UIElement uie in hits)
        {
            if (ReferenceEquals(uie, pde.UIPicture) || ReferenceEquals(uie, pde.UINameOrLabel) || ReferenceEquals(uie, pde.UIParameters))
            {
                return true;
            }
        }

        return false;
    }

    internal static void MakeHitList(double x, double y)
    {
        MakeHitList(new Point(x, y));
    }

    internal static void MakeHitList(Point mousePosition)
    {
        hits.Clear();
        if (PrespecifiedHit is null)
        {
            // 背景に広がるように見えてbackBrushで囲まれた矩形は通常はヒットリストには加えない
            HitTestResultCallback callback = new(HitTestCallback);
            Zenrara.ADRAW.mf_wpf.Canvas1.UpdateLayout();   // draw直後はGeometry.Boundsが非空になっていないので
            // With a null filter every visual under the point is visited, and HitTestCallback
            // decides which of them enter hits.
            VisualTreeHelper.HitTest(Zenrara.ADRAW.mf_wpf.Canvas1, null, callback, new PointHitTestParameters(mousePosition));
        }
        else
        {
            hits.Add(PrespecifiedHit);
        }
    }


    /// <summary>
    /// Keeps a hit unless its PDElement is fully hidden while ADRAW.global_display_all is false.
    /// Frame, dist and avar elements count as hidden when their name, parameters and picture are
    /// all invisible. Path and covar elements count as hidden when their name and parameters are
    /// invisible. A hit with no PDElement matches no case and is kept. Returning Continue makes the
    /// test report every element under the point, not only the topmost one.
    /// </summary>
    private static HitTestResultBehavior HitTestCallback(HitTestResult result) // Delegate
    {
        UIElement uie = result.VisualHit as UIElement;

        PDElement pde = DrawingCanvas.GetPde(uie);
        bool flag = false;
        if (!ADRAW.global_display_all) // これがないと変数を選択できず位置を変えられない
        {
            switch (pde?.o_type)
            {
                case Pd.PDElementType.o_type_frame: // いわゆる構造定数（グループ化した着眼対象）
                case Pd.PDElementType.o_type_dist:  // 分布データ
                case Pd.PDElementType.o_type_avar:
                    {
                        if (pde.InvisibleName && pde.InvisibleParameters && pde.InvisiblePicture)
                        {
                            flag = true;
                        }

                        break;
                    }
                case Pd.PDElementType.o_type_path:
                case Pd.PDElementType.o_type_covar:
                    {
                        if (pde.InvisibleName && pde.InvisibleParameters)
                        {
                            flag = true;
                        }

                        break;
                    }
            }
        }

        if (flag)
        {
            // NOP
        }
        else
        {
            hits.Add(uie);
        }
        return HitTestResultBehavior.Continue;
    }
}
}
