/*
 * Stand-in for kernel32.dll: the private profile (INI file) API.
 *
 * MailMgr is a Windows program; on Windows GetPrivateProfileString and
 * WritePrivateProfileString come from kernel32.dll.  There is no Windows here
 * (the program runs under Mono on Linux), so this file provides the two
 * functions the program imports (Telsano/Setting/AwIni.vb, CharSet.Ansi) with
 * the Windows semantics the program relies on, reading and writing real INI
 * files.  MailMgr.exe.config maps "kernel32.dll" to libmailmgrwin.so.
 *
 * Behaviour (as Windows / Wine):
 *  - section and key names are matched case-insensitively, surrounding blanks
 *    are ignored; the first matching section and key win;
 *  - values are returned without surrounding blanks and without one pair of
 *    matching surrounding quotes ('...' or "...");
 *  - the default is returned (trailing blanks removed) when the file, section
 *    or key is missing;
 *  - at most nSize-1 bytes are copied, always NUL-terminated, the return value
 *    is the number of bytes copied, or nSize-1 when the value was cut short.
 *    Strings are UTF-8 under Mono ("ANSI"), so truncation never splits a
 *    UTF-8 sequence;
 *  - writing replaces an existing key in place (other lines are kept verbatim),
 *    adds a new key at the end of its section, or appends a new section; the
 *    file is created if missing; an empty value is written as "key=";
 *  - file names arrive Windows style ("/dir/bin\MailMgr.ini"): '\' becomes '/'.
 *
 * Not implemented because no caller uses them: the NULL-argument forms
 * (enumerate sections/keys, delete section/key); they fail with 0.
 */
#include <ctype.h>
#include <errno.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static pthread_mutex_t profile_lock = PTHREAD_MUTEX_INITIALIZER;

/* Windows path -> Linux path: every backslash becomes a slash. */
static char *profile_unix_path(const char *name)
{
    char *p, *s = strdup(name);
    if (s)
        for (p = s; *p; p++)
            if (*p == '\\')
                *p = '/';
    return s;
}

/* Whole file in memory (NUL-terminated); NULL with errno when unreadable. */
static char *profile_read(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *buf = NULL;
    size_t cap = 0, n = 0, got;
    if (!f)
        return NULL;
    for (;;) {
        if (cap - n < 4096) {
            char *nb = realloc(buf, cap + 65536);
            if (!nb) {
                free(buf);
                fclose(f);
                errno = ENOMEM;
                return NULL;
            }
            buf = nb;
            cap += 65536;
        }
        got = fread(buf + n, 1, cap - n - 1, f);
        n += got;
        if (got == 0)
            break;
    }
    fclose(f);
    buf[n] = '\0';
    *len = n;
    return buf;
}

static int is_blank(char c) { return c == ' ' || c == '\t' || c == '\r' || c == '\n'; }

/* Trim [*b, *e) in place of blanks on both sides. */
static void trim(const char **b, const char **e)
{
    while (*b < *e && is_blank(**b))
        (*b)++;
    while (*e > *b && is_blank((*e)[-1]))
        (*e)--;
}

/* Case-insensitive compare of [b,e) with the trimmed name. */
static int name_eq(const char *b, const char *e, const char *name)
{
    const char *nb = name, *ne = name + strlen(name);
    trim(&nb, &ne);
    if (e - b != ne - nb)
        return 0;
    for (; b < e; b++, nb++)
        if (tolower((unsigned char)*b) != tolower((unsigned char)*nb))
            return 0;
    return 1;
}

/* One line of the file: [start, end) without the line break, next = start of
   the following line. */
struct line {
    const char *start, *end, *next;
};

static int next_line(const char *p, const char *limit, struct line *ln)
{
    if (p >= limit)
        return 0;
    ln->start = p;
    while (p < limit && *p != '\n')
        p++;
    ln->next = p < limit ? p + 1 : p;
    if (p > ln->start && p[-1] == '\r')
        p--;
    ln->end = p;
    return 1;
}

/* Section header?  Gives the (untrimmed) name between '[' and the last ']'. */
static int parse_section(const struct line *ln, const char **nb, const char **ne)
{
    const char *b = ln->start, *e = ln->end;
    trim(&b, &e);
    if (b == e || *b != '[')
        return 0;
    while (e > b + 1 && e[-1] != ']')
        e--;
    if (e == b + 1)
        return 0; /* no ']' : not a header */
    *nb = b + 1;
    *ne = e - 1;
    trim(nb, ne);
    return 1;
}

/* Key line "key=value" (comments ';' are not keys).  Gives trimmed key and the
   raw value part after '='. */
