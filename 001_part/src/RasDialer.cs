using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Windows.Forms;


public sealed partial class RasDialer
{
    /// <summary>RasGetConnectStatus が返す無効なハンドルのエラー値。</summary>
    private const int ErrorInvalidHandle = 6;

    private static Dictionary<string, int> versionIndexes;

    private bool isConnected;
    private int connectDuration;
    private int bitsPerSecond;
    private int bytesSent;
    private int bytesReceived;
    private long connectStartTicks;
    private long lastRefreshTicks;
    // Mono reports Unix here; the dial-up calls made are those of Windows NT, which the stand-in serves.
    private OperatingSystem osInfo = new OperatingSystem(PlatformID.Win32NT, Environment.OSVersion.Version);
    private int cacheInterval = 100;
    private string activeEntryName = string.Empty;
    private IntPtr connectionHandle = IntPtr.Zero;
    private bool canDial = true;

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumEntries", CharSet = CharSet.Auto)]
    private static extern int RasEnumEntries(string reserved, string phonebook, [In] [Out] EntryNameRecord[] entries, ref int bufferSize, out int entryCount);

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumEntries", CharSet = CharSet.Auto)]
    private static extern int RasEnumEntries(string reserved, string phonebook, [In] [Out] EntryNameInfo[] entries, ref int bufferSize, out int entryCount);

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumConnections", CharSet = CharSet.Auto)]
    private static extern int RasEnumConnections([In] [Out] ConnectionRecord[] connections, ref int bufferSize, out int connectionCount);

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumConnections", CharSet = CharSet.Auto)]
    private static extern int RasEnumConnections([In] [Out] ConnectionWithPath[] connections, ref int bufferSize, out int connectionCount);

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumConnections", CharSet = CharSet.Auto)]
    private static extern int RasEnumConnections([In] [Out] ConnectionWithGuid[] connections, ref int bufferSize, out int connectionCount);

    [DllImport("rasapi32.dll", EntryPoint = "RasGetConnectStatus", CharSet = CharSet.Auto)]
    private static extern int RasGetConnectStatus(IntPtr connection, ref ConnectStatus status);

    [DllImport("rasapi32.dll", EntryPoint = "RasGetConnectionStatistics", CharSet = CharSet.Auto)]
    private static extern int RasGetConnectionStatistics(IntPtr connection, ref ConnectionStatistics statistics);

    [DllImport("rasapi32.dll", EntryPoint = "RasHangUp", CharSet = CharSet.Auto)]
    private static extern int RasHangUp(IntPtr connection);

    [DllImport("wininet.dll", EntryPoint = "InternetDial", CharSet = CharSet.Auto)]
    private static extern int InternetDial(IntPtr owner, string entryName, int flags, out int connection, int reserved);

    [DllImport("rasdlg.dll", EntryPoint = "RasDialDlg", CharSet = CharSet.Auto)]
    private static extern int RasDialDlg(string phonebook, string entryName, string phoneNumber, ref DialDialogInfo info);

    [DllImport("rasapi32.dll", EntryPoint = "RasDial", CharSet = CharSet.Auto)]
    private static extern int RasDial(int extensions, string phonebook, ref DialParams dialParams, int notifierType, DialCallback notifier, ref IntPtr connection);

    [DllImport("rasapi32.dll", EntryPoint = "RasGetEntryProperties", CharSet = CharSet.Auto)]
    private static extern int RasGetEntryProperties(string phonebook, string entryName, ref EntryProperties entry, ref int entrySize, int deviceInfo, int deviceInfoSize);

    [DllImport("rasapi32.dll", EntryPoint = "RasSetEntryProperties", CharSet = CharSet.Auto)]
    private static extern int RasSetEntryProperties(string phonebook, string entryName, ref EntryProperties entry, int entrySize, int deviceInfo, int deviceInfoSize);

    [DllImport("rasapi32.dll", EntryPoint = "RasGetSubEntryProperties", CharSet = CharSet.Auto)]
    private static extern int RasGetSubEntryProperties(string phonebook, string entryName, int subEntryIndex, ref SubEntryProperties subEntry, ref int subEntrySize, int deviceConfig, int deviceConfigSize);

    [DllImport("rasapi32.dll", EntryPoint = "RasSetSubEntryProperties", CharSet = CharSet.Auto)]
    private static extern int RasSetSubEntryProperties(string phonebook, string entryName, int subEntryIndex, ref SubEntryProperties subEntry, int subEntrySize, int deviceConfig, int deviceConfigSize);

    [DllImport("rasapi32.dll", EntryPoint = "RasGetEntryDialParams", CharSet = CharSet.Auto)]
    private static extern int RasGetEntryDialParams(string phonebook, ref DialParams dialParams, out bool hasPassword);

    [DllImport("rasapi32.dll", EntryPoint = "RasSetEntryDialParams", CharSet = CharSet.Auto)]
    private static extern int RasSetEntryDialParams(string phonebook, ref DialParams dialParams, bool removePassword);

    [DllImport("rasapi32.dll", EntryPoint = "RasCreatePhonebookEntry", CharSet = CharSet.Auto)]
    private static extern int RasCreatePhonebookEntry(IntPtr owner, string phonebook);

