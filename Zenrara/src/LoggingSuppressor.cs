using System;


namespace Zenrara
{
    public class LoggingSuppressor : IDisposable
    {
        /// <summary>
        /// Shared by every instance, so suppressors nest: logging stays off until each live one is
        /// disposed. Use them in using blocks.
        /// </summary>
        static int count;

        public static bool SuppressLogging
        {
            get => count > 0;
        }

        public static bool AllowLogging
        {
            get => count == 0;
        }

        #region IDisposable Pattern

        private bool disposedValue = false;

        // This code added to correctly implement the disposable pattern.
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                }

                // Each instance lowers the count at most once, and the count never drops below
                // zero.
                if (count > 0)
                    count -= 1;
            }
            disposedValue = true;
        }

        // This code is added to correctly implement the disposable pattern.
        public void Dispose()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
            GC.SuppressFinalize(this);
        } //IDisposable Pattern

        #endregion
        /// <summary>
        /// The shared count is changed without any locking.
        /// </summary>
        public LoggingSuppressor() => ++count;
    }
}
