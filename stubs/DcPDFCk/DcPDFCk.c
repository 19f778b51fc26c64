/*
 * Stand-in for DcPDFCk.dll, the PDF check library that 001_DCSystem's CTargetNode.CheckPdfMain loads from
 * CEnv.InstallPath (through the kernel32 stand-in, as libDcPDFCk.so beside the program).
 *   int  StartPDFCheck(const char *path)  opens and reads the PDF: 0 = OK, 1 = can't read, 2 = not a PDF, 3 = no memory
 *   int  CheckDocBookmark(void)           1 = the document outline (/Outlines of the catalog) has entries (/First), 0 = none
 *   int  CheckPageThumbnail(void)         1 = a page carries a thumbnail (/Thumb), 0 = none
 *   void EndPDFCheck(void)                releases what StartPDFCheck read
 * It reads the file's bytes: the objects written as "N G obj ... endobj", and the objects inside Flate-compressed
 * object streams (/Type /ObjStm), inflated with the machine's zlib. Limits: an encrypted PDF's object streams
 * can't be read; an outline given as a direct dictionary instead of a reference isn't followed; an object defined
 * more than once (incremental updates) is taken from its last definition in file order (an object stream's objects
 * stand where the stream stands), not from the cross-reference table, which is not read.
 * The path may be a Windows one: backslashes are taken as '/', and names are matched ignoring case when the
 * exact path isn't there (as MONO_IOMAP=all lets the program's own File.Exists do).
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <dirent.h>
#include <zlib.h>

typedef struct { long num; const char *text; size_t len; } obj_t;

static char *g_data;          /* the file */
static size_t g_size;
static obj_t *g_objs;         /* the objects found, their dictionary text */
static size_t g_nobjs, g_capobjs;
static char **g_bufs;         /* inflated object streams */
static size_t g_nbufs;

static int is_ws(char c) { return c == ' ' || c == '\r' || c == '\n' || c == '\t' || c == '\f' || c == '\0'; }
static int is_delim(char c) { return is_ws(c) || strchr("()<>[]{}/%", c) != NULL; }
static int is_digit(char c) { return c >= '0' && c <= '9'; }

static int add_obj(long num, const char *text, size_t len)
{
    if (g_nobjs == g_capobjs) {
        size_t cap = g_capobjs ? g_capobjs * 2 : 256;
        obj_t *p = realloc(g_objs, cap * sizeof(obj_t));
        if (p == NULL)
            return -1;
        g_objs = p;
        g_capobjs = cap;
    }
    g_objs[g_nobjs].num = num;
    g_objs[g_nobjs].text = text;
    g_objs[g_nobjs].len = len;
    g_nobjs++;
    return 0;
}

/* The place just after the name key (e.g. "/First") in text, or NULL. */
static const char *find_key(const char *text, size_t len, const char *key)
{
    size_t k = strlen(key);
    const char *p = text, *end = text + len;
    while ((p = memmem(p, end - p, key, k)) != NULL) {
        if (p + k >= end || is_delim(p[k]))
            return p + k;
        p += k;
    }
    return NULL;
}

static const char *skip_ws(const char *p, const char *end)
{
    while (p < end && is_ws(*p))
        p++;
    return p;
}

/* The integer value of key in text, or def. */
static long key_int(const char *text, size_t len, const char *key, long def)
{
    const char *end = text + len, *p = find_key(text, len, key);
    if (p == NULL)
        return def;
    p = skip_ws(p, end);
    return (p < end && is_digit(*p)) ? strtol(p, NULL, 10) : def;
}

/* Whether a key in text has the name val (e.g. "/Type" "/Catalog"). */
static int key_is(const char *text, size_t len, const char *key, const char *val)
{
    const char *end = text + len, *p = text;
    size_t n = strlen(val);
    while ((p = find_key(p, end - p, key)) != NULL) {
        p = skip_ws(p, end);
        if ((size_t)(end - p) >= n && memcmp(p, val, n) == 0 && (p + n == end || is_delim(p[n])))
            return 1;
    }
    return 0;
}

static const obj_t *lookup(long num)
{
    size_t i;
    for (i = g_nobjs; i > 0; i--)
        if (g_objs[i - 1].num == num)
            return &g_objs[i - 1];
    return NULL;
}

