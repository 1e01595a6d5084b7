namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public enum TargetEnum
    {
        /// <summary>
        /// Default value, so an unset target fails StarterArg.IsCorrect.
        /// </summary>
        Undefined,
        /// <summary>
        /// The member names are the --target values (ArgsConverter compares with ToString().ToLower()).
        /// </summary>
        LODAS,
        /// <summary>
        /// Lohn und Gehalt.
        /// </summary>
        LUG
    }
}
