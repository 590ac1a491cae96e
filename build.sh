#!/usr/bin/env bash
# Builds every part into out/ (programs) and out/tests/ (tests), then runs all the tests.
#   bash build.sh          build and test
#   bash build.sh build    build only
set -euo pipefail
cd "$(dirname "$0")"
ROOT="$PWD"
OUT="$ROOT/out"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

build() { dotnet build "$1" -c Release -nologo -v q -o "$2"; }

mkdir -p "$OUT" "$OUT/tests"
make -s -C stubs/native OUT="$OUT"
make -s -C stubs/native OUT="$OUT/tests"
build 001_GarbeNo/src/GarbeNo.vbproj "$OUT"
build 003_part/src/App.vbproj "$OUT"
build 002_SELTEDOR/src/App.vbproj "$OUT"
dotnet build stubs/SqlServer/SqlServerStandIn.vbproj -c Release -nologo -v q -o "$OUT/sqlserver"
for t in tests/*/*.vbproj; do build "$t" "$OUT/tests"; done
# The modelling program is handed a breadboard from <program folder>/CSW DLLs/Breadboards, <network>.nsb in lower
# case for each network that clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName names: blank placeholders.
NETWORKS=$(sed -n '/InternalNeuralNetworkEnum_FileName() As String =/,/}/s/^ *"\(.*\)".*/\L\1/p' 002_SELTEDOR/src/clsDPProcessingDefinition.vb | grep -vx error)
# The deploy dialog copies GarbeNo.dll, GarbeNo.tlb and the inspector from <program folder>/Deployment/64-Bit;
# the COM type library GarbeNo.tlb can't be made here, so a blank placeholder stands in for it.
for d in "$OUT" "$OUT/tests"; do
  build 003_part/src/App.vbproj "$d/Deployment/64-Bit"
  cp "$OUT"/lib*32.so "$d/Deployment/64-Bit/"
  : > "$d/Deployment/64-Bit/GarbeNo.tlb"
  mkdir -p "$d/CSW DLLs/Breadboards"
  for n in $NETWORKS; do : > "$d/CSW DLLs/Breadboards/$n.nsb"; done
done

[ "${1:-}" = build ] && exit 0

# The main program's tests run behind the licence gate on the SQL Server stand-in.
bash stubs/SqlServer/start.sh "$OUT/sqlserver"

RUNNER="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
cd "$OUT/tests"
status=0
for dll in *.Tests.dll; do
  xvfb-run -a -s "-screen 0 1280x1024x24 -nolisten tcp -noreset" mono "$RUNNER" "$dll" -noshadow -parallel none -xml "${dll%.dll}.xml" || status=1
done
python3 - <<'PY'
import glob, xml.etree.ElementTree as ET
p = f = s = 0
for x in glob.glob("*.Tests.xml"):
    for a in ET.parse(x).getroot().iter("assembly"):
        p += int(a.get("passed", 0)); f += int(a.get("failed", 0)); s += int(a.get("skipped", 0))
print(f"{p} passed, {f} failed, {s} skipped")
PY
exit $status
