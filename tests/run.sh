#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono.
# Needs a display (DISPLAY) and MONO_IOMAP=all, as the README says.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build -nologo -v q MakeStaticModel.Tests.vbproj
cd bin
mono xunit.console.exe MakeStaticModel.Tests.dll -parallel none -noappdomain 2>&1 | tee /tmp/samm-tests.log | grep -v "^  at \|ThreadAbortException"
summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" /tmp/samm-tests.log)
passed=$(echo "$summary" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')
read -r total errors failed skipped <<<"$passed"
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"
[ "$errors" = 0 ] && [ "$failed" = 0 ] && [ "$total" -gt 0 ]
