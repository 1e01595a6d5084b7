namespace ProfiBuchen
{
    /// <summary>
    /// Exit code of the Codex PDF editor as the DMS passes it on with CodexEditorClosed (006's
    /// DokumentEditStarter calls the same code Saved): the document was saved.
    /// </summary>
    internal enum CodexEditorExitCode
    {
        ccOk = 1
    }
}
