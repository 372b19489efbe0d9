#!/bin/bash
# bash run.sh        builds and starts STSnzXML with the stand-in site (stubs/) as its HTTP proxy
# bash run.sh test   builds and runs the tests the same way, on an Xvfb display of their own
# Settings it takes from the environment: PORT (the stand-in's, 8765), SITE (the download site's
# folder, run/site), temp (the program's %temp%, run/temp), DISPLAY (an Xvfb is started without one).
set -e
cd "$(dirname "$0")"
root=$PWD
if ! command -v mono >/dev/null || ! command -v Xvfb >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb
fi
dotnet build -c Release stubs/site/StandInSite.vbproj
dotnet build -c Release "$([ "$1" = test ] && echo tests/Tests.vbproj || echo src/New1.vbproj)"

export PORT=${PORT:-8765}
if [ "$1" = test ]; then
  work=$(mktemp -d)
  export SITE=$work/site temp=$work/temp DISPLAY=
else
  export SITE=${SITE:-$root/run/site} temp=${temp:-$root/run/temp}
fi
mkdir -p "$SITE" "$temp"
export MONO_IOMAP=all http_proxy=http://127.0.0.1:$PORT
mono stubs/site/bin/Release/net48/StandInSite.exe "$PORT" "$SITE" & pids=$!
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:$((PORT % 1000 + 10))
  Xvfb "$DISPLAY" -screen 0 1024x768x24 & pids="$pids $!"
fi
trap 'kill $pids 2>/dev/null' EXIT
# until the stand-in answers a request and the display is up
for _ in $(seq 150); do
  (exec 3<>"/dev/tcp/127.0.0.1/$PORT" && printf 'GET http://stand-in/ HTTP/1.0\r\n\r\n' >&3 && cat <&3 >/dev/null) 2>/dev/null &&
    { [[ $pids != *" "* ]] || [ -e "/tmp/.X11-unix/X${DISPLAY#:}" ]; } && break
  sleep 0.2
done

if [ "$1" = test ]; then
  mono "$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Release/net48/Tests.dll -noshadow -parallel none | tee "$work/out"
  status=${PIPESTATUS[0]}
  awk '/Tests  Total:/ { gsub(",", ""); print "xunit: " $3 - $5 - $7 - $9 " passed, " $5 + $7 " failed, " $9 " skipped" }' "$work/out"
  exit "$status"
else
  cd src/bin/Release/net48 && mono STSnzXML.exe
fi
