/*
 * Connects to a locally installed Outlook through COM interop and exposes calendar, category,
 * folder and mail operations over it. All Outlook access goes through the shared static
 * Application property, which creates or recreates the COM object under a lock. Outlook items and
 * folders are turned into contract models such as Folder, Mail and Attachment. Most failures come
 * back as an Exception or OCError value, or as null after a logged warning, rather than being
 * thrown. Copying and moving mail both run a duplicate check against the target folder, and a copy
 * is made by duplicating the item and then moving it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Office.Interop.Outlook;
using Calvario.OutlookConnector.Contract.Models;
using System.Linq;
using Microsoft.Office.Interop.Outlook;
using System.Text.RegularExpressions;
using Microsoft.Extensions.Logging;
using System.Runtime.InteropServices;
using Calvario.OutlookConnector.Contract;
using Codex.ErrorHandling;
using Exception = System.Exception;
using Folder = Calvario.OutlookConnector.Contract.Models.Folder;
using Category = Calvario.OutlookConnector.Contract.Models.Category;

namespace Calvario.OutlookConnector
{
	/// <summary>
	/// Instances hold only a logger; the Outlook connection and cached lookups are static, so every
	/// instance shares one Outlook process.
	/// </summary>
	public class OutlookHandler : IOutlookHandler
	{
		/// <summary>
		/// Shared COM Application object, created lazily by the Application property and replaced
		/// when it stops responding.
		/// </summary>
		private static Microsoft.Office.Interop.Outlook.Application _application;

		/// <summary>
		/// Serializes creation and revalidation of _application.
		/// </summary>
		private static object _applicationLock = new object();

		/// <summary>
		/// Null until IsOutlookInstalled has checked once or the setter has assigned a value.
		/// </summary>
		private static bool? _isOutlookInstalled = null;

		/// <summary>
		/// Starts empty so InvalidFolderNameChars fills it on first read.
		/// </summary>
		private static char[] _invalidFolderNameChars = [];

		private readonly ILogger<OutlookHandler> _logger;

		public static Microsoft.Office.Interop.Outlook.Application Application
		{
			get
			{
				// Check and replacement run under one lock so concurrent callers cannot each
				// create their own Outlook instance.
				lock (_applicationLock)
				{
					if (!IsOutlookInstalled)
					{
						throw new InvalidOperationException("Outlook is not installed.");
					}

					// A stale instance whose Version read throws, for example after Outlook was
					// closed, is replaced with a new connection.
					if (_application == null || !IsApplicationValid())
					{
						_application = new Microsoft.Office.Interop.Outlook.Application();
					}

					return _application;
				}
			}
		}

		public OutlookHandler(ILogger<OutlookHandler> logger)
		{
			_logger = logger;
		}

		/// <summary>
		/// The setter overrides the cached result; assigning false makes the Application property
		/// throw from then on.
		/// </summary>
		public static bool IsOutlookInstalled
		{
			get
			{
				// Cache the result to avoid repeated reflection calls
				if (!_isOutlookInstalled.HasValue)
				{
					try
					{
						// A registered Outlook.Application ProgID is taken as proof of
						// installation; any exception during lookup counts as not installed.
						if (Environment.OSVersion.Platform == PlatformID.Win32NT)
						{
							_isOutlookInstalled = Type.GetTypeFromProgID("Outlook.Application") != null;
						}
						else
						{
							// Outlook Interop is Windows-only
							_isOutlookInstalled = false;
						}
					}
					catch (Exception)
					{
						_isOutlookInstalled = false;
					}
				}
				return _isOutlookInstalled.Value;
			}
			set
			{
				_isOutlookInstalled = value;
			}
		}

		/// <summary>
		/// Lazy initialisation: the array is only empty before the first read, so the string is
		/// converted once.
		/// </summary>
		public static char[] InvalidFolderNameChars
		{
			get
			{
				if (!_invalidFolderNameChars.Any())
				{
					_invalidFolderNameChars = "<>\":\\/?|.".ToArray();
				}
				return _invalidFolderNameChars;
			}
		}

		/// <summary>
		/// Reading Version is a cheap COM round trip that throws if the process is gone. A null
		/// _application also yields true here, but the caller tests for null first.
		/// </summary>
		private static bool IsApplicationValid()
		{
			try
			{
				var version = _application?.Version;
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Returns null on success and the caught exception on failure, so callers test the result
		/// instead of catching.
		/// </summary>
		public Exception CreateAppointment(string subject, string body, bool allDayEvent, DateTime start, DateTime end, string location)
		{
			try
			{
				var appointment = (AppointmentItem)Application.CreateItem(OlItemType.olAppointmentItem);
				appointment.Subject = subject;
				appointment.Body = body;
				appointment.AllDayEvent = allDayEvent;
				// For all-day events times are dropped and End becomes midnight after the end day,
				// so that last day is included in the event.
				appointment.Start = allDayEvent ? start.Date : start;
				appointment.End = allDayEvent ? end.Date.AddDays(1) : end;
				appointment.Location = location;
				appointment.Save();
				return null;
			}
			catch (Exception ex)
			{
				return ex;
			}
		}

		/// <summary>
		/// Any failure is logged and swallowed, so callers always receive null.
		/// </summary>
		public Exception AddCategory(string categoryName, CategoryColor color)
		{
			try
			{
				Application.Session.Categories.Add(categoryName, color);
				return null;
			}
			catch (Exception ex)
			{
				_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				return null; // error is ignored by design here
			}
		}

		/// <summary>
		/// Returns the first category whose name matches ignoring case, or null if none does.
		/// </summary>
		private Category GetCategory(string categoryName)
		{
			foreach (Microsoft.Office.Interop.Outlook.Category category in Application.Session.Categories)
			{
				if (category.Name.Equals(categoryName, StringComparison.OrdinalIgnoreCase))
				{
					return new Category { Name = category.Name, Color = (CategoryColor)category.Color };
				}
			}
			return null;
		}

		/// <summary>
		/// Outlook stores categories as one comma-separated string; "Red, Blue" becomes ["Red",
		/// "Blue"] after trimming each part.
		/// </summary>
		private static List<string> GetCategoriesFromMailItem(MailItem mailItem)
		{
			if (!string.IsNullOrEmpty(mailItem.Categories))
			{
				return mailItem.Categories.Split(',').ToList().Select(c => c.Trim()).ToList();
			}
			else
			{
				return new List<string>();
			}
		}

		/// <summary>
		/// Compared by exact string equality, so unlike GetCategory a different letter case does
		/// not match.
		/// </summary>
		public bool IsCategoryAssigned(Mail mail, string categoryName)
		{
			return mail.Categories.Contains(categoryName);
		}

		private void AssignCategory(Mail mail, string categoryName)
		{
		}

		private void RemoveCategoryAssignment(ref Mail mail, string categoryName)
		{
		}

		/// <summary>
		/// Names are compared exactly and case-sensitively.
		/// </summary>
		private static bool IsNotExcludedFolder(string folderName)
		{
			List<string> excludedFolderNames =
			[
				// Exchange mailbox specific folders
				"Conversation Action Settings",
				"Quick Step Settings",
				"RSS-Feeds",
			];
			return !excludedFolderNames.Contains(folderName);
		}

		/// <summary>
		/// Recursively copies olFolder into a Folder tree. A subfolder with a different default
		/// item type or an excluded name is dropped together with its whole subtree, but olFolder
		/// itself is always included.
		/// </summary>
		private static Folder GetFoldersOfType(MAPIFolder olFolder, Folder folderNode, OlItemType olItemType)
		{
			Folder folder = new Folder
			{
				EntryID = olFolder.EntryID,
				Name = olFolder.Name,
				StoreID = olFolder.StoreID,
				SubFolders = [],
			};
			foreach (MAPIFolder subfolder in olFolder.Folders)
			{
				// DefaultItemType is what separates mail folders from calendar, contact or task
				// folders.
				if (subfolder.DefaultItemType == olItemType && IsNotExcludedFolder(subfolder.Name))
				{
					folder.SubFolders.Add(GetFoldersOfType(subfolder, folder, olItemType));
				}
			}
			return folder;
		}

		/// <summary>
		/// Builds one mail-folder tree per top-level store folder of the MAPI namespace. The error
		/// part of the result is always null here.
		/// </summary>
		public (List<Folder>, OCError?) GetAllMailFolders()
		{
			var olRootFolderCollection = Application.GetNamespace("MAPI");
			var result = new List<Folder>();
			int cnt = olRootFolderCollection.Folders.Count;
			// Outlook collections are 1-based, so the loop runs from 1 to Count inclusive.
			for (int i = 1; i <= cnt; i++)
			{
				MAPIFolder olFolder = olRootFolderCollection.Folders[i];
				if (olFolder is not null)
				{
					Folder rootFolder = new Folder
					{
						EntryID = olFolder.EntryID,
						Name = olFolder.Name,
						StoreID = olFolder.StoreID,
						SubFolders = []
					};
					rootFolder = GetFoldersOfType(olFolder, rootFolder, OlItemType.olMailItem);
					result.Add(rootFolder);
				}
			}
			return (result, null);
		}

		private List<Appointment> GetAppointments(Folder folder, string filter, bool includeRecurrences = true)
		{
			return [];
		}

		private List<Appointment> GetAppointments(Folder folder, DateTime start, DateTime end)
		{
			return [];
		}

		private List<Appointment> GetAppointmentsByGlobalAppointmentID(Folder folder, string globalAppointmentID, bool includeRecurrences = true)
		{
			return [];
		}

		/// <summary>
		/// Any failure, including an unknown ID or a non-Folder result, returns null after logging.
		/// </summary>
		private Folder GetFolderByID(string id)
		{
			try
			{
				if (Application.Session.GetFolderFromID(id) is Microsoft.Office.Interop.Outlook.Folder folder)
				{
					return Mapper.OLFolderToFolder(ref folder);
				}
				return null;
			}
			catch (Exception ex)
			{
				_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				return null;
			}
		}

		/// <summary>
		/// Walks a backslash path from a top-level store down by name; "\\Mailbox\\Inbox\\Sub"
		/// becomes ["Mailbox", "Inbox", "Sub"]. Any missing segment yields null.
		/// </summary>
		private Folder GetFolderByPath(string path)
		{
			path = path.TrimStart('\\');
			var dirs = path.Split('\\');
			Microsoft.Office.Interop.Outlook.Folder folder = null;

			foreach (Microsoft.Office.Interop.Outlook.Folder subFolder in Application.Session.Folders)
			{
				try
				{
					// Top-level FolderPath values start with backslashes, so both sides are
					// compared without them. An exception here aborts the whole lookup rather than
					// skipping that store.
					if (subFolder.FolderPath.TrimStart('\\') == dirs[0])
					{
						folder = subFolder;
						break;
					}
				}
				catch (Exception ex)
				{
					_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
					return null;
				}
			}
			// The loop stops as soon as a segment cannot be resolved and folder becomes null.
			for (int i = 1, ub = dirs.Length - 1; i <= ub && folder != null; i++)
			{
				var currentDirName = dirs[i];

				try
				{
					// Folders[name] looks up a child by its display name.
					folder = folder.Folders[currentDirName] as Microsoft.Office.Interop.Outlook.Folder;
				}
				catch (Exception ex)
				{
					_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
					folder = null;
				}
			}

			if (folder == null)
			{
				return null;
			}
			else
			{
				return Mapper.OLFolderToFolder(ref folder);
			}
		}

		/// <summary>
		/// Yields null both when lookup fails and when the item is not of type TItem.
		/// </summary>
		private TItem GetItemByID<TItem>(string entryID) where TItem : class
		{
			try
			{
				return Application.Session.GetItemFromID(entryID) as TItem;
			}
			catch (Exception ex)
			{
				_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				return default(TItem);
			}
		}

		/// <summary>
		/// Outlook only exposes attachment content through SaveAsFile, so each attachment goes
		/// through a temporary file that is read into memory and then deleted.
		/// </summary>
		private static List<Calvario.OutlookConnector.Contract.Models.Attachment> GetAttachmentsFromMailItem(MailItem mailItem)
		{
			var result = new List<Calvario.OutlookConnector.Contract.Models.Attachment>();
			for (int i = 1; i <= mailItem.Attachments.Count; i++)
			{
				try
				{
					var filePath = Path.GetTempFileName();
					var att = mailItem.Attachments[i];
					att.SaveAsFile(filePath);
					var bytes = File.ReadAllBytes(filePath);
					att.SaveAsFile(filePath);
					result.Add(new Calvario.OutlookConnector.Contract.Models.Attachment
					{
						FileName = mailItem.Attachments[i].FileName,
						Index = mailItem.Attachments[i].Index,
						Data = bytes
					});
					File.Delete(filePath);
				}
				catch (Exception)
				{
					// Any failure is rethrown, so one unreadable attachment fails the whole call.
					throw;
				}
			}
			return result;
		}

		private static List<string> GetRecipientsFromMailItem(MailItem mailItem)
		{
			var result = new List<string>();
			foreach (Recipient recipient in mailItem.Recipients)
			{
				result.Add(recipient.Address);
			}
			return result;
		}

		/// <summary>
		/// Regex is matched anywhere in the subject and is case-sensitive; an invalid pattern
		/// throws here.
		/// </summary>
		private bool OlMailItemPassesFilter(MailItem mailItem, string subjectFiltersRegEx)
		{
			var match = Regex.Match(mailItem.Subject, subjectFiltersRegEx);
			return match.Success;
		}
		/// <summary>
		/// Restricts the folder to mails from midnight today minus lookBackTimeSpan onward; a 7-day
		/// span yields mails since midnight seven days ago. An invalid folder returns an empty list
		/// with that single error.
		/// </summary>
		public (List<Mail>, List<OCError>) GetFilteredMailsFromFolder(string folderEntryId, TimeSpan lookBackTimeSpan, string subjectFilterRegEx)
		{
			(List<MailItem> olMailItems, OCError? ocError) = GetAllOLMailItemsFromOLFolder(folderEntryId, OLFilter.GetMaxLookBackDateTimeFilter(DateTime.Today - lookBackTimeSpan));

			if (ocError != null)
			{
				return (new List<Mail>(), [ocError]);
			}

			List<Mail> ocMails = [];
			List<OCError> ocErrors = [];
			foreach (MailItem olMailItem in olMailItems)
			{
				// Mails lacking a subject, entry ID or sender address are skipped without an error
				// entry.
				if (olMailItem.Subject != null && olMailItem.EntryID != null && olMailItem.Sender?.Address != null)
				{
					// A null pattern keeps every mail. Exceptions raised while building the Mail
					// in this branch, such as attachment reads, are not caught.
					if (subjectFilterRegEx == null)
					{
						ocMails.Add(new Mail
						{
							EntryId = olMailItem.EntryID,
							Attachments = GetAttachmentsFromMailItem(olMailItem),
							Body = olMailItem.Body,
							Categories = GetCategoriesFromMailItem(olMailItem),
							Recipients = GetRecipientsFromMailItem(olMailItem),
							Sender = olMailItem.Sender.Address,
							Subject = olMailItem.Subject,
							SentOn = olMailItem.SentOn,
						});
					}
					else
					{
						// Failures for one mail are logged and recorded, and processing continues
						// with the next mail.
						try
						{
							if (OlMailItemPassesFilter(olMailItem, subjectFilterRegEx))
							{
								ocMails.Add(new Mail
								{
									EntryId = olMailItem.EntryID,
									Attachments = GetAttachmentsFromMailItem(olMailItem),
									Body = olMailItem.Body,
									Categories = GetCategoriesFromMailItem(olMailItem),
									Recipients = GetRecipientsFromMailItem(olMailItem),
									Sender = olMailItem.Sender.Address,
									Subject = olMailItem.Subject,
									SentOn = olMailItem.SentOn,
								});
							}
						}
						catch (Exception ex)
						{
							_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
							ocErrors.Add(new OCError
							{
								ErrorType = OCErrorType.Standart,
								Exception = new Exception("Error in OLMailItemPassesFilter, Filter: " + subjectFilterRegEx + ", Mailitem : " + olMailItem.Subject ?? "")
							});
							continue;
						}
					}
				}
			}
			return (ocMails, ocErrors);
		}

		/// <summary>
		/// Returns only MailItem entries matching the Restrict filter; other item kinds such as
		/// reports or meeting requests are dropped.
		/// </summary>
		private (List<MailItem>, OCError?) GetAllOLMailItemsFromOLFolder(string folderEntryID, string filter)
		{
			MAPIFolder annullierungsmailOLFolder;
			try
			{
				annullierungsmailOLFolder = Application.Session.GetFolderFromID(folderEntryID);
			}
			catch (Exception ex)
			{
				// An unresolvable folder ID returns an empty list together with a NoValidFolderId
				// error.
				return (new List<MailItem>(), new OCError
				{
					ErrorType = OCErrorType.NoValidFolderId,
					Exception = ex,
					Message = "InvalidFolderId: '" + folderEntryID + "'"
				});
			}

			List<MailItem> mailItems = [];
			foreach (object? obj in annullierungsmailOLFolder.Items.Restrict(filter))
			{
				if (obj is MailItem item)
				{
					mailItems.Add(item);
				}
			}
			return (mailItems, null);
		}

		/// <summary>
		/// Opens another Exchange user's default calendar folder. errMsg is reset to empty and only
		/// set when the own account is not Exchange or an exception occurs; other null returns
		/// leave it empty.
		/// </summary>
		public Folder GetSharedFolder(string mailRecipient, ref string errMsg)
		{
			errMsg = "";
			try
			{
				AddressEntry addrEntry = Application.Session.CurrentUser.AddressEntry;
				if (addrEntry == null)
				{
					return null;
				}
				// "EX" is the AddressEntry type of Exchange accounts; shared default folders are
				// only resolved for them.
				if (addrEntry.Type != "EX")
				{
					errMsg = "Typ des eigenen Kontos (Outlook.Application.Session.CurrentUser.AddressEntry.Type): " + addrEntry.Type;
					_logger.LogWarning("Typ des eigenen Kontos (Outlook.Application.Session.CurrentUser.AddressEntry.Type): {AddrEntryType}", addrEntry.Type);
					return null;
				}
				Recipient current = Application.Session.CurrentUser;
				if (current == null)
				{
					return null;
				}
				ExchangeUser exchangeUser = current.AddressEntry.GetExchangeUser();
				if (exchangeUser == null)
				{
					return null;
				}
				var mailRecipient2 = Application.Session.CreateRecipient(mailRecipient);
				if (mailRecipient2 == null)
				{
					return null;
				}
				// The recipient must resolve against the address book before its shared folder can
				// be requested.
				if (!mailRecipient2.Resolve())
				{
					return null;
				}
				if (Application.Session.GetSharedDefaultFolder(mailRecipient2, OlDefaultFolders.olFolderCalendar) is Microsoft.Office.Interop.Outlook.Folder sharedFolder)
				{
					return Mapper.OLFolderToFolder(ref sharedFolder);
				}
				return null;
			}
			catch (Exception ex)
			{
				errMsg = ex.Message;
				_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				return null;
			}
		}

		/// <summary>
		/// Flattens the folder tree depth first: each subfolder is followed directly by all of its
		/// descendants. A subfolder that fails is logged and skipped.
		/// </summary>
		private List<Microsoft.Office.Interop.Outlook.Folder> GetSubFolders(Microsoft.Office.Interop.Outlook.Folder folder)
		{
			try
			{
				// Probes access to Folders once; if it throws, the empty list is returned instead
				// of failing in the loop.
				_ = folder.Folders;
			}
			catch (Exception ex)
			{
				_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				return new List<Microsoft.Office.Interop.Outlook.Folder>();
			}
			List<Microsoft.Office.Interop.Outlook.Folder> result = [];
			for (int i = 1; i <= folder.Folders.Count; i++)
			{
				try
				{
					Microsoft.Office.Interop.Outlook.Folder subFolder = (Microsoft.Office.Interop.Outlook.Folder)folder.Folders[i];
					result.Add(subFolder);
					var subSubFolders = GetSubFolders(subFolder).ToList();
					result.AddRange(subSubFolders);
				}
				catch (Exception ex)
				{
					_logger.LogWarning("{ErrorMessage}", ex.GetErrMsg());
				}
			}
			return result;
		}

		/// <summary>
		/// Replaces each character of InvalidFolderNameChars, then trims; " a.b " with '_' becomes
		/// "a_b".
		/// </summary>
		public string ReplaceInvalidFolderNameChars(string folderName, char replacementChar)
		{
			foreach (var c in InvalidFolderNameChars)
			{
				folderName = folderName.Replace(c, replacementChar);
			}
			folderName = folderName.Trim();
			return folderName;
		}

		/// <summary>
		/// A mail counts as a duplicate when any mail in the target folder within the look-back
		/// window has the same SentOn. A match returns true together with a MailAlreadyExists
		/// error, and an invalid folder returns false with that folder's error.
		/// </summary>
		private (bool, OCError?) MailItemAlreadyExistsInOLFolder(MailItem newMail, string targetFolderId, TimeSpan lookBackTimeSpan)
		{
			(List<MailItem> mailItems, OCError? ocError) = GetAllOLMailItemsFromOLFolder(targetFolderId, OLFilter.GetMaxLookBackDateTimeFilter(DateTime.Today - lookBackTimeSpan));

			if (ocError != null)
			{
				return (false, ocError);
			}
			foreach (MailItem olMailItem in mailItems)
			{
				if (olMailItem.SentOn == newMail.SentOn)
				{
					return (true, new OCError
					{
						ErrorType = OCErrorType.MailAlreadyExists,
						Exception = new Exception(),
						Message = $"The mail ({newMail.EntryID}) with subject [{newMail.Subject}] already exists in the folder"
					});
				}
			}
			return (false, null);
		}

		/// <summary>
		/// Returns null on success. The duplicate check runs before copying so no copy is made for
		/// a mail the target already holds.
		/// </summary>
		public OCError? CopyMailToOLFolder(string mailEntryId, string targetFolderID, TimeSpan lookbackTimespan)
		{
			MailItem olMailItem;
			try
			{
				olMailItem = Application.Session.GetItemFromID(mailEntryId);
			}
			catch (Exception ex)
			{
				return new OCError
				{
					ErrorType = OCErrorType.NoValidMailEntryId,
					Exception = ex
				};
			}

			(bool? mailOnFolderExists, OCError? ocErrorReturn) = MailItemAlreadyExistsInOLFolder(olMailItem, targetFolderID, lookbackTimespan);
			// MailAlreadyExists is handled below by the boolean; every other error is returned as
			// is.
			if (ocErrorReturn != null && ocErrorReturn.ErrorType != OCErrorType.MailAlreadyExists)
			{
				return ocErrorReturn;
			}

			if (mailOnFolderExists.GetValueOrDefault())
			{
				return new OCError
				{
					ErrorType = OCErrorType.MailAlreadyExists,
					Exception = new Exception("MailAlready exists")
				};
			}

			MailItem copy;
			try
			{
				copy = olMailItem.Copy() as MailItem;
			}
			catch (Exception ex)
			{
				return new OCError
				{
					ErrorType = OCErrorType.CopyMailFailed,
					Exception = ex,
					Message = "Copying Email(" + olMailItem.EntryID + "/" + olMailItem.Subject + ") to folder(" + targetFolderID + ") failed"
				};
			}

			// The copy is first created in the source mail's folder, so this move re-runs the
			// duplicate check against the target; its returned error is passed to the caller, and a
			// failed or skipped move deletes the copy again.
			OCError? moveError = MoveMailToOLFolder(copy.EntryID, targetFolderID, lookbackTimespan);
			if (moveError != null)
			{
				copy.Delete();
			}
			return moveError;
		}

		/// <summary>
		/// Returns null on success; otherwise an OCError describing which step failed.
		/// </summary>
		public OCError MoveMailToOLFolder(string mailEntryId, string targetFolderID, TimeSpan lookBackTimeSpan)
		{
			MailItem olMailItem;

			try
			{
				olMailItem = Application.Session.GetItemFromID(mailEntryId);
			}
			catch (Exception ex)
			{
				return new OCError
				{
					ErrorType = OCErrorType.NoValidMailEntryId,
					Exception = ex
				};
			}

			(bool? mailOnFolderExists, OCError? ocErrorReturn) = MailItemAlreadyExistsInOLFolder(olMailItem, targetFolderID, lookBackTimeSpan);
			// Same check order as CopyMailToOLFolder: only errors other than MailAlreadyExists are
			// returned here.
			if (ocErrorReturn != null && ocErrorReturn.ErrorType != OCErrorType.MailAlreadyExists)
			{
				return ocErrorReturn;
			}

			if (mailOnFolderExists.GetValueOrDefault())
			{
				return new OCError
				{
					ErrorType = OCErrorType.MailAlreadyExists,
					Exception = new Exception("MailAlready exists")
				};
			}

			MAPIFolder targetFolder;
			try
			{
				// Resolved only after the duplicate check has passed.
				targetFolder = Application.Session.GetFolderFromID(targetFolderID);
			}
			catch (Exception ex)
			{
				return new OCError
				{
					ErrorType = OCErrorType.NoOutlookProjectFolder,
					Exception = ex,
					Message = $"Folder({targetFolderID}) does not exist. Mail subject was: [{olMailItem.Subject}]"
				};
			}
			try
			{
				// Move relocates the item into targetFolder.
				olMailItem.Move(targetFolder);
			}
			catch (Exception ex)
			{
				return new OCError
				{
					ErrorType = OCErrorType.MovingMailFailed,
					Exception = ex,
					Message = "Moving Email(" + olMailItem.EntryID + "/" + olMailItem.Subject + ") to folder(" + targetFolderID + ") failed"
				};
			}
			return null;
		}
	}
}
