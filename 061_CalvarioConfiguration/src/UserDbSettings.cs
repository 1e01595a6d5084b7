/*
 * Stores typed per-user settings as text rows in SQL Server settings tables. Each public read or
 * write overload fills in defaults (database, company number, empty category, user scope) and ends
 * in one core TryReadSetting or WriteSetting. That core maps the SettingsDb to a table prefix and
 * the UserScope to a user-id string, and asks the factory for a repository bound to that database
 * and company. It then converts the value to or from de-DE-formatted text. Reads without a scope
 * search every scope in turn, while writes without a scope use the default scope.
 */
using Calvario.Configuration.Contract;
using Calvario.Configuration.DataClasses;
using Calvario.Configuration.Factories;
using Calvario.Configuration.Repositories;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Calvario.Configuration
{
    public class UserDbSettings : ISettings, IDbSettings
    {
        /// <summary>
        /// Table prefix for each SettingsDb. Names containing "Global" after the leading X go to
        /// the shared Velvelor catalog, and the rest go to the company catalog. For example, XPAS
        /// with company 7 reads XPAS_Einstellungen in Velvelor007.
        /// </summary>
        private readonly Dictionary<SettingsDb, string> _dbNames;
        /// <summary>
        /// UserID column value for each scope. It is built once in the constructor, so the machine
        /// and user names are those at construction time.
        /// </summary>
        private readonly Dictionary<UserScope, string> _userIds;
        private readonly IEinstellungenRepositoryFactory _einstRepoFactory;

        private readonly SettingsDb _defaultDb;
        private readonly UserScope _defaultUserScope;
        /// <summary>
        /// Company number used by overloads that take no firmenNr.
        /// </summary>
        private readonly int _defaultFirmenNr;

        /// <summary>
        /// The default company is the connection's DbNo.
        /// </summary>
        public UserDbSettings(DbConnectionSettings dbConnectionSettings, int userId, SettingsDb defaultDb, UserScope defaultUserScope)
            : this(dbConnectionSettings, userId, defaultDb, defaultUserScope, dbConnectionSettings.DbNo)
        {
        }

        /// <summary>
        /// userId is the numeric application user stored for UserScope.User; defaultDb,
        /// defaultUserScope and defaultFirmenNr fill in what the shorter overloads leave out.
        /// </summary>
        public UserDbSettings(DbConnectionSettings dbConnectionSettings, int userId, SettingsDb defaultDb, UserScope defaultUserScope, int defaultFirmenNr)
        {
            _defaultDb = defaultDb;
            _defaultUserScope = defaultUserScope;
            _defaultFirmenNr = defaultFirmenNr;

            _dbNames = new Dictionary<SettingsDb, string>
            {
                { SettingsDb.XPASGLOBAL, "XPASGLOBAL" },
                { SettingsDb.XPAS, "XPAS" },
                { SettingsDb.XARCHIVGLOBAL, "XARCHIVGLOBAL" },
                { SettingsDb.XARCHIV, "XARCHIV"},
                { SettingsDb.XPLANERGLOBAL, "XPLANERGLOBAL" },
                { SettingsDb.XPLANER, "XPLANER" },
                { SettingsDb.XBZPGLOBAL, "XBZPGLOBAL" },
                { SettingsDb.XBZP, "XBZP" },
                { SettingsDb.XVELVELORGLOBAL, "XVELVELORGLOBAL" },
                { SettingsDb.XVELVELOR, "XVELVELOR" },
                { SettingsDb.XTELEFONIEPLUSGLOBAL, "XTELEFONIEPLUSGLOBAL" },
                { SettingsDb.XTELEFONIEPLUS, "XTELEFONIEPLUS" },
                { SettingsDb.XOPGLOBAL, "XOPGLOBAL" },
                { SettingsDb.XOP, "XOP" },
                { SettingsDb.XWINARCHIVDMSGLOBAL, "XWINARCHIVDMSGLOBAL" },
                { SettingsDb.XWINARCHIVDMS, "XWINARCHIVDMS" },
                { SettingsDb.XAPMGLOBAL, "XAPMGLOBAL" },
                { SettingsDb.XAPM, "XAPM" }
            };

            var machineName = Environment.MachineName;
            var userName = Environment.UserName;

            // For machine PC01 and user abc: User gives the number as text, Compound gives
            // "PC01\abc" (the same form as the GeändertWer stamp), Domain gives "\abc", Machine
            // gives "PC01\", and None gives "".
            _userIds = new Dictionary<UserScope, string>
            {
                { UserScope.User, userId.ToString() },
                { UserScope.Compound, machineName + @"\" + userName },
                { UserScope.Domain, @"\" + userName },
                { UserScope.Machine, machineName + @"\" },
                { UserScope.None, "" }
            };

            // The factory keeps the connection settings, and each read or write then gets a new
            // repository for its database and company.
            _einstRepoFactory = new EinstellungenRepositoryFactory(dbConnectionSettings);
        }

        /// <summary>
        /// An empty or null category leaves the key as is; otherwise category "Grid" and key
        /// "Width" give "Grid_Width", the value stored in the Einstellung column.
        /// </summary>
        private string ComposeKey(string category, string key) =>
            (string.IsNullOrEmpty(category)) ? key : $"{category}_{key}";


        #region ISettings

        /// <summary>
        /// Overloads without a SettingsDb or category pass "" as the category and defer to the next
        /// more specific overload, ending in the private core below.
        /// </summary>
        public bool TryReadSetting<TValue>(string key, out TValue value) =>
            TryReadSetting(_defaultFirmenNr, "", key, out value);

        public bool TryReadSetting<TValue>(int firmenNr, string key, out TValue value) =>
             TryReadSetting(firmenNr, "", key, out value);

        public bool TryReadSetting<TValue>(string key, UserScope userScope, out TValue value) =>
            TryReadSetting(_defaultFirmenNr, "", key, userScope, out value);

        public bool TryReadSetting<TValue>(int firmenNr, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(firmenNr, "", key, userScope, out value);

        public bool TryReadSetting<TValue>(SettingsDb db, string key, out TValue value) =>
            TryReadSetting(db, _defaultFirmenNr, "", key, out value);

        public bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string key, out TValue value) =>
            TryReadSetting(db, firmenNr, "", key, out value);

        public bool TryReadSetting<TValue>(SettingsDb db, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(db, _defaultFirmenNr, "", key, userScope, out value);

        public bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(db, firmenNr, "", key, userScope, out value);

        public bool TryReadSetting<TValue>(string category, string key, out TValue value) =>
            TryReadSetting(_defaultDb, _defaultFirmenNr, category, key, out value);

        public bool TryReadSetting<TValue>(int firmenNr, string category, string key, out TValue value) =>
            TryReadSetting(_defaultDb, firmenNr, category, key, out value);

        public bool TryReadSetting<TValue>(string category, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(_defaultDb, _defaultFirmenNr, category, key, userScope, out value);

        public bool TryReadSetting<TValue>(int firmenNr, string category, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(_defaultDb, firmenNr, category, key, userScope, out value);

        /// <summary>
        /// Without a scope, null is passed, so the core searches every user-id scope.
        /// </summary>
        public bool TryReadSetting<TValue>(SettingsDb db, string category, string key, out TValue value) =>
            TryReadSetting(db, _defaultFirmenNr, category, key, null, out value);

        public bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, out TValue value) =>
            TryReadSetting(db, firmenNr, category, key, null, out value);


        public bool TryReadSetting<TValue>(SettingsDb db, string category, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(db, _defaultFirmenNr, category, key, (UserScope?)userScope, out value);

        /// <summary>
        /// Casting to UserScope? makes overload resolution pick the private core; without the cast,
        /// this call would bind to this same method.
        /// </summary>
        public bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, UserScope userScope, out TValue value) =>
            TryReadSetting(db, firmenNr, category, key, (UserScope?)userScope, out value);

        /// <summary>
        /// Core read: looks up the setting under the scope's user id. With a null scope it tries
        /// each value of _userIds in enumeration order (added as User, Compound, Domain, Machine,
        /// None) until one matches, then parses Wert into TValue. Returns false when no row matches
        /// or the text does not parse. Unsupported TValue types throw ArgumentException, but only
        /// once a row has been found.
        /// </summary>
        private bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, UserScope? userScope, out TValue value)
        {
            // Throws KeyNotFoundException for a SettingsDb value not in _dbNames.
            var dbName = _dbNames[db];

            IEinstellungenRepository repository = _einstRepoFactory.Create(dbName, firmenNr);
            var composedKey = ComposeKey(category, key);
            Einstellungen? einstellung = null;
            var userIds = new List<string>();
            if (userScope is not null)
                userIds.Add(_userIds[(UserScope)userScope]);
            else
                userIds = _userIds.Values.ToList();

            // Each lookup is a separate query on a new connection, and the first scope with a row
            // wins; for example, a per-user value hides a machine-wide one.
            foreach (var uid in userIds)
            {
                einstellung = repository.GetByEinstellungUserId(composedKey, uid);
                if (einstellung != null)
                    break;
            }
            if (einstellung == null)
            {
                value = default;
                return false;
            }
            // Wert is never null here because CStr maps NULL to "", and an empty string fails
            // every parse except String.
            var settingValue = einstellung.Wert;
            switch (Type.GetTypeCode(typeof(TValue)))
            {
                case TypeCode.String:
                    value = (TValue)Convert.ChangeType(settingValue, typeof(TValue));
                    return true;
                case TypeCode.Int32:
                    var i = 0;
                    if (int.TryParse(settingValue, out i))
                    {
                        value = (TValue)Convert.ChangeType(i, typeof(TValue));
                        return true;
                    }
                    break;
                case TypeCode.Double:
                    var d = 0.0;
                    // Parsed with de-DE, so the comma is the decimal separator, matching how
                    // WriteSetting formats doubles: "2,5" reads as 2.5.
                    if (double.TryParse(settingValue, NumberStyles.Float, CultureInfo.CreateSpecificCulture("de-DE"), out d))
                    {
                        value = (TValue)Convert.ChangeType(d, typeof(TValue));
                        return true;
                    }
                    break;
                case TypeCode.Boolean:
                    var b = false;
                    // Accepts "True" or "False" in any letter case, as written by WriteSetting.
                    if (Boolean.TryParse(settingValue, out b))
                    {
                        value = (TValue)Convert.ChangeType(b, typeof(TValue));
                        return true;
                    }
                    break;
                case TypeCode.DateTime:
                    DateTime dt;
                    // Parsed with de-DE, the culture WriteSetting formats dates with:
                    // day.month.year followed by hours, minutes and seconds.
                    if (DateTime.TryParse(settingValue, CultureInfo.CreateSpecificCulture("de-DE"), DateTimeStyles.None, out dt))
                    {
                        value = (TValue)Convert.ChangeType(dt, typeof(TValue));
                        return true;
                    }
                    break;
                default:
                    // Only string, int, double, bool and DateTime are supported; the type check
                    // comes after the lookup, so an unsupported type still causes a query.
                    throw new ArgumentException($"Der Datentyp {typeof(TValue).Name} wird nicht von der Methode TryReadSetting unterstützt", nameof(TValue));
            }
            // Reached when a row exists but its text does not parse as TValue; value is reset to
            // default.
            value = default;
            return false;
        }



        /// <summary>
        /// Write overloads without a scope use _defaultUserScope, unlike reads, which then search
        /// all scopes. Overloads without a category write "", and all of them end in the full
        /// overload at the end.
        /// </summary>
        public void WriteSetting<TValue>(string key, TValue value) =>
            WriteSetting(_defaultFirmenNr, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(int firmenNr, string key, TValue value) =>
            WriteSetting(firmenNr, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(SettingsDb db, string key, TValue value) =>
            WriteSetting(db, _defaultFirmenNr, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(SettingsDb db, int firmenNr, string key, TValue value) =>
            WriteSetting(db, firmenNr, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(string key, TValue value, UserScope userScope) =>
            WriteSetting(_defaultFirmenNr, "", key, value, userScope);

        public void WriteSetting<TValue>(int firmenNr, string key, TValue value, UserScope userScope) =>
            WriteSetting(firmenNr, "", key, value, userScope);

        public void WriteSetting<TValue>(SettingsDb db, string key, TValue value, UserScope userScope) =>
            WriteSetting(db, _defaultFirmenNr, "", key, value, userScope);

        public void WriteSetting<TValue>(SettingsDb db, int firmenNr, string key, TValue value, UserScope userScope) =>
            WriteSetting(db, firmenNr, "", key, value, userScope);

        public void WriteSetting<TValue>(string category, string key, TValue value) =>
            WriteSetting(_defaultFirmenNr, category, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(int firmenNr, string category, string key, TValue value) =>
            WriteSetting(firmenNr, category, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(SettingsDb db, string category, string key, TValue value) =>
            WriteSetting(db, _defaultFirmenNr, category, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, TValue value) =>
            WriteSetting(db, firmenNr, category, key, value, _defaultUserScope);

        public void WriteSetting<TValue>(int firmenNr, string category, string key, TValue value, UserScope userScope) =>
            WriteSetting(_defaultDb, firmenNr, category, key, value, userScope);

        public void WriteSetting<TValue>(string category, string key, TValue value, UserScope userScope) =>
            WriteSetting(_defaultDb, _defaultFirmenNr, category, key, value, userScope);

        public void WriteSetting<TValue>(SettingsDb db, string category, string key, TValue value, UserScope userScope) =>
            WriteSetting(db, _defaultFirmenNr, category, key, value, userScope);

        /// <summary>
        /// Core write: formats the value as text, composes the key, and resolves the user id and
        /// table prefix, then upserts through a new repository. It throws ArgumentException for an
        /// unsupported TValue before touching the database.
        /// </summary>
        public void WriteSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, TValue value, UserScope userScope)
        {
            string stringValue;
            switch (Type.GetTypeCode(typeof(TValue)))
            {
                case TypeCode.String:
                    // A null string is stored as NULL and reads back as "".
                    stringValue = (string)(object)value;
                    break;
                case TypeCode.Int32:
                    var num = (int)(object)value;
                    stringValue = num.ToString();
                    break;
                case TypeCode.Double:
                    var d = (double)(object)value;
                    // Formats with fixed ten decimals in de-DE, then cuts trailing zeros and a
                    // bare comma. For example, 2.5 gives "2,5000000000" and then "2,5", and 3.0
                    // gives "3," and then "3". Digits past the tenth decimal are rounded away.
                    stringValue = d.ToString("F10", CultureInfo.CreateSpecificCulture("de-DE")).TrimEnd('0').TrimEnd(',');
                    break;
                case TypeCode.Boolean:
                    var b = (bool)(object)value;
                    // Writes "True" or "False", which Boolean.TryParse reads back.
                    stringValue = b.ToString();
                    break;
                case TypeCode.DateTime:
                    var dt = (DateTime)(object)value;
                    // Uses the de-DE general format, day.month.year with hours, minutes and
                    // seconds, so fractions of a second are not kept.
                    stringValue = dt.ToString(CultureInfo.CreateSpecificCulture("de-DE"));
                    break;
                default:
                    throw new ArgumentException($"Der Datentyp {typeof(TValue).Name} wird nicht von der Methode WriteSetting unterstützt", nameof(TValue));
            }

            var composedKey = ComposeKey(category, key);
            // Throws KeyNotFoundException here for a UserScope value not in _userIds, and likewise
            // for a SettingsDb value below.
            var userIdString = _userIds[userScope];
            var dbName = _dbNames[db];

            IEinstellungenRepository repository = _einstRepoFactory.Create(dbName, firmenNr);
            // Returns whether a row was inserted, but the result is not used here.
            repository.EinstellungSpeichern(composedKey, stringValue, userIdString);
        }

        #endregion
    }
}
