#!/usr/bin/env bash
# Builds every project and runs every test assembly under Mono, then prints "N passed, N failed".
# Windows Forms needs a display: without one, this script runs itself again under xvfb-run.
set -u
cd "$(dirname "$0")/.."
if [ -z "${DISPLAY:-}" ]; then
    exec xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" bash "$0" "$@"
fi
projects="tests/Blip.Tests/Blip.Tests.vbproj tests/Game.Tests/Game.Tests.csproj"
for p in $projects; do
    dotnet build "$p" -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
rm -rf TestResults && mkdir -p TestResults
# Each test process has a home folder of its own, so a player's saved settings are never touched,
# and a time limit, so a hang ends; one that writes no result file counts as a failed test.
home=$(mktemp -d)
missing=0
run() {
    local result=TestResults/$1.xml
    shift
    HOME="$home" timeout 300 mono "$runner" "$dll" -noshadow "$@" -xml "$result" || status=1
    [ -f "$result" ] || { echo "$result: not written (hung or crashed)"; missing=$((missing + 1)); }
}
for p in $projects; do
    name=$(basename "$p" | sed 's/\.[a-z]*proj$//')
    dll=$(dirname "$p")/bin/Debug/net48/$name.dll
    if [ "$name" = Game.Tests ]; then
        # The game keeps its state in statics and starts once a process, as a program does, so
        # each of its tests runs in a process of its own.
        for test in $(python3 - "$(dirname "$p")" <<'PY'
import re, sys, glob
for f in sorted(glob.glob(sys.argv[1] + "/*.cs")):
    text = open(f).read()
    cls = re.search(r"namespace ([\w.]+)", text), re.findall(r"public class (\w+)", text)
    for c in cls[1]:
        body = text[text.index("public class " + c):]
        for m in re.findall(r"\[(?:Fact|Theory)[^\]]*\]\s*(?:\[[^\]]*\]\s*)*public void (\w+)", body):
            print(cls[0].group(1) + "." + c + "." + m)
PY
); do
            run "$test" -method "$test"
        done
    else
        run "$name"
    fi
done
python3 - $missing TestResults/*.xml <<'PY' || status=1
import sys, xml.etree.ElementTree as ET
passed, failed = 0, int(sys.argv[1])
for f in sys.argv[2:]:
    for a in ET.parse(f).getroot().iter("assembly"):
        passed += int(a.get("passed", 0)); failed += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not passed else 0)
PY
rm -rf "$home"
exit $status
