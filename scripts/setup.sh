#!/usr/bin/env bash
# Installs what the build, the tests and the program need on this machine (Debian, as root), and
# starts the services: MariaDB with the program's database loaded, the job services and the printer.
# Sourced by scripts/test.sh and scripts/start.sh.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
export MONO_IOMAP=all

need=()
for p in mono-complete xvfb xauth mariadb-server cups cups-client printer-driver-cups-pdf; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

# MariaDB, with the program's database loaded from database/.
if ! mysqladmin -uroot status >/dev/null 2>&1; then
  service mariadb start >/dev/null
fi
"$root/database/load.sh" ZALRONOR

# Blob storage (azurite) and the SMTP sink (maildev) for the background jobs.
source "$root/scripts/services.sh"

# The cups-pdf virtual printer as the default printer: a printed report lands as a PDF in ~/PDF.
source "$root/scripts/printer.sh"
