/* Part of the stand-ins for THW2VBNET.dll and Hamlog50.dll (thw2vbnet.c, hamlog50.c): opens a
   Hamlog.hdb, a dBASE (DBF) file, through shapelib under its own name. */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <shapefil.h>

static const char *hdb_path;

/* DBFOpenLL asks for the log as NAME.dbf (or NAME.DBF), then for a NAME.cpg code page file,
   which a log has not. */
static SAFile open_hdb(const char *filename, const char *access)
{
    size_t n = strlen(filename);
    if (n < 4 || strcasecmp(filename + n - 4, ".dbf") != 0)
        return NULL;
    return (SAFile) fopen(hdb_path, access);
}

static DBFHandle hdb_open(const char *path)
{
    SAHooks hooks;
    SASetupDefaultHooks(&hooks);
    hooks.FOpen = open_hdb;
    hdb_path = path;
    return DBFOpenLL(path, "rb", &hooks);
}
