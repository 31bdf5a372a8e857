#!/usr/bin/env bash
# Builds the SQL Manager and its tests and runs them under Mono with Xvfb, against the SQL Server
# stand-in (started here where it isn't running). Installs what a new machine lacks; run as root.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
if [ ! -f /usr/lib/mono/4.5/Facades/System.Runtime.dll ] || [ ! -f /usr/lib/mono/4.5/System.Windows.Forms.dll ] || ! command -v Xvfb >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-runtime mono-devel libmono-system-windows-forms4.0-cil \
    libmono-system-data4.0-cil ca-certificates-mono xvfb xauth >/dev/null
fi
bash "$top/stubs/start-sqlserver.sh"
dotnet build -nologo -v q "$top/tests/SAFSQLManager.Tests.vbproj"

settings=$(mktemp -d)   # the settings file of this run's own user
Xvfb -displayfd 3 -screen 0 1280x1024x24 3>"$settings/display" >/dev/null 2>&1 &
xvfb=$!
trap 'kill $xvfb 2>/dev/null || true; rm -rf "$settings"' EXIT
for _ in $(seq 50); do [ -s "$settings/display" ] && break; sleep 0.1; done
display=:$(cat "$settings/display")
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e   # -noappdomain: unloading the tests' AppDomain at the end makes Mono abort its threads, which can hang the runner
DISPLAY=$display XDG_CONFIG_HOME=$settings MONO_IOMAP=all \
  mono "$runner" "$top/tests/bin/Debug/net48/SAFSQLManager.Tests.dll" -noshadow -noappdomain | tee "$settings/output"
status=${PIPESTATUS[0]}
set -e
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "$settings/output" | tail -1)
total=$(echo "$summary" | sed 's/Total: \([0-9]*\),.*/\1/')
failed=$(echo "$summary" | sed 's/.*Failed: \([0-9]*\)/\1/')
echo "$((total - failed)) passed, $failed failed"
exit "$status"
