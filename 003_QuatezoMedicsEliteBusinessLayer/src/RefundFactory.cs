/*
 * Lazily creates one shared RefundCheckManager on first request, locking so that concurrent
 * callers all receive the same instance.
 */
namespace Quatezo.MedicsElite.BusinessLayer
{
    public static class RefundFactory
    {

        private static RefundCheckManager manager;

        public static RefundCheckManager GetRefundManager()
        {
                        
            lock (syncRoot)
            {
                if (manager == null)
                {
                    manager = new RefundCheckManager();
                }
                return manager;
            }
        }

        /// <summary>
        /// Set during type initialization, so it exists before any caller locks on it.
        /// </summary>
        private static object syncRoot = new object();
    }
}
