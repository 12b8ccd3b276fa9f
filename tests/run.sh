#!/usr/bin/env bash
# Builds the solution and runs the tests under Xvfb. Windows Forms under Mono may hand a test a
# message left by an earlier test's window: a test that fails is run once more on its own, and
# the run fails if it fails again.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Gestionale.sln || exit 1
log=$(mktemp)
xvfb-run -a dotnet test tests/Gestionale.Tests/Gestionale.Tests.vbproj --no-build 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
[ "$status" -eq 0 ] && exit 0
failed=$(grep -oE '^\s+Failed [A-Za-z0-9_.]+' "$log" | awk '{print $2}' | sort -u)
[ -z "$failed" ] && exit "$status"
for test in $failed; do
    echo "Run again on its own: $test"
    xvfb-run -a dotnet test tests/Gestionale.Tests/Gestionale.Tests.vbproj --no-build --filter "FullyQualifiedName=$test" || exit 1
done
