#!/bin/bash
# Starts UserProfileCentral in the working folder run/, inside the domain workstation
# (scripts/domain.sh). Its registry (Mono's, under HOME) is run/home; delete run/ for a first run.
set -e
source "$(dirname "$0")/env.sh"
dotnet build -v q -nologo "$ROOT/002_UserProfileCentral/src/UserProfileCentral.vbproj" >/dev/null
start_in_run
export HOME="$RUN/home"
mkdir -p "$HOME"
"$ROOT/scripts/domain.sh" "${WINMONO[@]}" "$ROOT/002_UserProfileCentral/src/bin/Debug/net48/UserProfileCentral.exe"
