#!/bin/bash
# Builds every part and runs every test (xunit console runner under Mono and Xvfb).
set -e
cd "$(dirname "$0")"
dotnet build App.slnx -nologo -v q
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
export MONO_IOMAP=all
status=0
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
    echo "== $dll"
    (cd "$(dirname "$dll")" && xvfb-run -a mono "$runner" "$(basename "$dll")" -noshadow -noappdomain) || status=1
done
exit $status
