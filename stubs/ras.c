/* Stand-in for the Windows dial-up service: every rasapi32.dll, wininet.dll (InternetDial) and
 * rasdlg.dll call that RasDialer.cs declares. It keeps a phonebook in a real file (the path the
 * caller passes, '\\' taken as '/'; else the default one, rasphone.pbk in $APPDATA, or in $HOME when
 * APPDATA is unset), one section per entry. Dialling an entry that exists connects it at once on
 * this library's own device; one that does not fails with ERROR_CANNOT_FIND_PHONEBOOK_ENTRY.
 * Connections live in this process: a hang-up releases the handle, so its status query then gives
 * ERROR_INVALID_HANDLE. Statistics are the connection's age and the machine's network traffic
 * (/proc/net/dev) since it was dialled. The dialog calls act as if the user pressed OK at once.
 * RasDialer declares CharSet.Auto, which Mono on Linux marshals as UTF-8 (one byte a char), and
 * Pack = 4; the structures below follow those layouts. */
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define RAS_ERROR_INVALID_HANDLE 6
#define RAS_ERROR_INVALID_PARAMETER 87
#define RAS_ERROR_INVALID_NAME 123
#define RAS_ERROR_ALREADY_EXISTS 183
#define RAS_ERROR_BUFFER_TOO_SMALL 603
#define RAS_ERROR_CANNOT_OPEN_PHONEBOOK 621
#define RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY 623
#define RAS_ERROR_INVALID_SIZE 632
#define RAS_CONNECTED 0x2000 /* RASCS_Connected */
#define RAS_NEW_ENTRY 16     /* RASEDFLAG_NewEntry */
#define RAS_DEVICE_TYPE "modem"
#define RAS_DEVICE_NAME "WinStub Modem"
#define RAS_DEVICE_BPS 57600
#define RAS_NEW_ENTRY_NAME "New Connection"
#define RAS_FITS(type, field, size) (offsetof(type, field) + sizeof(((type *)0)->field) <= (size_t)(size))

#pragma pack(push, 4)
struct ras_entry_name { /* EntryNameRecord, EntryNameInfo */
    int32_t size;
    char entry[257];
    int32_t flags;
    char phonebook[261];
};
struct ras_connection { /* ConnectionRecord ... ConnectionWithGuid */
    int32_t size;
    intptr_t handle;
    char entry[257];
    char device_type[17];
    char device_name[129];
    char phonebook[260];
    int32_t flags;
    unsigned char guid[16];
    int32_t extended_flags;
    int64_t session;
};
struct ras_status { /* ConnectStatus */
    int32_t size;
    int32_t state;
    int32_t error;
    char device_type[17];
    char device_name[129];
    char phone[129];
};
struct ras_statistics { /* ConnectionStatistics */
    int32_t size, bytes_sent, bytes_received, frames_sent, frames_received, crc, timeouts, alignment,
        overruns, framing, buffer_overruns, ratio_in, ratio_out, link_speed, duration;
};
struct ras_dial_dialog { /* DialDialogInfo */
    int32_t size;
    void *owner;
    int32_t flags, x, y, subentry, error;
    void *reserved1, *reserved2;
};
struct ras_dial_params { /* DialParams */
    int32_t size;
    char entry[257];
    char phone[129];
    char callback[129];
    char user[257];
    char password[257];
    char domain[16];
    int32_t subentry;
    intptr_t callback_id;
    int32_t flags;
};
struct ras_entry_props { /* EntryProperties, up to the last field this stand-in keeps */
    int32_t size, options, country_id, country_code;
    char area[11];
    char phone[129];
    int32_t alternates;
    unsigned char addresses[5][4];
    int32_t frame_size, protocols, framing;
    char script[260], autoconfig[260], custom_dial[260];
    char device_type[17];
    char device_name[129];
};
struct ras_entry_dialog { /* EntryDialogInfo */
    int32_t size;
    void *owner;
    int32_t flags, x, y;
    char entry[257];
    int32_t error;
    void *reserved1, *reserved2;
};
struct ras_subentry { /* SubEntryProperties, without its trailing buffer */
    int32_t size, type;
    char device_type[17];
    char device_name[129];
    char phone[129];
    int32_t flags;
};
struct ras_device { /* DeviceInfo */
    int32_t size;
    char device_type[17];
    char device_name[129];
};
#pragma pack(pop)

