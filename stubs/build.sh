#!/bin/bash
# Builds the stand-ins in stubs/ into the site: the 7810PCLogin sign-in library (C) with its users
# file and the dllmap that points kernel32 and 7810PCLogin.dll at it, and the SQL Server stand-in.
set -e
STUBS="$(cd "$(dirname "$0")" && pwd)"
BIN="$STUBS/../site/bin"
mkdir -p "$BIN"
BIN="$(cd "$BIN" && pwd)"
gcc -shared -fPIC -O2 -Wall -o "$BIN/7810PCLogin.dll" "$STUBS/login/login7810.c" -ldl
cp "$STUBS/login/7810PCLogin.users" "$BIN/"
cat > "$BIN/LorvaLin.dll.config" <<CONF
<configuration>
  <dllmap dll="7810PCLogin.dll" target="$BIN/7810PCLogin.dll" />
  <dllmap dll="kernel32.dll" target="$BIN/7810PCLogin.dll" />
</configuration>
CONF
dotnet build "$STUBS/SqlServer/SqlServer.vbproj" -nologo -v q -clp:ErrorsOnly
