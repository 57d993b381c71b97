/*
 * Walks a RasDialer through a whole session against a fresh APPDATA folder, then measures a small
 * folder tree with DirectoryMeasurer. The dialer first creates an entry through the new-entry
 * dialog. It then renames the entry to Office, stores its credentials, dials it three ways, reads
 * the connection status, copies the entry into a second phonebook and deletes it. Later lines use
 * the name Office, so they depend on the rename succeeding. The folder is deleted at the end,
 * phonebooks included.
 */
using System;
using System.IO;

// Runs the library's jobs on the dial-up stand-in: the default phonebook and a second one lie in a
// new temporary folder (APPDATA), so each run starts empty.
internal static class Program
{
    private static void Main()
    {
        string folder = Path.Combine(Path.GetTempPath(), "rasdialer-example-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        // APPDATA is set before the dialer is created and before any phonebook call, so the
        // default phonebook is looked up inside the new folder.
        Environment.SetEnvironmentVariable("APPDATA", folder);
        string other = Path.Combine(folder, "other.pbk");
        RasDialer dialer = new RasDialer();

        Console.WriteLine("Connected at start: " + dialer.GetIsConnected());
        Console.WriteLine("New entry dialog (OK): " + dialer.ShowNewEntryDialog(IntPtr.Zero));
        // This indexes the list directly, so it relies on the OK dialog having added an entry; an
        // empty or null list would throw here.
        string entry = dialer.GetAllEntryNames()[0];
        Console.WriteLine("Entries: " + string.Join(", ", dialer.GetAllEntryNames()));
        Console.WriteLine("Edit dialog (OK) on " + entry + ": " + dialer.EditEntryWithDefaultBook(IntPtr.Zero, entry));
        Console.WriteLine("Rename to Office: " + dialer.RenameDefaultBookEntry(entry, "Office"));
        Console.WriteLine("Entries: " + string.Join(", ", dialer.GetAllEntryNames()));
        Console.WriteLine("Set user name and password: " + dialer.SetDefaultDialUserName("Office", "taro") + ", " + dialer.SetDefaultDialPassword("Office", "secret"));
        Console.WriteLine("User name / password: " + dialer.GetDefaultDialUserName("Office") + " / " + dialer.GetDefaultDialPassword("Office"));
        // The quotes make an empty phone number visible as ''.
        Console.WriteLine("Phone number: '" + dialer.GetDefaultLocalPhoneNumber("Office") + "', device: " + dialer.GetDefaultDeviceName("Office"));
        string[] devices = dialer.GetDeviceNames();
        // GetDeviceNames returns null when there are no devices of the type it asks for.
        Console.WriteLine("Device names: " + (devices == null ? "(none of the type asked for)" : string.Join(", ", devices)));

        // Nowhere is not in the phonebook, so this dial is expected to fail.
        Console.WriteLine("Dial Nowhere: " + dialer.DialInternet(IntPtr.Zero, "Nowhere"));
        Console.WriteLine("Dial Office: " + dialer.DialInternet(IntPtr.Zero, "Office"));
        // The pause gives the connection time to accumulate a duration. RefreshStatus then updates
        // what the status getters below report.
        System.Threading.Thread.Sleep(300);
        dialer.RefreshStatus();
        Console.WriteLine("Connected: " + dialer.GetIsConnected() + ", entry: " + dialer.GetActiveEntryName() + ", duration: " + dialer.GetConnectDuration() + " ms, speed: " + dialer.GetBitsPerSecond() + " bps, sent: " + dialer.GetBytesSent() + " B, received: " + dialer.GetBytesReceived() + " B");
        Console.WriteLine("Hang up: " + dialer.Disconnect() + ", connected: " + dialer.GetIsConnected());
        // Concatenation evaluates left to right, so the dial runs before the hang-up.
        Console.WriteLine("Dial entry: " + dialer.DialEntryByName("Office") + ", hang up: " + dialer.Disconnect());
        Console.WriteLine("Dial dialog (OK): " + dialer.ShowDialDialog(IntPtr.Zero, "Office"));
        dialer.RefreshStatus();
        // GetIsConnected is evaluated before Disconnect, so it reports the connection made by the
        // dial dialog.
        Console.WriteLine("Connected: " + dialer.GetIsConnected() + ", hang up: " + dialer.Disconnect());

        // Copies the Office entry from the default phonebook into other.pbk, which does not exist
        // yet.
        Console.WriteLine("Copy Office into " + other + ": " + dialer.SetDefaultBookDialParams(other, "Office"));
        Console.WriteLine("There: " + string.Join(", ", dialer.GetEntryNames(other)) + ", user name " + dialer.GetDialUserName(other, "Office") + ", device " + dialer.GetDeviceName(other, "Office"));
        // The second call shows the result for an entry that is already gone.
        Console.WriteLine("Delete Office: " + dialer.DeleteDefaultBookEntry("Office") + ", again: " + dialer.DeleteDefaultBookEntry("Office"));
        // GetAllEntryNames returns null once the phonebook is empty, hence the check.
        Console.WriteLine("Entries left: " + (dialer.GetAllEntryNames() == null ? "(none)" : string.Join(", ", dialer.GetAllEntryNames())));

        DirectoryInfo tree = Directory.CreateDirectory(Path.Combine(folder, "tree"));
        File.WriteAllText(Path.Combine(tree.FullName, "a.txt"), "hello");
        File.WriteAllText(Path.Combine(tree.CreateSubdirectory("sub").FullName, "b.txt"), "dial-up");
        // With "hello" (5 bytes) on top and "dial-up" (7 bytes) in sub, this gives 1 file and 5
        // bytes. The recursive call gives 2 files and 12 bytes, and the missing folder gives 0 and
        // 0.
        DirectoryTotals top = DirectoryMeasurer.Measure(tree, false);
        DirectoryTotals all = DirectoryMeasurer.Measure(tree, true);
        DirectoryTotals missing = DirectoryMeasurer.Measure(new DirectoryInfo(Path.Combine(folder, "missing")), true);
        Console.WriteLine("Measure tree: " + top.FileCount + " files, " + top.TotalBytes + " bytes; with subfolders: " + all.FileCount + " files, " + all.TotalBytes + " bytes; missing folder: " + missing.FileCount + " files, " + missing.TotalBytes + " bytes");
        Directory.Delete(folder, true);
    }
}
