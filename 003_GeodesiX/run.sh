#!/usr/bin/env bash
# Starts the stand-in Excel window under Xvfb with the GeodesiX add-in loaded and a workbook made
# of the CSV files given (003_GeodesiX/sample.csv when none): the MapsService on a port
# (MAPS_PORT, default 8765) and Geodesics pointed at it through ServiceURL (and Key, when
# absent) under HKCU\Software\GeodesiX.
set -u
cd "$(dirname "$0")/.."
port=${MAPS_PORT:-8765}
[ $# -gt 0 ] || set -- 003_GeodesiX/sample.csv
for p in stubs/Excel/Excel.csproj 003_GeodesiX/src/GeodesiX.vbproj stubs/MapsService/MapsService.csproj; do
  dotnet build "$p" -v q -nologo || exit 1
done
mono stubs/MapsService/bin/Debug/net48/MapsService.exe "$port" &
maps=$!
trap 'kill $maps' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
csharp -e "var k = @\"HKEY_CURRENT_USER\Software\GeodesiX\"; Microsoft.Win32.Registry.SetValue(k, \"ServiceURL\", \"http://127.0.0.1:$port/\"); if (Microsoft.Win32.Registry.GetValue(k, \"Key\", null) == null) Microsoft.Win32.Registry.SetValue(k, \"Key\", \"local\");"
MONO_IOMAP=all xvfb-run -a mono stubs/Excel/bin/Debug/net48/Excel.exe --addin 003_GeodesiX/src/bin/Debug/net48/GeodesiX.dll "$@"