/* The offsets Marshal.OffsetOf gives for RasDialer's structures under Mono. */
_Static_assert(offsetof(struct ras_entry_name, phonebook) == 268 && sizeof(struct ras_entry_name) == 532, "names");
_Static_assert(offsetof(struct ras_connection, device_name) == 286 && sizeof(struct ras_connection) == 708, "conn");
_Static_assert(offsetof(struct ras_status, phone) == 158 && sizeof(struct ras_status) == 288, "status");
_Static_assert(sizeof(struct ras_statistics) == 60 && sizeof(struct ras_dial_dialog) == 48, "stats");
_Static_assert(offsetof(struct ras_dial_params, subentry) == 1052 && sizeof(struct ras_dial_params) == 1068, "dial");
_Static_assert(offsetof(struct ras_entry_props, device_name) == 989, "entry");
_Static_assert(offsetof(struct ras_entry_dialog, error) == 284 && sizeof(struct ras_entry_dialog) == 304, "dlg");
_Static_assert(offsetof(struct ras_subentry, flags) == 284 && sizeof(struct ras_device) == 152, "sub");

/* One phonebook entry as the file keeps it. */
struct ras_book_entry {
    char name[257];
    char area[11];
    char phone[129];
    char device_type[17];
    char device_name[129];
    char user[257];
    char password[257];
    char domain[16];
    char callback[129];
    char country_id[12];
    char country_code[12];
};

struct ras_book {
    char path[4096];
    struct ras_book_entry *entries;
    int count;
};

static const struct {
    const char *key;
    size_t offset, size;
} ras_keys[] = {
#define RAS_KEY(k, f) { k, offsetof(struct ras_book_entry, f), sizeof(((struct ras_book_entry *)0)->f) }
    RAS_KEY("AreaCode", area), RAS_KEY("PhoneNumber", phone), RAS_KEY("DeviceType", device_type),
    RAS_KEY("DeviceName", device_name), RAS_KEY("UserName", user), RAS_KEY("Password", password),
    RAS_KEY("Domain", domain), RAS_KEY("CallbackNumber", callback), RAS_KEY("CountryID", country_id),
    RAS_KEY("CountryCode", country_code),
};

struct ras_live {
    intptr_t handle;
    char entry[257];
    char phonebook[4096];
    char device_type[17];
    char device_name[129];
    char phone[129];
    struct timespec start;
    unsigned long long traffic[4]; /* bytes received, packets received, bytes sent, packets sent */
};

static struct ras_live ras_lines[16];
static int ras_line_count;
static intptr_t ras_next_handle = 0x100;

/* Copies src (NULL as "") into dst of n bytes, cut to fit, always terminated. */
static void ras_copy(char *dst, size_t n, const char *src)
{
    size_t len = src ? strlen(src) : 0;

    if (len >= n)
        len = n - 1;
    memcpy(dst, src ? src : "", len);
    dst[len] = '\0';
}

static int ras_empty(const char *s)
{
    return s == NULL || *s == '\0';
}

