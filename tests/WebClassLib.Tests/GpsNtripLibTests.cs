/*
 * Tests a GpsNtripLib client against an NTRIP caster run in the test process on the loopback
 * address. xUnit makes a new instance per test, so each test gets a fresh caster with two mount
 * points and a client whose events queue its state changes and received bytes. The constructor
 * copies the caster's port and credentials into the client's settings. Each test starts a request,
 * then polls the queues with WaitFor until the expected state or data shows up. Dispose
 * disconnects the client before stopping the caster.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using NtripCaster;
using WebClassLib;
using Xunit;

public class GpsNtripLibTests : IDisposable
{
    /// <summary>
    /// These credentials must match what the constructor gives the client;
    /// RefusedLoginGivesErrorState changes the password to get a refusal.
    /// </summary>
    private readonly Caster caster = new Caster("127.0.0.1", 0) { User = "vermesser", Password = "geheim" };
    private readonly GpsNtripLib ntrip = new GpsNtripLib();
    /// <summary>
    /// Thread-safe queues let the polling test thread read them while the event handlers add to
    /// them.
    /// </summary>
    private readonly ConcurrentQueue<GPS_NTRIP_STATE> states = new ConcurrentQueue<GPS_NTRIP_STATE>();
    private readonly ConcurrentQueue<byte> received = new ConcurrentQueue<byte>();

    public GpsNtripLibTests()
    {
        caster.MountPoints.AddRange(new[] { "VRS_3_4G", "FKP_RTCM3" });
        caster.Start();
        ntrip.GpsNtripStateChanged += s => states.Enqueue(s);
        ntrip.GpsNtripDataReceived += b => { foreach (byte x in b) received.Enqueue(x); };
        // As 006 sets it up before SendGetLogin.
        ntrip.gpsNtripInfo.IPstring = "127.0.0.1";
        ntrip.gpsNtripInfo.Portname = caster.Port;
        ntrip.gpsNtripInfo.Username = "vermesser";
        ntrip.gpsNtripInfo.Password = "geheim";
        ntrip.gpsNtripInfo.SelectedPoint = "VRS_3_4G";
    }

    public void Dispose()
    {
        ntrip.DisConnect();
        caster.Stop();
    }

    /// <summary>
    /// Polls every 20 ms for up to 5 s, then checks once more so a condition met right at the
    /// deadline still counts; a timeout returns false instead of throwing.
    /// </summary>
    private static bool WaitFor(Func<bool> done)
    {
        Stopwatch sw = Stopwatch.StartNew();
        while (!done() && sw.ElapsedMilliseconds < 5000) Thread.Sleep(20);
        return done();
    }

    [Fact]
    public void SourceTableFillsMountPointList()
    {
        ntrip.gpsNtripInfo.SelectedPoint = null;
        ntrip.SendGetMountPoint();
        Assert.True(WaitFor(() => states.Contains(GPS_NTRIP_STATE.GETMOUNTPOINT_END)));
        // The expected order is the order AddRange gave the caster.
        Assert.Equal(new[] { "VRS_3_4G", "FKP_RTCM3" }, ntrip.gpsNtripInfo.MountPointArray.Select(m => m.SourcePoint));
    }

    [Fact]
    public void LoginThenCorrectionsArrive()
    {
        ntrip.SendGetLogin();
        // clsControllerNTRIP waits for this name, GPS_South_X6 for CONNECTED (the same state).
        Assert.True(WaitFor(() => states.Contains(GPS_NTRIP_STATE.GpsNtripServerLoginAcknowlegde)));
        byte[] rtcm = { 0xD3, 0x00, 0x13, 0x3E, 0xD7, 0xD3, 0x02, 0x02, 0x98, 0x0E };
        caster.SendCorrections("VRS_3_4G", rtcm);
        // Compares only the last rtcm.Length bytes, so bytes received earlier don't break the
        // match; Math.Max keeps the skip at zero while fewer bytes have arrived.
        Assert.True(WaitFor(() => received.Skip(Math.Max(0, received.Count - rtcm.Length)).SequenceEqual(rtcm)));
    }

    [Fact]
    public void GgaGoesUpstream()
    {
        ntrip.SendGetLogin();
        Assert.True(WaitFor(() => states.Contains(GPS_NTRIP_STATE.CONNECTED)));
        string gga = "$GPGGA,101530.00,5232.1234,N,01324.5678,E,4,12,0.8,45.2,M,39.7,M,1.0,0000*5B";
        ntrip.SendMsg(gga + Environment.NewLine);
        Assert.True(WaitFor(() => caster.GgaLines.Contains(gga)));
    }

    [Theory]
    [InlineData("falsch", "VRS_3_4G", GPS_NTRIP_STATE.GpsNtripServerLoginError)]
    [InlineData("geheim", "GIBTSNICHT", GPS_NTRIP_STATE.MOUNTPOINT_ERR)]
    public void RefusedLoginGivesErrorState(string password, string point, GPS_NTRIP_STATE expected)
    {
        ntrip.gpsNtripInfo.Password = password;
        ntrip.gpsNtripInfo.SelectedPoint = point;
        ntrip.SendGetLogin();
        Assert.True(WaitFor(() => states.Contains(expected)));
        // The caster then closes the connection, which GPS_South_X6 sees as DISCONNECT.
        Assert.True(WaitFor(() => states.Contains(GPS_NTRIP_STATE.DISCONNECT)));
        // A refused login must never reach the LOGIN state.
        Assert.DoesNotContain(GPS_NTRIP_STATE.LOGIN, states);
    }

    [Fact]
    public void OfflineCasterGivesOfflineState()
    {
        // Binds a free loopback port and releases it at once, so the client dials a port where
        // nothing listens.
        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        ntrip.gpsNtripInfo.Portname = ((IPEndPoint)free.LocalEndpoint).Port;
        free.Stop();
        ntrip.SendGetLogin();
        // Checked without waiting, so the offline state has to be raised before SendGetLogin
        // returns.
        Assert.Contains(GPS_NTRIP_STATE.GpsServerIsOffline, states);
        Assert.False(ntrip.IsConnect);
    }
}