    [DllImport("rasapi32.dll", EntryPoint = "RasEditPhonebookEntry", CharSet = CharSet.Auto)]
    private static extern int RasEditPhonebookEntry(IntPtr owner, string phonebook, string entryName);

    [DllImport("rasapi32.dll", EntryPoint = "RasRenameEntry", CharSet = CharSet.Auto)]
    private static extern int RasRenameEntry(string phonebook, string oldEntryName, string newEntryName);

    [DllImport("rasapi32.dll", EntryPoint = "RasDeleteEntry", CharSet = CharSet.Auto)]
    private static extern int RasDeleteEntry(string phonebook, string entryName);

    [DllImport("rasdlg.dll", EntryPoint = "RasEntryDlg", CharSet = CharSet.Auto)]
    private static extern int RasEntryDlg(string phonebook, string entryName, ref EntryDialogInfo info);

    [DllImport("rasapi32.dll", EntryPoint = "RasEnumDevices", CharSet = CharSet.Auto)]
    private static extern int RasEnumDevices([In] [Out] DeviceInfo[] devices, ref int bufferSize, ref int deviceCount);

    public RasDialer()
    {
    }

    public int GetCacheInterval()
    {
        return cacheInterval;
    }

    /// <summary>
    /// The value is in milliseconds. Zero or a negative value makes every cached getter query the
    /// system each time.
    /// </summary>
    public void SetCacheInterval(int interval)
    {
        cacheInterval = interval;
    }

    /// <summary>
    /// Every getter here refreshes through the cache, so calls within cacheInterval milliseconds of
    /// each other return the same snapshot.
    /// </summary>
    public string GetActiveEntryName()
    {
        UpdateStatus(true);
        return activeEntryName;
    }

    public bool GetIsConnected()
    {
        UpdateStatus(true);
        return isConnected;
    }

    public int GetConnectDuration()
    {
        UpdateStatus(true);
        return connectDuration;
    }

    public int GetBitsPerSecond()
    {
        UpdateStatus(true);
        return bitsPerSecond;
    }

    public int GetBytesSent()
    {
        UpdateStatus(true);
        return bytesSent;
    }

    public int GetBytesReceived()
    {
        UpdateStatus(true);
        return bytesReceived;
    }

    public bool DialInternet(IntPtr owner, string entryName)
    {
        bool result = false;
        // Only one dial attempt is let through until UpdateStatus sees no connection and sets
        // canDial back to true. A second call in the meantime returns false.
        if (canDial)
        {
            canDial = false;
            int connection;
            int error = InternetDial(owner, entryName, 2, out connection, 0);
            if (error == 0)
            {
                result = true;
            }
            // The refresh runs whether or not the dial succeeded. On failure with no connection it
            // re-enables dialing.
            UpdateStatus(false);
        }
        return result;
    }

    public bool Disconnect()
    {
        bool result = false;
        // connectionHandle is only filled by UpdateStatus, so with no earlier refresh this returns
        // false without hanging up.
        if (connectionHandle != IntPtr.Zero)
        {
            int hangUpResult = RasHangUp(connectionHandle);
            ConnectStatus status = new ConnectStatus();
            status.Size = GetConnectStatusSize();
            // The loop polls until the status call reports an invalid handle, that is, until the
            // hang-up has actually released the connection. Sleep(0) yields the rest of the time
            // slice between polls.
            while (RasGetConnectStatus(connectionHandle, ref status) != ErrorInvalidHandle)
            {
                Thread.Sleep(0);
            }
            if (hangUpResult == 0)
            {
                result = true;
            }
        }
        // Status is refreshed even when there was no handle, so the cached fields never lag behind
        // a disconnect.
        UpdateStatus(false);
        return result;
    }

    public void RefreshStatus()
    {
        UpdateStatus(false);
    }

    public string[] GetAllEntryNames()
    {
        // A null phonebook means the system default phonebook. The other one-argument wrappers
        // below rely on the same rule.
        return GetEntryNames(null);
    }

