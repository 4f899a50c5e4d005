/* kernel32 の代わり（libkernel32.so）: GetPrivateProfileString / WritePrivateProfileString（mdlOptionCommon.IniApi）と
 * GetShortPathName（F_GetDosShortPathName）。Mono は Auto の文字列を UTF-8 で渡すので、INI ファイルはそのままのバイトで読み書きする。 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* Windows のパス区切り "\" を "/" にする（MONO_IOMAP=all が .NET 側でするのと同じ） */
static char *unix_path(const char *p)
{
    char *s = strdup(p), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
    return s;
}

/* ファイル全体を読む（無ければ NULL） */
static char *read_all(const char *path, size_t *len)
{
    char *p = unix_path(path), *buf = NULL;
    FILE *f = fopen(p, "rb");
    free(p);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = (size_t)ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len + 1);
    if (fread(buf, 1, *len, f) != *len) { free(buf); buf = NULL; }
    else buf[*len] = '\0';
    fclose(f);
    return buf;
}

/* 前後の空白を除いた [s, e) */
static void trim(const char **s, const char **e)
{
    while (*s < *e && (**s == ' ' || **s == '\t')) (*s)++;
    while (*e > *s && ((*e)[-1] == ' ' || (*e)[-1] == '\t' || (*e)[-1] == '\r')) (*e)--;
}

/* 名前の比較（Windows と同じく英字の大小を区別しない） */
static int name_eq(const char *s, const char *e, const char *name)
{
    size_t n = strlen(name), i;
    if ((size_t)(e - s) != n) return 0;
    for (i = 0; i < n; i++) {
        char a = s[i], b = name[i];
        if (a >= 'A' && a <= 'Z') a += 32;
        if (b >= 'A' && b <= 'Z') b += 32;
        if (a != b) return 0;
    }
    return 1;
}

/* 1 行を調べる: 1 = セクション行（name にその名前）、2 = キー行（name にキー、val に値）、0 = その他 */
static int parse_line(const char *s, const char *e, const char **ns, const char **ne, const char **vs, const char **ve)
{
    const char *q;
    if (s + 3 <= e && memcmp(s, "\xEF\xBB\xBF", 3) == 0) s += 3; /* UTF-8 の BOM */
    trim(&s, &e);
    if (s < e && *s == '[') {
        for (q = s + 1; q < e && *q != ']'; q++) ;
        if (q == e) return 0;
        *ns = s + 1; *ne = q;
        trim(ns, ne);
        return 1;
    }
    for (q = s; q < e && *q != '='; q++) ;
    if (q == e) return 0;
    *ns = s; *ne = q; *vs = q + 1; *ve = e;
    trim(ns, ne);
    trim(vs, ve);
    return 2;
}

/* 探した結果: 見つかったセクションの直後の位置、最後のキー行の後、キー行の範囲 */
typedef struct {
    long sec_start, sec_end, line_start, line_end;
    const char *vs, *ve;
} ini_pos;