/* Fills book->path, and reads its entries; a file that does not exist is an empty phonebook. */
static void ras_book_load(struct ras_book *book, const char *phonebook)
{
    char line[1024], *c, *eq;
    struct ras_book_entry *e = NULL;
    FILE *f;
    size_t i;

    memset(book, 0, sizeof *book);
    if (!ras_empty(phonebook)) {
        ras_copy(book->path, sizeof book->path, phonebook);
        for (c = book->path; *c; c++)
            if (*c == '\\')
                *c = '/';
    } else {
        const char *dir = getenv("APPDATA") ? getenv("APPDATA") : getenv("HOME") ? getenv("HOME") : ".";
        snprintf(book->path, sizeof book->path, "%s/rasphone.pbk", dir);
    }
    f = fopen(book->path, "r");
    if (f == NULL)
        return;
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = '\0';
        if (line[0] == '[' && (c = strchr(line, ']')) != NULL) {
            *c = '\0';
            book->entries = realloc(book->entries, (book->count + 1) * sizeof *book->entries);
            e = &book->entries[book->count++];
            memset(e, 0, sizeof *e);
            ras_copy(e->name, sizeof e->name, line + 1);
        } else if (e != NULL && (eq = strchr(line, '=')) != NULL) {
            *eq = '\0';
            for (i = 0; i < sizeof ras_keys / sizeof ras_keys[0]; i++)
                if (strcmp(line, ras_keys[i].key) == 0)
                    ras_copy((char *)e + ras_keys[i].offset, ras_keys[i].size, eq + 1);
        }
    }
    fclose(f);
}

/* Writes the book back and frees it; 0 or ERROR_CANNOT_OPEN_PHONEBOOK. */
static int ras_book_save(struct ras_book *book)
{
    FILE *f = fopen(book->path, "w");
    int i;
    size_t k;

    if (f != NULL) {
        for (i = 0; i < book->count; i++) {
            fprintf(f, "[%s]\n", book->entries[i].name);
            for (k = 0; k < sizeof ras_keys / sizeof ras_keys[0]; k++)
                fprintf(f, "%s=%s\n", ras_keys[k].key, (char *)&book->entries[i] + ras_keys[k].offset);
            fputc('\n', f);
        }
        fclose(f);
    }
    free(book->entries);
    return f != NULL ? 0 : RAS_ERROR_CANNOT_OPEN_PHONEBOOK;
}

static struct ras_book_entry *ras_book_find(struct ras_book *book, const char *name)
{
    int i;

    for (i = 0; !ras_empty(name) && i < book->count; i++)
        if (strcasecmp(book->entries[i].name, name) == 0)
            return &book->entries[i];
    return NULL;
}

/* A new entry on this library's device; NULL when the name is unusable or taken. */
static struct ras_book_entry *ras_book_add(struct ras_book *book, const char *name)
{
    struct ras_book_entry *e;

    if (ras_empty(name) || strlen(name) > 256 || strpbrk(name, "[]\r\n") || ras_book_find(book, name))
        return NULL;
    book->entries = realloc(book->entries, (book->count + 1) * sizeof *book->entries);
    e = &book->entries[book->count++];
    memset(e, 0, sizeof *e);
    ras_copy(e->name, sizeof e->name, name);
    ras_copy(e->device_type, sizeof e->device_type, RAS_DEVICE_TYPE);
    ras_copy(e->device_name, sizeof e->device_name, RAS_DEVICE_NAME);
    return e;
}

/* The new-entry dialog with OK pressed: an entry under the first free default name. */
static int ras_new_entry(const char *phonebook, char *name, size_t size)
{
    struct ras_book book;
    char candidate[64];
    int n = 1;

    ras_book_load(&book, phonebook);
    ras_copy(candidate, sizeof candidate, RAS_NEW_ENTRY_NAME);
    while (!ras_book_add(&book, candidate))
        snprintf(candidate, sizeof candidate, "%s %d", RAS_NEW_ENTRY_NAME, ++n);
    if (name)
        ras_copy(name, size, candidate);
    return ras_book_save(&book);
}

/* The edit dialog with OK pressed: the entry is written back as it was. */
static int ras_edit_entry(const char *phonebook, const char *name)
{
    struct ras_book book;

    ras_book_load(&book, phonebook);
    if (!ras_book_find(&book, name)) {
        free(book.entries);
        return RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    }
    return ras_book_save(&book);
}

