#!/usr/bin/env bash
# Builds the program and its tests, runs them under Mono (in Xvfb when there is no display)
# and ends with the line "N passed, N failed". Run from the project root.
set -eo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
dotnet build tests/SecureIPChat.Tests/SecureIPChat.Tests.vbproj -c Release -nologo -v q
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out="$root/tests/SecureIPChat.Tests/bin/Release/net48"
export HOME=$(mktemp -d)
xvfb=""
[ -n "$DISPLAY" ] || xvfb="xvfb-run -a"
set +e
$xvfb mono "$runner" "$out/SecureIPChat.Tests.dll" -nologo -noshadow -parallel none -xml "$root/tests/result.xml" 2>/dev/null
set -e
python3 - "$root/tests/result.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find('assembly')
p, f = int(a.get('passed')), int(a.get('failed')) + int(a.get('errors', 0))
print(f"{p} passed, {f} failed")
sys.exit(1 if f or p == 0 else 0)
PY
