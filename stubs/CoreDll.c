/* Stand-in for the unit's CoreDll.dll: the one call the program makes, RegFlushKey.
   The registry here is kept in files, so flushing it is flushing the file system. */
#include <unistd.h>

int RegFlushKey(int hKey)
{
    (void)hKey;
    sync();
    return 0; /* ERROR_SUCCESS */
}
