#!/usr/bin/env bash
# Builds everything, then runs every test project with xunit's console runner under mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24" bash "$0" "$@"; fi

bash build.sh
runner="$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
fallo=0
for proyecto in tests/*/*.*proj; do
    nombre=$(basename "${proyecto%.*}")
    dotnet build "$proyecto" -c Release -nologo -v q
    timeout 1200 mono "$runner" "$(dirname "$proyecto")/bin/Release/net48/$nombre.dll" -parallel none -noshadow || fallo=1
done
exit $fallo
