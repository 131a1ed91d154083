#!/usr/bin/env bash
# Sets up and starts the daemon on this machine: installs Mono, Xvfb and MariaDB when missing, builds, starts MariaDB, creates the clinic database cs2002 from the
# shipped schema and the stand-in vendor database cpm (kept when they exist), writes SuClient.ini beside galvaVo.exe
# and runs it under Mono (under Xvfb when there is no display).
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v mariadbd >/dev/null || ! command -v xvfb-run >/dev/null || [ ! -f /etc/odbcinst.ini ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth mariadb-server odbc-mariadb unixodbc >/dev/null
fi
dotnet build galvaVo.sln -nologo -v q
# Table names are case-insensitive, as on the clinics' Windows servers (the code writes Gd09 and RESRESULTTAB).
printf '[mysqld]\nlower_case_table_names=1\n' > /etc/mysql/mariadb.conf.d/99-galvavo.cnf
service mariadb restart >/dev/null
bash stubs/server/setup-db.sh "-uroot" 3306 "$PWD/out" keep
cd out
if [ -n "${DISPLAY:-}" ]; then exec env MONO_IOMAP=all mono galvaVo.exe "$@"; fi
exec env MONO_IOMAP=all xvfb-run -a mono galvaVo.exe "$@"
