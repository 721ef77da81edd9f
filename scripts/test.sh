#!/bin/bash
# Installs what is missing, builds everything that builds and runs all tests (needs a display:
# run it under xvfb-run, as .ci/run does). Arguments go to the xunit runner, e.g. -class NAME.
set -e
PACKAGES="mono-devel libmono-system-windows-forms4.0-cil libmono-system-ldap4.0-cil libmono-system-security4.0-cil xvfb xdg-utils x11-utils gcc"
if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $PACKAGES
fi
source "$(dirname "$0")/env.sh"
cd "$ROOT"
for project in tests/*/*.Tests.vbproj; do
    dotnet build -nologo -v q "$project"
done

# The xunit console runner, in a copy whose config keeps the run going past an exception on another
# thread: Mono's LDAP library (under System.DirectoryServices) can throw in a connection's finalizer
# when its reader thread ends at the same moment, which would otherwise end the whole run.
mkdir -p "$BUILD/xunit"
cp "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/"* "$BUILD/xunit"
sed -i 's#<runtime>#<runtime><legacyUnhandledExceptionPolicy enabled="1" />#' "$BUILD/xunit/xunit.console.exe.config"
XUNIT="$BUILD/xunit/xunit.console.exe"
passed=0; failed=0
# Runs one test assembly with the Windows host stand-in and adds up its results.
run_tests() {
    local output
    output="$(timeout 900 "$@" 2>&1)" || true
    echo "$output"
    local summary
    summary="$(echo "$output" | grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' | tail -1)"
    if [ -z "$summary" ]; then
        # An assembly with no test left by a -class filter counts nothing; anything else failed.
        echo "$output" | grep -qE 'Total: 0$' || failed=$((failed + 1))
        return
    fi
    local total errors fails skipped
    read -r total errors fails skipped <<<"$(echo "$summary" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
    passed=$((passed + total - errors - fails - skipped))
    failed=$((failed + errors + fails))
}
TEST_HOME="$(mktemp -d)"
export HOME="$TEST_HOME"
# The AD stand-in's data, a copy that tests may change (accounts.txt, computers.txt).
export AD_DATA="$TEST_HOME/ad"
mkdir -p "$AD_DATA"
cp stubs/ad/accounts.txt stubs/ad/computers.txt "$AD_DATA"
# A document that the programs open is copied to $OPENED instead.
export WINHOST_OPEN="$ROOT/tests/record-open.sh" OPENED="$TEST_HOME/opened.txt"
# The PCs that tests make under /NAME/c$, beside the domain's computers.
export EXTRA_HOSTS="PC5A PC5B PC5R1 PC5R2 NOPC5R srv5 srv5r srv6"
run_tests "${WINMONO[@]}" "$XUNIT" tests/USMTafterburner.Tests/bin/Debug/net48/USMTafterburner.Tests.dll -parallel none "$@"
run_tests scripts/domain.sh "${WINMONO[@]}" "$XUNIT" \
    tests/UserProfileCentral.Tests/bin/Debug/net48/UserProfileCentral.Tests.dll -parallel none "$@"
rm -rf "$TEST_HOME"
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
