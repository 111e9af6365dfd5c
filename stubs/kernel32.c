/* Stand-in for KERNEL32.DLL's INI calls, GetPrivateProfileStringA and WritePrivateProfileStringA,
   built as libkernel32ini.so on GLib's GKeyFile: [section] and key=value lines; a missing file or
   key gives the default; a write creates the file and section when missing and replaces the key's
   value, keeping the others.
   Route: Mono answers the name KERNEL32.DLL itself and looks the entry points up in the process,
   so the program gets this library through LD_PRELOAD in the start and test commands. A dllmap
   in hamlog2adif.exe.config was the other way, but that file is the program's own on Windows too,
   where the .NET Framework refuses a configuration section it does not know. */
#include <string.h>
#include <glib.h>

/* The program builds paths as strPath & name, strPath ending in '\', a separator as on Windows. */
static GKeyFile *load_ini(const char *lpFileName, char **path)
{
    GKeyFile *ini = g_key_file_new();
    *path = g_strdelimit(g_strdup(lpFileName), "\\", '/');
    g_key_file_load_from_file(ini, *path, G_KEY_FILE_KEEP_COMMENTS, NULL);
    return ini;
}

int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                             char *lpReturnedString, int nSize, const char *lpFileName)
{
    char *path;
    GKeyFile *ini = load_ini(lpFileName, &path);
    char *value = g_key_file_get_value(ini, lpAppName, lpKeyName, NULL);
    int length = 0;
    if (nSize > 0) {
        g_strlcpy(lpReturnedString, value != NULL ? value : lpDefault != NULL ? lpDefault : "", nSize);
        length = (int) strlen(lpReturnedString);
    }
    g_free(value);
    g_key_file_free(ini);
    g_free(path);
    return length;
}

int WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString,
                               const char *lpFileName)
{
    char *path;
    GKeyFile *ini = load_ini(lpFileName, &path);
    int saved;
    g_key_file_set_value(ini, lpAppName, lpKeyName, lpString);
    saved = g_key_file_save_to_file(ini, path, NULL);
    g_key_file_free(ini);
    g_free(path);
    return saved;
}
