#!/usr/bin/env bash
# Builds every part of LegalDocumentSign and runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
bash stubs/SqlServer/start.sh
dotnet build tests/LegalDocumentSign.Tests.vbproj -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
status=0
xvfb-run -a mono "$runner" tests/bin/Debug/net48/LegalDocumentSign.Tests.dll -parallel none | tee "$log" || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$log" | tail -1 |
    awk '{ print "xunit: " ($1 - $2 - $3) " passed, " ($2 + $3) " failed" }'
exit $status