    public string[] GetEntryNames(string phonebook)
    {
        string[] names = null;
        int entrySize;
        int bufferSize;
        int entryCount;
        // The entry record layout depends on the OS major version. Version 4 uses the name-only
        // record and version 5 and later add flags and the phonebook path. Below 4, names stays
        // null.
        if (osInfo.Version.Major == 4)
        {
            entrySize = Marshal.SizeOf(typeof(EntryNameRecord));
            EntryNameRecord[] entries = new EntryNameRecord[1];
            entries[0].Size = entrySize;
            bufferSize = entrySize;
            // The first call passes one element only to learn entryCount. Its return code is
            // ignored and bufferSize is updated to the size the full list needs.
            RasEnumEntries(null, phonebook, entries, ref bufferSize, out entryCount);
            if (0 < entryCount)
            {
                // Every element's Size must be set before the second call, because the API checks
                // it on each record and not just the first.
                entries = new EntryNameRecord[entryCount];
                for (int i = 0; i < entries.Length; i++)
                {
                    entries[i].Size = entrySize;
                }
                RasEnumEntries(null, phonebook, entries, ref bufferSize, out entryCount);
                // The array is sized from the first call's count. An entry added between the two
                // calls is not returned. With no entries, the method returns null rather than an
                // empty array.
                names = new string[entries.Length];
                for (int i = 0; i < entries.Length; i++)
                {
                    names[i] = entries[i].EntryName;
                }
            }
        }
        else if (5 <= osInfo.Version.Major)
        {
            entrySize = Marshal.SizeOf(typeof(EntryNameInfo));
            EntryNameInfo[] entries = new EntryNameInfo[1];
            entries[0].Size = entrySize;
            bufferSize = entrySize;
            RasEnumEntries(null, phonebook, entries, ref bufferSize, out entryCount);
            if (0 < entryCount)
            {
                entries = new EntryNameInfo[entryCount];
                for (int i = 0; i < entries.Length; i++)
                {
                    entries[i].Size = entrySize;
                }
                RasEnumEntries(null, phonebook, entries, ref bufferSize, out entryCount);
                names = new string[entries.Length];
                for (int i = 0; i < entries.Length; i++)
                {
                    names[i] = entries[i].EntryName;
                }
            }
        }
        return names;
    }

    public bool ShowDialDialog(IntPtr owner, string entryName)
    {
        bool result = false;
        DialDialogInfo info = new DialDialogInfo();
        info.Size = Marshal.SizeOf(typeof(DialDialogInfo));
        info.OwnerHandle = owner;
        // RasDialDlg returns nonzero when the connection was made, so a nonzero result counts as
        // success here. This is unlike the other calls, which return 0 on success.
        int dialogResult = RasDialDlg(null, entryName, null, ref info);
        if (dialogResult != 0)
        {
            result = true;
        }
        return result;
    }

    public bool DialEntryByName(string entryName)
    {
        return DialEntry(null, entryName);
    }

    public bool DialEntry(string phonebook, string entryName)
    {
        bool result = false;
        int error = 0;
        if (canDial)
        {
            canDial = false;
            DialParams dialParams = new DialParams();
            dialParams.Size = GetDialParamsSize();
            dialParams.EntryName = entryName;
            bool hasPassword;
            // The stored user name and password for the entry are loaded into dialParams first, so
            // the dial uses the saved credentials.
            error = RasGetEntryDialParams(phonebook, ref dialParams, out hasPassword);
            if (error == 0)
            {
                IntPtr connection = IntPtr.Zero;
                // A null notifier makes RasDial run synchronously, so the connection exists, or
                // the error is known, when the call returns. The local handle is not kept;
                // UpdateStatus picks up the handle from enumeration.
                error = RasDial(0, phonebook, ref dialParams, 0, null, ref connection);
                // A failed dial may still hand back a handle, which must be hung up to release it.
                if (error != 0 && connection != IntPtr.Zero)
                {
                    RasHangUp(connection);
                }
            }
            if (error == 0)
            {
                result = true;
            }
            UpdateStatus(false);
        }
        return result;
    }

    public bool ShowNewEntryDialog(IntPtr owner)
    {
        return ShowEntryDialog(owner, null);
    }

    public bool ShowEntryDialog(IntPtr owner, string phonebook)
    {
        bool result = false;
        int error;
        // On NT the entry dialog is used with no entry name, which opens it for a new entry. Other
        // platforms fall back to the older create call.
        if (osInfo.Platform == PlatformID.Win32NT)
        {
            EntryDialogInfo info = new EntryDialogInfo();
            info.Size = Marshal.SizeOf(typeof(EntryDialogInfo));
            info.OwnerHandle = owner;
            info.Flags = 16;
            // RasEntryDlg, like RasDialDlg, returns nonzero when the user pressed OK.
            error = RasEntryDlg(phonebook, null, ref info) != 0 ? 0 : 1;
        }
        else
        {
            error = RasCreatePhonebookEntry(owner, phonebook);
        }
        if (error == 0)
        {
            result = true;
        }
        return result;
    }

    public bool DeleteDefaultBookEntry(string entryName)
    {
        return DeleteEntry(null, entryName);
    }

    public bool DeleteEntry(string phonebook, string entryName)
    {
        bool result = false;
        int error = RasDeleteEntry(phonebook, entryName);
        if (error == 0)
        {
            result = true;
        }
        return result;
    }

    /// <summary>
    /// This copies from sourcePhonebook into the default phonebook, which is selected by null.
    /// </summary>
    public bool SetDefaultBookEntryProperties(string sourcePhonebook, string entryName)
    {
        return ApplyEntryProperties(sourcePhonebook, null, entryName);
    }

    /// <summary>
    /// This copies from the default phonebook, selected by null, into destinationPhonebook.
    /// </summary>
    public bool SetDefaultBookDialParams(string destinationPhonebook, string entryName)
    {
        return ApplyEntryProperties(null, destinationPhonebook, entryName);
    }

