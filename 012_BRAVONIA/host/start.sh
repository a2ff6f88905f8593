#!/usr/bin/env bash
# Brings up BRAVONIA on 127.0.0.1: MariaDB on its own data folder (port 3307, loaded from ../sql once),
# fastcgi-mono-server4 (port 9100) serving ../src, and nginx (http://127.0.0.1:8090/). Idempotent.
# BRAVONIA_DATA names the data folder (default /tmp/bravonia-mariadb).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
site=$(cd "$here/../src" && pwd)
data=${BRAVONIA_DATA:-/tmp/bravonia-mariadb}
sock=$data/mysqld.sock
export MONO_IOMAP=all LANG=C.UTF-8

if [ ! -d "$data/mysql" ]; then
  mkdir -p "$data"
  mariadb-install-db --datadir="$data" --user=root --skip-test-db >/dev/null
fi
if ! mariadb-admin --socket="$sock" ping >/dev/null 2>&1; then
  mariadbd --datadir="$data" --socket="$sock" --port=3307 --bind-address=127.0.0.1 --user=root \
    --lower-case-table-names=1 --character-set-server=utf8mb4 --pid-file="$data/mysqld.pid" >"$data/server.log" 2>&1 &
  for i in $(seq 1 60); do mariadb-admin --socket="$sock" ping >/dev/null 2>&1 && break; sleep 0.5; done
fi
if ! mariadb --socket="$sock" -e "USE bravonia" >/dev/null 2>&1; then
  "$here/load.sh" bravonia
fi

# Folders the site writes into: chart images (a chart page removes those older than an hour) and backups.
mkdir -p "$site/application/temp" "$site/backup"
if ! pgrep -f "fastcgi-mono-server4.*:9100" >/dev/null; then
  fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:9100 >/tmp/bravonia-fastcgi.log 2>&1 &
fi
if [ ! -s /tmp/bravonia-nginx.pid ] || ! kill -0 "$(cat /tmp/bravonia-nginx.pid)" 2>/dev/null; then
  nginx -p "$here" -c nginx.conf
fi
for i in $(seq 1 60); do curl -sf -o /dev/null http://127.0.0.1:8090/view_index_main.aspx && break; sleep 1; done
echo "BRAVONIA on http://127.0.0.1:8090/"
