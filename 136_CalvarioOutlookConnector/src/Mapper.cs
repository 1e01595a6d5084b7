/*
 * Converts Outlook interop appointment and folder objects into the connector's contract models by
 * copying selected properties, with the list method reusing the single-folder conversion for each
 * element.
 */
using Calvario.OutlookConnector.Contract.Models;
using Microsoft.Extensions.Logging;
using Microsoft.Office.Interop.Outlook;
using System;
using System.Collections.Generic;
using System.Linq;
using Exception = System.Exception;
using Folder = Calvario.OutlookConnector.Contract.Models.Folder;

namespace Calvario.OutlookConnector
{
    internal class Mapper
    {
        public static Appointment OLAppointmentToAppointment(AppointmentItem olAppointment)
        {
            // Only these six properties are copied, and they are taken as they stand, with no
            // conversion.
            return new Appointment
            {
                Subject = olAppointment.Subject,
                Body = olAppointment.Body,
                AllDayEvent = olAppointment.AllDayEvent,
                Start = olAppointment.Start,
                End = olAppointment.End,
                Location = olAppointment.Location
            };

        }

        public static Folder OLFolderToFolder(ref Microsoft.Office.Interop.Outlook.Folder olFolder)
        {
            // SubFolders starts as an empty list rather than null, so callers can add children
            // without a null check; nested Outlook folders are not read here.
            return new Folder
            {
                EntryID = olFolder.EntryID,
                Name = olFolder.Name,
                StoreID = olFolder.StoreID,
                SubFolders = new List<Folder>()
            };
        }

        public static List<Folder> OlFolderListToFolderList(ref List<Microsoft.Office.Interop.Outlook.Folder> olFolders)
        {
            // Output keeps input order and count. The lambda passes its own parameter by ref, so
            // the caller's list entries are not replaced.
            return olFolders.Select(folder =>
            {
                return OLFolderToFolder(ref folder);
            }).ToList();
        }

    }
}
