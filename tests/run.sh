#!/usr/bin/env bash
# Builds SBS.sln and runs the tests under Mono and Xvfb; prints "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build SBS.sln -c Release -nologo -v:q
dll=tests/bin/Release/net48/SBS.Tests.dll
if [ ! -f "$dll" ]; then echo "0 passed, 0 failed"; exit 0; fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
xvfb-run -a mono "$runner" "$dll" -noshadow -xml tests/bin/results.xml
rc=$?
set -e
python3 - <<'PY'
import xml.etree.ElementTree as E
a = E.parse("tests/bin/results.xml").getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $rc
