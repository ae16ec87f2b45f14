#!/bin/bash
# Starts the program as the school ERP does, on the sample data, with the portal stand-in.
# Usage: bash run.sh ["AcademicYearID,TranDate,UserID,TabulationType"]   (default "1,01 Apr 2024,1,UAS")
# The data folder is made once under ./run (delete ./run for fresh sample data).
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
ARG=${1:-1,01 Apr 2024,1,UAS}
dotnet build "$ROOT/solleNex/src/solleNex.vbproj" -nologo -v q -clp:ErrorsOnly
dotnet build "$ROOT/stubs/portal/portal.csproj" -nologo -v q -clp:ErrorsOnly
BIN="$ROOT/solleNex/src/bin/Debug/net48"
sed -i 's|<value>http://www.google.com</value>|<value>http://127.0.0.1:5080/</value>|' "$BIN/solleNex.exe.config"
mkdir -p "$ROOT/run" && cd "$ROOT/run"
[ -f C:/LORRATRA/DATA/Register.mdb ] || bash "$ROOT/stubs/mkdata.sh" C:/LORRATRA/DATA
[ -d portal ] || cp -R "$ROOT/stubs/sample/portal" portal  # data waiting online for download
if ! curl -s -o /dev/null http://127.0.0.1:5080/; then
  dotnet "$ROOT/stubs/portal/bin/Debug/net10.0/portal.dll" --urls http://127.0.0.1:5080 --State "$ROOT/run/portal" --Password secret > portal.log 2>&1 &
  for i in $(seq 50); do curl -s -o /dev/null http://127.0.0.1:5080/ && break; sleep 0.2; done
fi
MONO_IOMAP=all LANG=en_US.UTF-8 mono "$BIN/solleNex.exe" $ARG  # unquoted: Command() joins the words as the ERP passes them
