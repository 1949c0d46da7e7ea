#!/bin/sh
# Starts Fundraiser Live Updates as its users run it, against the stand-ins: builds it, lays out
# the site and the install (stubs/setup.sh), serves the site on 127.0.0.1, puts the regsvr32.exe
# stand-in on PATH and runs the program under Mono on the current DISPLAY, or under xvfb-run.
# FUNDUPDATE_ROOT (default /tmp/fundupdate) and FUNDUPDATE_PORT (default 8765) may be set.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
root=${FUNDUPDATE_ROOT:-/tmp/fundupdate}
port=${FUNDUPDATE_PORT:-8765}
dotnet build -nologo -v q "$top/src/fundupdate.vbproj" >/dev/null
sh "$top/stubs/setup.sh" "$root" "$port"
python3 -m http.server --bind 127.0.0.1 --directory "$root/site" "$port" >"$root/site.log" 2>&1 &
site=$!
trap 'kill $site' EXIT
export HOME="$root/home" PATH="$top/stubs/path:$PATH" MONO_IOMAP=all
run=; [ -n "$DISPLAY" ] || run="xvfb-run -a"
$run "$root/fundupdate" "$top/src/bin/Debug/net48/fundupdate.exe"
