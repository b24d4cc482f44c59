#!/usr/bin/env bash
# Builds the program, the SQL Server stand-in and the tests; starts Xvfb (when there is no
# display) and the stand-in on a new database; runs the tests under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build stubs/SqlServerStandIn -c Release -nologo -v q
dotnet build tests/SMessage.Tests -c Release -nologo -v q
work=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null || true; wait; rm -rf "$work"' EXIT
if [ -z "${DISPLAY:-}" ]; then
  # -noreset: else Xvfb resets when its last client leaves and drops a connection that comes
  # meanwhile; the test process opens and closes one before its forms open theirs.
  Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp -noreset 3> "$work/display" &
  for _ in $(seq 600); do [ -s "$work/display" ] && break; sleep 0.1; done
  [ -s "$work/display" ] || { echo "Xvfb gave no display in a minute" >&2; exit 1; }
  export DISPLAY=":$(cat "$work/display")"
fi
port=${SMESSAGE_PORT:-14330}
mono stubs/SqlServerStandIn/bin/Release/net48/SqlServerStandIn.exe "$port" "$work/test.db" src/SMessage.sql &
for _ in $(seq 100); do (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.1; done
export SMESSAGE_CONNECTION="Data Source=127.0.0.1,$port;User ID=sa;Password=test"
timeout 900 mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/SMessage.Tests/bin/Release/net48/SMessage.Tests.dll -noappdomain -parallel none
