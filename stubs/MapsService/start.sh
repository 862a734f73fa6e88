# Sourced by the start scripts: builds the projects named, starts MapsService on MAPS_PORT
# (default 8765) until the script ends, and points Geodesics at it through ServiceURL (and Key,
# when absent) under HKCU\Software\GeodesiX.
port=${MAPS_PORT:-8765}
for p in "$@" stubs/MapsService/MapsService.csproj; do
  dotnet build "$p" -v q -nologo || exit 1
done
mono stubs/MapsService/bin/Debug/net48/MapsService.exe "$port" &
maps=$!
trap 'kill $maps' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
csharp -e "var k = @\"HKEY_CURRENT_USER\Software\GeodesiX\"; Microsoft.Win32.Registry.SetValue(k, \"ServiceURL\", \"http://127.0.0.1:$port/\"); if (Microsoft.Win32.Registry.GetValue(k, \"Key\", null) == null) Microsoft.Win32.Registry.SetValue(k, \"Key\", \"local\");"
