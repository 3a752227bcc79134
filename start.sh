#!/usr/bin/env bash
# Starts the program with every stand-in it needs: the SIP server and the web stand-in of the
# vendor and the SMS provider (each only when not running yet, and stopped again when the
# program ends), under Xvfb (with openbox and a tray) when there is no display.
#   ./start.sh            the program in its build folder, with the settings file there
#   ./start.sh FOLDER     a copy of the program in FOLDER, with HOME and TMPDIR in FOLDER: a second
#                         copy can run beside the first (Mono's single-instance pipe is in TMPDIR)
#   NEWEST=2.05 ./start.sh   the web stand-in knows a newer version than the program's 2.04
set -eu
root=$(cd "$(dirname "$0")" && pwd)
bash "$root/stubs/setup.sh" >/dev/null
dotnet build "$root/stubs/VendorWeb/VendorWeb.vbproj" >/dev/null
app="$root/EvroVik/src/bin/Debug/net48"
if [ $# -gt 0 ]; then
    mkdir -p "$1/home" "$1/tmp"
    for f in "$app"/*; do
        [ "$(basename "$f")" = EvroVik.ini ] || cp -r "$f" "$1/"
    done
    app=$(cd "$1" && pwd)
    export HOME="$app/home" TMPDIR="$app/tmp"
fi
pids=""
trap '[ -z "$pids" ] || kill $pids' EXIT
if ! ss -lun | grep -q '127.0.0.1:5060 '; then
    kamailio -f "$root/stubs/kamailio.cfg" -DD -E >"${TMPDIR:-/tmp}/evrovik-kamailio.log" 2>&1 &
    pids="$pids $!"
fi
if ! ss -ltn | grep -q '127.0.0.1:80 '; then
    mkdir -p "$root/.run/web"
    mono "$root/stubs/VendorWeb/bin/Debug/net48/VendorWeb.exe" --data "$root/.run/web" --newest "${NEWEST:-2.04}" &
    pids="$pids $!"
fi
sleep 2
cd "$app"
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
    mono EvroVik.exe
else
    xvfb-run -a -s "-screen 0 1024x768x24" sh -c 'openbox & trayer & exec "$@"' - mono EvroVik.exe
fi
