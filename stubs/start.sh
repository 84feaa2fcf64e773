#!/bin/bash
# Starts the host stand-in with the plug-in: builds both, lays out the run folder run/ and runs
# the host under Mono there. Needs a display (under no desktop: xvfb-run -a bash stubs/start.sh).
set -e
cd "$(dirname "$0")/.."
dotnet build src/Plugin.vbproj
bash stubs/layout.sh src/bin/Debug/net48 run
cd run
exec mono ../stubs/Host/bin/Debug/net48/Host.exe
