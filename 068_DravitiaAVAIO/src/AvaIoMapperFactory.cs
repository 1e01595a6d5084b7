/*
 * Builds a single AutoMapper mapper from DravitiaAvaIoProfile once, on first use, and shares it
 * through this property.
 */
using AutoMapper;
using Dravitia.AVA.IO.Configuration.v1;

namespace Dravitia.AVA.IO
{
    public static class AvaIoMapperFactory
    {
        public static IMapper Mapper { get; } = new MapperConfiguration(cfg =>
        {
            cfg.AddProfile<DravitiaAvaIoProfile>();
        }).CreateMapper();
    }
}
