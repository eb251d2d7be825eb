using System;

namespace Zenrara
{
    public class ResponseSuppressor : IDisposable
    {
        /// <summary>
        /// One shared count for all instances. SuppressResponse stays true until every live
        /// instance is disposed, and NewLogEx logs nothing meanwhile.
        /// </summary>
        static int count;

        public static bool SuppressResponse
        {
            get => count > 0;
        }

        public static bool AllowResponse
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

                // disposedValue limits each instance to one decrement, and the count never drops
                // below zero.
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
        public ResponseSuppressor() => ++count;

    }//ResponseSuppressor
}