/* Totals of every interface in /proc/net/dev, in the order of struct ras_live's traffic. */
static void ras_traffic(unsigned long long out[4])
{
    unsigned long long v[10];
    char line[512], *colon;
    FILE *f = fopen("/proc/net/dev", "r");

    memset(out, 0, 4 * sizeof out[0]);
    while (f && fgets(line, sizeof line, f))
        if ((colon = strchr(line, ':')) != NULL &&
            sscanf(colon + 1, "%llu %llu %llu %llu %llu %llu %llu %llu %llu %llu", &v[0], &v[1], &v[2], &v[3],
                   &v[4], &v[5], &v[6], &v[7], &v[8], &v[9]) == 10) {
            out[0] += v[0];
            out[1] += v[1];
            out[2] += v[8];
            out[3] += v[9];
        }
    if (f)
        fclose(f);
}

static struct ras_live *ras_line(intptr_t handle)
{
    int i;

    for (i = 0; i < ras_line_count; i++)
        if (ras_lines[i].handle == handle)
            return &ras_lines[i];
    return NULL;
}

/* Dials an entry of the phonebook: 0 and its connection, or the error. */
static int ras_dial(const char *phonebook, const char *name, const char *phone, intptr_t *handle)
{
    struct ras_book book;
    struct ras_book_entry *e;
    struct ras_live *l;
    int i;

    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, name);
    if (e == NULL) {
        free(book.entries);
        return RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    }
    for (i = 0; i < ras_line_count; i++)
        if (strcasecmp(ras_lines[i].entry, e->name) == 0 && strcmp(ras_lines[i].phonebook, book.path) == 0)
            break;
    if (i == ras_line_count) {
        if (ras_line_count == (int)(sizeof ras_lines / sizeof ras_lines[0])) {
            free(book.entries);
            return RAS_ERROR_INVALID_PARAMETER;
        }
        l = &ras_lines[ras_line_count++];
        l->handle = ras_next_handle++;
        ras_copy(l->entry, sizeof l->entry, e->name);
        ras_copy(l->phonebook, sizeof l->phonebook, book.path);
        ras_copy(l->device_type, sizeof l->device_type, e->device_type);
        ras_copy(l->device_name, sizeof l->device_name, e->device_name);
        ras_copy(l->phone, sizeof l->phone, ras_empty(phone) ? e->phone : phone);
        clock_gettime(CLOCK_MONOTONIC, &l->start);
        ras_traffic(l->traffic);
    }
    *handle = ras_lines[i].handle;
    free(book.entries);
    return 0;
}

int RasEnumEntries(const char *reserved, const char *phonebook, struct ras_entry_name *entries, int *size, int *count)
{
    struct ras_book book;
    int stride = entries ? entries->size : 0, i;
    char *at;

    (void)reserved;
    if (stride < (int)offsetof(struct ras_entry_name, flags))
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    *count = book.count;
    if (*size < book.count * stride) {
        *size = book.count * stride;
        free(book.entries);
        return RAS_ERROR_BUFFER_TOO_SMALL;
    }
    *size = book.count * stride;
    for (i = 0, at = (char *)entries; i < book.count; i++, at += stride) {
        struct ras_entry_name *n = (struct ras_entry_name *)at;
        memset(at + sizeof n->size, 0, stride - sizeof n->size);
        ras_copy(n->entry, sizeof n->entry, book.entries[i].name);
        if (RAS_FITS(struct ras_entry_name, phonebook, stride))
            ras_copy(n->phonebook, sizeof n->phonebook, book.path);
    }
    free(book.entries);
    return 0;
}

