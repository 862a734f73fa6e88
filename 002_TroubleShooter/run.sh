#!/usr/bin/env bash
# Starts the TroubleShooter under Xvfb with this machine's stand-ins: the MapsService on a port
# (MAPS_PORT, default 8765), Geodesics pointed at it through ServiceURL (and Key, when absent)
# under HKCU\Software\GeodesiX, the Notepad stand-in on the PATH, and the Simple MAPI stand-in
# (MAPI32.DLL beside the program) writing mail to $GEODESIX_MAIL_DIR (default the temp folder).
set -u
cd "$(dirname "$0")/.."
. stubs/MapsService/start.sh 002_TroubleShooter/src/TroubleShooter.vbproj stubs/Notepad/Notepad.csproj
export PATH="$PWD/stubs/Notepad:$PATH" MONO_IOMAP=all
xvfb-run -a mono 002_TroubleShooter/src/bin/Debug/net48/TroubleShooter.exe
