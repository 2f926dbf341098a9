#!/usr/bin/env bash
# Starts FenleLix on this machine's stand-ins: a Mono registry of its own whose Uninstall key
# points at stubs/install (profile AZ1), the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1,14330
# with the sample rows, and the update site (stubs/web) on http://127.0.0.1:18080/aggiornamenti/.
# Its arguments go on to the program (a profile name).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/src/FenleLix.vbproj" -nologo -v q >/dev/null
dotnet build "$here/stubs/SqlServer/SqlServer.vbproj" -nologo -v q >/dev/null
run=$(mktemp -d /tmp/fenlelix.XXXXXX)
key=$run/registry/LocalMachine/software/microsoft/windows/currentversion/uninstall/ntsinformaticabusiness_is1
mkdir -p "$key"
cat > "$key/values.xml" <<XML
<values><value name="InstallLocation" type="string">$here/stubs/install/</value><value name="DisplayName" type="string">Gestionale di prova</value><value name="DisplayVersion" type="string">1.0</value></values>
XML
cp -r "$here/src/bin/Debug/net48" "$run/program"
sed -i 's#http://www.software-house.example/aggiornamenti/#http://127.0.0.1:18080/aggiornamenti/#' "$run/program/FenleLix.exe.config"
mono "$here/stubs/SqlServer/bin/Debug/net48/SqlServer.exe" 14330 "$run/database.sqlite" "$here/stubs/SqlServer/schema.sql" "$here/stubs/SqlServer/sample.sql" &
sql=$!
python3 -m http.server 18080 --bind 127.0.0.1 --directory "$here/stubs/web" >"$run/web.log" 2>&1 &
web=$!
trap 'kill $sql $web 2>/dev/null' EXIT
sleep 1
echo "FenleLix: run folder $run (log, Download, database.sqlite)"
MONO_REGISTRY_PATH="$run/registry" MONO_IOMAP=all mono "$run/program/FenleLix.exe" "$@"
