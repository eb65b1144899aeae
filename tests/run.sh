#!/bin/bash
# Builds SELDATO with its stand-ins and runs the tests under Xvfb with Mono, with a registry (kept
# under HOME by Mono) of their own. Ends with the line "N passed, N failed, N skipped".
set -e -o pipefail
cd "$(dirname "$0")/.."
dotnet build tests/SELDATO.Tests -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
out="$(mktemp)"
rc=0
HOME="$(mktemp -d)" xvfb-run -a mono "$runner" tests/SELDATO.Tests/bin/Debug/net48/SELDATO.Tests.exe -parallel none -noshadow "$@" | tee "$out" || rc=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$out" |
  { read -r total errors failed skipped; echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"; }
exit $rc
