/* Stand-in for the Microsoft Access ODBC driver, a Windows component. It hands on to Debian's
 * mdbtools driver (libmdbodbc.so, linked in, so that the driver manager finds every other ODBC
 * function through this library) and mends only what keeps mdbtools from reading the connection
 * string that BasesDD.AbrirAccess builds: the DBQ keyword is written in capitals, "\" in its value
 * becomes "/", and SQLGetFunctions answers that each function is there (mdbtools leaves out some
 * that it has, such as SQLMoreResults, and the driver manager then refuses them). */
#include <sqlext.h>
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef SQLRETURN (*DriverConnect)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT,
				   SQLSMALLINT *, SQLUSMALLINT);

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC hdbc, SQLHWND hwnd, SQLCHAR *szConnStrIn, SQLSMALLINT cbConnStrIn,
				   SQLCHAR *szConnStrOut, SQLSMALLINT cbConnStrOutMax, SQLSMALLINT *pcbConnStrOut,
				   SQLUSMALLINT fDriverCompletion)
{
	static DriverConnect mdbtools;
	char *cadena, *p;
	SQLRETURN rc;

	if (!mdbtools)
		mdbtools = (DriverConnect)dlsym(dlopen("libmdbodbc.so", RTLD_LAZY), "SQLDriverConnect");
	cadena = cbConnStrIn == SQL_NTS ? strdup((char *)szConnStrIn) : strndup((char *)szConnStrIn, cbConnStrIn);
	for (p = cadena; p; p = strchr(p, ';')) {
		if (*p == ';')
			p++;
		if (strncasecmp(p, "DBQ=", 4) == 0) {
			memcpy(p, "DBQ", 3);
			for (p += 4; *p && *p != ';'; p++)
				if (*p == '\\')
					*p = '/';
		}
	}
	rc = mdbtools(hdbc, hwnd, (SQLCHAR *)cadena, SQL_NTS, szConnStrOut, cbConnStrOutMax, pcbConnStrOut,
		      fDriverCompletion);
	free(cadena);
	return rc;
}

SQLRETURN SQL_API SQLGetFunctions(SQLHDBC hdbc, SQLUSMALLINT fFunction, SQLUSMALLINT *pfExists)
{
	int i;

	if (fFunction == SQL_API_ODBC3_ALL_FUNCTIONS)
		for (i = 0; i < SQL_API_ODBC3_ALL_FUNCTIONS_SIZE; i++)
			pfExists[i] = 0xFFFF;
	else if (fFunction == SQL_API_ALL_FUNCTIONS)
		for (i = 0; i < 100; i++)
			pfExists[i] = SQL_TRUE;
	else
		*pfExists = SQL_TRUE;
	return SQL_SUCCESS;
}
