#!/usr/bin/env bash
# Builds every project of All.slnx and runs every test assembly under Mono (Windows Forms need a display: run it under xvfb-run -a).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build All.slnx -c Release -nologo -v minimal
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
rc=0
dlls=$(grep -o 'tests/[A-Za-z]*\.Tests/' All.slnx | sed 's|tests/\(.*\)/|tests/\1/bin/\1.dll|')
mono "$runner" $dlls -noshadow -parallel none -xml tests/results.xml || rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as E
a = E.parse("tests/results.xml").getroot().findall("assembly")
n = lambda k: sum(int(x.get(k, 0)) for x in a)
print(f"{n('passed')} passed, {n('failed') + n('errors')} failed, {n('skipped')} skipped")
PY
exit $rc
