#!/usr/bin/env bash
# One entry for the project:
#   ./build.sh          build every project (plug-in, libraries, stand-ins, host, tests)
#   ./build.sh test     build, then run all tests under Mono (Xvfb for WinForms) and print "N passed, N failed";
#                       more arguments go to the xunit runner (e.g. -class TORTERIO.HMap.Tests.PaletteTests)
#   ./build.sh start    build, then start the BricsCAD stand-in's command line with the plug-in loaded (under Xvfb);
#                       commands are read from standard input
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
OUT=${HMAP_BUILD_DIR:-$PWD/out}
export HMAP_BUILD_DIR=$OUT

build() {
  dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly "$@"
  dotnet build stubs/BricsCAD/Host/BricsCADHost.vbproj -nologo -v q -clp:ErrorsOnly "$@"
}

with_display() {
  if [ -n "${DISPLAY:-}" ]; then "$@"; return; fi
  # Xvfb picks a free display number itself (-displayfd), so parallel runs don't collide
  local fifo; fifo=$(mktemp -u); mkfifo "$fifo"
  Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3>"$fifo" >/dev/null 2>&1 &
  local xpid=$!
  local num; read -r num <"$fifo"; rm -f "$fifo"
  local rc=0
  DISPLAY=":$num" "$@" || rc=$?
  kill "$xpid" 2>/dev/null || true
  return $rc
}

case "${1:-build}" in
  build) build ;;
  test)
    shift
    build
    runner=$(find "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')" -path '*xunit.runner.console/2.9.3/tools/net452/xunit.console.exe' | head -1)
    rm -f "$OUT/test-results.xml"
    # settings that the jobs save (My.Settings.Save) go to a fresh folder, so runs don't feed each other
    home=$(mktemp -d); export XDG_CONFIG_HOME=$home/config XDG_DATA_HOME=$home/data
    set +e
    with_display timeout 1500 mono "$runner" "$OUT/bin/Tests/Debug/TORTERIOHMap.Tests.dll" -noappdomain -parallel none -xml "$OUT/test-results.xml" "$@"
    rc=$?
    set -e
    python3 - "$OUT/test-results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    r = ET.parse(sys.argv[1]).getroot()
    p = f = 0
    for a in r.iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
except Exception:
    p, f = 0, 1
print(f"{p} passed, {f} failed")
sys.exit(1 if f or p == 0 else 0)
PY
    exit $rc
    ;;
  start)
    build
    shift
    # the plug-in from the built install root (its data beside it, see README "Install data")
    with_display mono "$OUT/bin/BricsCADHost/Debug/BricsCADHost.exe" "$OUT/bin/TORTERIOHMap/install/HMapNET/BricsCAD/TORTERIOHMap.dll" "$@"
    ;;
  *) echo "usage: $0 [build|test|start]" >&2; exit 2 ;;
esac
