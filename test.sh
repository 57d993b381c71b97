#!/bin/bash
# Builds every part and runs every test with the xunit console runner under Mono and Xvfb.
# The runner is copied beside each test assembly, so that the program's folder (Application.StartupPath) is that folder.
set -e
cd "$(dirname "$0")"
dotnet build App.slnx -nologo -v q
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)
export MONO_IOMAP=all
status=0
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
    echo "== $dll"
    cp -n "$runner"/xunit.console.exe* "$runner"/xunit.runner.*.dll "$(dirname "$dll")"/
    (cd "$(dirname "$dll")" && xvfb-run -a mono xunit.console.exe "$(basename "$dll")" -noshadow -noappdomain) || status=1
done
exit $status
