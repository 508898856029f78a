using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using ALRINOR.Zeno;
using ALRINOR.Zeno.Forms;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Devices;
using ALRINOR.Zeno.Ports;
using ALRINOR.Zeno.Wizards.Internet;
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

        private static T Field<T>(object page, string name)
        {
            return (T)page.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(page);
        }

        /// <summary>A tap on a picture button (its click path, as a tap raises it).</summary>
        private static void Tap(Control button)
        {
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(button, new object[] { EventArgs.Empty });
        }

        /// <summary>Chooses the entry of that text, as the user picks it from the list.</summary>
        private static void Choose(ListControl list, string text)
        {
            list.SelectedIndex = list is ComboBox ? ((ComboBox)list).FindStringExact(text) : ((ListBox)list).FindStringExact(text);
            Assert.Equal(text, list.Text);
        }

        /// <summary>
        /// With the profiles prepare() adds, opens the dialog of the survey product on its realtime tab, selects the
        /// profile named select (if any) and taps the picture button named. The wizard it opens runs modally inside
        /// the tap, and so does each window opened from there: a timer of its own hands the page of the topmost one to
        /// step, which sets the page's values and gives the button to press, by its text or as the control to tap
        /// (null: wait). The press is posted: Mono does not raise a timer again while its tick waits in a modal window.
        /// Each page shown is checked for its layout. The dialog is left with OK, and saved() checks what the settings
        /// folder holds then; returns the pages seen and the profiles the dialog listed.
        /// </summary>
        private static List<string> TapOnRealtimeTab(Action prepare, string select, string button, Func<object, object> step, List<string> listed, Action saved)
        {
            List<string> pages = new List<string>();
            List<string> faults = new List<string>();
            HashSet<Form> busy = new HashSet<Form>();
            System.Diagnostics.Stopwatch sw = System.Diagnostics.Stopwatch.StartNew();
            Timer timer = new Timer { Interval = 300 };
            timer.Tick += delegate
            {
                Form top = null;
                foreach (Form f in Application.OpenForms)
                    if (f.Visible && !(f is GNSSSettingsDialog)) top = f;
                if (top == null) return;
                // A page that never lets go (a message box or a page left waiting) ends the test instead of hanging it.
                if (sw.ElapsedMilliseconds > 60000) { top.Close(); return; }
                if (busy.Contains(top)) return;
                object page = top is WizardDialog ? ((WizardDialog)top).CurrentPage : top is EditPropertiesWizardDialog ? Field<object>(top, "m_page") : top;
                if (page == null) return;
                if (pages.Count == 0 || pages[pages.Count - 1] != page.GetType().Name)
                {
                    pages.Add(page.GetType().Name);
                    LayoutFaults(top, faults);
                }
                object press;
                try { press = step(page); }
                catch (Exception ex) { faults.Add(page.GetType().Name + ": " + ex.Message); top.Close(); return; }
                foreach (Control c in top.Controls)
                    if (c is Button && c.Text.Equals(press)) press = c;
                if (!(press is Control)) return;
                busy.Add(top);
                top.BeginInvoke((Action)delegate
                {
                    try { if (press is Button) ((Button)press).PerformClick(); else Tap((Control)press); }
                    catch (Exception ex) { faults.Add(page.GetType().Name + ": " + ex.GetBaseException().Message); top.Close(); }
                    busy.Remove(top);
                });
            };
            ProductType before = GNSSMeasurementEngine.ApplicationType;
            GNSSMeasurementEngine.ApplicationType = ProductType.Survey;
            try
            {
                using (EngineRig rig = new EngineRig())
                {
                    rig.Start();
                    if (prepare != null) prepare();
                    Assert.True(WithSettingsDialog(rig, f =>
                    {
                        ((TabControl)FindByName(f, "tbcSettings")).SelectedTab = (TabPage)FindByName(f, "tbpRealtime");
                        foreach (ListViewItem item in ((ListView)FindByName(f, "lsvProfiles")).Items) item.Selected = item.Text == select;
                        timer.Start();
                        Tap(FindByName(f, button));
                        timer.Stop();
                        foreach (ListViewItem item in ((ListView)FindByName(f, "lsvProfiles")).Items) listed.Add(item.Text);
                        ((Button)FindByName(f, "btnOk")).PerformClick();
                    }));
                    saved();
                }
            }
            finally
            {
                GNSSMeasurementEngine.ApplicationType = before;
                timer.Dispose();
            }
            Assert.Empty(faults);
            return pages;
        }

        /// <summary>The profile of that name as the settings folder holds it.</summary>
        private static IRealtimeProfile Saved(string name)
        {
            RealtimeProfileManager saved = new RealtimeProfileManager(GNSSMeasurementEngine.ProfileManager.StoragePath);
            saved.LoadProfiles();
            for (int i = 0; i < saved.Count; i++)
                if (saved[i].Name == name) return saved[i];
            return null;
        }

        /// <summary>The wizard's first two pages for a profile of that name and source, its device on a cable at COM3; false on any other page.</summary>
        private static bool NewProfileOnCable(object page, string name, string source)
        {
            if (page.GetType().Name == "NewProfileWizardPage")
            {
                Field<TextBox>(page, "tbxName").Text = name;
                Choose(Field<ComboBox>(page, "cmbSource"), source);
                return true;
            }
            if (page.GetType().Name != "ConnectionTypeWizardPage") return false;
            Choose(Field<ComboBox>(page, "cmbConnection"), Resource.Cable);
            Field<ComboBox>(page, "cmbPort").Text = "COM3";
            return true;
        }

        // Job: the new-profile wizard (its button on the realtime tab) makes an internet profile: a phone on a
        // cable, its link already up, a new NTRIP caster; the profile is listed and saved in the settings folder.
        [Fact]
        public void NewInternetProfileWizardSavesTheProfile()
        {
            List<string> listed = new List<string>();
            List<string> pages = TapOnRealtimeTab(null, null, "tpxNewProfile", page =>
            {
                if (NewProfileOnCable(page, "NTRIP", "Internet (NTRIP)")) return "Next >";
                switch (page.GetType().Name)
                {
                    case "InternetConnectionTypeWizardPage":
                        Field<ComboBox>(page, "cmbType").SelectedItem = InternetConnectionType.Active;
                        break;
                    case "InternetConnectionSettingsWizardPage":
                        Field<CheckBox>(page, "chbUserId").Checked = false;
                        break;
                    case "RTKServerDetailsWizardPage":
                        Field<TextBox>(page, "tbxName").Text = "Caster";
                        Field<TextBox>(page, "tbxAddress").Text = "127.0.0.1";
                        Field<TextBox>(page, "tbxMountpoint").Text = "ZENO";
                        break;
                    case "RTKDataFormatWizardPage":
                        return "Finish";
                }
                return "Next >";
            }, listed, () =>
            {
                IRealtimeProfile saved = Saved("NTRIP");
                Assert.Equal(RealtimeProfileType.Internet, saved.Type);
                Assert.Equal("ZENO", ((InternetConnection)saved.Device.SourceConnection).MountpointID);
            });

            Assert.Equal(new[] { "NewProfileWizardPage", "ConnectionTypeWizardPage", "MobileNetworkTypeWizardPage", "InternetConnectionTypeWizardPage",
                "InternetConnectionSettingsWizardPage", "RTKServerDetailsWizardPage", "RTKDataFormatWizardPage" }, pages);
            Assert.Equal(new[] { "NTRIP", "SBAS" }, listed);
        }

        // Job: the new-profile wizard makes a dial-up profile: a phone on a cable calls a base station, which is
        // kept with the stations; the profile is listed and saved.
        [Fact]
        public void NewDialUpProfileWizardSavesTheProfileAndItsStation()
        {
            List<string> listed = new List<string>();
            List<string> pages = TapOnRealtimeTab(null, null, "tpxNewProfile", page =>
            {
                if (NewProfileOnCable(page, "Base", "Dial-up base station")) return "Next >";
                switch (page.GetType().Name)
                {
                    case "DialUpStationDetailsWizardPage":
                        Field<TextBox>(page, "tbxStationName").Text = "Reference";
                        Field<TextBox>(page, "tbxNumber").Text = "0891234567";
                        break;
                    case "RTKDataFormatWizardPage":
                        return "Finish";
                }
                return "Next >";
            }, listed, () =>
            {
                IRealtimeProfile saved = Saved("Base");
                Assert.Equal(RealtimeProfileType.Dialup, saved.Type);
                Assert.Equal("0891234567", ((DialUpConnection)saved.Device.SourceConnection).ReferenceStation.PhoneNumber);
                Assert.Equal("Reference", new DialUpStationManager(GNSSMeasurementEngine.SettingsPath)[0].Name);
            });

            Assert.Equal(new[] { "NewProfileWizardPage", "ConnectionTypeWizardPage", "DialUpStationDetailsWizardPage", "RTKDataFormatWizardPage" }, pages);
            Assert.Equal(new[] { "Base", "SBAS" }, listed);
        }

        // A new station under the name of a stored one is refused; once renamed it is kept, and going Back and
        // Next again does not take it for a second station of its name.
        [Fact]
        public void NewDialUpStationNeedsANameOfItsOwn()
        {
            List<string> listed = new List<string>(), told = new List<string>();
            int stationPages = 0, formatPages = 0;
            List<string> pages = TapOnRealtimeTab(() =>
            {
                GNSSMeasurementEngine.DialUpStationManager.AddStation(new DialUpStation { Name = "Reference", PhoneNumber = "0891111111" });
                GNSSMeasurementEngine.DialUpStationManager.Save();
            }, null, "tpxNewProfile", page =>
            {
                if (NewProfileOnCable(page, "Base", "Dial-up base station")) return "Next >";
                switch (page.GetType().Name)
                {
                    case "DialUpStationDetailsWizardPage":
                        Field<TextBox>(page, "tbxStationName").Text = ++stationPages == 1 ? "Reference" : "Reference 2";
                        Field<TextBox>(page, "tbxNumber").Text = "0891234567";
                        break;
                    case "RTKDataFormatWizardPage":
                        return ++formatPages == 1 ? "< Back" : "Finish";
                    default:
                        told.Add(((Form)page).Text);
                        return "OK";
                }
                return "Next >";
            }, listed, () =>
            {
                DialUpStationManager stations = new DialUpStationManager(GNSSMeasurementEngine.SettingsPath);
                Assert.Equal(2, stations.Count);
                Assert.Equal("Reference 2", stations[1].Name);
                Assert.Equal("Reference 2", ((DialUpConnection)Saved("Base").Device.SourceConnection).ReferenceStation.Name);
            });

            Assert.Equal(new[] { "NewProfileWizardPage", "ConnectionTypeWizardPage", "DialUpStationDetailsWizardPage", "MessageBoxForm",
                "DialUpStationDetailsWizardPage", "RTKDataFormatWizardPage", "DialUpStationDetailsWizardPage", "RTKDataFormatWizardPage" }, pages);
            Assert.Equal(new[] { Resource.MsgCaptionInvalidEntry }, told);
        }

        // Cancel puts the profiles back as the dialog found them: with none active, a profile ticked meanwhile is
        // no longer the current one.
        [Fact]
        public void CancelLeavesNoProfileCurrentWhenNoneWasActive()
        {
            IRealtimeProfile ticked = null;
            ProductType before = GNSSMeasurementEngine.ApplicationType;
            GNSSMeasurementEngine.ApplicationType = ProductType.Survey;
            try
            {
                using (EngineRig rig = new EngineRig())
                {
                    rig.Start();
                    Assert.Null(GNSSMeasurementEngine.ProfileManager.CurrentProfile);
                    Assert.True(WithSettingsDialog(rig, f =>
                    {
                        ((TabControl)FindByName(f, "tbcSettings")).SelectedTab = (TabPage)FindByName(f, "tbpRealtime");
                        ((ListView)FindByName(f, "lsvProfiles")).Items[0].Checked = true;
                        ticked = GNSSMeasurementEngine.ProfileManager.CurrentProfile;
                        ((Button)FindByName(f, "btnCancel")).PerformClick();
                    }));
                    Assert.NotNull(ticked);
                    Assert.Null(GNSSMeasurementEngine.ProfileManager.CurrentProfile);
                }
            }
            finally
            {
                GNSSMeasurementEngine.ApplicationType = before;
            }
        }

        /// <summary>The radio status page has shown its position check, the last step of its connecting thread.</summary>
        private static bool PageDone(object page)
        {
            return Field<PictureBox>(page, "pbxGnssPosition").Visible;
        }

        // Job: the new-profile wizard makes a radio profile: the radio on a cable (a pty here), its data format, and
        // the connection status page, which opens the radio's line and reports the corrections the radio passes on;
        // the profile is listed and saved.
        [Fact]
        public void NewRadioProfileWizardConnectsTheRadioAndSavesTheProfile()
        {
            List<string> listed = new List<string>();
            using (PtyPair radioLine = new PtyPair())
            using (FileStream radio = new FileStream(radioLine.B, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1))
            {
                List<string> pages = TapOnRealtimeTab(null, null, "tpxNewProfile", page =>
                {
                    switch (page.GetType().Name)
                    {
                        case "NewProfileWizardPage":
                            Field<TextBox>(page, "tbxName").Text = "UHF";
                            Choose(Field<ComboBox>(page, "cmbSource"), Resource.Radio);
                            break;
                        case "RadioSelectionWizardPage":
                            Choose(Field<ListBox>(page, "lbxRadioDevices"), Resource.Radio);
                            break;
                        case "ConnectionTypeWizardPage":
                            Choose(Field<ComboBox>(page, "cmbConnection"), Resource.Cable);
                            Field<ComboBox>(page, "cmbPort").Text = radioLine.A;
                            break;
                        case "RadioConnectionStatusPage":
                            if (Field<Label>(page, "lblDeviceConnection").Text != Resource.StatusTextRadioConnected) return null;
                            radio.Write(new byte[] { 0xD3, 0x00, 0x13, 0x3E, 0xD0 }, 0, 5);
                            return PageDone(page) && Field<Label>(page, "lblRtkCorrection").Text == Resource.StatusTextReceivingRTKCorrections ? "Finish" : null;
                    }
                    return "Next >";
                }, listed, () =>
                {
                    IRealtimeProfile saved = Saved("UHF");
                    Assert.Equal(RealtimeProfileType.Radio, saved.Type);
                    Assert.Equal(RadioDeviceType.Radio, ((RadioConnection)saved.Device.SourceConnection).DeviceType);
                });

                Assert.Equal(new[] { "NewProfileWizardPage", "RadioSelectionWizardPage", "ConnectionTypeWizardPage", "RTKDataFormatRadioWizardPage", "RadioConnectionStatusPage" }, pages);
            }
            Assert.Equal(new[] { "UHF", "SBAS" }, listed);
        }

        // Job: the new-profile wizard makes a profile of the CGR radio, which sits on the fixed port COM6: (here a pty
        // linked under that name in the working folder, where Mono opens it; the test plays the radio): the channel
        // typed on the channel page is set in the radio when the box is left, and the page shows the radio's
        // frequency; the status page connects the radio on that channel, and the profile keeps it.
        [Fact]
        public void NewCGRRadioProfileWizardSetsTheChannelInTheRadio()
        {
            List<string> listed = new List<string>(), heard = new List<string>();
            string frequency = null, com6 = Path.Combine(Environment.CurrentDirectory, "COM6:");
            using (PtyPair radioLine = new PtyPair())
            using (FileStream radio = new FileStream(radioLine.B, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1))
            {
                System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("ln", "-sfn " + radioLine.A + " " + com6) { UseShellExecute = false }).WaitForExit();
                new System.Threading.Thread(() =>
                {
                    try
                    {
                        StreamReader reader = new StreamReader(radio, Encoding.ASCII);
                        for (string line; (line = reader.ReadLine()) != null; )
                        {
                            lock (heard) heard.Add(line);
                            byte[] answer = Encoding.ASCII.GetBytes(line.StartsWith("SL$F=") ? "OK\r\n" : line == "SL&FR?" ? "458.125MHz\r\n" : "ERROR\r\n");
                            radio.Write(answer, 0, answer.Length);
                        }
                    }
                    catch (Exception) { }
                }) { IsBackground = true }.Start();
                try
                {
                    List<string> pages = TapOnRealtimeTab(null, null, "tpxNewProfile", page =>
                    {
                        switch (page.GetType().Name)
                        {
                            case "NewProfileWizardPage":
                                Field<TextBox>(page, "tbxName").Text = "CGR";
                                Choose(Field<ComboBox>(page, "cmbSource"), Resource.Radio);
                                break;
                            case "RadioSelectionWizardPage":
                                Choose(Field<ListBox>(page, "lbxRadioDevices"), Resource.RadioCGR);
                                break;
                            case "RadioChannelSelectionWizardPage":
                                TextBox channel = Field<TextBox>(page, "tbxChannel");
                                if (channel.Text == "7") { frequency = Field<TextBox>(page, "tbxFrequency").Text; break; }
                                channel.Focus();
                                channel.Text = "7";
                                channel.FindForm().SelectNextControl(channel, true, true, true, true);
                                return null;
                            case "RadioConnectionStatusPage":
                                return Field<Label>(page, "lblDeviceConnection").Text == Resource.StatusTextRadioConnected && PageDone(page) ? "Finish" : null;
                        }
                        return "Next >";
                    }, listed, () => Assert.Equal(7, ((CGRRadio)Saved("CGR").Device).RadioChannel));

                    Assert.Equal(new[] { "NewProfileWizardPage", "RadioSelectionWizardPage", "RadioChannelSelectionWizardPage", "RTKDataFormatRadioWizardPage", "RadioConnectionStatusPage" }, pages);
                }
                finally
                {
                    File.Delete(com6);
                }
            }
            Assert.Equal("SL$F=7", heard[0]);
            Assert.Equal("458,125 MHz", frequency);
            Assert.Equal(new[] { "CGR", "SBAS" }, listed);
        }

        // Job: the properties button opens the RTK-server page of an existing internet profile; its mount-point
        // button lists the mount points of the caster, and the one chosen is saved with the profile.
        [Fact]
        public void ProfilePropertiesTakeAMountPointFromTheCastersList()
        {
            NtripCaster.Caster caster = new NtripCaster.Caster("127.0.0.1", 0) { User = "zeno", Password = "secret" };
            caster.MountPoints.AddRange(new[] { "ZENO", "NEAR" });
            caster.Start();
            string[] offered = null;
            string address = null;
            List<string> listed = new List<string>();
            List<string> pages = TapOnRealtimeTab(() =>
            {
                IRealtimeProfile profile = GNSSMeasurementEngine.ProfileManager.CreateProfile();
                profile.Name = "NTRIP";
                InternetConnectionActive inet = new InternetConnectionActive { MountpointID = "ZENO" };
                inet.Server = new RealtimeDataServer { Name = "Caster", Address = "127.0.0.1", PortNumber = caster.Port, UserID = "zeno", Password = "secret" };
                profile.Device = new MobilePhone { SourceConnection = inet };
                profile.Save();
                GNSSMeasurementEngine.ProfileManager.InsertProfile(0, profile);
            }, "NTRIP", "tpxProperties", page =>
            {
                if (page is SelectMountpointWizardPage)
                {
                    ListBox list = Field<ListBox>(page, "lbxMountpoints");
                    offered = new string[list.Items.Count];
                    list.Items.CopyTo(offered, 0);
                    Choose(list, "NEAR");
                    return "OK";
                }
                if (Field<TextBox>(page, "tbxMountpt").Text == "NEAR") return "OK";
                address = Field<TextBox>(page, "tbxAddress").Text;
                return Field<Control>(page, "tpxMountpt");
            }, listed, () => Assert.Equal("NEAR", ((InternetConnection)Saved("NTRIP").Device.SourceConnection).MountpointID));
            caster.Stop();

            Assert.Equal(new[] { "RTKServerPropertiesWizardPage", "SelectMountpointWizardPage", "RTKServerPropertiesWizardPage" }, pages);
            Assert.Equal("127.0.0.1", address);
            Assert.Equal(new[] { "ZENO", "NEAR" }, offered);
        }
    }
}
