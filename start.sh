#!/usr/bin/env bash
# Sets up and starts the daemon on this machine: builds, starts MariaDB, creates the clinic database cs2002 from the
# shipped schema and the stand-in vendor database cpm (kept when they exist), writes SuClient.ini beside galvaVo.exe
# and runs it under Mono (under Xvfb when there is no display).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build galvaVo.sln -nologo -v q
# Table names are case-insensitive, as on the clinics' Windows servers (the code writes Gd09 and RESRESULTTAB).
printf '[mysqld]\nlower_case_table_names=1\n' > /etc/mysql/mariadb.conf.d/99-galvavo.cnf
service mariadb restart >/dev/null
bash stubs/server/setup-db.sh "-uroot" 3306 "$PWD/out" keep
cd out
if [ -n "${DISPLAY:-}" ]; then exec env MONO_IOMAP=all mono galvaVo.exe "$@"; fi
exec env MONO_IOMAP=all xvfb-run -a mono galvaVo.exe "$@"
