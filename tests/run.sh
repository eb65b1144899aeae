#!/bin/bash
# Builds SELDATO with its stand-ins and runs the tests under Xvfb with Mono, with a registry (kept
# under HOME by Mono) and temporary files of their own. Ends with "N passed, N failed, N skipped".
set -e -o pipefail
cd "$(dirname "$0")/.."
dotnet build tests/SELDATO.Tests -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
tmp="$(mktemp -d)"
# Xvfb picks a free display and writes its number once it takes connections; -noreset keeps it from
# resetting when its last client leaves, which would hang up on Windows Forms' second connection. It
# is waited for at the end, so that a run right after this one doesn't meet it still closing the
# same display.
Xvfb -displayfd 3 -noreset -screen 0 1024x768x24 3>"$tmp/display" 2>"$tmp/xvfb.log" &
xvfb=$!
trap 'kill $xvfb; wait $xvfb; rm -rf "$tmp"' EXIT
for _ in $(seq 100); do [ -s "$tmp/display" ] && break; sleep 0.1; done
export DISPLAY=":$(cat "$tmp/display")"
rc=0
HOME="$tmp" TMPDIR="$tmp" mono "$runner" tests/SELDATO.Tests/bin/Debug/net48/SELDATO.Tests.exe -parallel none -noshadow "$@" | tee "$tmp/out" || rc=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$tmp/out" |
  { read -r total errors failed skipped; echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"; }
exit $rc
