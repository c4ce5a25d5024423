#!/usr/bin/env bash
# Builds the solution and runs both test assemblies (C# and Visual Basic) under mono and Xvfb.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all

dotnet build UserCurveTool.sln -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }

runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
for dll in tests/VBTests/bin/Debug/net48/VBTests.dll tests/CSharpTests/bin/Debug/net48/CSharpTests.dll; do
    log=$(mktemp)
    timeout 1500 xvfb-run -a mono "$runner" "$dll" -parallel none 2>&1 | tee "$log"
    [ "${PIPESTATUS[0]}" -eq 0 ] || status=1
    line=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" "$log" | tail -1)
    [ -n "$line" ] || status=1
    total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
    fails=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
    skips=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
    passed=$((passed + ${total:-0} - ${fails:-0} - ${skips:-0})); failed=$((failed + ${fails:-0}))
    rm -f "$log"
done
[ "$failed" -eq 0 ] || status=1
echo "$passed passed, $failed failed"
exit $status
