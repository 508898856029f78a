using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using ALRINOR.Zeno;
using ALRINOR.Zeno.Forms;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;
using Xunit;

namespace ALRINORZeno.Tests
{
    public class SettingsDialogTests
    {
        private static Control FindByName(Control parent, string name)
        {
            foreach (Control c in parent.Controls)
            {
                if (c.Name == name) return c;
                Control found = FindByName(c, name);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>Opens the dialog as GG02_03 does; once it has been up for a moment (as a user sees it), runs the action on it.</summary>
        private static bool WithSettingsDialog(EngineRig rig, Action<Form> onShown)
        {
            bool seen = false;
            int ticksShown = 0;
            Timer timer = new Timer { Interval = 300 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    if (!(f is GNSSSettingsDialog) || !f.Visible || ++ticksShown < 3) continue;
                    timer.Stop();
                    seen = true;
                    onShown(f);
                    return;
                }
            };
            timer.Start();
            ((ISurveyEngineUI)rig.Engine).ShowSettingsDialog(IntPtr.Zero);
            timer.Dispose();
            return seen;
        }

        /// <summary>Shown named controls that overlap a sibling, stick out of their parent, or (labels, buttons, check boxes, tabs) have no text.</summary>
        private static void LayoutFaults(Control parent, List<string> faults)
        {
            List<Control> shown = new List<Control>();
            foreach (Control c in parent.Controls)
                if (c.Visible && c.Name != "") shown.Add(c);
            foreach (Control c in shown)
            {
                if (!parent.ClientRectangle.Contains(c.Bounds)) faults.Add(c.Name + " outside " + parent.Name);
                if ((c is Label || c is ButtonBase || c is TabPage) && c.Text == "") faults.Add(c.Name + " without text");
                foreach (Control other in shown)
                    if (other != c && other.Bounds.IntersectsWith(c.Bounds)) faults.Add(c.Name + " overlaps " + other.Name);
                LayoutFaults(c, faults);
            }
        }

        // Job: the settings dialog (as GG02_03's Verbindungseinstellungen_anzeigen opens it) saves a changed setting.
        [Fact]
        public void SettingsDialogOpensAndSavesTheChangedCutOffAngle()
        {
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                rig.Engine.Device.Port = new ComPort(rig.Line.A);
                rig.Engine.Device.Connect();

                bool seen = WithSettingsDialog(rig, f =>
                {
                    object angle = typeof(GNSSSettingsDialog).GetField("m_elevationAngleCtrl", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
                    angle.GetType().GetProperty("AngleValue").SetValue(angle, 17.5, null);
                    ((Button)FindByName(f, "btnOk")).PerformClick();
                });

                Assert.True(seen);
                Assert.Equal(17.5, rig.Receiver.CutOffAngle);
                GNSSSettings reloaded = new GNSSSettings(rig.SettingsFolder);
                reloaded.Load();
                Assert.Equal(17.5, reloaded.General.CutOffAngle);
            }
        }

        // Job: the dialog's layout and texts (its resources): on each tab of the survey product, every shown
        // control lies apart from the others inside its parent, and labels, buttons, check boxes and tabs have a text;
        // on a fresh settings folder the realtime tab lists the SBAS profile the dialog creates.
        [Fact]
        public void SettingsDialogShowsEveryTabLaidOutAndTitled()
        {
            List<string> faults = new List<string>();
            int tabsSeen = 0;
            string profilesListed = null;
            ProductType before = GNSSMeasurementEngine.ApplicationType;
            GNSSMeasurementEngine.ApplicationType = ProductType.Survey;
            try
            {
                using (EngineRig rig = new EngineRig())
                {
                    rig.Start();
                    Assert.True(WithSettingsDialog(rig, f =>
                    {
                        TabControl tabs = (TabControl)FindByName(f, "tbcSettings");
                        foreach (TabPage page in tabs.TabPages)
                        {
                            tabs.SelectedTab = page;
                            LayoutFaults(f, faults);
                            tabsSeen++;
                        }
                        foreach (ListViewItem item in ((ListView)FindByName(f, "lsvProfiles")).Items) profilesListed += item.Text + ";";
                        f.Close();
                    }));
                }
            }
            finally
            {
                GNSSMeasurementEngine.ApplicationType = before;
            }
            Assert.Equal(5, tabsSeen);
            Assert.Empty(faults);
            Assert.Equal("SBAS;", profilesListed);
        }

        // Job: the wizards the settings dialog opens: a new SBAS profile made with the new-profile wizard (its
        // button on the realtime tab) is kept beside the SBAS profile of the fresh settings folder.
        [Fact]
        public void NewProfileWizardAddsTheProfile()
        {
            ProductType before = GNSSMeasurementEngine.ApplicationType;
            GNSSMeasurementEngine.ApplicationType = ProductType.Survey;
            try
            {
                using (EngineRig rig = new EngineRig())
                {
                    rig.Start();
                    bool wizardSeen = false;
                    // The wizard runs modally inside the button's click handler: a timer of its own drives it.
                    Timer wizardTimer = new Timer { Interval = 300 };
                    wizardTimer.Tick += delegate
                    {
                        foreach (Form f in Application.OpenForms)
                        {
                            WizardDialog wizard = f as WizardDialog;
                            if (wizard == null || !wizard.Visible) continue;
                            wizardTimer.Stop();
                            wizardSeen = true;
                            object page = wizard.CurrentPage;
                            ((TextBox)page.GetType().GetField("tbxName", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(page)).Text = "Satellites";
                            ((ComboBox)page.GetType().GetField("cmbSource", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(page)).SelectedIndex = 3;
                            wizard.Next();
                            return;
                        }
                    };
                    bool seen = WithSettingsDialog(rig, f =>
                    {
                        ((TabControl)FindByName(f, "tbcSettings")).SelectedTab = (TabPage)FindByName(f, "tbpRealtime");
                        wizardTimer.Start();
                        // The picture button's click path, as a tap raises it.
                        typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(FindByName(f, "tpxNewProfile"), new object[] { EventArgs.Empty });
                        ((Button)FindByName(f, "btnOk")).PerformClick();
                    });
                    wizardTimer.Dispose();

                    Assert.True(seen && wizardSeen);
                    RealtimeProfileManager profiles = GNSSMeasurementEngine.ProfileManager;
                    Assert.Equal(2, profiles.Count);
                    Assert.Equal("Satellites", profiles[0].Name);
                    Assert.IsType<SBASDevice>(profiles[0].Device);
                    Assert.True(EngineRig.WaitFor(() => System.IO.Directory.GetFiles(profiles.StoragePath, "*.xml").Length == 2, 3000));
                }
            }
            finally
            {
                GNSSMeasurementEngine.ApplicationType = before;
            }
        }
    }
}
