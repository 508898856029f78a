using System;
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

        // Job: the settings dialog (as GG02_03's Verbindungseinstellungen_anzeigen opens it) saves a changed setting.
        [Fact]
        public void SettingsDialogOpensAndSavesTheChangedCutOffAngle()
        {
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                rig.Engine.Device.Port = new ComPort(rig.Line.A);
                rig.Engine.Device.Connect();

                bool seen = false;
                int ticksShown = 0;
                Timer timer = new Timer { Interval = 300 };
                timer.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms)
                    {
                        // Acts like a user: only once the dialog has been up for a moment.
                        if (!(f is GNSSSettingsDialog) || !f.Visible || ++ticksShown < 3) continue;
                        timer.Stop();
                        seen = true;
                        object angle = typeof(GNSSSettingsDialog).GetField("m_elevationAngleCtrl", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
                        angle.GetType().GetProperty("AngleValue").SetValue(angle, 17.5, null);
                        ((Button)FindByName(f, "btnOk")).PerformClick();
                        return;
                    }
                };
                timer.Start();
                ((ISurveyEngineUI)rig.Engine).ShowSettingsDialog(IntPtr.Zero);
                timer.Dispose();

                Assert.True(seen);
                Assert.Equal(17.5, rig.Receiver.CutOffAngle);
                GNSSSettings reloaded = new GNSSSettings(rig.SettingsFolder);
                reloaded.Load();
                Assert.Equal(17.5, reloaded.General.CutOffAngle);
            }
        }
        // Job: the wizards the settings dialog opens: a new SBAS profile made with the new-profile wizard is kept.
        [Fact]
        public void NewProfileWizardAddsTheProfile()
        {
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                int state = 0, ticks = 0;
                // The wizard runs modally inside the dialog's click handler: a timer of its own drives it.
                Timer wizardTimer = new Timer { Interval = 300 };
                wizardTimer.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms)
                    {
                        WizardDialog wizard = f as WizardDialog;
                        if (wizard == null || !wizard.Visible) continue;
                        wizardTimer.Stop();
                        object page = wizard.CurrentPage;
                        ((TextBox)page.GetType().GetField("tbxName", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(page)).Text = "Satellites";
                        ((ComboBox)page.GetType().GetField("cmbSource", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(page)).SelectedIndex = 3;
                        wizard.Next();
                        return;
                    }
                };
                Timer timer = new Timer { Interval = 300 };
                timer.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms)
                    {
                        if (!(f is GNSSSettingsDialog) || !f.Visible || ++ticks < 3) continue;
                        timer.Stop();
                        state = 1;
                        wizardTimer.Start();
                        typeof(GNSSSettingsDialog).GetMethod("tpxNewProfile_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(f, new object[] { null, EventArgs.Empty });
                        state = 2;
                        ((Button)FindByName(f, "btnOk")).PerformClick();
                        return;
                    }
                };
                timer.Start();
                ((ISurveyEngineUI)rig.Engine).ShowSettingsDialog(IntPtr.Zero);
                timer.Dispose();
                wizardTimer.Dispose();

                Assert.Equal(2, state);
                RealtimeProfileManager profiles = GNSSMeasurementEngine.ProfileManager;
                Assert.True(profiles.Count >= 1);
                Assert.Equal("Satellites", profiles[0].Name);
                Assert.IsType<SBASDevice>(profiles[0].Device);
                Assert.True(EngineRig.WaitFor(() => System.IO.Directory.GetFiles(profiles.StoragePath, "*.xml").Length >= 1, 3000));
            }
        }
    }
}
