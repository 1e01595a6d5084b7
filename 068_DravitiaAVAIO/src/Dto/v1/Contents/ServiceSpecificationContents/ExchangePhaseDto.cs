namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Transfer form of the AVA model's ExchangePhase, member for member, so the mapper converts them by name.
    /// </summary>
    public enum ExchangePhaseDto
    {

    }
}
