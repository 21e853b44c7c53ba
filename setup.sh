#!/usr/bin/env bash
# Sets up this machine for pelmeDex: Debian packages, the native stand-ins, ODBC, MariaDB with the
# schema and the stand-in servers, the public-IP stand-in, Xvfb with openbox.
#   bash setup.sh                    set up only
#   bash setup.sh test               set up, build and run the tests
#   bash setup.sh ejemplo [INI]      set up and start the example program
set -e
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive DISPLAY=:99 MONO_IOMAP=all
paquetes="mono-runtime mono-devel libmono-system-windows-forms4.0-cil libmono-system-data4.0-cil
 libmono-system-management4.0-cil libgdiplus xvfb openbox mariadb-server mariadb-client
 unixodbc unixodbc-dev odbc-mariadb odbc-mdbtools gcc"
if ! dpkg -s $paquetes >/dev/null 2>&1; then
  apt-get update -qq
  apt-get install -y -qq $paquetes >/dev/null
fi

# Native stand-ins for user32/gdi32, for the ODBC driver's setup library and for the Access driver
gcc -shared -fPIC -o /usr/local/lib/libpelmewin32.so stubs/win32.c -L/usr/lib -lgdiplus
gcc -shared -fPIC -o /usr/local/lib/libpelmeconfigdsn.so stubs/configdsn.c -lodbcinst
mdbtools=/usr/lib/$(gcc -print-multiarch)/odbc
gcc -shared -fPIC -o /usr/local/lib/libpelmeaccess.so stubs/access.c -ldl \
  -Wl,--no-as-needed -L$mdbtools -l:libmdbodbc.so -Wl,-rpath,$mdbtools
ldconfig

# The driver names that Conexion.CrearODBCparaPZ and BasesDD.AbrirAccess use, and the DSN that BasesDD names
odbcinst -i -d -r >/dev/null <<'EOF'
[MySQL ODBC 3.51 Driver]
Driver=libmaodbc.so
Setup=libpelmeconfigdsn.so
[Microsoft Access Driver (*.mdb, *.accdb)]
Driver=libpelmeaccess.so
EOF
odbcinst -i -s -l -r >/dev/null <<'EOF'
[myodbc3-test]
Driver=MySQL ODBC 3.51 Driver
Description=pelmeDex
EOF

# The maker's servers point at this machine
grep -q "servicio.example" /etc/hosts || echo "127.0.0.1 servicio.example servidor-central.example" >> /etc/hosts

# MariaDB, a user for the tests, the schema and the stand-in servers
mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
mysql <<'EOF'
CREATE USER IF NOT EXISTS 'pelmedex'@'localhost' IDENTIFIED BY 'pelmedex';
GRANT ALL PRIVILEGES ON *.* TO 'pelmedex'@'localhost' WITH GRANT OPTION;
CREATE DATABASE IF NOT EXISTS pelmedex;
EOF
mysql pelmedex < src/esquema.sql
mysql < stubs/servidores.sql

# The public-IP stand-in
if ! pgrep -f ServicioIP.exe >/dev/null; then
  dotnet build -v q -nologo stubs/ServicioIP -o /tmp/pelmedex-servicioip >/dev/null
  setsid nohup mono /tmp/pelmedex-servicioip/ServicioIP.exe >/dev/null 2>&1 &
fi

# A display with a window manager (Mono raises Form.Activated only with one)
if ! pgrep -x Xvfb >/dev/null; then
  setsid nohup Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  sleep 2
fi
pgrep -x openbox >/dev/null || { setsid nohup openbox >/dev/null 2>&1 & sleep 1; }

case "$1" in
  test) dotnet test tests/pelmeDex.Tests --blame-hang-timeout 5m ;;
  ejemplo) dotnet build -v q -nologo ejemplo -o /tmp/pelmedex-ejemplo >/dev/null
           mono /tmp/pelmedex-ejemplo/Ejemplo.exe "${2:-$HOME/pelmedex-ejemplo.ini}" ;;
esac
