// WinPlaner (059): the day planning as the planner's views save and load it (SetDataProjekt after a drop onto a
// project, GetDataProjekteTagesplanung when a day is shown, the day's notes), through PlanData.ProjektData with the
// settings the start sets (DataAccess of company 1, the selected day, the loaded employees and vehicles), on the SQL
// Server stand-in; the day plan sent to the Outlook stand-in. 059 is referenced under an alias: its classes stand in the
// global namespace.
extern alias WinPlaner;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Common.VB.Classes;
using Common.VB.Classes.Logging;
using Common.VB.Data.Entities;
using Microsoft.Extensions.Logging;
using OlUserPropertyType = Microsoft.Office.Interop.Outlook.OlUserPropertyType;
using CS.Tests.Shared;
using Xunit;
using WinPlaner::DataObjects;
using Planer = WinPlaner::AppSettings;
using WinPlaner::PlanData;

namespace CS.Tests.WinPlanerTests
{
    /// <summary>
    /// Each test gets new databases built from the two scripts and resets WinPlaner's static
    /// settings (Planer) as the program's start does, since those statics live as long as the
    /// process. The collection keeps these tests from running in parallel with the other tests that
    /// set OUTLOOK_STANDIN_STORE.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class PlanDataTests : IDisposable
    {
        /// <summary>
        /// Execute and Scalar below work on Velvelor001. The instance is disposed in Dispose.
        /// </summary>
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        /// <summary>
        /// The thread's culture before the test, restored in Dispose.
        /// </summary>
        readonly System.Globalization.CultureInfo _culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        /// <summary>
        /// Tuesday 10.03.2026 is the selected day of most tests, and 9.03. is the Monday of its
        /// week.
        /// </summary>
        static readonly DateTime Tag = new DateTime(2026, 3, 10);

        public PlanDataTests()
        {
            // the planner turns days into text "dd.MM.yyyy" for its queries, as on its German desktops
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            // ProjektData connects through these settings of company 1 on the test server.
            Planer.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
            Planer.AppName = "WinPlaner";
            Planer.SelectedDate = Tag;
            Planer.BauleiterNummer = "";
            // Employee 104 gets RecordNr 1, which the wage value rows below use as
            // MitarbeiterRecNr.
            Execute("INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Aktiv) VALUES (1, '104', 'Huber', 1)");
            // The truck with FM_Index 5000, which the position tests plan as Typ 1.
            Execute("INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung, Anzeigen, Nummer) VALUES (5000, 'Pritsche M-AB 12', 1, 1)");
            // Project 1001 with search term MEIER, which the week print looks for and the Outlook
            // subject shows.
            Execute("INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Suchbegriff, Aktiviert, Reparatur) VALUES ('1001', 'Neubau Meier', 'MEIER', 1, 0)");
            // Loaded after the inserts so that the lists hold employee 104 and the truck. A test
            // that adds master data reloads its list, as the excavator test does.
            Planer.MitarbeiterAll = ProjektData.GetDataMitarbeiter(false, false);
            Planer.Mitarbeiter = ProjektData.GetDataMitarbeiter(true, true);
            Planer.Fahrzeuge = ProjektData.GetDataFahrzeugeMaschinen(true, true);
            Planer.Maschinen = ProjektData.GetDataFahrzeugeMaschinen(false, true);
        }

        public void Dispose()
        {
            // Planer's statics stay set until the next test's constructor overwrites them.
            System.Threading.Thread.CurrentThread.CurrentCulture = _culture;
            _sql.Dispose();
        }

        /// <summary>
        /// Each statement opens a new connection to Velvelor001.
        /// </summary>
        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        object Scalar(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        [Fact]
        public void A_crew_dropped_onto_a_project_is_saved_and_shown_again_on_that_day()
        {
            // the board's project after the drop: the site manager Huber and the truck
            var projekt = new DataObjectProjekt { PrjNr = "1001", Reparatur = false, ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", BL = true, VM = true, NM = true },
                new DataObjectProjektPosition { Typ = 1, FM_Index = 5000, Nummer = "1", VM = true } } };
            // SetDataProjekt takes the positions from this list. That is why removing the truck
            // from the same object changes what the second save writes.
            Planer.Projekte = new List<DataObjectProjekt> { projekt };
            // With BZP GUID BZP-1 and the last flag true, both rows get that GUID and a PlanerEdit
            // value, as the next line checks.
            ProjektData.SetDataProjekt("1001", false, Tag, null, "BZP-1", true);
            Assert.Equal(2, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '1001' AND BZPGUID = 'BZP-1' AND PlanerEdit IS NOT NULL")));

            // saved again after the truck was taken off: the day holds the employee only
            projekt.ItemsSource.RemoveAt(1);
            // Saving again replaces the project's rows for that day, so one row is left.
            ProjektData.SetDataProjekt("1001", false, Tag);

            // Without arguments, the planning of Planer.SelectedDate is read, which the
            // constructor set to Tag.
            var tag = ProjektData.GetDataProjekteTagesplanung();
            var prj = Assert.Single(tag);
            Assert.Equal("Neubau Meier", prj.PrjBezeichnung);
            var pos = Assert.Single(prj.ItemsSource);
            Assert.Equal("Huber", pos.Name);
            Assert.True(pos.BL);
            // Nothing is planned on the next day.
            Assert.Empty(ProjektData.GetDataProjekteTagesplanung(Tag.AddDays(1), true));
        }

        [Fact]
        public void The_notes_of_a_day_are_copied_to_another_day()
        {
            ProjektData.SetDataNotizen(Tag, "Kran ab 9 Uhr");
            ProjektData.CopyNotizen(Tag, Tag.AddDays(1));
            Assert.Equal("Kran ab 9 Uhr", ProjektData.GetDataNotizen(Tag.AddDays(1)));
            // A second SetDataNotizen on the same day replaces that day's note instead of adding
            // to it.
            ProjektData.SetDataNotizen(Tag, "Kran ab 10 Uhr");
            Assert.Equal("Kran ab 10 Uhr", ProjektData.GetDataNotizen(Tag));
        }

        [Fact]
        public void A_new_crew_is_stored_with_its_checked_members()
        {
            // The one employee in the list loaded by the constructor.
            var huber = Planer.Mitarbeiter.Single();
            huber.Checked = true;
            // Employee 105 is not in the master data and stays unchecked.
            var maier = new DataObjectMitarbeiter { Nummer = "105", Checked = false };
            ProjektData.InsertKolonne(new DataObjectKolonne { KO_Index = 3, Bezeichnung = "Kolonne Huber", Kurzbezeichnung = "KH",
                Mitarbeiter = new List<DataObjectMitarbeiter> { huber, maier } });
            Assert.Equal("KH", Scalar("SELECT Kurzbezeichnung FROM Plan_Kolonne WHERE KO_Index = 3"));
            // After reloading, employee 104 carries crew index 3.
            Assert.Equal(new List<int> { 3 }, ProjektData.GetDataMitarbeiter(true, true).Single().KO_Indices);
        }

        [Fact]
        public void A_vehicle_absence_books_working_days_only_and_replaces_its_planning()
        {
            // Friday 13.03. to Tuesday 17.03.2026, Monday a holiday; the truck was planned on the Friday
            Planer.Feiertage = new List<CommonPlanBZP.DataObjects.DataObjectFeiertag> { new CommonPlanBZP.DataObjects.DataObjectFeiertag { Datum = new DateTime(2026, 3, 16), Bezeichnung = "Feiertag" } };
            // The truck is planned on the Friday on which the absence starts.
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 1, FM_Index = 5000, VM = true, NM = true } } } };
            ProjektData.SetDataProjekt("1001", false, new DateTime(2026, 3, 13));
            // 1000 is the sickness standard project, as the standard-project test below shows.
            ProjektData.InsertFehlzeitFahrzeugMaschine(new DataObjectProjektStandard { StdPrjIndex = 1000 }, new DateTime(2026, 3, 13), new DateTime(2026, 3, 17), 5000);
            // The absence has removed the truck's planning on project 1001.
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '1001'")));
            // Friday to Tuesday covers five days. Skipping Saturday, Sunday and the Monday holiday
            // leaves Friday and Tuesday, both booked under 99999999.
            Assert.Equal(2, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '99999999' AND FM_Index = 5000 AND StdPrjIndex = 1000 AND Typ = '1'")));
            // The date is written in the dd.MM.yyyy form that the planner uses in its queries.
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE Datum = '16.03.2026'")));
        }

        [Fact]
        public void An_employee_vacation_books_working_days_with_preset_hours_and_is_deleted_as_one_block()
        {
            // the absence planner's OK: Huber on vacation Friday 13.03. to Tuesday 17.03.2026, Monday a holiday, planned
            // on project 1001 on the Friday; the preset (Vorbelegung) gives 6 hours on Fridays and 8 on other weekdays
            Planer.Feiertage = new List<CommonPlanBZP.DataObjects.DataObjectFeiertag> { new CommonPlanBZP.DataObjects.DataObjectFeiertag { Datum = new DateTime(2026, 3, 16), Bezeichnung = "Feiertag" } };
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('10', 'Lohn', 1)");
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('20', 'Urlaub', 2)");
            Planer.Lohnarten = ProjektData.GetDataLohnarten();
            // My.MySettings is the VB settings class inside the WinPlaner assembly, reached here
            // by name. Default is its shared instance, so the values set here stay for later tests
            // in the process.
            var settings = (System.Configuration.ApplicationSettingsBase)typeof(Planer).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(null);
            settings["VorbelegungAktuell"] = 0;
            // One entry per weekday from Monday to Sunday: 8 hours Monday to Thursday, 6 on Friday
            // and none at the weekend.
            settings["Winter_AZ"] = "8|8|8|8|6|0|0";
            settings["Winter_LA"] = "10|10|10|10|10|10|10";
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true } } } };
            ProjektData.SetDataProjekt("1001", false, new DateTime(2026, 3, 13));
            // The vacation is booked on wage type 20, given here, and not on the preset's wage
            // type 10.
            var urlaub = new DataObjectProjektStandard { StdPrjIndex = (int)Planer.AppPlanMode.PLM_URLAUB, LA_Nummer = "20" };
            ProjektData.InsertFehlzeitMitarbeiter(urlaub, new DateTime(2026, 3, 13), new DateTime(2026, 3, 17), "104", "", true);

            // The vacation has replaced the Friday planning on project 1001.
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '1001'")));
            var fehler = "";
            // 1001 is the index of the vacation standard project.
            var tage = ProjektData.GetDataUrlKalender("104", 2026, ref fehler).FindAll(d => d.StdPrjIndex == 1001);
            Assert.Equal(new[] { new DateTime(2026, 3, 13), new DateTime(2026, 3, 17) }, tage.Select(d => d.Datum.Value).OrderBy(d => d));
            var urlaubRecNr = Planer.Lohnarten.Single(l => l.Nummer == "20").RecordNr;
            // 6 hours on Friday plus 8 on Tuesday give 14, all on wage type 20.
            Assert.Equal(14.0, Convert.ToDouble(Scalar("SELECT SUM(Stunden_1) FROM Nachka_Lohnwerte WHERE PrjNr = '99999999' AND MitarbeiterRecNr = 1 AND LohnartRecNr_1 = " + urlaubRecNr)));
            // the employees' year overview without projects shows the two days
            Assert.Equal(2, ProjektData.GetDataMitarbeiterJahresÜbersicht(new DateTime(2026, 1, 1), new DateTime(2026, 12, 31), false).Tables[0].Rows.Count);

            // the planner's delete of the block: its days by GUID, its wage values over the span
            ProjektData.DeletePrjDatenByGUIDs(tage.Select(d => d.GUID).ToList());
            // Deletes the block's wage values for employee 104 on 99999999 between Friday and
            // Tuesday.
            ProjektData.DeleteLohnwerteMitarbeiterProjektDatumSelektiv("104", "99999999", false, new DateTime(2026, 3, 13), new DateTime(2026, 3, 17));
            // The sum of the two counts is zero only if both tables are empty.
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten")) + Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Nachka_Lohnwerte")));
        }

        [Fact]
        public void A_machine_copied_from_a_project_tile_stands_as_machine_on_the_following_working_days()
        {
            // the tile's "assign until": the excavator from Wednesday 11.03. to Monday 16.03.2026
            Execute("INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung, Anzeigen, Nummer) VALUES (6000, 'Bagger 8t', 1, 2)");
            // Reloaded so that the list holds excavator 6000, inserted above.
            Planer.Maschinen = ProjektData.GetDataFahrzeugeMaschinen(false, true);
            // With no holidays, Monday counts as a working day.
            Planer.Feiertage = new List<CommonPlanBZP.DataObjects.DataObjectFeiertag>();
            // Wednesday to Monday gives four rows (Wednesday, Thursday, Friday and Monday), with
            // the weekend skipped.
            ProjektData.CopyFahrzeugMaschine(new DataObjectProjekt { PrjNr = "1001" }, new DateTime(2026, 3, 11), new DateTime(2026, 3, 16), 6000, 0);
            Assert.Equal(4, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '1001' AND FM_Index = 6000")));
            // On the Monday the project holds one position, the excavator.
            var pos = Assert.Single(Assert.Single(ProjektData.GetDataProjekteTagesplanung(new DateTime(2026, 3, 16), true)).ItemsSource);
            Assert.Equal("Bagger 8t", pos.Name);
            // Typ 2 marks a machine; the positions written in these tests use 0 for employees and
            // 1 for vehicles.
            Assert.Equal(2, pos.Typ);
        }

        [Fact]
        public void The_note_and_the_board_text_of_a_project_tile_are_shown_with_the_project_of_that_day()
        {
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true } } } };
            ProjektData.SetDataProjekt("1001", false, Tag);
            // The first call sets the note and passes a null board text. The second sets the board
            // text, and its null note does not clear the first call's note, as the asserts show.
            ProjektData.UpatePlanZusatzInfo(Tag, "1001", null, "Kran bestellt", null);
            ProjektData.UpatePlanZusatzInfo(Tag, "1001", null, null, "Treffpunkt Bauhof 6:30");
            var prj = Assert.Single(ProjektData.GetDataProjekteTagesplanung(Tag, true));
            Assert.Equal("Kran bestellt", prj.Notizen);
            Assert.Equal("Treffpunkt Bauhof 6:30", prj.ZusatzInfoboard);
        }

        [Fact]
        public void Recorded_hours_are_saved_changed_and_deleted_as_wage_values()
        {
            // the hours entry: Huber 7.5 hours wage type 10 on project 1001, then 6 hours on wage type 20, then deleted
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('10', 'Lohn', 1)");
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('20', 'Regen', 2)");
            Planer.Lohnarten = ProjektData.GetDataLohnarten();
            // The list has one entry per wage type in order of Reihenfolge, so index 0 is wage
            // type 10 and index 1 is wage type 20.
            var eintrag = new DataObjectLohnwertErfassung { Datum = Tag, PrjNr = "1001", MitarbeiterRecNr = 1, Tätigkeit = "Schalung",
                StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(false, false) };
            eintrag.StundenLohnartVerbucht[0].Stunden = 7.5;
            var pruefen = new List<string>();
            var fehler = "";
            // No records are deleted in this save. pruefen and fehler come back by reference.
            ProjektData.SetDataLohnwerteKomfort(new List<DataObjectLohnwertErfassung> { eintrag }, new List<long>(), ref pruefen, ref fehler);
            // One entry per saved day and project: the date as dd.MM.yyyy, then P and the project
            // number.
            Assert.Equal(new[] { "10.03.2026;P1001" }, pruefen);
            var gespeichert = Assert.Single(ProjektData.GetDataLohnwerteKomfort("1001", Tag, Tag, "104", ref fehler));
            Assert.Equal(7.5, gespeichert.StundenGesamt);
            Assert.Equal("Schalung", gespeichert.Tätigkeit);

            // Moves the hours from wage type 10 to 20. Changed marks the entry as edited for the
            // second save.
            gespeichert.StundenLohnartVerbucht[0].Stunden = 0;
            gespeichert.StundenLohnartVerbucht[1].Stunden = 6;
            gespeichert.Changed = true;
            ProjektData.SetDataLohnwerteKomfort(new List<DataObjectLohnwertErfassung> { gespeichert }, new List<long>(), ref pruefen, ref fehler);
            // Under de-DE the hours are written with a comma, so 6 becomes 6,00.
            Assert.StartsWith("Regen (6,00)", Assert.Single(ProjektData.GetDataLohnwerteKomfort("1001", Tag, Tag, "104", ref fehler)).LohnartenInfo);

            // An empty entry list together with the record number deletes the saved entry.
            ProjektData.SetDataLohnwerteKomfort(new List<DataObjectLohnwertErfassung>(), new List<long> { gespeichert.RecordNr }, ref pruefen, ref fehler);
            Assert.Equal("", fehler);
            Assert.Empty(ProjektData.GetDataLohnwerteKomfort("1001", Tag, Tag, "104", ref fehler));
        }

        [Fact]
        public void Hours_saved_on_the_repair_order_of_a_project_leave_the_hours_of_the_project_on_that_day()
        {
            // Huber on project 1001 and on its repair order 1001 the same day: 7.5 hours on the one, 2 on the other
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('10', 'Lohn', 1)");
            Planer.Lohnarten = ProjektData.GetDataLohnarten();
            // Two tiles of project 1001 that differ only in the Reparatur flag, each with employee
            // 104 and hours on the single wage type.
            DataObjectProjekt Projekt(bool reparatur, double stunden) => new DataObjectProjekt { PrjNr = "1001", Reparatur = reparatur,
                ItemsSource = new List<DataObjectProjektPosition> { new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true,
                    StdLohnart = new List<DataObjectLohnart> { new DataObjectLohnart { RecordNr = Planer.Lohnarten.Single().RecordNr, Stunden = stunden } } } } };
            Planer.Projekte = new List<DataObjectProjekt> { Projekt(false, 7.5), Projekt(true, 2) };
            // the hours dialog's OK on each of the two tiles (ProjektStdErfassung)
            ProjektData.SetDataProjektLohnwerte("1001", false, Tag);
            // The repair tile is saved second and leaves the 7.5 hours already saved for the
            // project in place.
            ProjektData.SetDataProjektLohnwerte("1001", true, Tag);
            // Sums per Reparatur value: 7.5 on the project and 2 on its repair order.
            Assert.Equal(7.5, Convert.ToDouble(Scalar("SELECT SUM(Stunden_1) FROM Nachka_Lohnwerte WHERE Reparatur = 0")));
            Assert.Equal(2.0, Convert.ToDouble(Scalar("SELECT SUM(Stunden_1) FROM Nachka_Lohnwerte WHERE Reparatur = 1")));
        }

        [Fact]
        public void The_monthly_work_time_record_shows_the_vacation_day_of_an_employee()
        {
            var err = "";
            // The first call creates the standard projects, so the report can name the vacation
            // day.
            Planer.ProjektListStandard = ProjektData.GetDataProjektAuswahlStandard(ref err);
            Planer.Feiertage = new List<CommonPlanBZP.DataObjects.DataObjectFeiertag>();
            Planer.Lohnarten = ProjektData.GetDataLohnarten();
            // Huber worked 8 hours on Tuesday 10.03.2026 and is on vacation on Friday 13.03.
            Execute("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, Reparatur, LohnartRecNr_1, Stunden_1, Stunden_2, Stunden_3, Stunden_4, " +
                "Stunden_5, Stunden_6, Stunden_7, Stunden_8, Stunden_9, Stunden_10) VALUES ('10.03.2026', '1001', 1, 0, 1, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)");
            // Vacation (1001) for employee 104 on Friday 13.03. only.
            ProjektData.InsertFehlzeitMitarbeiter(new DataObjectProjektStandard { StdPrjIndex = 1001 }, new DateTime(2026, 3, 13), new DateTime(2026, 3, 13), "104", "", false);
            // The March report, and in it the row for day 13.
            var tag = Assert.Single(ProjektData.GetDataReportDokumentationArbeitszeit(new DateTime(2026, 3, 1), null), t => t.Tag == 13);
            // The vacation day shows the code URL.
            Assert.Equal("URL", tag.StdPrj);
        }

        // the preset (Vorbelegung) of the winter: 8 hours on weekdays, booked to wage type 10
        static void PresetHours()
        {
            // Reaches the VB settings class by name in the WinPlaner assembly, as in the vacation
            // test.
            var settings = (System.Configuration.ApplicationSettingsBase)typeof(Planer).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(null);
            settings["VorbelegungAktuell"] = 0;
            settings["Winter_AZ"] = "8|8|8|8|6|0|0";
            settings["Winter_LA"] = "10|10|10|10|10|10|10";
        }

        [Fact]
        public void The_day_plan_sent_to_Outlook_gives_each_position_its_times_from_the_project_start_and_the_preset_hours()
        {
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Reihenfolge) VALUES ('10', 'Lohn', 1)");
            Planer.Lohnarten = ProjektData.GetDataLohnarten();
            // Gives 8 preset hours for Tuesday, the weekday of Tag.
            PresetHours();
            // Huber the whole day, the truck in the morning only; the project starts at 07:30 (the tile's time picker)
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true },
                new DataObjectProjektPosition { Typ = 1, FM_Index = 5000, VM = true } } } };
            ProjektData.SetDataProjekt("1001", false, Tag);
            // Project 1001 starts at 07:30 on Tag.
            ProjektData.SetDataPrjStart(Tag, "1001", false, new TimeSpan(7, 30, 0));

            // the upload's reads (Main.TagesplanungUploadToOutlook)
            var err = "";
            // Reads the planned data from Tag to Tag.
            var daten = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(ref err, "", false, Tag, Tag, true, true);
            var liste = new List<DataObjectProjekt>();
            // Fills liste from the day's data and the project start times of the selected day.
            ProjektData.InitProjekteTagesplanungByDataSet(liste, daten, ProjektData.GetDataProjekteStart(Planer.SelectedDate, ""));
            var pos = Assert.Single(liste).ItemsSource;
            // Employee 104 works morning and afternoon, so 07:30 plus 8 preset hours ends at
            // 15:30, which is 480 minutes. The truck has only the morning, half of that: 07:30 to
            // 11:30, or 240 minutes.
            Assert.Equal(new[] { "Huber 07:30-15:30 480", "Pritsche M-AB 12 07:30-11:30 240" },
                pos.Select(p => p.Name + " " + p.Beginn.Value.ToString("HH:mm") + "-" + p.Ende.Value.ToString("HH:mm") + " " + p.ArbZeitMin));
        }

        [Fact]
        public void The_day_plan_sent_twice_to_Outlook_stands_there_once_beside_the_entries_made_by_hand()
        {
            // the planner's Outlook calendar (company settings) on the Outlook stand-in, with an entry made by hand
            var store = Path.Combine(Path.GetTempPath(), "olstore-" + Guid.NewGuid().ToString("N"));
            var kalender = Path.Combine(store, "Postfach", "Kalender");
            Directory.CreateDirectory(kalender);
            File.WriteAllText(Path.Combine(kalender, ".defaultitemtype"), "1");
            // An entry made by hand at 10:00 today, without the Datenquelle property.
            File.WriteAllLines(Path.Combine(kalender, "hand.item"), new[] { "MessageClass: IPM.Appointment", "Subject: Abnahme Meier", "Start: " + DateTime.Today.AddHours(10).ToString("s"), "" });
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", store);
            // Calendar path from the company settings, with an upload period of one day.
            Planer.Einstellungen.Firma = new XPlanerEinstellungen { OutlookKalender = @"Postfach\Kalender", TagesplanungUploadZeitraumTage = 1 };
            OutlookHelper.IsOutlookInstalled = true;
            Planer.OutlookHelper = new OutlookHelper(new NetCoreLoggerAdapter(LogLevel.Information)); // as Main's start joins it

            // the upload's Outlook calls (Main.TagesplanungUploadToOutlook; Main's WPF fields don't load under Mono)
            void Hochladen()
            {
                // The path is given with two leading backslashes before the calendar path.
                var ordner = Planer.OutlookHelper.GetFolderByPath("\\\\" + Planer.Einstellungen.Firma.OutlookKalender);
                // Only appointments from today on whose Datenquelle is 'WinPlaner Tagesplanung'
                // are deleted, so the entry made by hand stays.
                foreach (var alt in Planer.OutlookHelper.GetAppointments(ordner, "[Datenquelle] = 'WinPlaner Tagesplanung' AND [Start] >= '" + DateTime.Today.ToString("dd.MM.yyyy") + " 00:00'", false))
                    alt.Delete();
                // 7.5 and 9.5 hours after midnight give 07:30 to 09:30 today.
                var neu = Planer.OutlookHelper.CreateAppointment(ordner, "1001 - MEIER", "Huber", false, DateTime.Today.AddHours(7.5), DateTime.Today.AddHours(9.5), "");
                // The property is saved with the appointment so that the next upload finds and
                // deletes it.
                neu.UserProperties.Add("Datenquelle", OlUserPropertyType.olText);
                neu.UserProperties["Datenquelle"].Value = "WinPlaner Tagesplanung";
                neu.Save();
            }
            try
            {
                Hochladen();
                Hochladen();
                // Two files remain: the one uploaded appointment and the one made by hand.
                Assert.Equal(new[] { "Subject: 1001 - MEIER", "Subject: Abnahme Meier" },
                    Directory.GetFiles(kalender, "*.item").Select(f => File.ReadAllLines(f).First(l => l.StartsWith("Subject: "))).OrderBy(l => l));
            }
            finally { Directory.Delete(store, true); }
        }

        [Fact]
        public void An_employee_who_takes_a_pre_planning_place_is_entered_in_the_phase_staff_list()
        {
            // Phase of project 1001 with two places, both holding 9999, under GUID BZP-7.
            Execute("INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Dauer, MitarbeiterAnzahl, Aufwand, Beginn, MitarbeiterNachkalk, BZPGUID) VALUES ('1001', 1, 3, 2, 6, '10.03.2026', '9999;9999', 'BZP-7')");
            // the drop onto project 1001 replaced a placeholder of the phase by Huber (DragDropActions: "Nummer;BZPGUID")
            ProjektData.ReorgMitarbeiterNummern(new List<string> { "104;BZP-7" });
            // The first 9999 is replaced by 104.
            Assert.Equal("104;9999", Scalar("SELECT MitarbeiterNachkalk FROM Plan_BZP_Bauphasen WHERE BZPGUID = 'BZP-7'"));
            // Huber takes a second place of the same phase on another day: he stands in the list once
            ProjektData.ReorgMitarbeiterNummern(new List<string> { "104;BZP-7" });
            // The second call leaves the list unchanged, so 104 is not added again.
            Assert.Equal("104;9999", Scalar("SELECT MitarbeiterNachkalk FROM Plan_BZP_Bauphasen WHERE BZPGUID = 'BZP-7'"));
        }

        [Fact]
        public void The_phases_of_a_project_still_planned_on_the_selected_day_are_kept_when_a_position_leaves_it()
        {
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", Reparatur = false, ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true } } } };
            // Plans employee 104 on Tag under GUID BZP-9.
            ProjektData.SetDataProjekt("1001", false, Tag, null, "BZP-9", true);
            Execute("INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Dauer, MitarbeiterAnzahl, Aufwand, Beginn, Reparatur, BZPGUID) VALUES ('1001', 1, 3, 1, 3, '10.03.2026', 0, 'BZP-9')");
            // a position moved out of the project (DragDropActions): the GUID is still used on this day, and no error box
            var shown = new StringWriter();
            // Standard error is captured, so any error output during the delete would show up in
            // the assert below.
            var stderr = Console.Error;
            Console.SetError(shown);
            // False: the GUID is still planned on this day, so nothing is deleted.
            try { Assert.False(WinPlaner::BZPInterface.BZPGUID_Delete("BZP-9")); }
            finally { Console.SetError(stderr); }
            Assert.Equal("", shown.ToString());
            // The phase row remains.
            Assert.Equal(1, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_BZP_Bauphasen WHERE BZPGUID = 'BZP-9'")));
        }

        [Fact]
        public void An_employee_moved_in_the_week_plan_is_planned_on_the_new_day()
        {
            // The position whose GUID identifies its saved row when it is moved.
            var huber = new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true };
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> { huber } } };
            ProjektData.SetDataProjekt("1001", false, Tag);
            // dragged in the week schedule from Tuesday to Thursday
            ProjektData.MoveMitarbeiterNewDate(new List<string> { huber.GUID }, Tag.AddDays(2));
            // Read with the third argument true, the week's planning contains the moved position.
            var woche = ProjektData.GetDataProjekteTagesplanung(default(DateTime), false, true);
            // The single position now stands on Thursday, two days after Tag.
            Assert.Equal(Tag.AddDays(2), Assert.Single(Assert.Single(woche).ItemsSource).Datum);
        }

        [Fact]
        public void An_employee_dropped_onto_the_standard_projects_is_shown_there_with_his_standard_project()
        {
            // the first start creates the fixed standard projects (sickness 1000, vacation 1001, …)
            var err = "";
            Planer.ProjektListStandard = ProjektData.GetDataProjektAuswahlStandard(ref err);
            // Five standard projects exist after the first call.
            Assert.Equal(5, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_BZP_ProjekteStandard")));
            // 99999999 is the number the standard projects are planned under, as in the absence
            // rows above. The position names standard project 1000.
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "99999999", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", VM = true, NM = true, StdPrjIndex = 1000 } } } };
            ProjektData.SetDataProjekt("99999999", false, Tag);
            var pos = Assert.Single(Assert.Single(ProjektData.GetDataProjekteTagesplanung()).ItemsSource);
            // Standard project 1000 is shown as Krankheit.
            Assert.Equal("Krankheit", pos.StdPrjBezeichnung);
        }

        [Fact]
        public void The_week_schedule_print_writes_the_planned_projects_into_the_report_file()
        {
            Planer.Projekte = new List<DataObjectProjekt> { new DataObjectProjekt { PrjNr = "1001", ItemsSource = new List<DataObjectProjektPosition> {
                new DataObjectProjektPosition { Typ = 0, Nummer = "104", BL = true, VM = true, NM = true } } } };
            ProjektData.SetDataProjekt("1001", false, Tag);
            // Temp file for the report XML, deleted at the end of the test.
            var datei = System.IO.Path.GetTempFileName();
            var daten = false;
            // The week from Monday 9.03., five days long. daten is set when the week has data.
            WinPlaner::XML.WriteXMLFile_ArbeitseinteilungWoche(datei, new DateTime(2026, 3, 9), ref daten, false, 5);
            Assert.True(daten);
            var xml = System.Xml.Linq.XDocument.Load(datei);
            // The project's element is found by its search term MEIER.
            var projekt = xml.Root.Elements("ProjektRessourcen").Single(e => e.Element("ProjektSuchbegriff").Value == "MEIER");
            Assert.Contains("Huber", projekt.Element("RessourcenDi").Value);
            // Tag is a Tuesday, so 104 appears under RessourcenDi and Monday stays empty.
            Assert.Equal("", projekt.Element("RessourcenMo").Value);
            System.IO.File.Delete(datei);
        }

        [Fact]
        public void The_weekly_crew_report_keeps_an_absence_without_a_standard_project()
        {
            var err = "";
            Planer.ProjektListStandard = ProjektData.GetDataProjektAuswahlStandard(ref err);
            // Huber stands on the standard projects on Wednesday 11.03.2026 without a standard project chosen
            Execute("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, Nummer, Typ, Reparatur) VALUES ('G-1', '99999999', '11.03.2026', '104', '0', 0)");
            var daten = false;
            var zeile = Assert.Single(ProjektData.GetDataReportKolonnenübersichtWoche(new DateTime(2026, 3, 9), ref daten));
            // The Wednesday column holds that row's project.
            Assert.Equal("99999999", Assert.Single(zeile.MittwochProjekte).PrjNr);
        }

        [Fact]
        public void The_project_overview_shows_the_booked_days_of_its_period_only()
        {
            // Two rows a year apart; only the 2026 row falls into the period from 9.03. to
            // 1.06.2026.
            Execute("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, Nummer, Typ, Reparatur) VALUES ('G-1', '1001', '10.03.2026', '104', '0', 0)");
            Execute("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, Nummer, Typ, Reparatur) VALUES ('G-2', '1001', '10.03.2025', '104', '0', 0)");
            var tage = ProjektData.GetDataProjektÜbersicht(new DateTime(2026, 3, 9), new DateTime(2026, 6, 1));
            // The one day returned is Tag.
            Assert.Equal(Tag, Assert.Single(tage).DatumVon);
        }

        [Fact]
        public void The_yearly_absence_overview_of_all_standard_projects_keeps_a_day_without_a_standard_project()
        {
            // A row on 99999999 with no standard project set.
            Execute("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, Nummer, Typ, Reparatur) VALUES ('G-1', '99999999', '11.03.2026', '104', '0', 0)");
            var err = "";
            // Employee 104 in the year 2026.
            var tag = Assert.Single(ProjektData.GetDataAuswertungFehlzeitenJahresübersicht("104", 0, 2026, ref err));
            Assert.Equal(new DateTime(2026, 3, 11), tag.Datum);
        }
    }
}
