#!/usr/bin/env bash
# Builds every part and stand-in of Security.sln, then runs both test assemblies under Mono.
# The last line says "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Security.sln -nologo -v:q || { echo "0 passed, 1 failed"; exit 1; }
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
mkdir -p tests/results
# A run that hangs gets a thread dump (SIGQUIT) after 45 minutes and ends 30 seconds later.
xvfb-run -a timeout -s QUIT -k 30 2700 mono "$runner" tests/Security.Tests/bin/Security.Tests.dll tests/Security.VbTests/bin/Security.VbTests.dll \
  -parallel none -noshadow -xml tests/results/results.xml
python3 - <<'PY'
import xml.etree.ElementTree as ET, sys
try:
    root = ET.parse("tests/results/results.xml").getroot()
    a = root.findall("assembly")
    passed = sum(int(x.get("passed", 0)) for x in a)
    failed = sum(int(x.get("failed", 0)) + int(x.get("errors", 0) or 0) for x in a)
except Exception as e:
    passed, failed = 0, 1
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
