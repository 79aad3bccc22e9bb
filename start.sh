#!/usr/bin/env bash
# Starts the stand-ins when they are not running (stubs/kerberos.sh, stubs/SqlServer), then
#   ./start.sh        makes the sample databases and settings when missing and starts CambiaIva;
#   ./start.sh test   runs the tests (DISPLAY must point at an X server).
set -e
cd "$(dirname "$0")"
export RUN=$PWD/.run MONO_IOMAP=all CAMBIAIVA_DATA=$PWD/.run/data
mkdir -p "$CAMBIAIVA_DATA"
. stubs/kerberos.sh
if ! (exec 3<> /dev/tcp/127.0.0.1/1433) 2> /dev/null; then
  dotnet build -nologo -v q stubs/SqlServer > /dev/null
  nohup mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$CAMBIAIVA_DATA" > "$RUN/sqlserver.log" 2>&1 &
  until (exec 3<> /dev/tcp/127.0.0.1/1433) 2> /dev/null; do sleep 0.2; done
fi
if [ "$1" = test ]; then exec dotnet test tests; fi
dotnet build -nologo -v q src > /dev/null
APP=src/bin/Debug/net48
[ -f "$CAMBIAIVA_DATA/Demo.db" ] || sqlite3 "$CAMBIAIVA_DATA/Demo.db" < src/schema.sql
[ -f "$CAMBIAIVA_DATA/Prova.db" ] || sqlite3 "$CAMBIAIVA_DATA/Prova.db" ".read src/schema.sql" "UPDATE IVA SET defaultvalue = 2 WHERE idIva = 3"
[ -f "$APP/configurazioneWL.xml" ] || sed "s/UTENTE/$(whoami)/" src/configurazioneWL.xml > "$APP/configurazioneWL.xml"
exec mono "$APP/CambiaIva.exe"