    public bool ApplyEntryProperties(string sourcePhonebook, string destinationPhonebook, string entryName)
    {
        // Entry and subentry properties are only copied on NT. On other platforms nothing is read
        // or written and the result is false.
        if (osInfo.Platform != PlatformID.Win32NT)
        {
            return false;
        }
        // result becomes true if any one of the entry, subentry or dial-parameter copies succeeds.
        // A false return means none of them did.
        bool result = false;
        EntryProperties entry = new EntryProperties();
        int entrySize = Marshal.SizeOf(typeof(EntryProperties));
        // Size carries the version-specific layout size, while bufferSize is always the full
        // managed structure, so the API has room for everything it may write.
        entry.Size = GetEntryPropertiesSize();
        int bufferSize = entrySize;
        int error = RasGetEntryProperties(sourcePhonebook, entryName, ref entry, ref bufferSize, 0, 0);
        if (error == 0)
        {
            // bufferSize is reset to the full size because the get call may have overwritten it
            // with the byte count it actually used.
            bufferSize = entrySize;
            error = RasSetEntryProperties(destinationPhonebook, entryName, ref entry, bufferSize, 0, 0);
            if (error == 0)
            {
                result = true;
            }
        }
        for (int i = 0; i < entry.DialExtraSampleSeconds; i++)
        {
            SubEntryProperties subEntry = new SubEntryProperties();
            int subEntrySize = Marshal.SizeOf(typeof(SubEntryProperties));
            // Size is the offset of ExtraData, so the 1024-byte trailing block is buffer space and
            // is not counted as part of the structure.
            subEntry.Size = Marshal.OffsetOf(typeof(SubEntryProperties), "ExtraData").ToInt32();
            int subBufferSize = subEntrySize;
            // Subentry indexes passed to the API are 1-based, hence i + 1.
            error = RasGetSubEntryProperties(sourcePhonebook, entryName, i + 1, ref subEntry, ref subBufferSize, 0, 0);
            if (error == 0)
            {
                subBufferSize = subEntrySize;
                error = RasSetSubEntryProperties(destinationPhonebook, entryName, i + 1, ref subEntry, subBufferSize, 0, 0);
                if (error == 0)
                {
                    result = true;
                }
            }
        }
        DialParams dialParams = new DialParams();
        dialParams.Size = GetDialParamsSize();
        dialParams.EntryName = entryName;
        bool hasPassword;
        error = RasGetEntryDialParams(sourcePhonebook, ref dialParams, out hasPassword);
        if (error == 0)
        {
            // Passing false for removePassword keeps the password that was read from the source,
            // so it is copied along with the user name.
            error = RasSetEntryDialParams(destinationPhonebook, ref dialParams, false);
            if (error == 0)
            {
                result = true;
            }
        }
        return result;
    }

    public bool RenameDefaultBookEntry(string oldEntryName, string newEntryName)
    {
        return RenameEntry(null, oldEntryName, newEntryName);
    }

    public bool RenameEntry(string phonebook, string oldEntryName, string newEntryName)
    {
        bool result = false;
        int error = RasRenameEntry(phonebook, oldEntryName, newEntryName);
        if (error == 0)
        {
            result = true;
        }
        return result;
    }

    public bool EditEntryWithDefaultBook(IntPtr owner, string entryName)
    {
        return EditEntry(owner, null, entryName);
    }

    public bool EditEntry(IntPtr owner, string phonebook, string entryName)
    {
        bool result = false;
        int error;
        // NT uses the entry dialog with the given name. Other platforms use the older edit call.
        if (osInfo.Platform == PlatformID.Win32NT)
        {
            EntryDialogInfo info = new EntryDialogInfo();
            info.Size = Marshal.SizeOf(typeof(EntryDialogInfo));
            info.OwnerHandle = owner;
            error = RasEntryDlg(phonebook, entryName, ref info) != 0 ? 0 : 1;
        }
        else
        {
            error = RasEditPhonebookEntry(owner, phonebook, entryName);
        }
        if (error == 0)
        {
            result = true;
        }
        return result;
    }

    public string GetDefaultDialUserName(string entryName)
    {
        return GetDialUserName(null, entryName);
    }

    public string GetDialUserName(string phonebook, string entryName)
    {
        DialParams dialParams = new DialParams();
        dialParams.Size = GetDialParamsSize();
        dialParams.EntryName = entryName;
        bool hasPassword;
        // The return code is ignored. If the entry cannot be read, the caller gets whatever the
        // structure holds after the call instead of an error.
        RasGetEntryDialParams(phonebook, ref dialParams, out hasPassword);
        return dialParams.UserName;
    }

    public string GetDefaultDialPassword(string entryName)
    {
        return GetDialPassword(null, entryName);
    }

    public string GetDialPassword(string phonebook, string entryName)
    {
        DialParams dialParams = new DialParams();
        dialParams.Size = GetDialParamsSize();
        dialParams.EntryName = entryName;
        bool hasPassword;
        // As with the user name, a failed read is not reported to the caller.
        RasGetEntryDialParams(phonebook, ref dialParams, out hasPassword);
        return dialParams.Password;
    }

    public string GetDefaultLocalPhoneNumber(string entryName)
    {
        return GetLocalPhoneNumber(null, entryName);
    }

