using System;
using System.Diagnostics;
using System.Data.SqlClient;
using System.IO;
using System.Net.Sockets;
using Xunit;

namespace Tests.CS
{
    public class PrmMetricTests
    {
        // The evaluator's model reads the specification database: the stand-in on 127.0.0.1,14330
        // (started unless one runs) makes it in a new folder, as the VB tests' SpecDbServer does.
        private static bool PortOpen()
        {
            try { using (new TcpClient("127.0.0.1", 14330)) return true; }
            catch (SocketException) { return false; }
        }

        private static void InitializeModelDB()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "MDT.sln"))) root = Path.GetDirectoryName(root);
            if (!PortOpen())
            {
                var server = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" --port 14330 --init \"{1}\"",
                    Path.Combine(root, "stubs/SqlServerStandIn/bin/Debug/SqlServerStandIn.exe"),
                    Path.Combine(root, "038_MDT/src/Database/SpecificationDB.sql"))) { UseShellExecute = false });
                AppDomain.CurrentDomain.ProcessExit += (s, e) => { if (!server.HasExited) server.Kill(); };
                for (int i = 0; i < 100 && !PortOpen(); i++) System.Threading.Thread.Sleep(100);
            }
            string dir = Path.Combine(Path.GetTempPath(), "mdt-test-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            using (var c = new SqlConnection("Data Source=127.0.0.1,14330;AttachDbFilename=" + Path.Combine(dir, "SpecificationDB.mdf") + ";User ID=mdt;Password=mdt"))
                c.Open();
            MDT.UtilFuncs.InitializeDB(dir);
        }

        [Fact]
        public void MissionWithNoOutagesHasAMaximumOutageDurationOfZeroHours()
        {
            InitializeModelDB();
            var site = new MDT.Site("Site");
            var mission = new MDT.Mission(site, "Mission");
            var metric = new MDT.PRM.MaximumMissionOutageDurationConstraint(site, "Maximum Outage") { Mission = mission };
            var realized = new MDT.SiteRealization(site) { SiteStatistics = new MDT.SiteStatistics() };
            realized.set_MissionStatistics(mission, new MDT.MissionStatistics());
            var config = new MDT.SiteUpgradeConfiguration(site) { RealizedSite = realized };
            Assert.Equal(0.0, metric.Evaluate(config, false).SingularValue);
        }

        // A magnitude-of-LNS metric put to the phase it reports as its default (as loading one saved
        // without a phase does) must pass the phase check.
        [Fact]
        public void MagnitudeOfLnsDefaultPhaseIsAnAllowedPhase()
        {
            InitializeModelDB();
            MDT.Driver.INSTANCE.DiscardSite();
            var metric = new MDT.PRM.MagOfLNSConstraint(new MDT.Microgrid(MDT.Driver.INSTANCE.Site, "MG1"));
            metric.Phase = metric.DefaultPhase;
            Assert.Equal(0, metric.CheckPhase().Count);
        }

        // A new maximum load drop duration metric starts at its default phase, which must pass the phase check.
        [Fact]
        public void NewMaximumLoadDropDurationMetricHasAnAllowedPhase()
        {
            InitializeModelDB();
            MDT.Driver.INSTANCE.DiscardSite();
            var metric = new MDT.PRM.MaximumLoadDropDurationConstraint(new MDT.Microgrid(MDT.Driver.INSTANCE.Site, "MG1"));
            Assert.Equal(0, metric.CheckPhase().Count);
        }

        // A scope guard starts armed (not dismissed), so the rollback it guards runs if the update throws.
        [Fact]
        public unsafe void ScopeGuardStartsNotDismissed()
        {
            var init = typeof(MDT.PRM.MagOfLNSConstraint).Assembly.GetType("Module1")
                .GetMethod("InitScopeGuard", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
            sbyte flag = 5;
            init.Invoke(null, new object[] { (IntPtr)(&flag) });
            Assert.Equal(0, flag);
        }
    }
}
