#!/usr/bin/env bash
# Builds the program and its tests, runs them under Mono (in Xvfb when there is no display)
# and ends with the line "N passed, N failed". Run from the project root.
# Each test class runs in a process of its own with its own HOME, as each copy of the program has.
set -eo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
dotnet build tests/SecureIPChat.Tests/SecureIPChat.Tests.vbproj -c Release -nologo -v q
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
dll="$root/tests/SecureIPChat.Tests/bin/Release/net48/SecureIPChat.Tests.dll"
results="$root/tests/results"
rm -rf "$results" && mkdir -p "$results"
classes=${TEST_CLASSES:-$(grep -ho "^Public Class [A-Za-z]*Tests" tests/SecureIPChat.Tests/*.vb | awk '{print $3}')}
for class in $classes; do
    HOME=$(mktemp -d) xvfb-run -a -s "-screen 0 1280x1024x24" timeout 300 mono "$runner" "$dll" -nologo -noshadow -parallel none \
        -class "SecureIPChat.Tests.$class" -xml "$results/$class.xml" "$@" 2>/dev/null | grep -v "^\s*$" || true
done
python3 - "$results" $classes <<'PY'
import sys, os, xml.etree.ElementTree as ET
p = f = 0
for c in sys.argv[2:]:
    path = os.path.join(sys.argv[1], c + ".xml")
    if not os.path.exists(path) or os.path.getsize(path) == 0:
        print(f"{c}: no result"); f += 1; continue
    a = ET.parse(path).getroot().find('assembly')
    p += int(a.get('passed')); f += int(a.get('failed')) + int(a.get('errors', 0))
print(f"{p} passed, {f} failed")
sys.exit(1 if f or p == 0 else 0)
PY
