#!/bin/bash
# Starts USMTafterburner in the working folder run/ (LocalAppData and AppData are its folders).
set -e
source "$(dirname "$0")/env.sh"
dotnet build -v q -nologo "$ROOT/001_USMTafterburner/src/USMTafterburner.vbproj" >/dev/null
start_in_run
"${WINMONO[@]}" "$ROOT/001_USMTafterburner/src/bin/Debug/net48/USMTafterburner.exe"
