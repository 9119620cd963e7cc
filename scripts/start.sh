#!/usr/bin/env bash
# Starts the program with what it needs: MariaDB with the database loaded, the SQL Server
# stand-in on 127.0.0.1:1433, and the program itself (under Xvfb when no display is set), with the
# stand-ins for Outlook and the Windows shell on its PATH.
# Log in with server 127.0.0.1, database ZALRONOR and the administrator named in README.md.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
source "$root/scripts/setup.sh"
export LANG=en_GB.UTF-8    # the program's money and dates are British
cd "$root"
dotnet build ZALRONOR.sln -nologo -v q -clp:ErrorsOnly
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  mono stubs/SqlServer/bin/Debug/SqlServerStandIn.exe --port 1433 > /tmp/sqlserver-standin.log 2>&1 &
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
export PATH="$root/stubs/Outlook/bin:$root/stubs/Shell:$PATH"
app=003_ZALRONORMainScreens/src/bin/Debug/ZALRONOR.Main.Screens.exe
if [ -n "${DISPLAY:-}" ]; then mono "$app"; else xvfb-run -a -s "-screen 0 1600x1000x24" mono "$app"; fi
