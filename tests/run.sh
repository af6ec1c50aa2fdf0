#!/usr/bin/env bash
# The one test command: builds the library and its tests, starts what the tests need (PostgreSQL with the
# SQL Server stand-in and its database from db/, and Xvfb for the forms) and runs every test under Mono.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
export LANG=en_GB.UTF-8 MONO_IOMAP=all
export FNX_SQL_PORT=${FNX_SQL_PORT:-14330} FNX_SQL_DATABASE=${FNX_SQL_DATABASE:-FNXTEST}

bash "$root/stubs/SqlServer/start.sh"
if [ -z "${DISPLAY:-}" ] || ! xdpyinfo >/dev/null 2>&1; then
  # the display an earlier run's Xvfb took, else :97
  export DISPLAY=:$(cat /tmp/fnx-xvfb.display 2>/dev/null || echo 97)
  if ! xdpyinfo >/dev/null 2>&1; then
    # Xvfb picks a free display itself (a stale lock may hold :97) and writes its number once it answers.
    rm -f /tmp/fnx-xvfb.display
    Xvfb -displayfd 3 -screen 0 1280x1024x24 3>/tmp/fnx-xvfb.display >/tmp/fnx-xvfb.log 2>&1 &
    for _ in $(seq 60); do [ -s /tmp/fnx-xvfb.display ] && break; sleep 0.5; done
    export DISPLAY=:$(cat /tmp/fnx-xvfb.display)
    xdpyinfo >/dev/null 2>&1 || { cat /tmp/fnx-xvfb.log; echo "no X display"; exit 1; }
  fi
fi

dotnet build "$root/tests/FenbeNix.Common.Tests/FenbeNix.Common.Tests.vbproj" -c Release -nologo -v q
out="$root/tests/FenbeNix.Common.Tests/bin/Release/net48"
runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48" -name xunit.console.exe | head -1)
log="${FNX_SQL_RUN:-/tmp/fnx-sql}/tests.log"
mkdir -p "$(dirname "$log")"
set +e
timeout 3000 mono "$runner" "$out/FenbeNix.Common.Tests.dll" -noshadow -parallel none -noappdomain "$@" | tee "$log"
rc=${PIPESTATUS[0]}
set -e
# the plain closing line: "N passed, N failed, N skipped"
if line=$(grep -o "Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*" "$log" | tail -1); then
  read -r total errors failed skipped <<<"$(echo "$line" | tr -dc '0-9 ')"
  echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
fi
exit $rc
