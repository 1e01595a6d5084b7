/*
 * Sets the note text's standardized description to the description's StLNo reference, but only
 * when the description exists and StLNo is to be serialized. Otherwise the note text is left
 * unchanged.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2_3;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ServiceSpecification.Elements
{
    /// <summary>
    /// Reads the standard text (StLNo) a description is taken from.
    /// </summary>
    internal static class StandardsReferenceReader
    {
        internal static void ReadStandardReferences(NoteText noteText, tgDescription description)
        {
            if (description?.ShouldSerializeStLNo() == true)
            {
                noteText.StandardizedDescription = new StandardizedDescription { StandardReference = description.StLNo };
            }
        }
    }
}
