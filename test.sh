#!/usr/bin/env bash
# Builds every project of Remark.sln and runs every test project under Mono and Xvfb,
# each in a process of its own (native libraries such as SQLite's keep state per process).
# The results land in TestResults/<project>.xml.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Remark.sln -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
rm -rf TestResults; mkdir -p TestResults
status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  name=$(basename "$dll" .dll)
  xvfb-run -a mono "$runner" "$dll" -parallel none -noshadow -appdomains denied -xml "TestResults/$name.xml" || status=1
done
exit $status
