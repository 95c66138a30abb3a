#!/usr/bin/env bash
# Builds the whole solution and runs the tests under Mono (through xvfb-run when there is no display).
set -euo pipefail
cd "$(dirname "$0")"
. ./scripts/mono-env.sh
dotnet build PowerRulesManager.sln -v q -nologo
dotnet build tests/PowerRulesManager.Tests/PowerRulesManager.Tests.vbproj -v q -nologo
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=$(mktemp)
# Each run starts with its own home: settings, saved rules, logs and backups.
export HOME=$(mktemp -d)
set +e
# A test stuck on a dialog nobody answers ends the run instead of holding it.
run_x timeout 1200 mono "$runner" tests/PowerRulesManager.Tests/bin/Debug/net48/PowerRulesManager.Tests.dll -parallel none -noshadow "$@" 2>&1 | tee "$out"
rc=${PIPESTATUS[0]}
set -e
# xunit's summary as the plain closing line: "N passed, N failed".
total=$(grep -oP 'Total: \K[0-9]+' "$out" | tail -1 || true)
failed=$(grep -oP 'Failed: \K[0-9]+' "$out" | tail -1 || true)
errors=$(grep -oP 'Errors: \K[0-9]+' "$out" | tail -1 || true)
skipped=$(grep -oP 'Skipped: \K[0-9]+' "$out" | tail -1 || true)
rm -f "$out"
if [ -z "$total" ]; then echo "0 passed, 1 failed"; exit 1; fi
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
exit "$rc"
