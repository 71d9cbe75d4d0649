#!/usr/bin/env bash
# Builds every part and lays each program out under out/, ready to run with mono.
set -euo pipefail
cd "$(dirname "$0")"

parte() { # project, folder under out/
    dotnet build "$1" -c Release -nologo -v q
    mkdir -p "out/$2"
    cp -r "$(dirname "$1")/bin/Release/net48/." "out/$2/"
}

parte 001_VALDEFEN/src/VALDEFEN.vbproj VALDEFEN
parte 003_PELLARELPLUGINSTORE/src/PELLAREL_PLUGIN_STORE.csproj PELLAREL_PLUGIN_STORE
parte 002_MAINPELLARELUPDATE/src/MAINPELLARELUPDATE.vbproj MAIN_PELLAREL_UPDATE
parte 004_BriteNor/src/BriteNor.vbproj BriteNor
# The plugin store is dropped into BriteNor's Plugins folder, where BriteNor installs it.
mkdir -p out/BriteNor/Plugins
cp out/PELLAREL_PLUGIN_STORE/PELLAREL_PLUGIN_STORE.dll out/BriteNor/Plugins/
# The stand-ins in stubs/ build with BriteNor, into stubs/bin/.
mkdir -p out/MAIN_PELLAREL_UPDATE/Archivos/7zip
cp stubs/bin/7za/7za.exe out/MAIN_PELLAREL_UPDATE/Archivos/7zip/
# The components its updater would fetch into BriteNor's Archivos/.
mkdir -p out/BriteNor/Archivos/MPV out/BriteNor/Archivos/Python out/BriteNor/Archivos/NodeJS
cp stubs/bin/mpv/mpv.exe stubs/bin/youtube-dl/youtube-dl.exe out/BriteNor/Archivos/MPV/
cp stubs/bin/Streamlink/Python.exe out/BriteNor/Archivos/Python/
cp stubs/bin/Peerflix/node.exe out/BriteNor/Archivos/NodeJS/
