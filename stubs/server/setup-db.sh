#!/usr/bin/env bash
# Stand-in for the clinic's database server and the vendor's central server: builds the clinic databases (cs2002 from the
# shipped schema, the per-site jinryo/han databases, cs2002log) and the vendor database cpm (stubs/server/cpm.sql, with
# cspEmergency.exe stored compressed in cpm.eclickfiles) on a MariaDB server of this machine, and writes SuClient.ini
# beside galvaVo.exe pointing at it.
# usage: setup-db.sh <mysql client options as root> <port> <program folder> [keep]
# Without "keep" the databases are dropped and built anew; with it, existing databases and rows are kept.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
mysqlroot=($1)
port=$2
bin=$3
keep=${4:-}

sql() { mysql "${mysqlroot[@]}" "$@"; }
sql -e "CREATE USER IF NOT EXISTS 'app'@'%' IDENTIFIED BY 'app'; GRANT ALL ON *.* TO 'app'@'%';
  CREATE USER IF NOT EXISTS 'app'@'localhost' IDENTIFIED BY 'app'; GRANT ALL ON *.* TO 'app'@'localhost';"
for db in cs2002 cs2002log cpm jinryo01 jinryo02 jinryo03 jinryo04 han01 han02 han03 han04; do
  [ "$keep" = keep ] || sql -e "DROP DATABASE IF EXISTS \`$db\`"
  sql -e "CREATE DATABASE IF NOT EXISTS \`$db\` DEFAULT CHARACTER SET utf8mb4"
done
sql cs2002 < "$root/src/pelnodexModCommon/Schema/cs2002.sql"
[ "$keep" = keep ] && [ -n "$(sql -N cpm -e 'SHOW TABLES')" ] || sql cpm < "$here/cpm.sql"
if [ -f "$bin/cspEmergency.exe" ]; then
  hex=$(gzip -c "$bin/cspEmergency.exe" | od -An -v -tx1 | tr -d ' \n')
  sql cpm -e "DELETE FROM eclickfiles WHERE ef_filename = 'cspEmergency.exe';
    INSERT INTO eclickfiles (ef_filename, ef_path, ef_lastwritetime, ef_file) VALUES ('cspEmergency.exe', '', NOW(), 0x$hex)"
fi

cat > "$bin/SuClient.ini" <<INI
[0002]
01=4
02=127.0.0.1
03=$port
04=app
05=app
106=cs2002
[Server]
IP=127.0.0.1
PORT=$port
ID=app
PWD=app
ODBC=MariaDB Unicode
[WSREC]
Jaboyn=Y
INI
# The code names the file in four spellings; File.Exists does not map letter case under Mono.
for n in Suclient.ini suclient.ini suClient.ini; do ln -sf SuClient.ini "$bin/$n"; done
