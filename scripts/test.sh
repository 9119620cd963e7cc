#!/usr/bin/env bash
# On a clean checkout: installs what is missing, builds every project and runs the tests under Mono.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
source "$root/scripts/setup.sh"
cd "$root"
dotnet build ZALRONOR.sln -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
# Now and then Mono hangs unloading the tests' AppDomain after the last test has finished, before the
# results are written; such a run is stopped after 10 minutes and run again, up to three times in all.
for attempt in 1 2 3; do
  rm -f "$root/tests/bin/results.xml"
  timeout -k 10 600 xvfb-run -a mono "$runner" tests/bin/Debug/ZALRONOR.Tests.dll -noshadow -xml "$root/tests/bin/results.xml" && rc=0 || rc=$?
  [ -f "$root/tests/bin/results.xml" ] && break
done
python3 - "$root/tests/bin/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
total, failed, skipped = int(a.get("total")), int(a.get("failed")) + int(a.get("errors", 0)), int(a.get("skipped"))
print(f"{total - failed - skipped} passed, {failed} failed, {skipped} skipped")
PY
exit $rc
