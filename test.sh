#!/usr/bin/env bash
# Installs what ValviZa needs, builds it and runs its tests under Xvfb.
source "$(dirname "$0")/setup.sh"
export DOTNET_CLI_UI_LANGUAGE=en
log=$(mktemp)
status=0
xvfb-run -a -s "-screen 0 1280x800x24" dotnet test "$ROOT/tests/ValviZa.Tests.vbproj" -nologo 2>&1 | tee "$log" || status=$?
summary=$(grep -E "^(Passed|Failed)!" "$log" | tail -1)
passed=$(sed -nE 's/.*Passed: +([0-9]+).*/\1/p' <<<"$summary")
failed=$(sed -nE 's/.*Failed: +([0-9]+).*/\1/p' <<<"$summary")
echo "tests: ${passed:-0} passed, ${failed:-0} failed"
exit $status
