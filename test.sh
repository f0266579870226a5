#!/usr/bin/env bash
# Builds everything, starts what the tests need (services.sh), runs the tests under Mono and Xvfb.
# Last line: "N passed, N failed, N skipped".
set -uo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 MONO_IOMAP=all
export XDG_DATA_HOME="${XDG_DATA_HOME:-/tmp/detail-xdg}"
dotnet build Detail.slnx -nologo -v q -clp:ErrorsOnly || { echo "build failed"; exit 1; }
DETAIL_DB_RESET=1 bash services.sh start || { echo "services failed to start"; exit 1; }
log=$(mktemp)
timeout 1800 xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests/Tests.vbproj --no-build 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
sum=$(awk '/^(Passed|Failed)! +- +Failed:/{gsub(",","");f+=$4;p+=$6;s+=$8;n++}
           END{if(n) printf "%d passed, %d failed, %d skipped", p, f, s}' "$log")
rm -f "$log"
if [ -z "$sum" ]; then echo "no test summary (build or test host failed)"; [ "$rc" -eq 0 ] && rc=1; else echo "Tests: $sum"; fi
exit "$rc"
