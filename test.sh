#!/bin/bash
# Builds every part and runs every test with the xunit console runner under Mono and Xvfb.
# The runner is copied beside each test assembly, so that the program's folder (Application.StartupPath) is that folder.
set -e
cd "$(dirname "$0")"
dotnet build App.slnx -nologo -v q
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)
export MONO_IOMAP=all
status=0 passed=0 failed=0
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
    echo "== $dll"
    dir=$(dirname "$dll")
    cp -n "$runner"/xunit.console.exe* "$runner"/xunit.runner.*.dll "$dir"/
    (cd "$dir" && xvfb-run -a mono xunit.console.exe "$(basename "$dll")" -noshadow -noappdomain) > "$dir/test.log" 2>&1 || status=1
    grep -v '^ *at \|^0x' "$dir/test.log" | grep -v '^$' | tail -40
    summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' "$dir/test.log" | tail -1)
    [ -n "$summary" ] || { status=1; failed=$((failed + 1)); continue; }
    read -r total errors fails skipped <<< "$(echo "$summary" | tr -dc '0-9 ')"
    passed=$((passed + total - errors - fails - skipped)); failed=$((failed + errors + fails))
done
echo "tests: $passed passed, $failed failed"
[ "$failed" -eq 0 ] || status=1
exit $status
