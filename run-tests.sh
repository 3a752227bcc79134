#!/usr/bin/env bash
# Builds everything and runs all the tests: sets up the host, starts the SIP server (stopped
# again afterwards) and runs the tests under Xvfb when there is no display. The tests start the
# vendor's web stand-in themselves.
set -eu
root=$(cd "$(dirname "$0")" && pwd)
bash "$root/stubs/setup.sh"
dotnet build "$root/EvroVik/tests/EvroVik.Tests.vbproj"
if ! ss -lun | grep -q '127.0.0.1:5060 '; then
    kamailio -f "$root/stubs/kamailio.cfg" -DD -E >"${TMPDIR:-/tmp}/evrovik-kamailio.log" 2>&1 &
    kam=$!
    trap 'kill $kam' EXIT
    sleep 2
fi
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
    dotnet test --no-build "$root/EvroVik/tests/EvroVik.Tests.vbproj"
else
    xvfb-run -a -s "-screen 0 1024x768x24" sh -c 'openbox & trayer & exec "$@"' - dotnet test --no-build "$root/EvroVik/tests/EvroVik.Tests.vbproj"
fi
