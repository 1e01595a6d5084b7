/*
 * Turns a Project into JSON and back by way of ProjectDto. The mapper converts between the domain
 * object and the DTO, and Newtonsoft.Json handles the text with settings that drop nulls and
 * default values.
 */
using Dravitia.AVA.IO.Dto.v1;
using Newtonsoft.Json;
using System;

namespace Dravitia.AVA.IO
{
    public static class JsonHelper
    {
        /// <summary>
        /// Each call returns a new settings object. DefaultValueHandling.Ignore also omits values
        /// equal to a DefaultValue attribute, such as a ProjectDto.PriceAccuracy of 3.
        /// </summary>
        public static JsonSerializerSettings GetJsonSerializerSettings()
        {
            return new JsonSerializerSettings()
            {
                // Don't include values with null assigned
                NullValueHandling = NullValueHandling.Ignore,
                // Don't include values where the value is the same as the default for the object type
                DefaultValueHandling = DefaultValueHandling.Ignore
            };
        }

        public static string ToJson(this Project project)
        {
            return SerializeToJson(project);
        }

        public static string SerializeToJson(this Project project)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            var dto = project.ConvertToDto();
            var serializerSettings = GetJsonSerializerSettings();

            return JsonConvert.SerializeObject(dto, serializerSettings);
        }

        public static Project DeserializeFromJson(string json)
        {
            // Whitespace-only input such as "  " is rejected too, with the same
            // ArgumentNullException as a null string.
            if (string.IsNullOrWhiteSpace(json))
            {
                throw new ArgumentNullException(nameof(json));
            }

            var serializerSettings = GetJsonSerializerSettings();
            var dto = JsonConvert.DeserializeObject<ProjectDto>(json, serializerSettings);
            return dto.ConvertFromDto();
        }

    }
}
