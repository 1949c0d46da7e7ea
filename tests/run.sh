#!/bin/sh
# Builds the tests and runs them under Mono and Xvfb against the stand-ins: stubs/setup.sh lays
# out the site, whose files python3 serves on 127.0.0.1, and regsvr32.exe comes from stubs/path.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
root=$(mktemp -d /tmp/fundupdate-tests.XXXXXX)
port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
dotnet build -nologo -v q "$top/tests/fundupdate.Tests.vbproj" >"$root/build.log" || { cat "$root/build.log"; exit 1; }
sh "$top/stubs/setup.sh" "$root" "$port"
python3 -m http.server --bind 127.0.0.1 --directory "$root/site" "$port" >"$root/site.log" 2>&1 &
site=$!
trap 'kill $site; rm -rf "$root"' EXIT
export HOME="$root/home" FUNDUPDATE_ROOT="$root" FUNDUPDATE_PORT="$port" PATH="$top/stubs/path:$PATH" MONO_IOMAP=all
bin="$top/tests/bin/Debug/net48"
xvfb-run -a mono "$bin/xunit.console.exe" "$bin/fundupdate.Tests.dll" -noshadow -noappdomain -parallel none "$@"
