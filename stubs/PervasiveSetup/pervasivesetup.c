/*
 * STAND-IN for the Setup library of the ODBC driver "Pervasive Software ODBC-32", which can't
 * be had here. unixODBC's installer (libodbcinst.so.2, mapped for ODBCCP32.DLL in
 * LanroNor.dll.config) calls its ConfigDSN when IBDataSource.createForPervasive adds a system
 * DSN: this writes the DSN under the driver, and each other key=value pair that reaches it,
 * through unixODBC's installer calls.
 */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <odbcinst.h>

BOOL INSTAPI ConfigDSN(HWND parent, WORD request, LPCSTR driver, LPCSTR attributes)
{
    char dsn[256] = "", key[256];
    LPCSTR pair;

    if (request != ODBC_ADD_DSN && request != ODBC_ADD_SYS_DSN)
        return 0;
    for (pair = attributes; pair != NULL && *pair; pair += strlen(pair) + 1)
        if (strncasecmp(pair, "DSN=", 4) == 0)
            snprintf(dsn, sizeof dsn, "%s", pair + 4);
    if (dsn[0] == '\0' || !SQLWriteDSNToIni(dsn, driver))
        return 0;
    for (pair = attributes; *pair; pair += strlen(pair) + 1) {
        const char *equals = strchr(pair, '=');
        if (equals == NULL || strncasecmp(pair, "DSN=", 4) == 0)
            continue;
        snprintf(key, sizeof key, "%.*s", (int)(equals - pair), pair);
        if (!SQLWritePrivateProfileString(dsn, key, equals + 1, "ODBC.INI"))
            return 0;
    }
    return 1;
}
