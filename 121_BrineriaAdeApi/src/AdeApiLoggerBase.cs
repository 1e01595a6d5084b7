namespace Brineria.Ade.Api
{
    /// <summary>
    /// Logger der Ade-Api: die Applikation leitet ab und schreibt die Meldungen, wohin sie will
    /// </summary>
    public abstract class AdeApiLoggerBase
    {
        public abstract void Debug(object message);

        public abstract void DebugFormat(string format, params object[] args);

        public abstract void Info(object message);

        public abstract void InfoFormat(string format, params object[] args);

        public abstract void Error(object message);

        public abstract void ErrorFormat(string format, params object[] args);

        /// <summary>
        /// Protokolliert den Namen der aufgerufenen Methode
        /// </summary>
        /// <param name="methodName">Name der Methode</param>
        public void InfoMethodName(string methodName)
        {
            InfoFormat("--- {0} ---", methodName);
        }
    }
}
