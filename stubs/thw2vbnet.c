/* Stand-in for THW2VBNET.dll, the log program's library that reads Hamlog.hdb records, built as
   libTHW2VBNET.so with only the calls that hamlog2adif makes. A slot (handle) holds one open log
   and its current record; a record's fields are the DBF's columns, counted from 1, as text. */
#include "hdb.h"

#define SLOTS 8
static DBFHandle slot_log[SLOTS];
static int slot_record[SLOTS];

static int open_slot(int handle)
{
    return handle >= 0 && handle < SLOTS && slot_log[handle] != NULL;
}

int InitHamlogDLL(void)
{
    return 1;
}

void HamlogClose(int handle, int i)
{
    (void) i;
    if (!open_slot(handle))
        return;
    DBFClose(slot_log[handle]);
    slot_log[handle] = NULL;
}

void DoneHamlogDLL(void)
{
    for (int handle = 0; handle < SLOTS; handle++)
        HamlogClose(handle, 0);
}

int HamlogOpen(int handle, const char *f, int v)
{
    (void) v;
    if (handle < 0 || handle >= SLOTS)
        return -1;
    HamlogClose(handle, 0);
    slot_log[handle] = hdb_open(f);
    slot_record[handle] = -1;
    return slot_log[handle] != NULL ? 0 : -1;
}

/* Makes record n (from 1) the slot's current record. */
int THW_read(int handle, int n, int i)
{
    (void) i;
    if (!open_slot(handle))
        return -1;
    slot_record[handle] = n >= 1 && n <= DBFGetRecordCount(slot_log[handle]) ? n - 1 : -1;
    return slot_record[handle] >= 0 ? 0 : -1;
}

/* Copies field `index` of the current record into s, at most buffersize - 1 characters and a NUL;
   no current record or no such field gives an empty string. */
int THWVB_ReadBuffer(char *s, int buffersize, int handle, int index)
{
    const char *text = "";
    if (buffersize < 1)
        return 0;
    if (open_slot(handle) && slot_record[handle] >= 0
        && index >= 1 && index <= DBFGetFieldCount(slot_log[handle]))
        text = DBFReadStringAttribute(slot_log[handle], slot_record[handle], index - 1);
    snprintf(s, buffersize, "%s", text);
    return (int) strlen(s);
}
