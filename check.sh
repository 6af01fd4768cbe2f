#!/usr/bin/env bash
# Sets up MariaDB (db/setup.sh), builds both parts and runs the tests under its own Xvfb, bounded in
# time, then the README's example.
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1 MONO_IOMAP=all
bash db/setup.sh
dotnet build 001_SmartGenerateDATAEndPeriod/src/SmartGenerateDATAEndPeriod.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/GalsaRia.Tests/GalsaRia.Tests.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build example/GalsaRiaExample.vbproj -nologo -v q -clp:ErrorsOnly
# Own Xvfb on a free display, open to local clients (-ac) so that no cookie or host name can
# refuse the tests; it is ready once its socket (file or abstract) is listed in /proc/net/unix.
listening() { grep -q "/tmp/.X11-unix/X$1\$" /proc/net/unix; }
n=99; while [ -e /tmp/.X$n-lock ] || listening $n; do n=$((n + 1)); done
xlog=$(mktemp); Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp -ac >"$xlog" 2>&1 &
xpid=$!; trap 'kill $xpid 2>/dev/null || true' EXIT
for _ in $(seq 1 150); do listening $n && break; kill -0 $xpid || break; sleep 0.1; done
listening $n || { echo "Xvfb did not start:"; cat "$xlog"; exit 1; }
export DISPLAY=:$n; unset XAUTHORITY
echo "Xvfb on $DISPLAY"
timeout 1200 dotnet test tests/GalsaRia.Tests/GalsaRia.Tests.vbproj --no-build -nologo
# The README's example of a caller of the library.
timeout 60 mono example/bin/Debug/net48/GalsaRiaExample.exe
