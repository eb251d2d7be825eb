/*
 * Fixes CHitTester's prespecified hit to one element for the lifetime of a using block. Dispose
 * restores the previous value rather than clearing it, so nested instances hand control back to
 * the outer element.
 */
namespace Zenrara
{
using System;

/// <summary>
/// RubberBandSelectTargetでのhitテストのために、hitすべきUIElementをあらかじめ確定しておく
/// </summary>
internal class HitPrespecifier : IDisposable
{
    #region "プロパティ"
    private readonly System.Windows.UIElement OldPrespecifiedHit;
    #endregion

    private bool Dispose_FDisposed = false;

    public HitPrespecifier(System.Windows.UIElement uie)
    {
        OldPrespecifiedHit = CHitTester.GetPrespecifiedHit();
        CHitTester.SetPrespecifiedHit(uie);
    }

    public void Dispose()
    {
        if (Dispose_FDisposed)
            return;
        Dispose_FDisposed = true;

        CHitTester.SetPrespecifiedHit(OldPrespecifiedHit);

        GC.SuppressFinalize(this);
    }

}
}
