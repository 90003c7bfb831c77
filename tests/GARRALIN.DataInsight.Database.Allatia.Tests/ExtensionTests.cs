/*
 * Exercises the database extension the way its host does. DbMgr handles login, preferences and
 * export names. Db handles opening, reading one or several series, listing attributes and the
 * browse handoff, in which the browser program's selection comes back through the extension's
 * service. Reads go to the local HTTPS API server that MagellanStandIn.WriteConfig points the
 * configuration at, and the constructor rewrites those files before each test. Attribute tables
 * come back as two-column object arrays of name and value, and failures surface as COMException
 * error codes, which the helpers unpack.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.Threading;
using DbExt;
using EViewsAllatia;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Xunit;

namespace GARRALIN.DataInsight.Database.Allatia.Tests
{
    /// <summary>
    /// Drives the extension as the host does (manager, preferences, OpenDb, reads, the browse
    /// handoff) against the Magellan API stand-in.
    /// </summary>
    public class ExtensionTests
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so the culture and the configuration files
        /// are reset before every test.
        /// </summary>
        public ExtensionTests()
        {
            // The database parses the dates of the frequency information with the current culture.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            MagellanStandIn.WriteConfig();
        }

        /// <summary>
        /// Opens the database read-only under the given login; by default it uses the login the
        /// reading tests succeed with.
        /// </summary>
        private static Db Open(DbMgr mgr, string user = "anna", string password = "north7")
        {
            return (Db)mgr.OpenDb("MAGELLAN", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, "", user, password);
        }

        /// <summary>The browser program is not installed beside the extension here, so asking it to close fails.</summary>
        private static void Close(Db db)
        {
            // Close is expected to throw Win32Exception here, yet the session still ends, as the
            // browse test confirms through the service host's state.
            Assert.Throws<Win32Exception>(() => db.Close());
        }

        private static object Attribute(object attr, string name)
        {
            // Each row is a name/value pair; the value of the first row with a matching name is
            // returned, and null if no row matches.
            var table = (object[,])attr;
            for (var r = 0; r < table.GetLength(0); r++)
                if ((string)table[r, 0] == name) return table[r, 1];
            return null;
        }

        private static int ErrorCode(Action action)
        {
            // Fails the test unless the action throws COMException, and returns that exception's
            // error code for comparison.
            return Assert.Throws<COMException>(action).ErrorCode;
        }

        [Fact]
        public void LogsInAndRefusesAWrongPassword()
        {
            var mgr = new DbMgr();
            string prefs;
            // Preferences come back as semicolon-separated key:value text, with the common file's
            // timeout of 120 seconds given as 120000 milliseconds.
            Assert.True(mgr.ConfigurePreferences("", "anna", "north7", out prefs));
            Assert.Equal("timeout:120000;readblocksize:50;appname:EViews", prefs);

            // A wrong password and an unknown user give the same error code, both from
            // ConfigurePreferences and from OpenDb.
            Assert.Equal(-2147220688, ErrorCode(() => new DbMgr().ConfigurePreferences("", "anna", "wrong", out prefs)));
            Assert.Equal(-2147220688, ErrorCode(() => Open(new DbMgr(), "nobody", "north7")));
        }

        [Fact]
        public void ReadsASeriesWithItsAttributesInTheDatesAsked()
        {
            var db = Open(new DbMgr());
            object attr, vals, ids;
            // No version in the id: it comes from the destination frequency.
            db.ReadObject("UR", "M 2023-03-01 2023-05-31", out attr, out vals, out ids);
            Close(db);

            // A single-series read returns 16 attribute rows and, for the monthly range asked,
            // three values.
            Assert.Equal(16, ((object[,])attr).GetLength(0));
            Assert.Equal("M", Attribute(attr, "Freq"));
            Assert.Equal(new DateTime(2023, 3, 1), Attribute(attr, "Start"));
            Assert.Equal("average", Attribute(attr, "Convert_HiLo"));
            Assert.Equal("const_a", Attribute(attr, "Convert_LoHi"));
            Assert.Equal("Unemployment rate", Attribute(attr, "ShortLabel"));
            Assert.Equal("USECON", Attribute(attr, "Banks"));
            // The full identifier the read resolved to comes back as an attribute, although the
            // request gave only the mnemonic.
            Assert.Equal("UR.M.HIST#20240202083000", Attribute(attr, "GARRALIN_SPECIFIC"));
            Assert.Equal(new[] { 3.5, 3.4, 3.7 }, (double[])vals);
            // A single-series read returns no ids.
            Assert.Null(ids);
        }

        [Fact]
        public void SeriesStatusesBecomeTheirComErrors()
        {
            var db = Open(new DbMgr());
            object attr, vals, ids;
            var notFound = Assert.Throws<COMException>(() => db.ReadObject("NOPE.M", "", out attr, out vals, out ids));
            Assert.Equal(-2147220491, notFound.ErrorCode);
            // A not-found error carries the requested id as its message.
            Assert.Equal("NOPE.M", notFound.Message);
            // GDP.Q (type HIST) stands in two banks; a bank names one of them.
            Assert.Equal(-2147220481, ErrorCode(() => db.ReadObject("GDP.Q", "", out attr, out vals, out ids)));
            db.ReadObject("INTL\\GDP.Q", "", out attr, out vals, out ids);
            // Naming the bank resolves the ambiguity, and that series has eight values.
            Assert.Equal(8, ((double[])vals).Length);
            // The copy held is as new as the series.
            Assert.Equal(-2147220480, ErrorCode(() => db.ReadObject("UR.M#20240202083000", "", out attr, out vals, out ids)));
            Close(db);

            // ben has no subscription to the INTL bank.
            db = Open(new DbMgr(), "ben", "south3");
            // Reading from a bank the user is not subscribed to gives its own error code.
            Assert.Equal(-2147219467, ErrorCode(() => db.ReadObject("OIL.M", "", out attr, out vals, out ids)));
            Close(db);
        }

        [Fact]
        public void ReadsSeveralSeriesAtOnceWithAFailedSlotCarryingItsError()
        {
            var db = Open(new DbMgr());
            object attr, vals, ids;
            // One range string is given per id, all empty here.
            db.ReadObjects(new[] { "UR.M", "NOPE.M", "OIL.M" }, new[] { "", "", "" }, out attr, out vals, out ids);
            Close(db);

            // With several ids, attributes and values come back as arrays holding one slot per id,
            // in request order.
            var attrs = (object[])attr;
            var values = (object[])vals;
            Assert.Equal(3, attrs.Length);
            Assert.Equal("UR.M.HIST#20240202083000", Attribute(attrs[0], "GARRALIN_SPECIFIC"));
            Assert.Equal(13, ((double[])values[0]).Length);
            // A failed id keeps its slot. Its attribute slot holds an ErrorWrapper with the same
            // code as a single read, and its value slot is null, while the other series are still
            // returned.
            Assert.Equal(-2147220491, ((ErrorWrapper)attrs[1]).ErrorCode);
            Assert.Null(values[1]);
            var oil = (double[])values[2];
            Assert.Equal(82.1, oil[2]);
            // A missing observation comes back as NaN rather than shortening the array.
            Assert.True(double.IsNaN(oil[4]));
        }

        [Fact]
        public void HandsTheBrowserSelectionToTheHost()
        {
            var mgr = new DbMgr();
            var db = Open(mgr);
            string attrNames;
            var browser = (DbBrowser)db.SearchByBrowser(null, out attrNames);
            // The browse call names, as a comma-separated list, the attributes the host will
            // receive for each selected series.
            Assert.Equal("freq,start,end,last_update,description,source", attrNames);

            // Activate starts the browser program, which cannot start here.
            var exeDir = PathRetriever.GetExeDir();
            // The working directory is saved here and set back after Activate, so later tests run
            // from the same directory.
            var currentDirectory = Environment.CurrentDirectory;
            Directory.CreateDirectory(exeDir);
            // Activate is tried with the program folder present but no program in it, and fails
            // with a COMException.
            var activate = Assert.Throws<COMException>(() => browser.EViewsEvent(MessageId.Activate, null));
            Environment.CurrentDirectory = currentDirectory;
            Assert.StartsWith("Cannot open EViews Data Navigation.", activate.Message);

            // The host walks the selection and reads each series on AddSelected.
            var messages = new List<MessageId>();
            var selected = new List<object[,]>();
            var read = new List<double[]>();
            // The handler logs every message and, only on AddSelected, drains the selection with
            // SearchNext and reads each series by the id it returns.
            browser.BrowserEvent += (MessageId id, object args, ref object result) =>
            {
                messages.Add(id);
                if (id != MessageId.AddSelected) return;
                string objectId;
                object attr;
                while (db.SearchNext(out objectId, out attr))
                {
                    selected.Add((object[,])attr);
                    object a, vals, ids;
                    db.ReadObject(objectId, "", out a, out vals, out ids);
                    read.Add((double[])vals);
                }
            };

            // The browser sends the selection over the contract service; here its object is called directly.
            var host = (ServiceHost)typeof(Db).GetField("_serviceHost", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(db);
            // The service host is a private field of Db, reached by reflection; its singleton
            // instance is the object the browser program's calls land on.
            var service = (IServiceGARRALINDatabaseAllatia)host.SingletonInstance;
            // A forecast-type quarterly series held in one bank, whose Name attribute is set to
            // its id.
            var dto = new EViewsTimeSeriesDTO
            {
                EViewsId = "USECON\\GDP.Q", SeriesType = "FCST", SeriesBanks = new[] { "USECON" }, FrequencyCode = "QUAR",
                ConversionId = 1, DistributionId = 7, Sources = new[] { "Forecast desk" }
            };
            dto.Attributes.Add("Name", dto.EViewsId);
            // The handler has already run by the time LoadSeries returns, since the assertions
            // that follow read what it collected.
            var result = service.LoadSeries(new List<EViewsTimeSeriesDTO> { dto });

            Assert.Null(result.Exception);
            Assert.Equal("Activate,AddSelected", string.Join(",", messages));
            Assert.Equal("USECON\\GDP.Q", Attribute(selected[0], "Name"));
            // The DTO's frequency code comes back in the host's frequency notation.
            Assert.Equal("Q(JAN)", Attribute(selected[0], "Freq"));
            Assert.Equal("linear", Attribute(selected[0], "Convert_LoHi"));
            Assert.Equal("USECON", Attribute(selected[0], "Banks"));
            // The series type of the selection picks the bank's forecast, not its history.
            Assert.Equal(new[] { 28269.2, 28652.3, 29014.0, 29380.5 }, read[0]);
            // An empty list is refused, and the result carries an exception instead of throwing.
            Assert.NotNull(service.LoadSeries(new List<EViewsTimeSeriesDTO>()).Exception);

            // The mnemonic preference goes through the API's context.
            var set = service.SetMnemonicPreference(MnemonicPreference.BELROBEX);
            Assert.Null(set.ErrorMessage);
            Assert.Null(set.Exception);
            Assert.Equal(MnemonicPreference.BELROBEX, service.GetMnemonicPreference().MnemonicPreference);
            service.SetMnemonicPreference(MnemonicPreference.GALTAVEX);
            Assert.Equal(MnemonicPreference.GALTAVEX, service.GetMnemonicPreference().MnemonicPreference);

            Assert.NotNull(db.Show());
            Close(db);
            // Closing the database also closes the service host, even though Close itself throws
            // here.
            Assert.Equal(CommunicationState.Closed, host.State);
        }

        /// <summary>
        /// Acts as both the process starter and the command-line source: Start records the quoted
        /// path and arguments without launching anything, and GetCommandLine returns that text.
        /// </summary>
        private class CommandLine : IProcessStarter, ICommandLineRetriever
        {
            public string Text;
            public Process Start(string filePath, string arguments) { Text = "\"" + filePath + "\" " + arguments; return null; }
            public string GetCommandLine(Process process) { return Text; }
        }

        [Fact]
        public void TheBrowserProgramReadsTheLoginItIsStartedWith()
        {
            // The password contains a space, a quote and a trailing backslash, and the login
            // contains a space; all of these need escaping on a command line.
            const string password = "no \"rth 7\\";
            var commandLine = new CommandLine();
            var currentDirectory = Environment.CurrentDirectory;
            // The program folder is created and the working directory restored afterwards, as in
            // the browse test.
            Directory.CreateDirectory(PathRetriever.GetExeDir());
            new BrowserOpener(commandLine).OpenExeIfNecessary(new Credentials { Login = "anna lee", Password = password }, true);
            Environment.CurrentDirectory = currentDirectory;

            // The parser reads back the recorded text, so login and password must come through the
            // quoting unchanged.
            var read = new CommandLineParser(commandLine).CurrentParameters;
            Assert.Equal("anna lee", read.Credentials.Login);
            Assert.Equal(password, read.Credentials.Password);
            Assert.True(read.RunApplicationAsInactive);
            Assert.False(read.CloseApplication);
        }

        [Fact]
        public void ProposesExportNamesAndListsCustomAttributes()
        {
            var mgr = new DbMgr();
            var id = "GDP.Q#20240101000000";
            // The version after # and the frequency suffix are removed when the suffix matches the
            // destination frequency, with Q(JAN) counting as Q, and the call returns false.
            Assert.False(mgr.ProposeName(ref id, DbFormat.DbEViews7, "Q(JAN) 2020-01-01 2021-12-31"));
            Assert.Equal("GDP", id);
            id = "GDP.M";
            // An M suffix does not match a Q destination, so the name stays unchanged.
            mgr.ProposeName(ref id, DbFormat.DbEViews7, "Q");
            Assert.Equal("GDP.M", id);
            id = "CPI.D7";
            // A D7 suffix is dropped for a D5 destination as well.
            mgr.ProposeName(ref id, DbFormat.DbEViews7, "D5");
            Assert.Equal("CPI", id);
            id = "GDP.Q#1";
            // With a format value outside the enum, only the version is removed and the frequency
            // suffix stays.
            mgr.ProposeName(ref id, (DbFormat)(-1), "Q");
            Assert.Equal("GDP.Q", id);

            var db = Open(mgr);
            var list = "name";
            var scan = true;
            // The names already in the list are kept, and the custom attributes are appended after
            // the given separator.
            db.ListObjectAttributes(ref list, ",", ref scan);
            Assert.Equal("name,Banks,Scale,ExplorerLabel", list);
            Close(db);
        }
    }
}