static void find(const char *buf, size_t len, const char *section, const char *key, ini_pos *p)
{
    const char *s = buf, *end = buf + len, *e, *ns, *ne, *vs, *ve;
    int in_sec = 0, kind;
    p->sec_start = p->sec_end = p->line_start = p->line_end = -1;
    while (s < end) {
        for (e = s; e < end && *e != '\n'; e++) ;
        kind = parse_line(s, e, &ns, &ne, &vs, &ve);
        if (kind == 1) {
            if (in_sec) break;
            in_sec = name_eq(ns, ne, section);
            if (in_sec) p->sec_start = p->sec_end = (e < end ? e + 1 : e) - buf;
        } else if (in_sec && kind == 2) {
            p->sec_end = (e < end ? e + 1 : e) - buf;
            if (key && p->line_start < 0 && name_eq(ns, ne, key)) {
                p->line_start = s - buf;
                p->line_end = p->sec_end;
                p->vs = vs; p->ve = ve;
            }
        }
        s = e + 1;
    }
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *def,
                                     char *ret, unsigned int size, const char *file)
{
    size_t len = 0, n;
    char *buf;
    const char *vs = def ? def : "", *ve = vs + strlen(vs);
    ini_pos p;

    if (size == 0) return 0;
    buf = (section && key) ? read_all(file, &len) : NULL;
    if (buf) {
        find(buf, len, section, key, &p);
        if (p.line_start >= 0) {
            vs = p.vs; ve = p.ve;
            /* 値を囲む引用符は外す（F_WriteIniFileValue の DQflg） */
            if (ve - vs >= 2 && (*vs == '"' || *vs == '\'') && ve[-1] == *vs) { vs++; ve--; }
        }
    }
    /* 既定値も前後の空白を除く */
    if (!buf || p.line_start < 0) trim(&vs, &ve);
    n = (size_t)(ve - vs);
    if (n > size - 1) {
        /* バッファに収まるだけ（UTF-8 の文字の途中では切らない） */
        n = size - 1;
        while (n > 0 && ((unsigned char)vs[n] & 0xC0) == 0x80) n--;
    }
    memcpy(ret, vs, n);
    ret[n] = '\0';
    free(buf);
    return (unsigned int)n;
}

unsigned int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    size_t len = 0;
    char *buf, *path;
    FILE *f;
    ini_pos p;
    long cut_s, cut_e;
    char *add = NULL;
    int ok;

    if (!section || !file) return 0;
    buf = read_all(file, &len);
    if (!buf) { buf = strdup(""); len = 0; }
    find(buf, len, section, key, &p);

    if (!key) {
        /* キーが Nothing ならセクションごと削除 */
        if (p.sec_start < 0) { free(buf); return 1; }
        cut_e = p.sec_end;
        for (cut_s = p.sec_start - 1; cut_s > 0 && buf[cut_s - 1] != '\n'; cut_s--) ;
        if (cut_s < 0) cut_s = 0;
    } else if (!value) {
        /* 値が Nothing ならキーを削除 */
        if (p.line_start < 0) { free(buf); return 1; }
        cut_s = p.line_start; cut_e = p.line_end;
    } else {
        size_t need = strlen(section) + strlen(key) + strlen(value) + 16;
        add = malloc(need);
        if (p.line_start >= 0) {
            /* 既存のキーを置き換える */
            cut_s = p.line_start; cut_e = p.line_end;
            snprintf(add, need, "%s=%s\r\n", key, value);
        } else if (p.sec_start >= 0) {
            /* セクションの最後のキーの後に足す */
            cut_s = cut_e = p.sec_end;
            snprintf(add, need, "%s%s=%s\r\n", (cut_s > 0 && buf[cut_s - 1] != '\n') ? "\r\n" : "", key, value);
        } else {
            /* セクションをファイルの最後に作る */
            cut_s = cut_e = (long)len;
            snprintf(add, need, "%s[%s]\r\n%s=%s\r\n", (len > 0 && buf[len - 1] != '\n') ? "\r\n" : "", section, key, value);
        }
    }

    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    ok = f != NULL;
    if (f) {
        fwrite(buf, 1, (size_t)cut_s, f);
        if (add) fputs(add, f);
        fwrite(buf + cut_e, 1, len - (size_t)cut_e, f);
        ok = fclose(f) == 0;
    }
    free(add);
    free(buf);
    return ok ? 1 : 0;
}

/* 8.3 形式の短い名前はここには無いので、あるパスはそのまま返す（入り切らなければ必要な長さ） */
int GetShortPathName(const char *longPath, char *shortPath, int size)
{
    char *p;
    int n, exists;

    if (!longPath) return 0;
    p = unix_path(longPath);
    exists = access(p, F_OK) == 0;
    free(p);
    if (!exists) return 0;
    n = (int)strlen(longPath);
    if (n + 1 > size) return n + 1;
    memcpy(shortPath, longPath, (size_t)n + 1);
    return n;
}
