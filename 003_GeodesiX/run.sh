#!/usr/bin/env bash
# Starts the stand-in Excel window under Xvfb with the GeodesiX add-in loaded and a workbook made
# of the CSV files given (003_GeodesiX/sample.csv when none): the MapsService on a port
# (MAPS_PORT, default 8765) and Geodesics pointed at it through ServiceURL (and Key, when
# absent) under HKCU\Software\GeodesiX.
set -u
cd "$(dirname "$0")/.."
[ $# -gt 0 ] || set -- 003_GeodesiX/sample.csv
. stubs/MapsService/start.sh stubs/Excel/Excel.csproj 003_GeodesiX/src/GeodesiX.vbproj
MONO_IOMAP=all xvfb-run -a mono stubs/Excel/bin/Debug/net48/Excel.exe --addin 003_GeodesiX/src/bin/Debug/net48/GeodesiX.dll "$@"
