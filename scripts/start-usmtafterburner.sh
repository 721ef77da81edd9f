#!/bin/bash
# Starts USMTafterburner in the working folder run/ (LocalAppData and AppData are its folders).
set -e
source "$(dirname "$0")/env.sh"
dotnet build -v q -nologo "$ROOT/001_USMTafterburner/src/USMTafterburner.vbproj" >/dev/null
mkdir -p "$ROOT/run/LocalAppData" "$ROOT/run/AppData"
cd "$ROOT/run"
winmono "$ROOT/001_USMTafterburner/src/bin/Debug/net48/USMTafterburner.exe"
