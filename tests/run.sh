#!/usr/bin/env bash
# Builds the program and its tests, starts the database stand-in and runs every test under Mono
# in Xvfb. Ends with one line "N passed, N failed"; exits non-zero when a test fails.
set -uo pipefail
cd "$(dirname "$0")/.."
bash stubs/db.sh || exit 1
dotnet build tests/LD1090.Tests.vbproj -nologo -v q || exit 1
out=tests/bin/Debug/net48
# The runner is copied beside the tests so that the program's start folder (INI, CSV, PDF) is there.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out"/
rm -rf "$out/INI" "$out/CSV" "$out/PDF" "$out/spool"
export MONO_IOMAP=all
timeout 900 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$out/xunit.console.exe" "$out/LD1090.Tests.dll" \
    -parallel none -noshadow -xml "$out/results.xml"
rc=$?
passed=$(grep -o 'passed="[0-9]*"' "$out/results.xml" 2>/dev/null | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$out/results.xml" 2>/dev/null | head -1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-1} failed"
exit $rc
