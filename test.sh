#!/usr/bin/env bash
# Builds every part and runs every test project under Mono (in Xvfb, since controls need a display).
set -uo pipefail
cd "$(dirname "$0")"
dotnet build MelsaRio.slnx -c Release -nologo -v q || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe)
log=$(mktemp)
status=0
for dll in tests/*/bin/Release/net48/*.Tests.dll; do
  MONO_IOMAP=all xvfb-run -a mono "$runner" "$dll" -noshadow 2>&1 | tee -a "$log" || status=1
done
read -r total bad < <(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$log" |
  awk '{t+=$1; b+=$2+$3} END {print t+0, b+0}')
rm -f "$log"
echo "$((total - bad)) passed, $bad failed"
[ "$status" -eq 0 ] && [ "$bad" -eq 0 ] && [ "$total" -gt 0 ]
