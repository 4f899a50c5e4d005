/* CodeConvert.dll の代わり（libCodeConvert.so）: F_GetFileEncodeNo / F_CodeConvert が使う GetEncodingType2, ShareExclusive,
 * IsEscSpecial, CvtSjis2UnicodeFile, CvtUnicodeS2UnicodeGFile, CvtUnicode2SjisFile。変換は glibc の iconv。
 * 「ANSI」はこのプロセスのコードページ（Mono の Encoding.Default、通常 UTF-8）。Windows の Shift_JIS（CP932）のファイルも読む。
 * 「Unicode」は Encoding.Unicode で読める UTF-16LE（BOM 付き）で書く。 */
#include <iconv.h>
#include <langinfo.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>

static int g_exclusive = 0;

/* ファイル共有の切替（True のときは排他ロックが取れないファイルを開かない） */
void ShareExclusive(int flag) { g_exclusive = flag; }

/* 元の DLL のエスケープ文字の扱いの切替。ここの変換は文字単位なので "\" などもそのまま写り、切り替えるものが無い */
void IsEscSpecial(int flag) { (void)flag; }

static const char *ansi(void) { return nl_langinfo(CODESET); }

static char *unix_path(const char *p)
{
    char *s = strdup(p), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
    return s;
}

static unsigned char *read_all(const char *path, size_t *len)
{
    char *p;
    unsigned char *buf = NULL;
    FILE *f;

    if (!path) return NULL;
    p = unix_path(path);
    f = fopen(p, "rb");
    free(p);
    if (!f) return NULL;
    if (g_exclusive && flock(fileno(f), LOCK_EX | LOCK_NB) != 0) { fclose(f); return NULL; }
    fseek(f, 0, SEEK_END);
    *len = (size_t)ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len + 1);
    if (fread(buf, 1, *len, f) != *len) { free(buf); buf = NULL; }
    fclose(f);
    return buf;
}

static int write_all(const char *path, const char *bom, const char *data, size_t len)
{
    char *p = unix_path(path);
    FILE *f = fopen(p, "wb");
    int ok;

    free(p);
    if (!f) return 0;
    ok = fwrite(bom, 1, strlen(bom), f) == strlen(bom) && fwrite(data, 1, len, f) == len;
    return fclose(f) == 0 && ok;
}

/* from から to へ全部変換できたら結果（malloc）と長さを返す。できなければ NULL */
static char *convert(const char *from, const char *to, const unsigned char *in, size_t len, size_t *outlen)
{
    iconv_t cd = iconv_open(to, from);
    size_t cap = len * 4 + 16, inleft = len, outleft = cap;
    char *out, *ip = (char *)in, *op;

    if (cd == (iconv_t)-1) return NULL;
    out = op = malloc(cap);
    if (iconv(cd, &ip, &inleft, &op, &outleft) == (size_t)-1 || iconv(cd, NULL, NULL, &op, &outleft) == (size_t)-1) {
        free(out);
        out = NULL;
    } else {
        *outlen = cap - outleft;
    }
    iconv_close(cd);
    return out;
}

static int valid(const char *enc, const unsigned char *in, size_t len)
{
    size_t n;
    char *s = convert(enc, "UTF-16LE", in, len, &n);
    free(s);
    return s != NULL;
}

/* UTF-16 の向き: BOM、無ければ 0 の多い側（半角文字や改行の上位バイト）で決める。BOM の長さを skip に返す */
static const char *utf16_kind(const unsigned char *b, size_t len, size_t *skip)
{
    size_t i, odd = 0, even = 0;

    *skip = 0;
    if (len >= 2 && b[0] == 0xFF && b[1] == 0xFE) { *skip = 2; return "UTF-16LE"; }
    if (len >= 2 && b[0] == 0xFE && b[1] == 0xFF) { *skip = 2; return "UTF-16BE"; }
    for (i = 0; i < len; i++)
        if (b[i] == 0) { if (i % 2) odd++; else even++; }
    return odd >= even ? "UTF-16LE" : "UTF-16BE";
}

/* 0 読めない / 1 不明 / 2 Unicode 以外（ANSI・Shift_JIS、半角だけのものも） / 3 Unicode（UTF-16BE） / 4 UTF-16LE（BOM 無し） /
 * 5 UTF-16LE（BOM 付き）。6（BOM 無しかもしれない）は返さない: 呼出し側の確かめ直しは Encoding.Default が UTF-8 だと常に 2 になる */
int GetEncodingType2(const char *fileName)
{
    size_t len = 0, skip;
    unsigned char *b = read_all(fileName, &len);
    int ret;

    if (!b) return 0;
    if (len >= 2 && b[0] == 0xFF && b[1] == 0xFE) ret = 5;
    else if (len >= 2 && b[0] == 0xFE && b[1] == 0xFF) ret = 3;
    else if (len >= 3 && memcmp(b, "\xEF\xBB\xBF", 3) == 0) ret = 2;
    else if (memchr(b, 0, len)) ret = strcmp(utf16_kind(b, len, &skip), "UTF-16LE") == 0 ? 4 : 3;
    else if (len > 0 && (valid(ansi(), b, len) || valid("CP932", b, len))) ret = 2;
    else ret = 1;
    free(b);
    return ret;
}

/* ANSI（または Shift_JIS）→ UTF-16LE */
int CvtSjis2UnicodeFile(const char *sjisFile, const char *unicodeFile)
{
    size_t len = 0, n = 0, skip = 0;
    unsigned char *b = read_all(sjisFile, &len);
    char *u = NULL;
    int ok;

    if (!b) return 0;
    if (len >= 3 && memcmp(b, "\xEF\xBB\xBF", 3) == 0 && strcmp(ansi(), "UTF-8") == 0) skip = 3;
    u = convert(ansi(), "UTF-16LE", b + skip, len - skip, &n);
    if (!u) u = convert("CP932", "UTF-16LE", b, len, &n);
    ok = u && write_all(unicodeFile, "\xFF\xFE", u, n);
    free(u);
    free(b);
    return ok;
}

/* UTF-16（LE/BE、BOM の有無を問わず）→ UTF-16LE（BOM 付き） */
int CvtUnicodeS2UnicodeGFile(const char *unicodeFile, const char *outFile)
{
    size_t len = 0, n = 0, skip;
    unsigned char *b = read_all(unicodeFile, &len);
    const char *kind;
    char *u;
    int ok;

    if (!b) return 0;
    kind = utf16_kind(b, len, &skip);
    u = convert(kind, "UTF-16LE", b + skip, len - skip, &n);
    ok = u && write_all(outFile, "\xFF\xFE", u, n);
    free(u);
    free(b);
    return ok;
}

/* UTF-16 → ANSI（Encoding.Default で読むファイル） */
int CvtUnicode2SjisFile(const char *unicodeFile, const char *sjisFile)
{
    size_t len = 0, n = 0, skip;
    unsigned char *b = read_all(unicodeFile, &len);
    const char *kind;
    char *a;
    int ok;

    if (!b) return 0;
    kind = utf16_kind(b, len, &skip);
    a = convert(kind, ansi(), b + skip, len - skip, &n);
    ok = a && write_all(sjisFile, "", a, n);
    free(a);
    free(b);
    return ok;
}
