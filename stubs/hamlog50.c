/* Stand-in for Hamlog50.dll, the log program's DBF library, built as libHamlog50.so with only the
   calls that hamlog2adif makes: the record count of a Hamlog.hdb, handed back in the DbfHandle
   structure that src/Module1.vb declares. */
#include <stdint.h>
#include "hdb.h"

typedef struct {
    uint8_t lupdt[4];
    int32_t Rcount;
    int32_t hsize;
    int32_t recnm;
    int32_t fHdl;
    uint8_t Temp[260];
} DbfHandle;

/* Reads the count and closes the log again, so nothing stays open for dbf_close. */
int dbf_open(const char *s, DbfHandle *d)
{
    DBFHandle dbf = hdb_open(s);
    if (dbf == NULL) {
        d->Rcount = 0;
        return -1;
    }
    d->Rcount = DBFGetRecordCount(dbf);
    DBFClose(dbf);
    return 0;
}

int dbf_rcount(DbfHandle *d)
{
    return d->Rcount;
}

void dbf_close(DbfHandle *d)
{
    (void) d;
}

/* The stand-in only reads the log, so sharing it with the log program is always allowed. */
int SetDbsShare(int i)
{
    (void) i;
    return 1;
}
