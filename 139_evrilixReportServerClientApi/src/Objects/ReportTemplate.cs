/*
 * Holds a report template's fields on the client side. The internal constructor only ties the
 * object to the client, so a new instance keeps IsCreatedOnServer false and default values.
 * InitPropertiesWithDTO copies every field of a server entry onto the instance, marks it as
 * created on the server and returns the same object.
 */
using System;
using System.Globalization;
using static evrilix.ReportServer.ClientApi.Services.ReportTemplateService;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// A report template on the server, or a new one (IsCreatedOnServer false) made by NewTemplate.
    /// </summary>
    public class ReportTemplate
    {
        private readonly IReportServerClientInternal _client;

        public string Id { get; internal set; }
        /// <summary>
        /// A fresh instance starts as false; InitPropertiesWithDTO sets it to true.
        /// </summary>
        public bool IsCreatedOnServer { get; internal set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string ExportLink { get; private set; }
        public bool HasParameters { get; private set; }
        /// <summary>
        /// The setter is public, unlike ExportLink or CreatedBy, so a caller can pick the default
        /// profile before saving.
        /// </summary>
        public string DefaultExportProfileId { get; set; }
        public string CreatedBy { get; private set; }
        public DateTime CreatedOnUtc { get; private set; }
        public string ModifiedBy { get; internal set; }
        public DateTime ModifiedOnUtc { get; internal set; }
        public ReportProjectType ProjectType { get; internal set; }
        public string DataMember { get; set; }
        public TimeSpan MaxCacheTime { get; set; }
        public string ParentFolderId { get; set; }
        public string AdhocType { get; set; }
        public string Language { get; set; }

        internal ReportTemplate(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// Takes the server's state of the template; dates come in the sortable "s" format.
        /// </summary>
        internal ReportTemplate InitPropertiesWithDTO(ReportTemplateEntry dto)
        {
            Id = dto.Id;
            // Any template filled from a server entry counts as stored, whatever its Id holds.
            IsCreatedOnServer = true;
            Name = dto.Name;
            Description = dto.Description;
            ExportLink = dto.ExportLink;
            HasParameters = dto.HasParameters;
            DefaultExportProfileId = dto.DefaultExportProfileId;
            CreatedBy = dto.CreatedBy;
            // ParseExact with "s" accepts only the pattern yyyy-MM-ddTHH:mm:ss. A trailing Z,
            // fractional seconds or a null string throw, and the parsed value has
            // DateTimeKind.Unspecified, not Utc.
            CreatedOnUtc = DateTime.ParseExact(dto.CreatedOnUtc, "s", CultureInfo.InvariantCulture);
            ModifiedBy = dto.ModifiedBy;
            // This line follows the same rule, so one bad modification date also fails the whole
            // call, even after the earlier fields have been assigned.
            ModifiedOnUtc = DateTime.ParseExact(dto.ModifiedOnUtc, "s", CultureInfo.InvariantCulture);
            ProjectType = dto.ProjectType;
            DataMember = dto.DataMember;
            MaxCacheTime = dto.MaxCacheTime;
            ParentFolderId = dto.ParentFolderId;
            AdhocType = dto.AdhocType;
            Language = dto.Language;
            // Returning this lets a new instance be built and filled in one expression.
            return this;
        }

        public override string ToString()
        {
            // For a template that has not been filled and has had no name set, this returns null.
            return Name;
        }
    }
}
