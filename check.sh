#!/usr/bin/env bash
# Sets up MariaDB (db/setup.sh), builds both parts and runs the tests under Xvfb, bounded in time.
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1 MONO_IOMAP=all
bash db/setup.sh
dotnet build 001_SmartGenerateDATAEndPeriod/src/SmartGenerateDATAEndPeriod.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/GalsaRia.Tests/GalsaRia.Tests.vbproj -nologo -v q -clp:ErrorsOnly
timeout 1200 xvfb-run -a dotnet test tests/GalsaRia.Tests/GalsaRia.Tests.vbproj --no-build -nologo