int RasEnumConnections(struct ras_connection *connections, int *size, int *count)
{
    int stride = connections ? connections->size : 0, i;
    char *at;

    if (stride < (int)offsetof(struct ras_connection, device_type))
        return RAS_ERROR_INVALID_SIZE;
    *count = ras_line_count;
    if (*size < ras_line_count * stride) {
        *size = ras_line_count * stride;
        return RAS_ERROR_BUFFER_TOO_SMALL;
    }
    *size = ras_line_count * stride;
    for (i = 0, at = (char *)connections; i < ras_line_count; i++, at += stride) {
        struct ras_connection *c = (struct ras_connection *)at;
        memset(at + sizeof c->size, 0, stride - sizeof c->size);
        c->handle = ras_lines[i].handle;
        ras_copy(c->entry, sizeof c->entry, ras_lines[i].entry);
        if (RAS_FITS(struct ras_connection, device_name, stride)) {
            ras_copy(c->device_type, sizeof c->device_type, ras_lines[i].device_type);
            ras_copy(c->device_name, sizeof c->device_name, ras_lines[i].device_name);
        }
        if (RAS_FITS(struct ras_connection, phonebook, stride))
            ras_copy(c->phonebook, sizeof c->phonebook, ras_lines[i].phonebook);
        if (RAS_FITS(struct ras_connection, session, stride))
            c->session = ras_lines[i].handle;
    }
    return 0;
}

int RasGetConnectStatus(intptr_t handle, struct ras_status *status)
{
    struct ras_live *l = ras_line(handle);

    if (l == NULL)
        return RAS_ERROR_INVALID_HANDLE;
    if (status->size < (int)offsetof(struct ras_status, phone))
        return RAS_ERROR_INVALID_SIZE;
    status->state = RAS_CONNECTED;
    status->error = 0;
    ras_copy(status->device_type, sizeof status->device_type, l->device_type);
    ras_copy(status->device_name, sizeof status->device_name, l->device_name);
    if (RAS_FITS(struct ras_status, phone, status->size))
        ras_copy(status->phone, sizeof status->phone, l->phone);
    return 0;
}

int RasGetConnectionStatistics(intptr_t handle, struct ras_statistics *statistics)
{
    struct ras_live *l = ras_line(handle);
    unsigned long long now[4];
    struct timespec t;

    if (l == NULL)
        return RAS_ERROR_INVALID_HANDLE;
    if (statistics->size != (int)sizeof *statistics)
        return RAS_ERROR_INVALID_SIZE;
    memset((char *)statistics + sizeof statistics->size, 0, sizeof *statistics - sizeof statistics->size);
    ras_traffic(now);
    clock_gettime(CLOCK_MONOTONIC, &t);
    statistics->bytes_received = (int32_t)(now[0] - l->traffic[0]);
    statistics->frames_received = (int32_t)(now[1] - l->traffic[1]);
    statistics->bytes_sent = (int32_t)(now[2] - l->traffic[2]);
    statistics->frames_sent = (int32_t)(now[3] - l->traffic[3]);
    statistics->link_speed = RAS_DEVICE_BPS;
    statistics->duration = (int32_t)((t.tv_sec - l->start.tv_sec) * 1000 + (t.tv_nsec - l->start.tv_nsec) / 1000000);
    return 0;
}

int RasHangUp(intptr_t handle)
{
    struct ras_live *l = ras_line(handle);

    if (l == NULL)
        return RAS_ERROR_INVALID_HANDLE;
    *l = ras_lines[--ras_line_count];
    return 0;
}

int InternetDial(void *owner, const char *entry, int flags, int *connection, int reserved)
{
    intptr_t handle = 0;
    int error = ras_dial(NULL, entry, NULL, &handle);

    (void)owner, (void)flags, (void)reserved;
    *connection = (int)handle;
    return error;
}

int RasDial(int extensions, const char *phonebook, struct ras_dial_params *params, int notifier_type, void *notifier,
            intptr_t *connection)
{
    (void)extensions, (void)notifier_type, (void)notifier; /* no notifier: the dial is synchronous */
    if (params->size < (int)offsetof(struct ras_dial_params, subentry))
        return RAS_ERROR_INVALID_SIZE;
    return ras_dial(phonebook, params->entry, params->phone, connection);
}

int RasDialDlg(const char *phonebook, const char *entry, const char *phone, struct ras_dial_dialog *info)
{
    intptr_t handle;

    info->error = info->size == (int)sizeof *info ? ras_dial(phonebook, entry, phone, &handle) : RAS_ERROR_INVALID_SIZE;
    return info->error == 0;
}

