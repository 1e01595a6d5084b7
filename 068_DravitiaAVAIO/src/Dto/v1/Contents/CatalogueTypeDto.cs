namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    /// <summary>
    /// Transfer form of the AVA model's CatalogueType, member for member, so the mapper converts them by name.
    /// </summary>
    public enum CatalogueTypeDto
    {

    }
}
