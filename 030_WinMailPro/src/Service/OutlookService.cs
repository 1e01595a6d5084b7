/*
 * Outlook-facing service that only takes its Outlook handler, logger, helper service and settings
 * service in the constructor and stores them; it declares no other members.
 */
using Calvario.OutlookConnector.Contract;
using Calvario.OutlookConnector.Contract.Models;
using Microsoft.Extensions.Logging;
using WinMailPro.Contracts.Services;

namespace WinMailPro.Service
{
    public class OutlookService : IOutlookService
    {
        private IOutlookHandler _outlookHandler;
        private ILogger _iLogger;
        private MiscService _miscService;
        private SettingsService _iSettings;

        public OutlookService(IOutlookHandler outlookHandler, ILogger logger, MiscService miscService, SettingsService settings)
        {
            _outlookHandler = outlookHandler;
            _iLogger = logger;
            _miscService = miscService;
            _iSettings = settings;
        }
    }
}
