namespace Dravitia.AVA.IO.Dto.v1.Interfaces
{
    /// <summary>
    /// Transfer form of the AVA model's PositionType, member for member, so the mapper converts them by name.
    /// </summary>
    public enum PositionTypeDto
    {

    }
}
