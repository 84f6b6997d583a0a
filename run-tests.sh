#!/usr/bin/env bash
# Builds everything (All.sln) and runs every test assembly of the solution's *.Tests projects with
# xunit's console runner (net48) under Mono in Xvfb. Fails when the build or any test fails.
set -u
cd "$(dirname "$0")"
dotnet build All.sln -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
[ -f "$runner" ] || { echo "xunit.console.exe not found at $runner"; exit 1; }
fail=0
log=$(mktemp)
for proj in $(dotnet sln All.sln list | tr '\\' '/' | grep -E '/tests/[^/]*\.Tests\.vbproj$'); do
    name=$(basename "$proj" .vbproj)
    dll=$(find "$(dirname "$proj")/bin" -name "$name.dll" | head -n 1)
    if [ -z "$dll" ]; then echo "missing $name.dll"; fail=1; continue; fi
    (cd "$(dirname "$dll")" && MONO_IOMAP=all timeout 900 xvfb-run -a mono "$runner" "$name.dll" -parallel none -noshadow) | tee -a "$log"
    [ "${PIPESTATUS[0]}" = 0 ] || fail=1
done
# One closing line for the whole run: "N passed, N failed".
awk '/Total: [0-9]+, Errors/ { gsub(",", ""); t += $3; e += $5; f += $7; s += $9 }
     END { printf "%d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }' "$log"
rm -f "$log"
exit $fail
