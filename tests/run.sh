#!/usr/bin/env bash
# Builds and runs all tests under Mono on disk images made for them; needs a display (DISPLAY).
set -euo pipefail
cd "$(dirname "$0")"
bash make-images.sh "$PWD/bin/disks"
dotnet build Tests.vbproj -nologo -v quiet
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
status=0
rm -f bin/results.xml
NTFSFATREADER_DISKS="$PWD/bin/disks" mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    bin/Debug/net48/Tests.dll -noshadow -xml bin/results.xml || status=$?
total() { grep -o " $1=\"[0-9]*\"" bin/results.xml | head -1 | grep -o '[0-9]*'; }
echo "$(total passed) passed, $(total failed) failed"
exit $status
