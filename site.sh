#!/usr/bin/env bash
# UI.OffSet.Web: ./site.sh test   builds, runs the tests, prints "N passed, N failed"
#                ./site.sh start  starts the site for use and prints the address of FrmOffSetV1
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
XUNIT=$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe

build() {
    dotnet build src/UIOffSetWeb.vbproj -nologo -v q
    dotnet build tests/Tests.vbproj -nologo -v q
}

run_tests() {
    local out=.run/xunit.txt rc=0
    mkdir -p .run
    mono "$XUNIT" tests/bin/Debug/net48/Tests.dll -noshadow 2>&1 | tee $out || rc=$?
    local total failed errors
    total=$(sed -n 's/.*Total: \([0-9]*\),.*/\1/p' $out | tail -1)
    failed=$(sed -n 's/.*Failed: \([0-9]*\),.*/\1/p' $out | tail -1)
    errors=$(sed -n 's/.*Errors: \([0-9]*\),.*/\1/p' $out | tail -1)
    total=${total:-0}; failed=$(( ${failed:-0} + ${errors:-0} ))
    echo "$(( total - ${failed} )) passed, ${failed} failed"
    [ "$rc" = 0 ] && [ "$failed" = 0 ] && [ "$total" -gt 0 ]
}

case "${1:-}" in
    test) build; run_tests ;;
    start) echo "start: comes with the hosting issue" >&2; exit 1 ;;
    *) echo "usage: $0 test|start" >&2; exit 2 ;;
esac
