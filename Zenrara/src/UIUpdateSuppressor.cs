using System;
using System.Linq;
using Zenrara;

namespace Zenrara
{
    /// <summary>
    /// By including something like this code block
    /// <code>
    /// using (new UIUpdateSuppressor())
    /// {
    ///     foreach (var c in values.Skip(1))
    ///     {
    ///         parentCtxt.Graph.AddArc(parentCtxt.Start, c);
    ///     }
    /// }
    /// </code>
    /// </summary>
    public class UIUpdateSuppressor : IDisposable
    {
        /// <summary>
        /// Nesting depth of live suppressors. Updates are suppressed while it is above zero.
        /// </summary>
        static int count;
        public static bool SuppressUpdates { get { return count > 0; } }
        public static bool AllowUpdates { get { return count == 0; } }
        public static void ForceUpdates()
        {
            // Saved and zeroed so SuppressUpdates reads false while every element is redrawn, then
            // restored so the open suppressors stay in effect.
            int c = count;
            count = 0;
            foreach (PDElement obj in ADRAW.Objects)
            {
                obj.AddUI();
                obj.UpdateUI();
            }
            count = c;
        }
        public UIUpdateSuppressor()
        {
            count++;
        }
        #region IDisposable Support

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Don't need to do anything to dispose unmanaged state
                }

                // The guard keeps the count from going below zero, and disposedValue makes a
                // second Dispose do nothing.
                if (count > 0)
                    count--;

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        bool disposedValue = false; // To detect redundant calls
        #endregion
    }
}
