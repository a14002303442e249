#!/usr/bin/env bash
# Builds everything (library, stand-ins, tests, example), loads the database stand-in (src/Database/load.sh) and runs the xunit tests under Mono.
# -noload skips the database load; other arguments go to xunit.console (e.g. -class NAME).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
load=1; [ "${1:-}" = -noload ] && { load=0; shift; }
dotnet build "$root/tests/RALNETECBPAMS.Tests.vbproj" -nologo -v q
dotnet build "$root/example/Example.vbproj" -nologo -v q
[ $load = 1 ] && bash "$root/src/Database/load.sh"
export MONO_IOMAP=all
unset DISPLAY
out=$(mktemp)
rc=0
mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  "$root/tests/bin/Debug/net48/RALNETECBPAMS.Tests.dll" -noshadow "$@" | tee "$out" || rc=$?
# The summary as 'N passed, N failed, N skipped'.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$out" |
  awk '{ t += $1; e += $2; f += $3; s += $4 } END { if (NR) printf "xunit: %d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }'
rm -f "$out"
exit $rc
