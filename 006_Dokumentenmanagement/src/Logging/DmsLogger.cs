namespace Dokumentenmanagement.Logging
{
    public static class DmsLogger
    {
        private static ILogger _Instance;

        /// <summary>
        /// Gibt den Logger an, der von der Anwendung verwendet werden kann.
        /// </summary>
        public static ILogger Instance
        {
            get
            {
                // Lazy default without locking: concurrent first access may create several
                // ConsoleLogger instances, and since they ignore all input this has no effect.
                if (_Instance == null)
                {
                    _Instance = new ConsoleLogger();
                }
                return _Instance;
            }
            // Setting null brings the ConsoleLogger fallback back on the next read.
            set
            {
                _Instance = value;
            }
        }
    }
}
