#!/usr/bin/env bash
# (Re)creates a BRAVONIA database from ../sql/*.sql on the MariaDB of start.sh, with the site's user.
# Usage: load.sh [database (bravonia)]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
db=${1:-bravonia}
sock=${BRAVONIA_DATA:-/tmp/bravonia-mariadb}/mysqld.sock
{
  echo "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci; USE \`$db\`;"
  cat "$here"/../sql/*.sql
  echo "CREATE USER IF NOT EXISTS 'bravonia'@'127.0.0.1' IDENTIFIED BY 'bravonia'; GRANT ALL ON *.* TO 'bravonia'@'127.0.0.1'; FLUSH PRIVILEGES;"
} | mariadb --socket="$sock"
