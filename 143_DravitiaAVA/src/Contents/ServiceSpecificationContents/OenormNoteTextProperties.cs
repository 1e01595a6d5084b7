namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// ÖNORM properties of a note text.
    /// </summary>
    public class OenormNoteTextProperties
    {
    }
}
