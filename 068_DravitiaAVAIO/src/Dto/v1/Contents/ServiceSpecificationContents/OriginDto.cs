using AutoMapper;
using Newtonsoft.Json;
using Dravitia.AVA.IO.Enums;
using Dravitia.AVA.IO.Dto.v1.Enums;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
}
