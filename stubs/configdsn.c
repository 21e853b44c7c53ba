/* Stand-in for the setup library (ConfigDSN) that a Windows ODBC driver ships and MariaDB's driver
 * lacks. unixODBC's SQLConfigDataSource hands it the request: it adds the DSN it is given, with the
 * attributes it is given, to odbc.ini, or removes it. */
#include <odbcinst.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

BOOL ConfigDSN(HWND hwndParent, WORD fRequest, LPCSTR lpszDriver, LPCSTR lpszAttributes)
{
	char dsn[256] = "", key[256];
	const char *p, *eq;

	for (p = lpszAttributes; *p; p += strlen(p) + 1)
		if (strncasecmp(p, "DSN=", 4) == 0)
			snprintf(dsn, sizeof dsn, "%s", p + 4);
	if (!*dsn)
		return 0;
	if (fRequest == ODBC_REMOVE_DSN)
		return SQLRemoveDSNFromIni(dsn);
	if (!SQLWriteDSNToIni(dsn, lpszDriver))
		return 0;
	for (p = lpszAttributes; *p; p += strlen(p) + 1) {
		eq = strchr(p, '=');
		if (!eq || strncasecmp(p, "DSN=", 4) == 0)
			continue;
		snprintf(key, sizeof key, "%.*s", (int)(eq - p), p);
		SQLWritePrivateProfileString(dsn, key, eq + 1, "odbc.ini");
	}
	return 1;
}