int RasGetEntryProperties(const char *phonebook, const char *entry, struct ras_entry_props *props, int *size,
                          int device_info, int device_info_size)
{
    struct ras_book book;
    struct ras_book_entry *e;

    (void)device_info, (void)device_info_size;
    if (props == NULL || *size < props->size) {
        *size = props ? props->size : (int)sizeof *props;
        return RAS_ERROR_BUFFER_TOO_SMALL;
    }
    if (props->size < (int)sizeof *props)
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, entry);
    if (e != NULL) {
        memset((char *)props + sizeof props->size, 0, props->size - sizeof props->size);
        props->country_id = atoi(e->country_id);
        props->country_code = atoi(e->country_code);
        ras_copy(props->area, sizeof props->area, e->area);
        ras_copy(props->phone, sizeof props->phone, e->phone);
        ras_copy(props->device_type, sizeof props->device_type, e->device_type);
        ras_copy(props->device_name, sizeof props->device_name, e->device_name);
    }
    free(book.entries);
    return e != NULL ? 0 : RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
}

int RasSetEntryProperties(const char *phonebook, const char *entry, struct ras_entry_props *props, int size,
                          int device_info, int device_info_size)
{
    struct ras_book book;
    struct ras_book_entry *e;

    (void)device_info, (void)device_info_size;
    if (size < props->size || props->size < (int)sizeof *props)
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, entry);
    if (e == NULL && (e = ras_book_add(&book, entry)) == NULL) {
        free(book.entries);
        return RAS_ERROR_INVALID_NAME;
    }
    snprintf(e->country_id, sizeof e->country_id, "%d", props->country_id);
    snprintf(e->country_code, sizeof e->country_code, "%d", props->country_code);
    ras_copy(e->area, sizeof e->area, props->area);
    ras_copy(e->phone, sizeof e->phone, props->phone);
    ras_copy(e->device_type, sizeof e->device_type, props->device_type);
    ras_copy(e->device_name, sizeof e->device_name, props->device_name);
    return ras_book_save(&book);
}

/* Every entry has one subentry: its own device and phone number. */
int RasGetSubEntryProperties(const char *phonebook, const char *entry, int index, struct ras_subentry *sub, int *size,
                             int device_config, int device_config_size)
{
    struct ras_book book;
    struct ras_book_entry *e;

    (void)device_config, (void)device_config_size;
    if (*size < sub->size || sub->size < (int)sizeof *sub)
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, entry);
    if (e != NULL && index == 1) {
        memset((char *)sub + sizeof sub->size, 0, sub->size - sizeof sub->size);
        ras_copy(sub->device_type, sizeof sub->device_type, e->device_type);
        ras_copy(sub->device_name, sizeof sub->device_name, e->device_name);
        ras_copy(sub->phone, sizeof sub->phone, e->phone);
    }
    free(book.entries);
    return e == NULL ? RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY : index != 1 ? RAS_ERROR_INVALID_PARAMETER : 0;
}

int RasSetSubEntryProperties(const char *phonebook, const char *entry, int index, struct ras_subentry *sub, int size,
                             int device_config, int device_config_size)
{
    struct ras_book book;
    struct ras_book_entry *e;

    (void)device_config, (void)device_config_size;
    if (size < sub->size || sub->size < (int)sizeof *sub)
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, entry);
    if (e == NULL || index != 1) {
        free(book.entries);
        return e == NULL ? RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY : RAS_ERROR_INVALID_PARAMETER;
    }
    ras_copy(e->device_type, sizeof e->device_type, sub->device_type);
    ras_copy(e->device_name, sizeof e->device_name, sub->device_name);
    ras_copy(e->phone, sizeof e->phone, sub->phone);
    return ras_book_save(&book);
}

