#!/bin/bash
# Builds Tpwr and its stand-ins, installs them into the device's \windows folder (/windows on this
# machine), creates the device's own registry keys that are missing, and runs Tpwr.exe there on the
# current X display. TPWR_WLAN defaults to the loopback interface.
set -e
cd "$(dirname "$0")"
make -s -C stubs/coredll
dotnet build -nologo -v q src/Tpwr.vbproj -o /windows
dotnet build -nologo -v q stubs/wifi/wifi.vbproj -o /windows
cp stubs/coredll/libcoredll.so /windows/
# A restarted Tpwr, started as \windows\Tpwr.exe, finds no Tpwr.exe.config; Mono then looks in the
# current folder for lib<name>.so, so the spellings the config maps get links there.
ln -sf libcoredll.so /windows/libCoredll.so
ln -sf libcoredll.so /windows/libCoreDll.so

key() { # registry folder, then the values it gets when it is missing
    [ -d "$1" ] && return
    mkdir -p "$1"
    echo "<values>$2</values>" > "$1/values.xml"
}
machine=${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine
key "$HOME/.mono/registry/CurrentUser/controlpanel/backlight"
key "$machine/comm/gspi86861/parms" '<value name="PowerMode" type="int">0</value>'
key "$machine/comm/gspi86861/parms/tcpip" '<value name="enabledhcp" type="int">1</value>'

cd /windows
MONO_IOMAP=all TPWR_WLAN=${TPWR_WLAN:-lo} exec mono Tpwr.exe