    public string GetLocalPhoneNumber(string phonebook, string entryName)
    {
        EntryProperties entry = new EntryProperties();
        int entrySize = Marshal.SizeOf(typeof(EntryProperties));
        entry.Size = GetEntryPropertiesSize();
        int bufferSize = entrySize;
        // The return code is ignored, so a missing entry yields whatever the structure holds and
        // no error is reported.
        RasGetEntryProperties(phonebook, entryName, ref entry, ref bufferSize, 0, 0);
        return entry.LocalPhoneNumber;
    }

    public string GetDefaultDeviceName(string entryName)
    {
        return GetDeviceName(null, entryName);
    }

    public string GetDeviceName(string phonebook, string entryName)
    {
        EntryProperties entry = new EntryProperties();
        int entrySize = Marshal.SizeOf(typeof(EntryProperties));
        entry.Size = GetEntryPropertiesSize();
        int bufferSize = entrySize;
        RasGetEntryProperties(phonebook, entryName, ref entry, ref bufferSize, 0, 0);
        return entry.DeviceName;
    }

    public string[] GetDeviceNames()
    {
        string[] result = null;
        int deviceCount = 0;
        int deviceSize = Marshal.SizeOf(typeof(DeviceInfo));
        DeviceInfo[] devices = new DeviceInfo[1];
        devices[0].Size = deviceSize;
        int bufferSize = deviceSize;
        // This uses the same two-pass pattern as GetEntryNames. The first call only fills
        // deviceCount and bufferSize.
        RasEnumDevices(devices, ref bufferSize, ref deviceCount);
        if (0 < deviceCount)
        {
            devices = new DeviceInfo[deviceCount];
            for (int i = 0; i < devices.Length; i++)
            {
                devices[i].Size = deviceSize;
            }
            RasEnumDevices(devices, ref bufferSize, ref deviceCount);
            string names = string.Empty;
            for (int i = 0; i < devices.Length; i++)
            {
                if (devices[i].DeviceType == StringTable.yh(1696042616))
                {
                    // Matching device names are joined with '\0' as a separator, because a RAS
                    // name cannot contain a null character.
                    names = names + devices[i].DeviceName + '\0';
                }
            }
            // The trailing separator is trimmed before splitting, so the split yields no empty
            // last element. When no device matches, names is empty and the method returns null.
            names = names.Trim('\0');
            if (0 < names.Length)
            {
                result = names.Split('\0');
            }
        }
        return result;
    }

    public bool SetDefaultDialUserName(string entryName, string userName)
    {
        return SetDialUserName(null, entryName, userName);
    }

    public bool SetDialUserName(string phonebook, string entryName, string userName)
    {
        bool result = false;
        DialParams dialParams = new DialParams();
        dialParams.Size = GetDialParamsSize();
        dialParams.EntryName = entryName;
        bool hasPassword;
        // The existing parameters are read first so that only the user name changes and the stored
        // password and other fields are written back as they were.
        int error = RasGetEntryDialParams(phonebook, ref dialParams, out hasPassword);
        if (error == 0)
        {
            dialParams.UserName = userName;
            error = RasSetEntryDialParams(phonebook, ref dialParams, false);
            if (error == 0)
            {
                result = true;
            }
        }
        return result;
    }

    public bool SetDefaultDialPassword(string entryName, string password)
    {
        return SetDialPassword(null, entryName, password);
    }

    public bool SetDialPassword(string phonebook, string entryName, string password)
    {
        bool result = false;
        DialParams dialParams = new DialParams();
        dialParams.Size = GetDialParamsSize();
        dialParams.EntryName = entryName;
        bool hasPassword;
        // The current parameters are read first so that writing the new password keeps the stored
        // user name and the other fields.
        int error = RasGetEntryDialParams(phonebook, ref dialParams, out hasPassword);
        if (error == 0)
        {
            dialParams.Password = password;
            error = RasSetEntryDialParams(phonebook, ref dialParams, false);
            if (error == 0)
            {
                result = true;
            }
        }
        return result;
    }