/* Inflates a Flate stream; NULL when it can't. */
static char *inflate_all(const char *src, size_t len, size_t *out_len)
{
    z_stream zs;
    size_t cap = len * 4 + 1024;
    char *out = malloc(cap), *p;
    int rc;
    if (out == NULL)
        return NULL;
    memset(&zs, 0, sizeof(zs));
    if (inflateInit(&zs) != Z_OK) {
        free(out);
        return NULL;
    }
    zs.next_in = (Bytef *)src;
    zs.avail_in = (uInt)len;
    do {
        if (zs.total_out == cap) {
            cap *= 2;
            p = realloc(out, cap);
            if (p == NULL)
                break;
            out = p;
        }
        zs.next_out = (Bytef *)out + zs.total_out;
        zs.avail_out = (uInt)(cap - zs.total_out);
        rc = inflate(&zs, Z_NO_FLUSH);
    } while (rc == Z_OK);
    *out_len = zs.total_out;
    inflateEnd(&zs);
    if (rc != Z_STREAM_END && zs.total_out == 0) {
        free(out);
        return NULL;
    }
    return out;
}

/* Adds the objects of an object stream (dict = its dictionary, data = its raw stream data). */
static void read_objstm(const char *dict, size_t dlen, const char *data, size_t len)
{
    long n = key_int(dict, dlen, "/N", 0), first = key_int(dict, dlen, "/First", -1), i;
    size_t olen = len;
    char *buf = (char *)data, **bufs;
    const char *p, *end;
    long *nums, *offs;

    if (n <= 0 || first < 0)
        return;
    if (find_key(dict, dlen, "/FlateDecode") != NULL) {
        buf = inflate_all(data, len, &olen);
        if (buf == NULL)
            return;
        bufs = realloc(g_bufs, (g_nbufs + 1) * sizeof(char *));
        if (bufs == NULL) {
            free(buf);
            return;
        }
        g_bufs = bufs;
        g_bufs[g_nbufs++] = buf;
    } else if (find_key(dict, dlen, "/Filter") != NULL) {
        return;
    }
    if ((size_t)first > olen)
        return;
    nums = malloc(n * sizeof(long));
    offs = malloc(n * sizeof(long));
    if (nums == NULL || offs == NULL) {
        free(nums);
        free(offs);
        return;
    }
    p = buf;
    end = buf + first;
    for (i = 0; i < n; i++) {
        char *q;
        p = skip_ws(p, end);
        nums[i] = strtol(p, &q, 10);
        p = skip_ws(q, end);
        offs[i] = strtol(p, &q, 10);
        p = q;
        if (p > end || offs[i] < 0 || (size_t)(first + offs[i]) > olen)
            break;
    }
    n = i;
    for (i = 0; i < n; i++) {
        size_t s = first + offs[i], e = (i + 1 < n) ? (size_t)(first + offs[i + 1]) : olen;
        if (e >= s)
            add_obj(nums[i], buf + s, e - s);
    }
    free(nums);
    free(offs);
}

/* Finds every "N G obj" in the file, and reads the object streams. */
static void scan_objects(void)
{
    const char *p = g_data, *end = g_data + g_size;
    while ((p = memmem(p, end - p, "obj", 3)) != NULL) {
        const char *q = p - 1, *text = p + 3, *st, *eo;
        long num;
        p += 3;
        if (text < end && !is_delim(*text))
            continue;
        /* back over " G " and "N" */
        if (q < g_data || !is_ws(*q))
            continue;
        while (q >= g_data && is_ws(*q)) q--;
        if (q < g_data || !is_digit(*q))
            continue;
        while (q >= g_data && is_digit(*q)) q--;
        if (q < g_data || !is_ws(*q))
            continue;
        while (q >= g_data && is_ws(*q)) q--;
        if (q < g_data || !is_digit(*q))
            continue;
        while (q >= g_data && is_digit(*q)) q--;
        if (q >= g_data && !is_delim(*q))
            continue;
        num = strtol(q + 1, NULL, 10);
        eo = memmem(text, end - text, "endobj", 6);
        st = memmem(text, (eo ? eo : end) - text, "stream", 6);
        if (st != NULL && st + 6 < end && (st[6] == '\r' || st[6] == '\n')) {
            const char *data = st + 6, *es;
            if (*data == '\r') data++;
            if (data < end && *data == '\n') data++;
            add_obj(num, text, st - text);
            es = memmem(data, end - data, "endstream", 9);
            if (es == NULL)
                break;
            if (key_is(text, st - text, "/Type", "/ObjStm"))
                read_objstm(text, st - text, data, es - data);
            p = es + 9;
        } else {
            add_obj(num, text, (eo ? eo : end) - text);
            if (eo != NULL)
                p = eo + 6;
        }
    }
}

