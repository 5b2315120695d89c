/*
 * Stand-in for Windows' winmm.dll, which this machine lacks: there is no MCI and no sound
 * device here. It gives the program's mciSendString calls a working MCI command table:
 * "open <file> alias <name>" keeps the alias when the file exists (backslashes in the path are
 * read as slashes), and "play", "stop" and "close" act on a known alias. Each command it
 * accepts is written as a line to stderr, or to the file that WINMM_LOG names, so a run shows
 * what would be heard. An unknown alias, a missing file or another command answers non-zero.
 * Build: gcc -shared -fPIC -o stubs/libwinmm.so stubs/winmm.c, and put stubs/ on
 * LD_LIBRARY_PATH, where Mono finds it for "winmm.dll".
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define MAX_ALIASES 64
#define ERR_UNKNOWN_COMMAND 261
#define ERR_FILE_NOT_FOUND 275
#define ERR_INVALID_DEVICE 263

static char aliases[MAX_ALIASES][128];
static int alias_count = 0;

static int find_alias(const char *name)
{
    for (int i = 0; i < alias_count; i++)
        if (strcasecmp(aliases[i], name) == 0)
            return i;
    return -1;
}

static void log_command(const char *command)
{
    const char *path = getenv("WINMM_LOG");
    FILE *out = path && *path ? fopen(path, "a") : stderr;
    if (!out)
        return;
    fprintf(out, "mci: %s\n", command);
    if (out != stderr)
        fclose(out);
    else
        fflush(out);
}

int mciSendString(const char *command, char *ret, unsigned int retlen, void *callback)
{
    char verb[16] = "", name[128] = "", file[1024] = "";
    const char *rest;
    (void)callback;
    if (ret && retlen)
        ret[0] = '\0';
    if (!command || sscanf(command, "%15s", verb) != 1)
        return ERR_UNKNOWN_COMMAND;
    rest = command + strspn(command, " ") + strlen(verb);
    rest += strspn(rest, " ");

    if (strcasecmp(verb, "open") == 0) {
        const char *end, *as;
        if (*rest == '"') {
            rest++;
            end = strchr(rest, '"');
        } else {
            end = strchr(rest, ' ');
        }
        if (!end || end - rest >= (int)sizeof(file))
            return ERR_UNKNOWN_COMMAND;
        memcpy(file, rest, end - rest);
        file[end - rest] = '\0';
        for (char *c = file; *c; c++)
            if (*c == '\\')
                *c = '/';
        as = strstr(end, " alias ");
        if (!as || sscanf(as + 7, "%127s", name) != 1)
            return ERR_UNKNOWN_COMMAND;
        if (access(file, R_OK) != 0)
            return ERR_FILE_NOT_FOUND;
        if (find_alias(name) < 0) {
            if (alias_count == MAX_ALIASES)
                return ERR_UNKNOWN_COMMAND;
            strcpy(aliases[alias_count++], name);
        }
    } else if (strcasecmp(verb, "play") == 0 || strcasecmp(verb, "stop") == 0 ||
               strcasecmp(verb, "close") == 0) {
        int i;
        if (sscanf(rest, "%127s", name) != 1 || (i = find_alias(name)) < 0)
            return ERR_INVALID_DEVICE;
        if (strcasecmp(verb, "close") == 0 && i != --alias_count)
            strcpy(aliases[i], aliases[alias_count]);
    } else {
        return ERR_UNKNOWN_COMMAND;
    }
    log_command(command);
    return 0;
}
