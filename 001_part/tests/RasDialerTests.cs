/*
 * Each test gets its own instance. The constructor writes office.pbk with one Office entry and
 * copies it as rasphone.pbk into APPDATA, so calls on the default phonebook and calls given the
 * path both start from that entry. Dispose hangs up and removes the folder. The tests cover
 * dialing, connection statistics, entry creation and editing, dial credentials, and copying an
 * entry to another phonebook.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;

// Every test dials through the same dial-up service, so they run one at a time; the default
// phonebook lies in APPDATA, a fresh folder for this run.
public class RasDialerTests : IDisposable
{
    /// <summary>
    /// The field initializer runs before the constructor, so every test instance gets its own
    /// unique folder.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "rasdialer-" + Guid.NewGuid().ToString("N"));
    private readonly string book;
    private readonly RasDialer dialer = new RasDialer();

    public RasDialerTests()
    {
        Directory.CreateDirectory(folder);
        Environment.SetEnvironmentVariable("APPDATA", folder);
        book = Path.Combine(folder, "office.pbk");
        File.WriteAllText(book, "[Office]\nPhoneNumber=0312345678\nDeviceType=modem\nDeviceName=Office Modem\n");
        // The default-phonebook calls read this copy; after ShowNewEntryDialog the default book
        // holds Office plus the new entry.
        File.Copy(book, Path.Combine(folder, "rasphone.pbk"));
    }

    public void Dispose()
    {
        // Hangs up any connection a test left open before the folder is deleted. The result is
        // ignored because it is false when nothing was dialed.
        dialer.Disconnect();
        Directory.Delete(folder, true);
    }

    [Fact]
    public void DialsAndHangsUpAnExistingEntryOnly()
    {
        Assert.False(dialer.GetIsConnected());
        Assert.False(dialer.DialInternet(IntPtr.Zero, "Nowhere"));
        Assert.True(dialer.DialInternet(IntPtr.Zero, "Office"));
        Assert.Equal("Office", dialer.GetActiveEntryName());
        Assert.True(dialer.Disconnect());
        Assert.False(dialer.GetIsConnected());
        Assert.True(dialer.DialEntry(book, "Office"));
        Assert.True(dialer.Disconnect());
        // A missing entry makes the dial dialog return false without connecting.
        Assert.False(dialer.ShowDialDialog(IntPtr.Zero, "Nowhere"));
        Assert.True(dialer.ShowDialDialog(IntPtr.Zero, "Office"));
        // The status is refreshed before it is read, because the dial dialog's connection is
        // checked here.
        dialer.RefreshStatus();
        Assert.True(dialer.GetIsConnected());
        Assert.True(dialer.Disconnect());
        // With nothing left to hang up, Disconnect reports false.
        Assert.False(dialer.Disconnect());
    }

    [Fact]
    public void ReportsTheConnectionsDurationTrafficAndSpeed()
    {
        // With no caching, each getter below reads current values rather than a snapshot taken
        // before the traffic.
        dialer.SetCacheInterval(0);
        Assert.True(dialer.DialEntry(book, "Office"));
        // Port 0 lets the system pick a free port, which is read back from LocalEndpoint when
        // connecting.
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        using (TcpClient client = new TcpClient())
        {
            client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
            using (Socket peer = listener.AcceptSocket())
            {
                client.GetStream().Write(new byte[20000], 0, 20000);
                byte[] buffer = new byte[20000];
                // Receive may return fewer bytes than asked for, so the loop adds up the bytes
                // read until all 20000 have arrived.
                for (int read = 0; read < buffer.Length; read += peer.Receive(buffer, read, buffer.Length - read, SocketFlags.None))
                {
                }
            }
        }
        listener.Stop();
        // The 20 ms sleep backs the duration check. The 20000 bytes written and read over loopback
        // are expected in both counters, and the >= comparisons allow for other traffic.
        System.Threading.Thread.Sleep(20);
        Assert.True(dialer.GetConnectDuration() >= 20);
        Assert.True(dialer.GetBytesSent() >= 20000);
        Assert.True(dialer.GetBytesReceived() >= 20000);
        Assert.True(dialer.GetBitsPerSecond() > 0);
    }

    [Fact]
    public void CreatesEditsRenamesAndDeletesPhonebookEntries()
    {
        // The OK dialog adds an entry of unknown name, which the next line finds by excluding
        // Office.
        Assert.True(dialer.ShowEntryDialog(IntPtr.Zero, book));
        string created = Array.Find(dialer.GetEntryNames(book), name => name != "Office");
        Assert.NotNull(created);
        Assert.True(dialer.EditEntry(IntPtr.Zero, book, created));
        Assert.False(dialer.EditEntry(IntPtr.Zero, book, "Nowhere"));
        // Renaming onto an existing name is refused.
        Assert.False(dialer.RenameEntry(book, created, "Office"));
        Assert.True(dialer.RenameEntry(book, created, "Home"));
        // The renamed entry keeps its place after Office.
        Assert.Equal(new[] { "Office", "Home" }, dialer.GetEntryNames(book));
        Assert.True(dialer.DeleteEntry(book, "Home"));
        Assert.False(dialer.DeleteEntry(book, "Home"));
        Assert.Equal(new[] { "Office" }, dialer.GetEntryNames(book));
        Assert.True(dialer.ShowNewEntryDialog(IntPtr.Zero));
        Assert.Equal(2, dialer.GetAllEntryNames().Length);
    }

    [Fact]
    public void KeepsTheDialUserNameAndPassword()
    {
        Assert.True(dialer.SetDialUserName(book, "Office", "taro"));
        Assert.True(dialer.SetDialPassword(book, "Office", "secret"));
        Assert.Equal("taro", dialer.GetDialUserName(book, "Office"));
        Assert.Equal("secret", dialer.GetDialPassword(book, "Office"));
        // Setting a user name on an entry that does not exist fails.
        Assert.False(dialer.SetDialUserName(book, "Nowhere", "taro"));
    }

    [Fact]
    public void CopiesAnEntrysPropertiesIntoAnotherPhonebook()
    {
        string other = Path.Combine(folder, "other.pbk");
        Assert.True(dialer.SetDialUserName(book, "Office", "taro"));
        // other.pbk does not exist yet; the user name set just before is expected to travel with
        // the entry.
        Assert.True(dialer.ApplyEntryProperties(book, other, "Office"));
        Assert.Equal("0312345678", dialer.GetLocalPhoneNumber(other, "Office"));
        Assert.Equal("Office Modem", dialer.GetDeviceName(other, "Office"));
        Assert.Equal("taro", dialer.GetDialUserName(other, "Office"));
    }
}
