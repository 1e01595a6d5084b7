using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Transfer form of the AVA model's Origin, member for member.
    /// </summary>
    public enum OriginDto
    {
        Unknown,
        Reb
    }
}
