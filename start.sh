#!/bin/bash
# Starts the program with its stand-ins: builds what changed, then in the run folder run/ gives
# it what the panel had (the device disk run/disk/ and Mono's registry run/registry/, see README),
# COM2 as one end of a socat pty pair with the analyser stand-in on the other end, and Xvfb when
# there is no display. Usage: bash start.sh [analyser input file]
# (without one, run/input.txt, first copied from stubs/Analyser/example.txt).
set -e
[ -z "$1" ] || set -- "$(realpath "$1")"
if [ -z "$DISPLAY" ]; then
    exec xvfb-run -a -s "-screen 0 800x600x24" bash "$0" "$@"
fi
cd "$(dirname "$0")"
dotnet build stubs/Analyser/Analyser.vbproj -nologo -v q
A=$PWD/stubs/Analyser/bin/Debug/net48 P=$PWD/src/bin/Debug/net48
mkdir -p run && cd run
[ -n "$1" ] || [ -f input.txt ] || cp ../stubs/Analyser/example.txt input.txt
INPUT=${1:-$PWD/input.txt}

# The panel's disk, with the folders the program expects to find; its registry: the storage
# profile naming that disk and the active drivers frmMain_Load lists.
mkdir -p disk/Tools disk/mPhoton/data/language disk/mPhoton/data/ixralor
regvalue() {
    mkdir -p "registry/LocalMachine/$1"
    printf '<values>\n<value name="%s"\ntype="string">%s</value>\n</values>\n' "$2" "$3" > "registry/LocalMachine/$1/values.xml"
}
regvalue system/storagemanager/profiles/hdprofile Folder "$(echo "${PWD#/}/disk" | tr / '\\')"
regvalue drivers/active/01 Name COM1:
regvalue drivers/active/02 Name COM2:
regvalue drivers/active/03 Name DSK1:

rm -f COM2 COM2.analyser
socat pty,raw,echo=0,link=COM2 pty,raw,echo=0,link=COM2.analyser & SOCAT=$!
trap 'kill $ANALYSER $SOCAT 2>/dev/null' EXIT
until [ -e COM2.analyser ]; do sleep 0.1; done
: > orders.log
mono "$A/Analyser.exe" COM2.analyser "$INPUT" orders.log & ANALYSER=$!
until grep -q listening orders.log; do sleep 0.1; done

LD_PRELOAD=$P/libcepanel.so MONO_IOMAP=all LANG=C.UTF-8 MONO_REGISTRY_PATH=$PWD/registry mono "$P/mPhotonS.exe"
