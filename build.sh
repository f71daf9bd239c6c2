#!/bin/bash
# Builds stubs/ and the four parts in dependency order (the setup embeds the others' output),
# then the tests; with the argument "test" it also runs every test project under mono.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

PROJECTS=(
    stubs/ServiceControl
    stubs/InstallUtil
    stubs/TransferService
    stubs/notepad
    004_PNAndroidTransferClient/src
    003_PNAndroidWSServiceStartStop/src
    002_PNAndroidWSServiceMonitor/src
    001_PNAndroidWSSetup/src
)

for p in "${PROJECTS[@]}"; do
    dotnet build "$p" -c Release -nologo -v q
done

if [ "${1:-}" = "test" ]; then
    RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
    for t in tests/*/*.vbproj; do
        dotnet build "$t" -c Release -nologo -v q
        name=$(basename "$t" .vbproj)
        mono "$RUNNER" "$(dirname "$t")/bin/Release/net48/$name.dll" -parallel none
    done
fi
