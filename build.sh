#!/usr/bin/env bash
# Builds every part and lays each program out under out/, ready to run with mono.
set -euo pipefail
cd "$(dirname "$0")"

parte() { # project, folder under out/
    dotnet build "$1" -c Release -nologo -v q -o "out/$2"
}

parte stubs/7za/7za.vbproj stubs/7za
parte 001_VALDEFEN/src/VALDEFEN.vbproj VALDEFEN
parte 003_PELLARELPLUGINSTORE/src/PELLAREL_PLUGIN_STORE.csproj PELLAREL_PLUGIN_STORE
parte 002_MAINPELLARELUPDATE/src/MAINPELLARELUPDATE.vbproj MAIN_PELLAREL_UPDATE
mkdir -p out/MAIN_PELLAREL_UPDATE/Archivos/7zip
cp out/stubs/7za/7za.exe out/MAIN_PELLAREL_UPDATE/Archivos/7zip/