static int parse_key(const struct line *ln, const char **kb, const char **ke,
                     const char **vb, const char **ve)
{
    const char *b = ln->start, *e = ln->end, *eq;
    trim(&b, &e);
    if (b == e || *b == ';')
        return 0;
    eq = memchr(b, '=', (size_t)(e - b));
    if (!eq)
        return 0;
    *kb = b;
    *ke = eq;
    trim(kb, ke);
    *vb = eq + 1;
    *ve = e;
    return 1;
}

/* Locate section and key.  Returns 1 when the section exists; *sec_end is the
   start of the next section's header (or end of data), *last_entry the end of
   the section's last non-blank line (where a new key goes); *key is set when
   the key is found. */
static int profile_find(const char *data, size_t len, const char *section, const char *key,
                        struct line *key_line, int *key_found,
                        const char **sec_end, const char **last_entry)
{
    const char *p = data, *limit = data + len, *nb, *ne;
    struct line ln;
    int in_section = 0, found_section = 0;
    *key_found = 0;
    while (next_line(p, limit, &ln)) {
        p = ln.next;
        if (parse_section(&ln, &nb, &ne)) {
            if (in_section) {
                *sec_end = ln.start;
                return 1;
            }
            if (!found_section && name_eq(nb, ne, section)) {
                in_section = found_section = 1;
                *last_entry = ln.next;
            }
            continue;
        }
        if (!in_section)
            continue;
        {
            const char *b = ln.start, *e = ln.end;
            trim(&b, &e);
            if (b != e)
                *last_entry = ln.next;
        }
        if (key && !*key_found) {
            const char *kb, *ke, *vb, *ve;
            if (parse_key(&ln, &kb, &ke, &vb, &ve) && name_eq(kb, ke, key)) {
                *key_line = ln;
                *key_found = 1;
            }
        }
    }
    if (in_section)
        *sec_end = limit;
    return found_section;
}

/* Copy at most size-1 bytes (not splitting a UTF-8 sequence), NUL-terminate,
   return the count copied. */
static int copy_out(char *dst, int size, const char *src, size_t n)
{
    if (!dst || size <= 0)
        return 0;
    int cut = n > (size_t)size - 1;
    if (cut) {
        n = (size_t)size - 1;
        /* back off to the start of a UTF-8 character */
        while (n > 0 && ((unsigned char)src[n] & 0xC0) == 0x80)
            n--;
    }
    memcpy(dst, src, n);
    dst[n] = '\0';
    return cut ? size - 1 : (int)n; /* cut short: Windows answers nSize-1 */
}

int GetPrivateProfileString(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                            char *lpReturnedString, int nSize, const char *lpFileName)
{
    char *path, *data;
    size_t len = 0;
    int result;
    const char *vb = NULL, *ve = NULL;

    if (!lpReturnedString || nSize <= 0)
        return 0;
    lpReturnedString[0] = '\0';
    if (!lpAppName || !lpKeyName || !lpFileName)
        return 0; /* enumeration forms: not used by MailMgr */
    path = profile_unix_path(lpFileName);
    if (!path)
        return 0;

    pthread_mutex_lock(&profile_lock);
    data = profile_read(path, &len);
    if (data) {
        struct line kl;
        int found;
        const char *sec_end, *last_entry;
        if (profile_find(data, len, lpAppName, lpKeyName, &kl, &found, &sec_end, &last_entry) && found) {
            const char *kb, *ke;
            parse_key(&kl, &kb, &ke, &vb, &ve);
            trim(&vb, &ve);
            /* one pair of matching quotes is removed */
            if (ve - vb >= 2 && (*vb == '"' || *vb == '\'') && ve[-1] == *vb) {
                vb++;
                ve--;
            }
        }
    }
    if (vb) {
        result = copy_out(lpReturnedString, nSize, vb, (size_t)(ve - vb));
    } else {
        const char *db = lpDefault ? lpDefault : "", *de = db + strlen(db);
        while (de > db && (de[-1] == ' ' || de[-1] == '\t'))
            de--;
        result = copy_out(lpReturnedString, nSize, db, (size_t)(de - db));
    }
    pthread_mutex_unlock(&profile_lock);
    free(data);
    free(path);
    return result;
}

static int write_all(const char *path, const char *parts[], const size_t lens[], int count)
{
    FILE *f = fopen(path, "wb");
    int i, ok = 1;
    if (!f)
        return 0;
    for (i = 0; i < count; i++)
        if (lens[i] && fwrite(parts[i], 1, lens[i], f) != lens[i])
            ok = 0;
    if (fclose(f) != 0)
        ok = 0;
    return ok;
}