    /// <summary>接続状態を取得し直します。useCache が true の場合、キャッシュ間隔内なら何もしません。</summary>
    private void UpdateStatus(bool useCache)
    {
        if (useCache)
        {
            // cacheInterval is in milliseconds and a tick is 100 ns, so it is multiplied by 10000
            // to get ticks. For example, the default of 100 ms becomes 1,000,000 ticks. A cached
            // call inside that window leaves every field as it is.
            if (DateTime.Now.Ticks - lastRefreshTicks < cacheInterval * 10000)
            {
                return;
            }
        }
        // The timestamp is stored before the query runs, so a refresh that finds nothing still
        // starts a new cache window.
        lastRefreshTicks = DateTime.Now.Ticks;
        int bufferSize;
        int connectionCount = 0;
        if (osInfo.Version.Major == 4)
        {
            ConnectionRecord[] connections = new ConnectionRecord[1];
            connections[0].Size = Marshal.SizeOf(typeof(ConnectionRecord));
            bufferSize = connections[0].Size;
            RasEnumConnections(connections, ref bufferSize, out connectionCount);
            // With more connections than the one record, the buffer is enlarged to the size asked for.
            if (1 < connectionCount)
            {
                Array.Resize(ref connections, connectionCount);
                RasEnumConnections(connections, ref bufferSize, out connectionCount);
            }
            if (0 < connectionCount)
            {
                connections[0].Size = Marshal.SizeOf(typeof(ConnectionRecord));
                connectionHandle = connections[0].Handle;
                activeEntryName = connections[0].EntryName;
            }
            else
            {
                connectionHandle = IntPtr.Zero;
                activeEntryName = string.Empty;
            }
        }
        else if (5 <= osInfo.Version.Major)
        {
            if (osInfo.Version.Major == 5 && osInfo.Version.Minor == 0)
            {
                ConnectionWithPath[] connections = new ConnectionWithPath[1];
                connections[0].Size = Marshal.SizeOf(typeof(ConnectionWithPath));
                bufferSize = connections[0].Size;
                RasEnumConnections(connections, ref bufferSize, out connectionCount);
                if (1 < connectionCount)
                {
                    Array.Resize(ref connections, connectionCount);
                    RasEnumConnections(connections, ref bufferSize, out connectionCount);
                }
                if (0 < connectionCount)
                {
                    connections[0].Size = Marshal.SizeOf(typeof(ConnectionWithPath));
                    connectionHandle = connections[0].Handle;
                    activeEntryName = connections[0].EntryName;
                }
                else
                {
                    connectionHandle = IntPtr.Zero;
                    activeEntryName = string.Empty;
                }
            }
            else
            {
                ConnectionWithGuid[] connections = new ConnectionWithGuid[1];
                connections[0].Size = Marshal.SizeOf(typeof(ConnectionWithGuid));
                bufferSize = connections[0].Size;
                RasEnumConnections(connections, ref bufferSize, out connectionCount);
                if (1 < connectionCount)
                {
                    Array.Resize(ref connections, connectionCount);
                    RasEnumConnections(connections, ref bufferSize, out connectionCount);
                }
                if (0 < connectionCount)
                {
                    connections[0].Size = Marshal.SizeOf(typeof(ConnectionWithGuid));
                    connectionHandle = connections[0].Handle;
                    activeEntryName = connections[0].EntryName;
                }
                else
                {
                    connectionHandle = IntPtr.Zero;
                    activeEntryName = string.Empty;
                }
            }
        }
        // Only the first enumerated connection is tracked. connectionHandle and activeEntryName
        // always describe element 0, or zero and empty when there is none.
        if (0 < connectionCount)
        {
            isConnected = true;
            // canDial stays false while any connection exists. This is the only place it returns
            // to true (below), so a dial that fails without leaving a connection is unblocked by
            // the next refresh.
            canDial = false;
            // The start time is set only on the first refresh that sees a connection. It is
            // cleared when no connection is found, so the duration below counts from that first
            // sighting.
            if (connectStartTicks == 0L)
            {
                connectStartTicks = DateTime.Now.Ticks;
            }
            // On NT the counters come from the statistics call and the method returns early. The
            // tick-based duration and registry values below apply only on other platforms.
            if (osInfo.Platform == PlatformID.Win32NT)
            {
                ConnectionStatistics statistics = new ConnectionStatistics();
                statistics.Size = Marshal.SizeOf(typeof(ConnectionStatistics));
                RasGetConnectionStatistics(connectionHandle, ref statistics);
                connectDuration = statistics.ConnectDuration;
                bitsPerSecond = statistics.LinkSpeed;
                bytesSent = statistics.BytesSent;
                bytesReceived = statistics.BytesReceived;
                return;
            }
            // Ticks divided by 10000 gives milliseconds, matching the unit of ConnectDuration. For
            // example, 25,000,000 elapsed ticks gives 2500.
            connectDuration = (int)((DateTime.Now.Ticks - connectStartTicks) / TimeSpan.TicksPerMillisecond);
            RegistryKey key = Registry.DynData.OpenSubKey(StringTable.yh(1696042604), false);
            if (key != null)
            {
                // Each registry value is read as raw bytes and its first four bytes are taken as
                // an Int32. If the key is missing, the previous counter values are kept.
                bitsPerSecond = BitConverter.ToInt32((byte[])key.GetValue(StringTable.yh(1696042501), 0), 0);
                bytesSent = BitConverter.ToInt32((byte[])key.GetValue(StringTable.yh(1696042528), 0), 0);
                bytesReceived = BitConverter.ToInt32((byte[])key.GetValue(StringTable.yh(1696042432), 0), 0);
                key.Close();
            }
            return;
        }
        // No connection was found, so every counter is reset and dialing is allowed again.
        isConnected = false;
        canDial = true;
        connectStartTicks = 0L;
        connectDuration = 0;
        bitsPerSecond = 0;
        bytesSent = 0;
        bytesReceived = 0;
    }

