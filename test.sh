#!/usr/bin/env bash
# Builds the whole solution (both parts, the shared library, the stand-ins and the tests) and runs
# the xunit tests under Mono, inside xvfb-run when no display is set. Last line: "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Security.slnx -nologo -v q -clp:ErrorsOnly || exit 1
# The runner is started from the tests' folder: the module reads the files shipped beside it (Images\,
# the HTML template) from the entry program's folder (My.Application.Info.DirectoryPath), as in the host.
bin=tests/Security.Tests/bin/Debug/net48
cp "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/"xunit.{console.exe,console.exe.config,runner.*.dll} "$bin/" || exit 1
runner="$bin/xunit.console.exe"
out=$(mktemp)
run=(mono "$runner" "$bin/Security.Tests.dll" -parallel none -noshadow -noappdomain "$@")
if [ -z "${DISPLAY:-}" ]; then run=(xvfb-run -a "${run[@]}"); fi
timeout 1500 "${run[@]}" 2>&1 | tee "$out"
rc=${PIPESTATUS[0]}
total=$(grep -oE 'Total: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
failed=$(grep -oE 'Failed: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
errors=$(grep -oE 'Errors: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
skipped=$(grep -oE 'Skipped: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
rm -f "$out"
if [ -z "$total" ]; then echo "0 passed, 1 failed"; exit 1; fi
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
