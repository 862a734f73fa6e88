#!/usr/bin/env bash
# Starts the TroubleShooter under Xvfb with this machine's stand-ins: the MapsService on a port
# (MAPS_PORT, default 8765), Geodesics pointed at it through ServiceURL (and Key, when absent)
# under HKCU\Software\GeodesiX, the Notepad stand-in on the PATH, and the Simple MAPI stand-in
# (MAPI32.DLL beside the program) writing mail to $GEODESIX_MAIL_DIR (default the temp folder).
set -u
cd "$(dirname "$0")/.."
port=${MAPS_PORT:-8765}
for p in 002_TroubleShooter/src/TroubleShooter.vbproj stubs/MapsService/MapsService.csproj stubs/Notepad/Notepad.csproj; do
  dotnet build "$p" -v q -nologo || exit 1
done
mono stubs/MapsService/bin/Debug/net48/MapsService.exe "$port" &
maps=$!
trap 'kill $maps' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
csharp -e "var k = @\"HKEY_CURRENT_USER\Software\GeodesiX\"; Microsoft.Win32.Registry.SetValue(k, \"ServiceURL\", \"http://127.0.0.1:$port/\"); if (Microsoft.Win32.Registry.GetValue(k, \"Key\", null) == null) Microsoft.Win32.Registry.SetValue(k, \"Key\", \"local\");"
export PATH="$PWD/stubs/Notepad:$PATH" MONO_IOMAP=all
xvfb-run -a mono 002_TroubleShooter/src/bin/Debug/net48/TroubleShooter.exe