    /// <summary>OS のバージョンに対応する番号を返します。対応するものがなければ -1。</summary>
    private int GetVersionIndex()
    {
        // The table is built once, lazily, and shared by all instances. It maps the OS version as
        // "major.minor" text, from Version.ToString(2), to an index that the size helpers switch
        // on.
        if (versionIndexes == null)
        {
            Dictionary<string, int> indexes = new Dictionary<string, int>(7);
            indexes.Add(StringTable.yh(1696042465), 0);
            indexes.Add(StringTable.yh(1696042475), 1);
            indexes.Add(StringTable.yh(1696042398), 2);
            indexes.Add(StringTable.yh(1696042369), 3);
            indexes.Add(StringTable.yh(1696042379), 4);
            indexes.Add(StringTable.yh(1696042429), 5);
            indexes.Add(StringTable.yh(1696042407), 6);
            versionIndexes = indexes;
        }
        int index;
        if (versionIndexes.TryGetValue(osInfo.Version.ToString(2), out index))
        {
            return index;
        }
        // -1 falls to the default branch of each size helper, which uses the newest, largest
        // layout.
        return -1;
    }

    /// <summary>
    /// Older systems reject a Size larger than the structure they know. For indexes 0–2 the size
    /// stops just before PhoneNumber.
    /// </summary>
    private int GetConnectStatusSize()
    {
        switch (GetVersionIndex())
        {
            case 0:
            case 1:
            case 2:
                return Marshal.OffsetOf(typeof(ConnectStatus), "PhoneNumber").ToInt32();
            default:
                return Marshal.SizeOf(typeof(ConnectStatus));
        }
    }

    /// <summary>
    /// The returned value is the Size field written into the structure and tells the API which
    /// layout revision is in use. It is the offset of the first field that the matching version
    /// lacks, so fields after it are left untouched.
    /// </summary>
    private int GetEntryPropertiesSize()
    {
        switch (GetVersionIndex())
        {
            case 0:
            case 1:
            case 2:
                return Marshal.OffsetOf(typeof(EntryProperties), "DialExtraSampleSeconds").ToInt32();
            case 3:
                return Marshal.OffsetOf(typeof(EntryProperties), "ExtraOptions").ToInt32();
            case 4:
                return Marshal.OffsetOf(typeof(EntryProperties), "Ipv6Address").ToInt32();
            case 5:
                return Marshal.OffsetOf(typeof(EntryProperties), "Ipv6GatewayAddress").ToInt32();
            default:
                return Marshal.OffsetOf(typeof(EntryProperties), "ExtraData").ToInt32();
        }
    }

    /// <summary>
    /// For indexes 0–2 the layout ends before SubEntryIndex and for 3–5 before Flags. Other
    /// versions use the full structure.
    /// </summary>
    private int GetDialParamsSize()
    {
        switch (GetVersionIndex())
        {
            case 0:
            case 1:
            case 2:
                return Marshal.OffsetOf(typeof(DialParams), "SubEntryIndex").ToInt32();
            case 3:
            case 4:
            case 5:
                return Marshal.OffsetOf(typeof(DialParams), "Flags").ToInt32();
            default:
                return Marshal.SizeOf(typeof(DialParams));
        }
    }

    /// <summary>接続状態の変化を通知する関数のデリゲート型定義。</summary>
    /// <param name="uMsg">接続状態の変化を通知するWin32APIメッセージ。</param>
    /// <param name="rasconnstate">現在の接続状態</param>
    /// <param name="dwError">エラー内容を示すRasError値。</param>
    private delegate void DialCallback(uint uMsg, ConnectState rasconnstate, int dwError);

    /// <summary>
    /// This holds 16 bytes laid out inline so that IPv6 addresses keep their place in the native
    /// structure.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    private struct ByteBlock16
    {

        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
        public byte[] Bytes;

    }

    /// <summary>
    /// RAS の統計情報が格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    private struct ConnectionStatistics
    {
        /// <summary>
        /// この構造体のバイト数。
        /// </summary>
        public int Size;
        public int BytesSent;
        public int BytesReceived;
        public int FramesSent;
        public int FramesReceived;
        public int CrcErrors;
        public int TimeoutErrors;
        public int AlignmentErrors;
        public int HardwareOverrunErrors;
        public int FramingErrors;
        public int BufferOverrunErrors;
        public int CompressionRatioIn;
        public int CompressionRatioOut;
        public int LinkSpeed;
        /// <summary>
        /// 接続時間 (ミリ秒単位)。
        /// </summary>
        public int ConnectDuration;

    }

    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionDeviceInfo
    {

        /// <summary>struct size</summary>
        public int Size;
        public IntPtr Handle;
        /// <summary>エントリ名</summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string PhonebookPath;
        public int Flags;

    }

    /// <summary>
    /// RAS のアクティブな接続情報
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionRecord
    {
        public int Size;
        public IntPtr Handle;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
    }

    /// <summary>
    /// RAS のアクティブな接続情報
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionWithPath
    {
        public int Size;
        public IntPtr Handle;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string PhonebookPath;
        public int Flags;
        public Guid EntryGuid;
    }

    /// <summary>
    /// RAS のアクティブな接続情報
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionWithGuid
    {
        public int Size;
        public IntPtr Handle;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string PhonebookPath;
        public int Flags;
        public Guid EntryGuid;
        public int ExtendedFlags;
        public long SessionId;
    }

