#!/bin/bash
# Runs the command given as arguments inside the domain workstation: a private host name
# CORP.example (so the user's domain is CORP) and a private copy of /etc/hosts that maps CORP,
# CORP.example and every PC of the AD stand-in's computers.txt to 127.0.0.1, with the AD stand-in
# (stubs/ad) answering on 127.0.0.1 port 389 while the command runs.
#   AD_DATA      folder holding accounts.txt and computers.txt (default: the stand-in's build folder,
#                which holds the examples of stubs/ad)
#   EXTRA_HOSTS  more PC names (separated by spaces or commas) to map to 127.0.0.1
#   AD_LOG       where the stand-in writes its log (default: build/ad.log)
# Exits with the command's exit code.
set -e
source "$(dirname "$0")/env.sh"
[ $# -gt 0 ] || { echo "usage: $0 command [args...]" >&2; exit 2; }

AD_DIR="$ROOT/stubs/ad"
AD_EXE="$AD_DIR/bin/Debug/net48/AdStandIn.exe"
if [ ! -f "$AD_EXE" ] || [ -n "$(find "$AD_DIR" -maxdepth 1 -type f -newer "$AD_EXE")" ]; then
    dotnet build -v q -nologo "$AD_DIR/AdStandIn.vbproj" >/dev/null
fi
DATA="${AD_DATA:-$(dirname "$AD_EXE")}"
DATA="$(cd "$DATA" && pwd)"

# One domain workstation at a time: a second call waits for the first.
exec 9>/tmp/upc-domain.lock
flock 9
port_answers() { (exec 3<>/dev/tcp/127.0.0.1/389) 2>/dev/null; }
if port_answers; then
    echo "$0: port 389 is already in use" >&2
    exit 1
fi

mono "$AD_EXE" "$DATA" >"${AD_LOG:-$BUILD/ad.log}" 2>&1 &
AD_PID=$!
WORK="$(mktemp -d)"
trap 'kill "$AD_PID" 2>/dev/null; wait "$AD_PID" 2>/dev/null; rm -rf "$WORK"' EXIT
for _ in $(seq 100); do
    port_answers && break
    kill -0 "$AD_PID" 2>/dev/null || { echo "$0: the AD stand-in did not start" >&2; exit 1; }
    sleep 0.1
done
port_answers || { echo "$0: the AD stand-in does not answer on port 389" >&2; exit 1; }

# The hosts file of the workstation.
cp /etc/hosts "$WORK/hosts"
{
    echo "127.0.0.1 CORP.example CORP"
    for name in $(tr -d '\r' <"$DATA/computers.txt" 2>/dev/null) $(echo "${EXTRA_HOSTS:-}" | tr ',' ' '); do
        echo "127.0.0.1 $name"
    done
} >>"$WORK/hosts"

# The X display's cookie for any host name, as the workstation's host name differs from this one's.
if [ -n "${DISPLAY:-}" ] && command -v xauth >/dev/null && [ -n "$(xauth nlist "$DISPLAY" 2>/dev/null)" ]; then
    xauth nlist "$DISPLAY" | sed -e 's/^..../ffff/' | xauth -q -f "$WORK/Xauthority" nmerge -
    export XAUTHORITY="$WORK/Xauthority"
fi

set +e
unshare --uts --mount -- bash -c 'hostname CORP.example && mount --bind "$1" /etc/hosts && shift && exec "$@"' \
    domain "$WORK/hosts" "$@"
STATUS=$?
exit $STATUS
