namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public enum TargetEnum
    {
        /// <summary>
        /// Default value, so an unset target fails StarterArg.IsCorrect.
        /// </summary>
        Undefined,
        Lodas,
        LohnUndGehalt
    }
}
