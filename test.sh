#!/usr/bin/env bash
# Builds every project of Remark.sln and runs every test project under Mono and Xvfb.
# The results land in TestResults/results.xml.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Remark.sln -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
mkdir -p TestResults
mapfile -t dlls < <(ls tests/*/bin/Debug/net48/*.Tests.dll)
xvfb-run -a mono "$runner" "${dlls[@]}" -parallel none -noshadow -xml TestResults/results.xml
