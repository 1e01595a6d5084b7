namespace BauAppServices.Client
{
    using Newtonsoft.Json.Converters;

    /// <summary>
    /// Dates without time ("yyyy-MM-dd") of the service's DTOs, as 074 keeps them for its own DTOs.
    /// </summary>
    internal class DateFormatConverter : IsoDateTimeConverter
    {
        public DateFormatConverter()
        {
            DateTimeFormat = "yyyy-MM-dd";
        }
    }
}
