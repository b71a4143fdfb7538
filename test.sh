#!/usr/bin/env bash
# Builds every part and stand-in of Security.sln, then runs both test assemblies under Mono.
# The last line says "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Security.sln -nologo -v:q || { echo "0 passed, 1 failed"; exit 1; }
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472"
mkdir -p tests/results
rm -f tests/results/*.xml
# Each assembly runs in its own process, in the runner's own domain (-noappdomain): no test domain is
# unloaded at the end, so no timer thread is aborted under the runner. The runner is copied beside the
# assembly and reads its configuration, so the tests see the same folder and binding redirects as a
# test domain would give them. A run that hangs gets a thread dump (SIGQUIT) after 45 minutes and ends 30 seconds later.
for name in Security.Tests Security.VbTests; do
  bin="tests/$name/bin"
  cp "$runner"/xunit.console.exe "$runner"/xunit.runner.*.dll "$bin"/
  cp "$bin/$name.dll.config" "$bin/xunit.console.exe.config"
  xvfb-run -a timeout -s QUIT -k 30 2700 mono "$bin/xunit.console.exe" "$bin/$name.dll" \
    -noappdomain -parallel none -noshadow -xml "tests/results/$name.xml"
done
python3 - <<'PY'
import xml.etree.ElementTree as ET, sys
passed, failed = 0, 0
for name in ("Security.Tests", "Security.VbTests"):
    try:
        a = ET.parse(f"tests/results/{name}.xml").getroot().findall("assembly")
        passed += sum(int(x.get("passed", 0)) for x in a)
        failed += sum(int(x.get("failed", 0)) + int(x.get("errors", 0) or 0) for x in a) or (0 if a else 1)
    except Exception:
        failed += 1
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
