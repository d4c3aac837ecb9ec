#!/usr/bin/env bash
# Builds the stand-ins in stubs/ and the solution, then runs both test assemblies under Mono in Xvfb.
set -eu
cd "$(dirname "$0")"
bash stubs/build.sh
dotnet build GamepadControl.sln -c Debug -nologo -v q
runner=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
export LD_LIBRARY_PATH="$PWD/stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
log=$(mktemp)
set +e
xvfb-run -a mono "$runner" \
  002_DrateVo/tests/bin/Debug/net48/DrateVo.Tests.dll \
  001_GamepadControl/tests/bin/Debug/net48/GamepadControl.Tests.dll -noshadow "$@" 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
# The runner's per-assembly summaries, added up into one closing line.
grep -E '^ +[^ ]+ +Total: ' "$log" | sed 's/,//g' | awk '{ t += $3; e += $5; f += $7; s += $9 }
  END { printf "%d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }'
rm -f "$log"
exit "$rc"
