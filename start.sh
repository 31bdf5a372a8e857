#!/usr/bin/env bash
# Starts the SQL Manager under Mono, with the SQL Server stand-in that it logs on to; under Xvfb
# where no display is set. Installs what a new machine lacks; run as root.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
if [ ! -f /usr/lib/mono/4.5/System.Windows.Forms.dll ] || [ ! -f /usr/lib/mono/4.5/System.Data.dll ] || ! command -v xvfb-run >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-runtime libmono-system-windows-forms4.0-cil \
    libmono-system-data4.0-cil ca-certificates-mono xvfb xauth >/dev/null
fi
bash "$top/stubs/start-sqlserver.sh"
dotnet build -nologo -v q "$top/src/MellariaSAFSAFSQLManager.vbproj"
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$top/src/bin/Debug/net48/SAFSQLManager.exe"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$top/src/bin/Debug/net48/SAFSQLManager.exe"
fi
