# Sourced by the other scripts: the Windows host stand-in and the fixed working folder run/.
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
BUILD="$ROOT/build"
mkdir -p "$BUILD"
if [ ! -f "$BUILD/winhost.so" ] || [ "$ROOT/stubs/windows/winhost.c" -nt "$BUILD/winhost.so" ]; then
    gcc -shared -fPIC -O2 -o "$BUILD/winhost.so" "$ROOT/stubs/windows/winhost.c" -ldl
fi
# Runs mono with the Windows host stand-in.
winmono() {
    LD_PRELOAD="$BUILD/winhost.so" MONO_IOMAP=all SystemDrive=C: \
        LOCALAPPDATA="${LOCALAPPDATA_DIR:-$PWD/LocalAppData}" APPDATA="${APPDATA_DIR:-$PWD/AppData}" mono "$@"
}
