using System;
using System.Globalization;
using static evrilix.ReportServer.ClientApi.Services.ExportService;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// The files of an exported report: their download links and their paths relative to the export.
    /// </summary>
    public class ExportResult
    {
        private readonly IReportServerClientInternal _client;

        public bool IsFromCache { get; private set; }
        public string FirstPageFilePath { get; private set; }
        public string[] FileUrls { get; private set; }
        public string[] RelativeFilePaths { get; private set; }
        /// <summary>Until when the server keeps the files; null when it gives no time.</summary>
        public DateTime? ExpiresOnUtc { get; private set; }

        internal ExportResult(IReportServerClientInternal client, ExportResultDto dto)
        {
            _client = client;
            IsFromCache = dto.IsFromCache;
            FirstPageFilePath = dto.FirstPageFilePath;
            FileUrls = dto.FileUrls ?? new string[0];
            RelativeFilePaths = dto.RelativeFilePaths ?? new string[0];
            if (!string.IsNullOrEmpty(dto.ExpiresOnUtc))
                ExpiresOnUtc = DateTime.ParseExact(dto.ExpiresOnUtc, "s", CultureInfo.InvariantCulture);
        }
    }
}
