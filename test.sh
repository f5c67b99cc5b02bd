#!/usr/bin/env bash
# Builds and runs the tests: starts the local MariaDB they use, then `dotnet test` (net48 under Mono),
# and closes with one plain "N passed, N failed" line.
set -uo pipefail
cd "$(dirname "$0")"
# The program's jobs draw windows: without a display the tests run under Xvfb.
[ -n "${DISPLAY:-}" ] || exec xvfb-run -a -s "-screen 0 1280x1024x24" bash "$PWD/test.sh" "$@"
export MONO_IOMAP=all
./db.sh alronix_test || exit 1
# Each run starts from an empty test database: the tests read what the program finds there.
mysql --protocol=tcp -h127.0.0.1 -P3306 -uroot -e 'DROP DATABASE alronix_test; CREATE DATABASE alronix_test CHARACTER SET utf8mb4' || exit 1
# The program reads its version from AlroNix.Module.dll beside the program (Application.StartupPath);
# under `dotnet test` that is the folder of the SDK's test host, so the module is linked there.
dotnet build tests/AlroNix.Tests/AlroNix.Tests.vbproj -nologo -v q || exit 1
for d in "$(dirname "$(readlink -f "$(command -v dotnet)")")"/sdk/*/TestHostNetFramework; do
  ln -sf "$PWD/tests/AlroNix.Tests/bin/Debug/AlroNix.Module.dll" "$d/AlroNix.Module.dll"
done
log=$(mktemp)
# --blame names the test that was running if the Mono test host itself crashes; such a run (not a
# failed test) is repeated once, after stopping the site hosts the crashed run left behind.
for try in 1 2; do
  dotnet test tests/AlroNix.Tests/AlroNix.Tests.vbproj --no-build --blame 2>&1 | tee "$log"
  rc=${PIPESTATUS[0]}
  grep -q "Test host process crashed" "$log" || break
  pkill -f "$(pwd -P)/stubs/WebHost/bin" || true
  [ $try = 1 ] && echo "The test host crashed (see above); running the tests once more."
done
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "${passed:-0} passed, ${failed:-0} failed"
exit $rc
