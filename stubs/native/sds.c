/* Stand-in for the host program's native environment functions sds_getenv and sds_setenv,
   which the host executables (icad.exe, pcad.exe) export. The build makes one library per host
   from this file (libicad.so, libpcad.so), so each host keeps its own settings; they are kept in
   memory for the life of the process. Strings are UTF-16 (16-bit chars): the CharSet.Unicode
   imports pass them so. */
#include <stdlib.h>
#include <string.h>

#define RTNORM 5100
#define RTERROR (-5001)

typedef unsigned short wchar;

static struct setting { wchar *name, *value; struct setting *next; } *settings;

static size_t length(const wchar *s) { size_t n = 0; while (s[n]) n++; return n; }

static wchar *copy(const wchar *s)
{
    size_t size = (length(s) + 1) * sizeof(wchar);
    return memcpy(malloc(size), s, size);
}

static struct setting *find(const wchar *name)
{
    struct setting *s = settings;
    while (s && (length(s->name) != length(name) || memcmp(s->name, name, length(name) * sizeof(wchar))))
        s = s->next;
    return s;
}

/* Copies the value into var, which the caller makes large enough; var is left as it is when the
   setting is unknown. */
int sds_getenv(const wchar *sym, wchar *var)
{
    struct setting *s = find(sym);
    if (!s) return RTERROR;
    memcpy(var, s->value, (length(s->value) + 1) * sizeof(wchar));
    return RTNORM;
}

int sds_setenv(const wchar *var, const wchar *val)
{
    struct setting *s = find(var);
    if (!s) {
        s = calloc(1, sizeof *s);
        s->name = copy(var);
        s->next = settings;
        settings = s;
    }
    free(s->value);
    s->value = copy(val);
    return RTNORM;
}