int WritePrivateProfileString(const char *lpAppName, const char *lpKeyName, const char *lpString,
                              const char *lpFileName)
{
    char *path, *data, *entry = NULL;
    size_t len = 0;
    int ok = 0;
    const char *value, *eol;
    const char *kb, *ke;

    if (!lpAppName && !lpKeyName && !lpString)
        return 1; /* "flush the cache": nothing is cached here */
    if (!lpAppName || !lpKeyName || !lpString || !lpFileName)
        return 0; /* delete-section / delete-key forms: not used by MailMgr */
    path = profile_unix_path(lpFileName);
    if (!path)
        return 0;

    /* Windows drops leading blanks of the value; the key is written trimmed */
    value = lpString;
    while (is_blank(*value))
        value++;
    kb = lpKeyName;
    ke = kb + strlen(kb);
    trim(&kb, &ke);

    pthread_mutex_lock(&profile_lock);
    data = profile_read(path, &len);
    if (!data) {
        if (errno != ENOENT)
            goto done;
        data = strdup("");
        len = 0;
        if (!data)
            goto done;
    }
    /* keep the file's line-break style; Windows default is CRLF */
    {
        const char *nl = memchr(data, '\n', len);
        eol = (nl && (nl == data || nl[-1] != '\r')) ? "\n" : "\r\n";
    }
    {
        struct line kl;
        int found;
        const char *sec_end = NULL, *last_entry = NULL;
        const char *parts[6];
        size_t lens[6];
        int has_section = profile_find(data, len, lpAppName, lpKeyName, &kl, &found, &sec_end, &last_entry);
        size_t elen;

        if (has_section && found) {
            const char *okb, *oke, *ovb, *ove;
            parse_key(&kl, &okb, &oke, &ovb, &ove);
            trim(&ovb, &ove);
            if ((size_t)(ove - ovb) == strlen(value) && memcmp(ovb, value, strlen(value)) == 0) {
                ok = 1; /* no change needed */
                goto done;
            }
            /* "key=value": the key keeps its spelling in the file */
            elen = (size_t)(oke - okb) + 1 + strlen(value);
            entry = malloc(elen + 1);
            if (!entry)
                goto done;
            memcpy(entry, okb, (size_t)(oke - okb));
            entry[oke - okb] = '=';
            strcpy(entry + (oke - okb) + 1, value);
            parts[0] = data;           lens[0] = (size_t)(kl.start - data);
            parts[1] = entry;          lens[1] = elen;
            parts[2] = kl.end;         lens[2] = (size_t)(data + len - kl.end); /* keeps its line break */
            ok = write_all(path, parts, lens, 3);
        } else if (has_section) {
            /* new key after the section's last entry */
            int need_eol = last_entry > data && last_entry[-1] != '\n';
            elen = (size_t)(ke - kb) + 1 + strlen(value) + strlen(eol);
            entry = malloc(elen + 1);
            if (!entry)
                goto done;
            memcpy(entry, kb, (size_t)(ke - kb));
            entry[ke - kb] = '=';
            strcpy(entry + (ke - kb) + 1, value);
            strcat(entry, eol);
            parts[0] = data;           lens[0] = (size_t)(last_entry - data);
            parts[1] = eol;            lens[1] = need_eol ? strlen(eol) : 0;
            parts[2] = entry;          lens[2] = elen;
            parts[3] = last_entry;     lens[3] = (size_t)(data + len - last_entry);
            ok = write_all(path, parts, lens, 4);
        } else {
            /* new section at the end of the file */
            int need_eol = len > 0 && data[len - 1] != '\n';
            const char *sb = lpAppName, *se = sb + strlen(sb);
            trim(&sb, &se);
            elen = 1 + (size_t)(se - sb) + 1 + strlen(eol) + (size_t)(ke - kb) + 1 + strlen(value) + strlen(eol);
            entry = malloc(elen + 1);
            if (!entry)
                goto done;
            entry[0] = '[';
            memcpy(entry + 1, sb, (size_t)(se - sb));
            entry[1 + (se - sb)] = ']';
            entry[2 + (se - sb)] = '\0';
            strcat(entry, eol);
            strncat(entry, kb, (size_t)(ke - kb));
            strcat(entry, "=");
            strcat(entry, value);
            strcat(entry, eol);
            parts[0] = data;           lens[0] = len;
            parts[1] = eol;            lens[1] = need_eol ? strlen(eol) : 0;
            parts[2] = entry;          lens[2] = elen;
            ok = write_all(path, parts, lens, 3);
        }
    }
done:
    pthread_mutex_unlock(&profile_lock);
    free(entry);
    free(data);
    free(path);
    return ok;
}