/* Opens path as Windows would, ignoring the case of its names when the exact path isn't found. */
static FILE *open_nocase(char *path)
{
    FILE *f = fopen(path, "rb");
    char *p, *next;
    if (f != NULL || *path != '/')
        return f;
    for (p = path + 1; *p != '\0'; p = next) {
        DIR *d;
        struct dirent *e;
        next = strchr(p, '/');
        if (next != NULL)
            *next = '\0';
        p[-1] = '\0';
        d = opendir(p == path + 1 ? "/" : path);
        p[-1] = '/';
        if (d == NULL)
            return NULL;
        while ((e = readdir(d)) != NULL && strcasecmp(e->d_name, p) != 0)
            ;
        if (e != NULL)
            memcpy(p, e->d_name, strlen(p));
        closedir(d);
        if (next == NULL)
            break;
        *next++ = '/';
    }
    return fopen(path, "rb");
}

void EndPDFCheck(void)
{
    size_t i;
    for (i = 0; i < g_nbufs; i++)
        free(g_bufs[i]);
    free(g_bufs);
    free(g_objs);
    free(g_data);
    g_bufs = NULL;
    g_nbufs = 0;
    g_objs = NULL;
    g_nobjs = g_capobjs = 0;
    g_data = NULL;
    g_size = 0;
}

int StartPDFCheck(const char *flPath)
{
    char *path;
    size_t i, n;
    FILE *f;
    long size;

    EndPDFCheck();
    if (flPath == NULL)
        return 1;
    /* The program passes a Windows path: backslashes become '/'. */
    n = strlen(flPath);
    path = malloc(n + 1);
    if (path == NULL)
        return 3;
    for (i = 0; i <= n; i++)
        path[i] = flPath[i] == '\\' ? '/' : flPath[i];
    f = open_nocase(path);
    free(path);
    if (f == NULL)
        return 1;
    if (fseek(f, 0, SEEK_END) != 0 || (size = ftell(f)) < 0 || fseek(f, 0, SEEK_SET) != 0) {
        fclose(f);
        return 1;
    }
    g_data = malloc(size + 1);
    if (g_data == NULL) {
        fclose(f);
        return 3;
    }
    g_size = fread(g_data, 1, size, f);
    fclose(f);
    g_data[g_size] = '\0';
    if (g_size < 5 || memmem(g_data, g_size < 1024 ? g_size : 1024, "%PDF-", 5) == NULL) {
        EndPDFCheck();
        return 2;
    }
    scan_objects();
    return 0;
}

int CheckDocBookmark(void)
{
    size_t i;
    for (i = g_nobjs; i > 0; i--) {
        const obj_t *cat = &g_objs[i - 1], *root;
        const char *p, *end = cat->text + cat->len;
        char *q;
        long num;
        if (!key_is(cat->text, cat->len, "/Type", "/Catalog"))
            continue;
        p = find_key(cat->text, cat->len, "/Outlines");
        if (p == NULL)
            return 0;
        p = skip_ws(p, end);
        num = strtol(p, &q, 10);
        if (q == p || (root = lookup(num)) == NULL)
            return 0;
        /* The outline has entries when its root names the first one. */
        return find_key(root->text, root->len, "/First") != NULL ? 1 : 0;
    }
    return 0;
}

int CheckPageThumbnail(void)
{
    size_t i;
    for (i = 0; i < g_nobjs; i++)
        if (key_is(g_objs[i].text, g_objs[i].len, "/Type", "/Page")
            && find_key(g_objs[i].text, g_objs[i].len, "/Thumb") != NULL)
            return 1;
    return 0;
}
