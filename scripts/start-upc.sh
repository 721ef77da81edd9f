#!/bin/bash
# Starts UserProfileCentral in the working folder run/, inside the domain workstation
# (scripts/domain.sh). Its registry (Mono's, under HOME) is run/home; delete run/ for a first run.
set -e
source "$(dirname "$0")/env.sh"
# The program, and the stand-ins of cmd.exe and of Tranxition's MigrationManager.exe (which a user
# copies into <store>\MigrationManager from stubs/migrationmanager/bin/Debug/net48).
for project in 002_UserProfileCentral/src/UserProfileCentral.vbproj stubs/cmd/CmdStandIn.vbproj \
    stubs/migrationmanager/MigrationManagerStandIn.vbproj; do
    dotnet build -v q -nologo "$ROOT/$project" >/dev/null
done
start_in_run
export HOME="$RUN/home"
mkdir -p "$HOME"
"$ROOT/scripts/domain.sh" "${WINMONO[@]}" "$ROOT/002_UserProfileCentral/src/bin/Debug/net48/UserProfileCentral.exe"
