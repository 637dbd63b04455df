#!/usr/bin/env bash
# Starts drareTia under Xvfb with Mono, with the dongle stand-in of stubs/ serving on 127.0.0.1:
# TCP (interfaces.txt "LAN 127.0.0.1,127.0.0.1"), SSDP, and the pty COM7 linked to it by socat
# (interfaces.txt "COM7", and CSR 0 through the registry). DISPLAY=:n uses that display instead.
set -e
cd "$(dirname "$0")"
command -v mono >/dev/null && command -v xvfb-run >/dev/null && command -v socat >/dev/null && command -v gcc >/dev/null ||
    { apt-get update -qq && apt-get install -y -qq mono-complete xvfb xauth socat gcc >/dev/null; }
dotnet build -v q -nologo stubs/DongleStub.vbproj
dotnet build -v q -nologo src/drareTia.vbproj
app=src/bin/Debug/net48
gcc -shared -fPIC -o stubs/bin/ptyshim.so stubs/ptyshim.c -ldl
log=$(mktemp)
mono stubs/bin/Debug/net48/DongleStub.exe stubs/sensors.txt COM7 > "$log" &
trap 'rm -f "$log"; kill $(jobs -p) 2>/dev/null; pkill -f "link=COM7,wait-slave"' EXIT
until grep -q "dongle stand-in ready" "$log"; do kill -0 $! 2>/dev/null || exit 1; sleep 0.2; done
printf 'LAN 127.0.0.1,127.0.0.1\nCOM7\n' > $app/interfaces.txt
sed -i 's/<value>239.255.255.250</<value>127.0.0.1</' $app/drareTia.exe.config
cd $app
(while true; do socat pty,raw,echo=0,link=COM7,wait-slave tcp:127.0.0.1:5011 || sleep 1; done) &
until [ -e COM7 ]; do sleep 0.2; done
case "$LANG" in ""|C|C.*|POSIX) LANG=en_US.UTF-8 ;; esac
export MONO_IOMAP=all LANG LD_PRELOAD=$PWD/../../../../stubs/bin/ptyshim.so
if [ -n "$DISPLAY" ]; then mono drareTia.exe; else xvfb-run -a -s "-screen 0 1600x1000x24" mono drareTia.exe; fi