int RasGetEntryDialParams(const char *phonebook, struct ras_dial_params *params, int *has_password)
{
    struct ras_book book;
    struct ras_book_entry *e;

    if (params->size < (int)offsetof(struct ras_dial_params, subentry))
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, params->entry);
    if (e != NULL) {
        ras_copy(params->phone, sizeof params->phone, "");
        ras_copy(params->callback, sizeof params->callback, e->callback);
        ras_copy(params->user, sizeof params->user, e->user);
        ras_copy(params->password, sizeof params->password, e->password);
        ras_copy(params->domain, sizeof params->domain, e->domain);
        *has_password = !ras_empty(e->password);
    }
    free(book.entries);
    return e != NULL ? 0 : RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
}

int RasSetEntryDialParams(const char *phonebook, struct ras_dial_params *params, int remove_password)
{
    struct ras_book book;
    struct ras_book_entry *e;

    if (params->size < (int)offsetof(struct ras_dial_params, subentry))
        return RAS_ERROR_INVALID_SIZE;
    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, params->entry);
    if (e == NULL) {
        free(book.entries);
        return RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    }
    ras_copy(e->callback, sizeof e->callback, params->callback);
    ras_copy(e->user, sizeof e->user, params->user);
    ras_copy(e->password, sizeof e->password, remove_password ? "" : params->password);
    ras_copy(e->domain, sizeof e->domain, params->domain);
    return ras_book_save(&book);
}

int RasCreatePhonebookEntry(void *owner, const char *phonebook)
{
    (void)owner;
    return ras_new_entry(phonebook, NULL, 0);
}

int RasEditPhonebookEntry(void *owner, const char *phonebook, const char *entry)
{
    (void)owner;
    return ras_edit_entry(phonebook, entry);
}

int RasEntryDlg(const char *phonebook, const char *entry, struct ras_entry_dialog *info)
{
    if (info->size != (int)sizeof *info)
        info->error = RAS_ERROR_INVALID_SIZE;
    else if (ras_empty(entry) || (info->flags & RAS_NEW_ENTRY))
        info->error = ras_new_entry(phonebook, info->entry, sizeof info->entry);
    else if ((info->error = ras_edit_entry(phonebook, entry)) == 0)
        ras_copy(info->entry, sizeof info->entry, entry);
    return info->error == 0;
}

int RasRenameEntry(const char *phonebook, const char *old_name, const char *new_name)
{
    struct ras_book book;
    struct ras_book_entry *e, *taken;
    int error = 0;

    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, old_name);
    taken = ras_book_find(&book, new_name);
    if (e == NULL)
        error = RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    else if (ras_empty(new_name) || strlen(new_name) > 256 || strpbrk(new_name, "[]\r\n"))
        error = RAS_ERROR_INVALID_NAME;
    else if (taken != NULL && taken != e)
        error = RAS_ERROR_ALREADY_EXISTS;
    if (error != 0) {
        free(book.entries);
        return error;
    }
    ras_copy(e->name, sizeof e->name, new_name);
    return ras_book_save(&book);
}

int RasDeleteEntry(const char *phonebook, const char *entry)
{
    struct ras_book book;
    struct ras_book_entry *e;

    ras_book_load(&book, phonebook);
    e = ras_book_find(&book, entry);
    if (e == NULL) {
        free(book.entries);
        return RAS_ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    }
    memmove(e, e + 1, (book.entries + --book.count - e) * sizeof *e);
    return ras_book_save(&book);
}

int RasEnumDevices(struct ras_device *devices, int *size, int *count)
{
    if (devices == NULL || devices->size != (int)sizeof *devices)
        return RAS_ERROR_INVALID_SIZE;
    *count = 1;
    if (*size < (int)sizeof *devices) {
        *size = sizeof *devices;
        return RAS_ERROR_BUFFER_TOO_SMALL;
    }
    *size = sizeof *devices;
    ras_copy(devices->device_type, sizeof devices->device_type, RAS_DEVICE_TYPE);
    ras_copy(devices->device_name, sizeof devices->device_name, RAS_DEVICE_NAME);
    return 0;
}
