#!/usr/bin/env bash
# Builds every project, then runs the tests under Mono and Xvfb against a MariaDB instance of their own
# (port $TEST_PORT, default 3307; data under $TEST_DIR, default /tmp/galvaVo-test; table names case-insensitive as on the clinics' Windows servers), from a copy
# of the program's folder.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build galvaVo.sln -nologo -v q
D=${TEST_DIR:-/tmp/galvaVo-test}
P=${TEST_PORT:-3307}
S=$D/mysqld.sock
if ! mysqladmin --socket=$S -uroot ping >/dev/null 2>&1; then
  rm -rf "$D"; mkdir -p "$D"
  mariadb-install-db --user=root --datadir=$D/data --auth-root-authentication-method=socket --lower-case-table-names=1 >/dev/null
  (mariadbd --user=root --datadir=$D/data --socket=$S --port=$P --bind-address=127.0.0.1 --pid-file=$D/mysqld.pid --lower-case-table-names=1 > $D/mysqld.log 2>&1 &)
  for i in $(seq 60); do mysqladmin --socket=$S -uroot ping >/dev/null 2>&1 && break; sleep 1; done
fi
rm -rf "$D/bin"; cp -r out "$D/bin"
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/* "$D/bin/"
bash stubs/server/setup-db.sh "--socket=$S -uroot" $P "$D/bin"
cd "$D/bin"
set +e
# My.Settings (user scope) live under XDG_DATA_HOME under Mono: a folder of this instance, not shared with other runs.
XDG_DATA_HOME="$D/home" MONO_IOMAP=all xvfb-run -a mono xunit.console.exe galvaVo.Tests.dll -noappdomain -parallel none "$@" | tee "$D/result.txt"
rc=${PIPESTATUS[0]}
set -e
sum=$(grep -Eo 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$D/result.txt" | tail -1 | grep -Eo '[0-9]+' | tr '\n' ' ')
read -r total errors failed skipped <<< "${sum:-0 0 0 0}"
echo "tests: $((total - errors - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
[ "$total" -gt 0 ] || rc=1
exit $rc
