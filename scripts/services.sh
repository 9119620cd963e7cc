#!/usr/bin/env bash
# Installs (npm, from package.json and package-lock.json) and starts the services the background
# jobs reach on this machine, as the seed's remote servers name them:
#   azurite's blob service on 127.0.0.1:10000 (BackupBlobStorage, account devstoreaccount1),
#   maildev's SMTP sink on 127.0.0.1:1025 (MainEmail); mail received: http://127.0.0.1:1080/api/email
# and makes the seed's backup folder (Config.BackupFileFolder), which the MariaDB server writes to.
# Sourced by scripts/setup.sh; runs on its own too (bash scripts/services.sh). Logs go to run/.
services_root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
if ! command -v npm >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq nodejs npm >/dev/null
fi
if [ ! -x "$services_root/node_modules/.bin/azurite-blob" ] || [ ! -x "$services_root/node_modules/.bin/maildev" ]; then
  (cd "$services_root" && npm ci --no-audit --no-fund --loglevel=error >/dev/null)
fi
mkdir -p "$services_root/run/azurite"
services_up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if ! services_up 10000; then
  nohup "$services_root/node_modules/.bin/azurite-blob" --blobHost 127.0.0.1 --blobPort 10000 \
    --location "$services_root/run/azurite" --silent > "$services_root/run/azurite.log" 2>&1 &
fi
if ! services_up 1025; then
  nohup "$services_root/node_modules/.bin/maildev" --smtp 1025 --ip 127.0.0.1 --web 1080 --web-ip 127.0.0.1 \
    > "$services_root/run/maildev.log" 2>&1 &
fi
for _ in $(seq 100); do services_up 10000 && services_up 1025 && services_up 1080 && break; sleep 0.2; done
mkdir -p /tmp/ZALRONOR/Backups
chmod 1777 /tmp/ZALRONOR /tmp/ZALRONOR/Backups