    /// <summary>
    /// RAS のアクティブな接続情報
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionWithSession
    {
        public int Size;
        public IntPtr Handle;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string PhonebookPath;
        public int Flags;
        public Guid EntryGuid;
        public int ExtendedFlags;
        public long SessionId;
        public Guid CorrelationGuid;
    }

    /// <summary>
    /// RAS のアクティブな接続情報
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectionNameRecord
    {
        public int Size;
        public IntPtr Handle;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
    }

    /// <summary>
    /// RAS のサポートされるデバイスの情報が格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct DeviceInfo
    {
        public int Size;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
    }

    /// <summary>
    /// 現在の接続状態に関する情報 (構造体)。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct ConnectStatus
    {
        /// <summary>
        /// Size must be set before the status call, either to the full size or to the truncated
        /// size for older systems.
        /// </summary>
        public int Size;
        public ConnectState State;
        public int ErrorCode;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string PhoneNumber;
    }

    /// <summary>ダイアルダイアログの情報を指定するための構造体。</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    private struct DialDialogInfo
    {
        public int Size;
        public IntPtr OwnerHandle;
        public int Flags;
        public int XPosition;
        public int YPosition;
        public int SubEntryIndex;
        public int ErrorCode;
        public IntPtr Reserved1;
        public IntPtr Reserved2;
    }

    /// <summary>
    /// ダイヤルに必要なパラメータ情報が格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct DialParams
    {
        /// <summary>
        /// 構造体のサイズ。
        /// </summary>
        public int Size;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string PhoneNumber;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string CallbackNumber;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string UserName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string Password;
        /// <summary>
        /// The Domain length is part of the native layout. Changing any SizeConst moves every field
        /// after it and breaks the offsets used by the size helpers.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 16)]
        public string Domain;
        public int SubEntryIndex;
        public IntPtr CallbackId;
        public int Flags;
    }

    /// <summary>
    /// エントリのプロパティがダイヤルを含めて格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct EntryProperties
    {
        public int Size;
        public int Options;
        public int CountryId;
        public int CountryCode;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 11)]
        public string AreaCode;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string LocalPhoneNumber;
        public int AlternatesOffset;
        public IpAddress IpAddress;
        public IpAddress DnsAddress;
        public IpAddress DnsAltAddress;
        public IpAddress WinsAddress;
        public IpAddress WinsAltAddress;
        public int FrameSize;
        public int NetProtocols;
        public int FramingProtocol;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string ScriptPath;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string AutoconfigDll;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string CustomDialDll;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
        public string X25PadType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 201)]
        public string X25Address;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 201)]
        public string X25Facilities;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 201)]
        public string X25UserData;
        public int Channels;
        public int SubEntries;
        public int DialMode;
        public int DialExtraSampleSeconds;
        public int HangUpExtraSampleSeconds;
        public int IdleDisconnectSeconds;
        public int EntryType;
        public int EncryptionType;
        public int CustomAuthKey;
        public int CustomAuthDataSize;
        public int RedialAttempts;
        public int RedialPauseSeconds;
        public int IdleTimeoutSeconds;
        public Guid EntryGuid;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string CustomDialOptions;
        public int VpnStrategy;
        public int ExtraOptions;
        public int PhoneBookIndex;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
        public string HelpFilePath;
        public int ExtraFlags;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string PhoneBookPath;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string DnsSuffix;
        public int TcpWindowSize;
        public int TcpFlags;
        public ByteBlock16 Ipv6Address;
        public ByteBlock16 Ipv6DnsAddress;
        public int Ipv6Flags;
        public int Ipv6Metric;
        public ByteBlock16 Ipv6GatewayAddress;
        public int Ipv6Options;
        public int Ipv6Reserved;
        /// <summary>
        /// This is trailing buffer space and is not part of the size reported in Size.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1024)]
        public byte[] ExtraData;

    }

    /// <summary>
    /// RAS のエントリダイアログの設定情報が格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct EntryDialogInfo
    {
        /// <summary>
        /// 構造体のサイズ。
        /// </summary>
        public int Size;
        /// <summary>
        /// ダイアログは何のウィンドウに関連づけられているかを表すウィンドウハンドル。
        /// </summary>
        public IntPtr OwnerHandle;
        public int Flags;
        public int XPosition;
        public int YPosition;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        public int ErrorCode;
        public IntPtr Reserved1;
        public IntPtr Reserved2;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct EntryNameInfo
    {
        public int Size;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
        public int Flags;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 261)]
        public string PhonebookPath;
    }

    /// <summary>
    /// This is four bytes in field order, Octet1 first, with no padding.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    private struct IpAddress
    {
        public byte Octet1;
        public byte Octet2;
        public byte Octet3;
        public byte Octet4;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct EntryNameRecord
    {
        public int Size;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 257)]
        public string EntryName;
    }

    /// <summary>
    /// RAS の区分プロパティに関する情報が格納される構造体。
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4, CharSet = CharSet.Auto)]
    private struct SubEntryProperties
    {
        public int Size;
        public int SubEntryType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
        public string DeviceType;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string DeviceName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)]
        public string PhoneNumber;
        public int Flags;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1024)]
        public byte[] ExtraData;
    }
}
