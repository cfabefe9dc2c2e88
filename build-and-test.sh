#!/usr/bin/env bash
# Builds every project of the solution and runs all the tests under Mono, in a virtual display.
# Prints the closing line "N passed, N failed"; fails when the build or any test fails.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Spesometro2015.slnx -nologo -v:q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all LANG=it_IT.UTF-8
export TEMP="${TEMP:-$(mktemp -d)}"
log=$(mktemp)
set +e
xvfb-run -a mono "$runner" tests/*/bin/Debug/net48/*.Tests.dll -parallel none -noshadow 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
read -r total failed < <(awk -F'[:,] *' '/ Total: /{for(i=1;i<NF;i++){if($i~/Total$/)t+=$(i+1); if($i~/Errors$|Failed$/)f+=$(i+1); if($i~/Skipped$/)s+=$(i+1)}} END{print t-s, f}' "$log")
echo "$((total - failed)) passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$total" -gt 0 ]
