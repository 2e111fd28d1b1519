/* Stand-in for the Windows kernel32 calls the project makes (KERNEL32.DLL / "kernel32"):
 * GetCurrentProcess and SetProcessWorkingSetSize (no effect), GlobalAddAtomA / GlobalDeleteAtom
 * (a real atom table), and the private-profile calls of JalvaNex's IniFile (real INI files). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

void *GetCurrentProcess(void) { return (void *)(long)-1; }
int SetProcessWorkingSetSize(void *process, int min, int max) { return 1; }

/* Atoms: equal strings (case-insensitive, as Windows) share one atom, new ones count up from 0xC000. */
#define MAX_ATOMS 4096
static char *atom_name[MAX_ATOMS];
static int atom_refs[MAX_ATOMS];

short GlobalAddAtomA(const char *name)
{
    int i, free_slot = -1;
    for (i = 0; i < MAX_ATOMS; i++) {
        if (atom_refs[i] && strcasecmp(atom_name[i], name) == 0) { atom_refs[i]++; return (short)(0xC000 + i); }
        if (!atom_refs[i] && free_slot < 0) free_slot = i;
    }
    if (free_slot < 0) return 0;
    free(atom_name[free_slot]);
    atom_name[free_slot] = strdup(name);
    atom_refs[free_slot] = 1;
    return (short)(0xC000 + free_slot);
}

short GlobalDeleteAtom(short atom)
{
    int i = (unsigned short)atom - 0xC000;
    if (i < 0 || i >= MAX_ATOMS || !atom_refs[i]) return atom;
    atom_refs[i]--;
    return 0;
}

/* INI files: "[section]" lines, then "key=value" lines; names compare case-insensitively. */
static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

/* Copies the value of section/key into out and returns 1, or returns 0 when either is missing. */
static int ini_find(const char *file, const char *section, const char *key, char *out, size_t size)
{
    char line[4096], *s, *eq, *path = unix_path(file);
    int in_section = 0, found = 0;
    FILE *f = fopen(path, "r");
    free(path);
    if (!f) return 0;
    while (!found && fgets(line, sizeof line, f)) {
        s = trim(line);
        if (*s == '[') {
            char *end = strchr(s, ']');
            if (end) *end = 0;
            in_section = strcasecmp(trim(s + 1), section) == 0;
        } else if (in_section && (eq = strchr(s, '=')) != NULL) {
            *eq = 0;
            if (strcasecmp(trim(s), key) == 0) {
                snprintf(out, size, "%s", trim(eq + 1));
                found = 1;
            }
        }
    }
    fclose(f);
    return found;
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *def, char *out, unsigned int size, const char *file)
{
    if (size == 0) return 0;
    if (!ini_find(file, section, key, out, size)) snprintf(out, size, "%s", def ? def : "");
    return (unsigned int)strlen(out);
}

/* Writes key=value in place in its section, adding the key or the section when missing. */
long long WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file), line[4096], copy[4096], *s, *eq;
    char *out = NULL;
    size_t out_len = 0;
    FILE *mem = open_memstream(&out, &out_len), *f = fopen(path, "r");
    int in_section = 0, section_seen = 0, done = 0;
    if (f) {
        while (fgets(line, sizeof line, f)) {
            snprintf(copy, sizeof copy, "%s", line);
            s = trim(copy);
            if (*s == '[') {
                char *end = strchr(s, ']');
                if (in_section && !done) { fprintf(mem, "%s=%s\n", key, value); done = 1; }
                if (end) *end = 0;
                in_section = strcasecmp(trim(s + 1), section) == 0;
                if (in_section) section_seen = 1;
            } else if (in_section && !done && (eq = strchr(s, '=')) != NULL) {
                *eq = 0;
                if (strcasecmp(trim(s), key) == 0) { fprintf(mem, "%s=%s\n", key, value); done = 1; continue; }
            }
            fputs(line, mem);
            if (line[strlen(line) - 1] != '\n') fputc('\n', mem);
        }
        fclose(f);
    }
    if (!done) {
        if (!section_seen) fprintf(mem, "[%s]\n", section);
        fprintf(mem, "%s=%s\n", key, value);
    }
    fclose(mem);
    f = fopen(path, "w");
    free(path);
    if (!f) { free(out); return 0; }
    fwrite(out, 1, out_len, f);
    fclose(f);
    free(out);
    return 1;
}
