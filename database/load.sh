#!/usr/bin/env bash
# Loads the MariaDB database of the program: every domain's tables, then every domain's
# procedures, then the seed rows. Usage: database/load.sh [database name, default ZALRONOR]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
db=${1:-ZALRONOR}
mysql -uroot -e "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
for part in tables procedures seed; do
  for f in "$here/$part"/*.sql; do
    [ -e "$f" ] || continue
    mysql -uroot --default-character-set=utf8mb4 "$db" < "$f"
  done
done
