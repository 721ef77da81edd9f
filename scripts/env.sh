# Sourced by the other scripts: the Windows host stand-in and the fixed working folder run/.
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
BUILD="$ROOT/build"
mkdir -p "$BUILD"
if [ ! -f "$BUILD/winhost.so" ] || [ "$ROOT/stubs/windows/winhost.c" -nt "$BUILD/winhost.so" ]; then
    gcc -shared -fPIC -O2 -o "$BUILD/winhost.so" "$ROOT/stubs/windows/winhost.c" -ldl
fi
# mono with the Windows host stand-in: "${WINMONO[@]}" program.exe
# Its PATH holds the stand-in for cmd.exe (stubs/cmd), which UPCrunUSMT runs on a PC.
CMD_DIR="$ROOT/stubs/cmd/bin/Debug/net48"
WINMONO=(env LD_PRELOAD="$BUILD/winhost.so" MONO_IOMAP=all SystemDrive=C: PATH="$CMD_DIR:$PATH" mono)
# The working folder of the start commands (run/, or $RUN), with LOCALAPPDATA and APPDATA in it.
RUN="${RUN:-$ROOT/run}"
start_in_run() {
    mkdir -p "$RUN/LocalAppData" "$RUN/AppData"
    cd "$RUN"
    export LOCALAPPDATA="$RUN/LocalAppData" APPDATA="$RUN/AppData"
    # A document that the program opens is shown by xdg-open, or else in a plain X text window.
    export BROWSER="${BROWSER:-xmessage -file}"
}
